''' <summary>
''' Patch step tagged with version 51.224. ApplyTo runs three DELETE statements on dbSrc, against
''' Devices, AudiotexRecordings and Boards, and advances the controller's progress once after each.
''' NumOperations reports that count of 3, and dbTgt is never used.
''' </summary>
Friend Class ptp5124


    Public Function NumOperations() As Short
        NumOperations = 3

    End Function

    Public Function PertainsToVersion() As String
        PertainsToVersion = "51.224"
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
