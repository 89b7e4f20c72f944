''' <summary>
''' Appends one row to the DSSsACP table holding only the given device ID. The table is opened
''' append-only, and the Try/Finally closes the recordset even when AddNew or Update fails.
''' </summary>
<System.Runtime.InteropServices.ProgId("AddDSSs_NET.AddDSSs")> Public Class AddDSSs
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef lngDeviceID As Integer)
        With dbDatabase.OpenRecordset("DSSsACP", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            Try
                'add record
                .AddNew()
                With .Fields
                    .Item("device_id").Value = lngDeviceID
                End With
                .Update()
            Finally
                'done
                .Close()
            End Try
        End With
    End Sub
End Class
