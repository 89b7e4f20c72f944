Imports Access = Microsoft.Office.Interop.Access.Dao

Friend Module MoveDevice

Public Sub Move_Devices(ByRef dbDatabase As Access.Database, ByRef arrTaskData As Object)
    Dim nCount As Short
    Dim nDeviceID As Integer
    Dim nOldPos As Short
    Dim nNewPos As Short
    
    ' Rows run in array order, so each move sees the ordering left by the move before it. Column 0
    ' is a device of the type to reorder; the device at the position in column 2 moves to column 1's.
    For nCount = 0 To UBound(arrTaskData, 1)
        ' Get the required data
        nDeviceID = arrTaskData(nCount, 0)
        nNewPos = arrTaskData(nCount, 1)
        nOldPos = arrTaskData(nCount, 2)
        
        ' Make the move
        Call Move_Device(dbDatabase, nDeviceID, nNewPos, nOldPos)
    Next nCount
End Sub

Private Sub Move_Device(ByRef dbDatabase As Access.Database, ByRef nDeviceID As Integer, ByRef nNewPos As Short, ByRef nOldPos As Short)
Dim nCount As Short
Dim rCurrentDevice As Access.Recordset
Dim szSQL As String
Dim nDeviceType As Short
Dim rShift As Access.Recordset

    ' Only the type is read, because ordering is kept per device type. Only devices of the same
    ' type are renumbered.
    szSQL = "SELECT [device_type] FROM Devices WHERE [device_id] = " & nDeviceID & ";"
    rCurrentDevice = dbDatabase.OpenRecordset(szSQL)

    With rCurrentDevice
        If Not .EOF Then
            nDeviceType = .Fields("device_type").Value

        Else
            .Close()
            Err.Raise(vbObjectError + 1, "DBAccessServer.RouteGroup", "Invalid operation")
            Exit Sub
        End If
        .Close()
    End With

    'Open the recordsets
    szSQL = "SELECT * FROM DeviceOrdering INNER JOIN Devices ON DeviceOrdering.device_id = Devices.device_id"
    ' Positions are 0-based row indexes in this ordered set, while the stored order is position +
    ' 1, e.g. position 2 is stored as 3.
    szSQL = szSQL & " WHERE Devices.device_type = " & CStr(nDeviceType) & " ORDER BY DeviceOrdering.order;"
    rShift = dbDatabase.OpenRecordset(szSQL)

    With rShift
        'get to the first entry to move
        If (nNewPos < nOldPos) Then
            'shifting up
            For nCount = 0 To nNewPos - 1
                .MoveNext()
            Next nCount
            
            'Now change (i.e shift all others down)
            While (nCount <> nOldPos)
                .Edit()
                .Fields("Order").Value = .Fields("order").Value + 1
                .Update(1, False)
                .MoveNext()
                nCount = nCount + 1
            End While
            .Edit()
            .Fields("Order").Value = nNewPos + 1
            .Update(1, False)
        Else
            'shifting down
            For nCount = 0 To nOldPos - 1
                .MoveNext()
            Next nCount
            ' After the loop, nCount equals nOldPos and the cursor sits on the row being moved.
            ' Equal positions also take this branch and just rewrite the same order.
            .Edit()
            .Fields("Order").Value = nNewPos + 1
            .Update(1, False)
            .MoveNext()

            'Now change (i.e shift all others up)
            While (nCount <> nNewPos)
                .Edit()
                .Fields("Order").Value = .Fields("order").Value - 1
                .Update(1, False)
                .MoveNext()
                nCount = nCount + 1
            End While
        End If
        .Close()
    End With
End Sub

End Module
