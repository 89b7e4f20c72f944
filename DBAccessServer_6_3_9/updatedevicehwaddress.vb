' Writes a new slot, port and circuit into one physical device record in the Access database
' through DAO. DoTask routes the task id to the one update it supports and returns 0 on success.
' If the update fails or the task id is unknown, it shows an error box and returns the error
' number.
Imports Microsoft.Office.Interop.Access.Dao

Friend Class UpdateDeviceHWAddress
    ''' <summary>
    ''' The Sub called from here has no handler of its own, so its errors, including any thrown
    ''' inside its Try block, land in this function's handler.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        On Error GoTo ubox_err

        Select Case lTaskId
            Case Common.taskid.Update_PERIPHERAL_HW_ADDRESS
                Call UpdatePeripheralHWAddress(dbCurrent, lFolderType, arrTaskData)
            Case Else:
                Err.Raise(vbObjectError + 1, "DBAccessServer.UpdateDeviceHWAddress", "Invalid task id is specified!")
        End Select
        DoTask = 0
ubox_exit:
        Exit Function

ubox_err:
        Call ErrorMessageBox()
        ' Err.Number must be read here, because Resume clears Err.
        DoTask = Err.Number
        Resume ubox_exit
    End Function
    Private Sub UpdatePeripheralHWAddress(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Dim lDeviceID As Integer
        Dim nPort As Byte
        Dim nCircuit As Byte
        Dim rsPhysicalDevices As Recordset
        Dim strSqlString As String
        Dim nSlot As Byte

        ' Expected layout is device id, slot, port, circuit at indexes 0 to 3. Assigning a value
        ' above 255 to a Byte raises an overflow error.
        lDeviceID = arrTaskData(0)
        nSlot = arrTaskData(1)
        nPort = arrTaskData(2)
        nCircuit = arrTaskData(3)

        strSqlString = "SELECT * FROM PhysicalDevices WHERE device_id = " & lDeviceID

        ' Only the first record matching device_id is edited. If none matches, Edit has no current
        ' record and fails.
        rsPhysicalDevices = dbDatabase.OpenRecordset(strSqlString)
        Try
            With rsPhysicalDevices
                .Edit()
                .Fields("Circuit").Value = nCircuit
                .Fields("Port").Value = nPort
                .Fields("board_id").Value = nSlot
                .Update()
            End With
        Finally
            ' Runs whether Edit or Update succeeds or throws, so the recordset is always closed.
            rsPhysicalDevices.Close()
        End Try
    End Sub
End Class
