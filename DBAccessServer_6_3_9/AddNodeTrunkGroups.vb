''' <summary>
''' Appends a NodeTrunkGroups row linking a device to a board and port, using an append-only table
''' recordset that Add opens and closes within one call.
''' </summary>
Friend Class AddNodeTrunkGroups
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer, _
                   ByRef byteBoardID As Byte, _
                   ByRef bytePort As Byte)
        ' One trunk group row per device; board and port are bytes, so 0–255.
        With dbDatabase.OpenRecordset("NodeTrunkGroups", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            'add record
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                .Item("board_id").Value = byteBoardID
                .Item("Port").Value = bytePort
            End With
            ' Update writes all three fields as one new record; without it, Close discards the
            ' pending AddNew.
            .Update()

            'done
            .Close()
        End With
    End Sub
End Class
