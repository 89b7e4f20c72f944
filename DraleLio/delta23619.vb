Imports Microsoft.Office.Interop.Access

Class delta23619
    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String
        Return "2.3.6.19"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        Return 2
    End Function

    Public Function PertainsToMinorVersion() As Integer
        Return 3
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        Return 6
    End Function

    Public Function PertainsToBuildID() As Integer
        Return 19
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Dao.Database, ByRef dbTgt As Dao.Database, ByRef frController As frMain)
        On Error GoTo ErrorHandler

        ' We need to replicate the firmware defaults for the echo canceller configuration here
        Dim rsDest As Dao.Recordset = dbTgt.OpenRecordset("EchoCancellerConfigurations")
        TransferTableData(m_dbDefault, "EchoCancellerConfigurations", m_dbTarget, "EchoCancellerConfigurations", "config_id", False, 0, True, False)

        frController.IncrementProgress()

HandleWay:
        If Not rsDest Is Nothing Then rsDest.Close()
        Exit Sub

ErrorHandler:
        ' If HandleException returns True, the failing statement is retried. Otherwise control
        ' goes to HandleWay, which closes the recordset and leaves.
        If HandleException("delta23619") Then Resume
        Resume HandleWay
    End Sub
End Class
