Imports Microsoft.Office.Interop.Access.Dao

''' <summary>
''' Task 1 adds page zones and task 2 renames or deletes one, in the way of PagePort. Errors are
''' shown and their number returned.
''' </summary>
Friend Class PageZone
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case TASK_ADD_DEVICES
                Add_QueryPageZones(dbCurrent, nDeviceType, arrTaskData)

            Case TASK_CHANGE_EXTENSION
                Change_QueryPageZones(dbCurrent, nDeviceType, arrTaskData)

            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.PageZone", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrorHandler:
        ErrorMessageBox()
        DoTask = Err.Number
        Resume ExitHere
    End Function

    Private Sub Add_QueryPageZones(ByRef dbDatabase As Database, ByRef nDeviceType As Short, _
                                   ByRef arrTaskData As Object)
        Dim lDeviceID, lNewDeviceID As Integer
        Dim sExtension As String
        Dim nRow, nStartColumn As Short

        Dim AddDevice As New AddDevices
        AddDevice.Init(dbDatabase)
        Dim AddZone As New AddPageZones

        ' Each row is one zone: device id, then extension. The new zone takes the next free zone
        ' number and the last place in the page zone order.
        nStartColumn = LBound(arrTaskData, 2)
        For nRow = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            lDeviceID = arrTaskData(nRow, nStartColumn)
            sExtension = arrTaskData(nRow, nStartColumn + 1)

            lNewDeviceID = AddDevice.Add(dbDatabase, lDeviceID, nDeviceType, sExtension)
            AddZone.Add(dbDatabase, lNewDeviceID)
            Add_OrderedDevice(dbDatabase, lNewDeviceID, nDeviceType)
        Next
    End Sub

    Private Sub Change_QueryPageZones(ByRef dbDatabase As Database, ByRef nDeviceType As Short, _
                                      ByRef arrTaskData As Object)
        ' A non-object value in slot 2 is the new extension. Nothing there deletes the zones in
        ' slot 0 and closes the gaps they leave in the page zone order.
        If VarType(arrTaskData(2)) <> vbObject Then
            ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else
            Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Del_GenericTable(dbDatabase, "PageZones", arrTaskData(0))
            Del_GenericTable(dbDatabase, "DeviceOrdering", arrTaskData(0))
            CleanDatabase(dbDatabase, arrTaskData(0), 1)
            CleanDeviceOrderingTable(dbDatabase, nDeviceType)
        End If
    End Sub
End Class
