''' <summary>
''' Appends one PhysicalDevices row that records a device's hardware position as board, port and
''' circuit numbers beside its device ID. The append-only recordset is closed after the single
''' Update.
''' </summary>
Friend Class AddPhysicalDevices
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer, _
                   ByRef intBoard As Short, _
                   ByRef intPort As Short, _
                   ByRef intCircuit As Short)
        With dbDatabase.OpenRecordset("PhysicalDevices", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            'add record
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                .Item("board_id").Value = intBoard
                .Item("Port").Value = intPort
                .Item("Circuit").Value = intCircuit
            End With
            .Update()

            'done
            .Close()
        End With
    End Sub
End Class
