''' <summary>
''' Patch step tagged with version 52.200. Its ApplyTo runs the same three DELETE statements on
''' dbSrc, against Devices, AudiotexRecordings and Boards, and calls IncrementProgress after each.
''' NumOperations returns 3 to match, and dbTgt is never touched.
''' </summary>
Friend Class ptp5200


    Public Function NumOperations() As Short
        NumOperations = 3
    End Function


    Public Function PertainsToVersion() As String
        PertainsToVersion = "52.200"
    End Function


    Public Sub ApplyTo(ByRef dbSrc As Microsoft.Office.Interop.Access.Dao.Database, ByRef dbTgt As Microsoft.Office.Interop.Access.Dao.Database, ByRef frController As frMain)


        dbSrc.Execute("DELETE FROM [Devices] WHERE [device_id] = 1 OR [device_type] = 335")
        frController.IncrementProgress()

        dbSrc.Execute("DELETE FROM [AudiotexRecordings] WHERE [audiotex_recording_id] >= 32763")
        frController.IncrementProgress()

        dbSrc.Execute("DELETE FROM [Boards] WHERE [board_id] = 0")
        frController.IncrementProgress()


    End Sub


End Class
