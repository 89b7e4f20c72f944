''' <summary>
''' Appends one OffNodeMailboxes row that ties a device ID to the node_avdap_id passed in, using an
''' append-only recordset closed after the single Update.
''' </summary>
<System.Runtime.InteropServices.ProgId("AddOffNodeMailboxes_NET.AddOffNodeMailboxes")> Public Class AddOffNodeMailboxes
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer, _
                   ByRef lngNodeAVDAPID As Integer)
        With dbDatabase.OpenRecordset("OffNodeMailboxes", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            'add record
            .AddNew()
            With .Fields
                .Item("device_id").Value = lngDeviceID
                ' The value is written as given; it is not checked against any other table here.
                .Item("node_avdap_id").Value = lngNodeAVDAPID
            End With
            .Update()

            'done
            .Close()
        End With
    End Sub
End Class
