''' <summary>
''' ApplyTo copies the far-end and near-end 85X8 decoupling tables from the default database into
''' the target, then sets fixed near-end values for orders 1 to 9 with one UPDATE per value. Only
''' after all of that does it report a single progress step, which is why NumOperations returns 1.
''' Any error goes to HandleException, which either resumes at the failing statement or jumps to
''' ExitSub, skipping the remaining updates and the progress call.
''' </summary>
Class delta32455

    Public Function NumOperations() As Short
        Return 1
    End Function

    Public Function PertainsToVersion() As String

        Return "3.2.4.55"

    End Function
    Public Function PertainsToMajorVersion() As Integer

        Return 3

    End Function
    Public Function PertainsToMinorVersion() As Integer

        Return 2

    End Function
    ''' <summary>
    ''' The version string splits as major 3, minor 2, database version 4 and build 55, matching
    ''' these four getters.
    ''' </summary>
    Public Function PertainsToDatabaseVersion() As Integer

        Return 4

    End Function
    Public Function PertainsToBuildID() As Integer

        Return 55

    End Function

    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)
        On Error GoTo HandleException
        Dim sSQL As String

        'update value
        TransferTableData(m_dbDefault, "85X8FarEndDecouplingValues", dbTgt, "85X8FarEndDecouplingValues", "order", False, 0, True, False)
        ' Both transfers run before the UPDATEs, so the fixed values act on whatever rows the
        ' near-end transfer leaves in the table.
        TransferTableData(m_dbDefault, "85X8NearEndDecouplingValues", dbTgt, "85X8NearEndDecouplingValues", "order", False, 0, True, False)
        ' The resulting near-end values by order 1 to 9 are 19, 19, 19, 22, 26, 29, 32, 35, 38.
        ' Rows outside 1 to 9 keep the transferred value, and a missing order is simply not
        ' updated.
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
        'Increment the Progress
        frController.IncrementProgress()

ExitSub:
        Exit Sub

HandleException:
        If HandleException("delta32455") Then Resume
        Resume ExitSub

    End Sub
End Class
