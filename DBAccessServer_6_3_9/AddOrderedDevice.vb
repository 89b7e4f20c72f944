''' <summary>
''' Puts a device after all existing devices of the same type in DeviceOrdering. It finds the
''' highest order among that type's joined rows, then appends the device with that order plus one.
''' </summary>
Friend Module AddOrderedDevice
    Public Sub Add_OrderedDevice(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                                 ByRef nDeviceID As Integer, _
                                 ByRef nDeviceType As Short)
        Dim sSQL As String
        Dim nMaxOrder As Short
        Dim nOrder As Short
        Dim rs1, rs2 As Microsoft.Office.Interop.Access.Dao.Recordset

        sSQL = "SELECT * FROM DeviceOrdering INNER JOIN Devices ON DeviceOrdering.device_id = Devices.device_id"
        sSQL = sSQL & " WHERE Devices.device_type = " & nDeviceType & " ORDER BY DeviceOrdering.order;"

        rs1 = dbDatabase.OpenRecordset(sSQL)

        nMaxOrder = 0

        With rs1
            Do While Not .EOF
                nOrder = .Fields("order").Value

                ' A running maximum is kept, so gaps and duplicates don't matter; with orders 1,
                ' 2, 4 the maximum is 4.
                If nOrder > nMaxOrder Then nMaxOrder = nOrder

                .MoveNext()
            Loop
        End With

        rs2 = dbDatabase.OpenRecordset("DeviceOrdering", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
        ' With no rows of this type the maximum stays 0 and the first device gets order 1; in the
        ' example above, 4 becomes 5.
        nMaxOrder = nMaxOrder + 1

        With rs2
            .AddNew()
            .Fields("device_id").Value = nDeviceID
            .Fields("Order").Value = nMaxOrder
            .Update()
        End With

        rs1.Close()
        rs2.Close()
    End Sub
End Module
