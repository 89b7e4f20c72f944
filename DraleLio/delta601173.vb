Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta601173

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.0.11.73"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 11
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 73
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim dbRs As Recordset
        dbRs = dbTgt.OpenRecordset("TimersAndLimits")
        ' Edit acts on the current record, which is the first row just after opening, so only that
        ' row changes. The old value is not checked.
        dbRs.Edit()
        dbRs.Fields("ls_dial_wait_after_connect_timer").Value = 30
        dbRs.Update(UpdateTypeEnum.dbUpdateRegular, False)
        dbRs.Close()
        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        If HandleException("delta601173") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
