' Upgrade step for 6.0.9.48. It copies dtmf_decoding_payload from the first CpcIPPorts row of
' m_dbDefault onto the first CpcIPPorts row of dbTgt, then reports its single progress unit.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class delta60948

    Public Function NumOperations() As Short
        NumOperations = 1
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.0.9.48"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 9
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 48
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        Dim rstDefault As Recordset
        Dim rstTarget As Recordset

        rstDefault = m_dbDefault.OpenRecordset("CpcIPPorts")
        rstTarget = dbTgt.OpenRecordset("CpcIPPorts")
        ' Both recordsets stay on the first record they open on, so only that row is read and
        ' written. An empty table in either database raises an error that goes to Proc_Err.
        rstTarget.Edit()
        rstTarget.Fields("dtmf_decoding_payload").Value = rstDefault.Fields("dtmf_decoding_payload").Value
        rstTarget.Update()
        rstTarget.Close()
        rstDefault.Close()

        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        If HandleException("delta60948") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
