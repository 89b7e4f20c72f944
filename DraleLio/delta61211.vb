' Upgrade step for 6.1.2.11. It changes lsgs_inter_ring_silence_timer on the first TimersAndLimits
' row of dbTgt from 60 to 30, then reports one progress unit.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta61211

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.1.2.11"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 1
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 2
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 11
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err
        Dim rst1 As Recordset

        rst1 = dbTgt.OpenRecordset("TimersAndLimits")
        ' Only an exact 60 is replaced, so any other value is kept. For example, 45 stays 45 and
        ' 60 becomes 30. When nothing matches, no Edit or Update happens.
        If rst1.Fields("lsgs_inter_ring_silence_timer").Value = 60 Then
            rst1.Edit()
            rst1.Fields("lsgs_inter_ring_silence_timer").Value = 30
            rst1.Update()
        End If
        rst1.Close()

        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        If HandleException("delta61211") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
