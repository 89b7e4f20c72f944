' Runs agent ID tasks chosen by task number. Task 1 adds a device and an ACDAgentIDs row for each
' row of the task data, and task 2 either changes an agent's extension or deletes the agent. Any
' error, including an unknown task number, goes to the handler, which shows a message and returns
' the error number. Success returns 0.
Imports Microsoft.Office.Interop.Access

Class AgentID
    Public Function DoTask(ByRef dbCurrent As DAO.Database, _
                        ByRef lTaskId As Integer, _
                        ByRef nDeviceType As Short, _
                        ByRef arrTaskData As Object) As Integer
        On Error GoTo AddErrHandler
        Select Case lTaskId
            Case 1
                Add_QueryAgentIDs(dbCurrent, nDeviceType, _
                                    arrTaskData)
            Case 2
                Change_QueryAgentIDs(dbCurrent, arrTaskData)
            Case Else
                Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", _
                            "Invalid Task ID is specified!")
                Exit Function
        End Select

        Exit Function
AddErrHandler:
        ErrorMessageBox()

        DoTask = Err.Number
        Exit Function

    End Function
    Private Sub Add_QueryAgentIDs(ByRef dbDatabase As DAO.Database, _
                                    ByRef nDeviceType As Short, _
                                    ByRef arrTaskData As Object)
        Dim lngDeviceID As Integer
        Dim nCtr As Short
        Dim lngDevice As Integer
        Dim cDevice As AddDevices
        Dim intCol1 As Short
        Dim intCol2 As Short
        Dim cGenTable As AddGenericTable

        'SIP2WAY Add new devices of the form "100 [TAB] name"
        cDevice = New AddDevices
        cDevice.Init(dbDatabase)

        cGenTable = New AddGenericTable

        ' The task data is two-dimensional, with one agent per row of the first dimension. The ID
        ' is in the first column and the name in the next, for example (0,0) = 100 and (0,1) the
        ' name.
        intCol1 = LBound(arrTaskData, 2)
        intCol2 = UBound(arrTaskData, 2)

        Dim strName As String

        For nCtr = LBound(arrTaskData, 1) To _
                    UBound(arrTaskData, 1)
            lngDeviceID = arrTaskData(nCtr, intCol1)
            strName = arrTaskData(nCtr, intCol1 + 1)

            ' The number returned by AddDevices.Add, not the raw ID from the array, keys the
            ' ACDAgentIDs row.
            lngDevice = cDevice.Add(dbDatabase, _
                                    lngDeviceID, nDeviceType, strName, Nothing, Nothing, Nothing)

            cGenTable.Add(dbDatabase, "ACDAgentIDs", lngDevice, Nothing, Nothing)

        Next
        cDevice = Nothing

        cGenTable = Nothing
    End Sub


    Private Sub Change_QueryAgentIDs(ByRef dbDatabase As DAO.Database, _
                                        ByRef arrTaskData As Object)
        Dim lngDevice As Integer
        Dim lngNewDevice As Integer

        ' Here the task data is one-dimensional, with element 0 the existing device and element 2
        ' the new value. When element 2 holds anything but an object reference, the extension is
        ' changed; otherwise the device is deleted from both tables and then cleaned up.
        If VarType(arrTaskData(2)) <> VariantType.Object Then
            ChangeExtension.ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))

        Else
            AddDeleteGeneric.Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            AddDeleteGeneric.Del_GenericTable(dbDatabase, "ACDAgentIDs", arrTaskData(0))
            Cleanup.CleanDatabase(dbDatabase, arrTaskData(0), 1)

        End If

    End Sub

End Class
