''' <summary>
''' Upgrades the target database to version 4.0.2.33. It copies the two 85X8 decoupling tables from
''' m_dbDefault into dbTgt, keyed on their order column, then overwrites the near-end values with
''' fixed numbers. Only the near-end table is adjusted; the far-end copy stays as transferred. The
''' single progress step matches NumOperations.
''' </summary>
Class delta40233

    Public Function NumOperations() As Short
        NumOperations = 1
        Return NumOperations
    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "4.0.2.33"
        Return PertainsToVersion
    End Function

    Public Function PertainsToMajorVersion() As Integer
        PertainsToMajorVersion = 4
        Return PertainsToMajorVersion
    End Function

    Public Function PertainsToMinorVersion() As Integer
        PertainsToMinorVersion = 0
        Return PertainsToMinorVersion
    End Function

    Public Function PertainsToDatabaseVersion() As Integer
        PertainsToDatabaseVersion = 2
        Return PertainsToDatabaseVersion
    End Function

    Public Function PertainsToBuildID() As Integer
        PertainsToBuildID = 33
        Return PertainsToBuildID
    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, _
                       ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)

        On Error GoTo HandleException

        ' The transfers must run before the UPDATE statements, so that those statements overwrite
        ' the copied near-end values rather than being overwritten by them.
        TransferTableData(m_dbDefault, "85X8FarEndDecouplingValues", dbTgt, _
                              "85X8FarEndDecouplingValues", _
                              "order", False, 0, True, False)
        TransferTableData(m_dbDefault, "85X8NearEndDecouplingValues", dbTgt, _
                              "85X8NearEndDecouplingValues", _
                              "order", False, 0, True, False)
        '
        '   The table "85X8NearEndDecouplingValues" contains the near end losses.
        '   The recommended range is:  Group 1 18 - 20, Group 2 21 - 23, Group 3 25 - 27,
        '   Group 4 28 - 30, Group 5 31 - 33, Group 6 34 - 36, Group 7 37 - 39.
        '   Set the centerline values for these groups.
        '
        Dim sSQL As String
        ' Each value is the middle of a group range: for example, (18 + 20) / 2 = 19. Orders 1 to
        ' 3 map to group 1, and orders 4 to 9 map to groups 2 to 7 in turn. Names are bracketed
        ' because the table name starts with a digit and order is an SQL keyword.
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 19 WHERE [order] In (1,2,3)"
        dbTgt.Execute(sSQL)
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 22 WHERE [order] = 4"
        dbTgt.Execute(sSQL)
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 26 WHERE [order] = 5"
        dbTgt.Execute(sSQL)
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 29 WHERE [order] = 6"
        dbTgt.Execute(sSQL)
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 32 WHERE [order] = 7"
        dbTgt.Execute(sSQL)
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 35 WHERE [order] = 8"
        dbTgt.Execute(sSQL)
        sSQL = "UPDATE [85X8NearEndDecouplingValues] SET [85x8_near_end_decoupling_value] = 38 WHERE [order] = 9"
        dbTgt.Execute(sSQL)

        frController.IncrementProgress()

ExitPoint:
        Exit Sub

HandleException:

        ' If HandleException returns True, the failing statement is retried; any other result ends
        ' the upgrade here.
        If HandleException("delta40233") Then Resume
        Resume ExitPoint
    End Sub

End Class
