''' <summary>
''' Appends one Nodes row that pairs a device ID with a node number, using an append-only table
''' recordset that is closed after the single Update.
''' </summary>
<System.Runtime.InteropServices.ProgId("AddNodes_NET.AddNodes")> Public Class AddNodes
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer, _
                   ByRef byteNodeNumber As Byte)
        With dbDatabase.OpenRecordset("Nodes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            'add record
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                ' byteNodeNumber is a Byte, so only node numbers from 0 to 255 can be stored.
                .Item("node_number").Value = byteNodeNumber
            End With
            .Update()

            'done
            .Close()
        End With
    End Sub
End Class
