' ApplyTo reports one progress unit before any work, then one after each of the two
' TransferTableData calls, which gives the three in NumOperations. Both copies read m_dbDefault
' and write m_dbTarget, not the dbSrc and dbTgt arguments. Unlike the DHCP copies in delta60612,
' they pass True as the last argument.
Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Upgrade step for 6.2.3.50. It copies the default CPLogsSettings and StorageArchiveTool rows into the target.
''' </summary>
Friend Class delta62350

    Public Function NumOperations() As Short
        NumOperations = 3
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "6.2.3.50"
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 6
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 2
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 3
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 50
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)
        On Error GoTo Proc_Err

        frController.IncrementProgress()

        ' The same table name is used on both sides, with the table's id column passed as the key.
        TransferTableData(m_dbDefault, "CPLogsSettings", m_dbTarget, "CPLogsSettings", "cp_type_of_logs_id", False, 0, False, True)

        frController.IncrementProgress()

        TransferTableData(m_dbDefault, "StorageArchiveTool", m_dbTarget, "StorageArchiveTool", "storage_archive_tool_id", False, 0, False, True)

        frController.IncrementProgress()

Proc_Exit:
        Exit Sub

Proc_Err:
        ' When HandleException returns True, Resume runs the failed statement again. Otherwise
        ' control goes to Proc_Exit.
        If HandleException("delta62350") Then
            Resume
        Else
            Resume Proc_Exit
        End If

    End Sub

End Class
