' Adds off-node devices and changes or removes them, with DoTask sending task 1 to the add path
' and task 2 to the change path. The add path reads a two-dimensional array row by row. For each
' row it creates a device record through AddDevices, then uses the returned id to add a row to a
' table picked by device type. The change path either rewrites extensions or deletes the device
' from every off-node table.
Imports DBAccessServer_6_3_9.Common
Imports Microsoft.Office.Interop.Access.Dao

Friend Class OffNodeDevice
    ''' <summary>
    ''' Returns 0 on success; on any error it shows the error box and returns the error number
    ''' instead of throwing.
    ''' </summary>
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer
        On Error GoTo ErrorHandler

        Select Case lTaskId
            Case 1
                Add_QueryOffNodeDevices(dbCurrent, nDeviceType, arrTaskData)

            Case 2
                Change_QueryOffNodeDevices(dbCurrent, arrTaskData)

            Case Else
                Err.Raise(&H80040001, "DBAccessServer.HuntGroup", _
                          "Invalid Task ID is specified!")
        End Select

        DoTask = 0

ExitHere:
        Exit Function

ErrorHandler:
        ErrorMessageBox()
        DoTask = Err.Number
        Resume ExitHere
    End Function

    Private Sub Add_QueryOffNodeDevices(ByRef dbDatabase As Database, ByRef nDeviceType As Short, _
                                        ByRef arrTaskData As Object)

        Dim nSystemFeaturesId, nGenericId, lRoomColumn As Integer
        Dim sExtension As String
        Dim lCurrentRow, nStartColumn As Short
        Dim nEndColumn As Short

        Dim AddDevice As New AddDevices
        AddDevice.Init(dbDatabase)

        Dim AddGeneric As New AddGenericTable

        ' Columns are read relative to the lower bound. An array dimensioned (0 To 1, 0 To 2)
        ' gives two devices, with the features id in column 0, the extension in column 1 and the
        ' room column in column 2.
        nStartColumn = LBound(arrTaskData, 2)
        nEndColumn = UBound(arrTaskData, 2)

        For lCurrentRow = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)
            nSystemFeaturesId = arrTaskData(lCurrentRow, nStartColumn)
            sExtension = arrTaskData(lCurrentRow, nStartColumn + 1)
            lRoomColumn = arrTaskData(lCurrentRow, nStartColumn + 2)

            nGenericId = AddDevice.Add(dbDatabase, nSystemFeaturesId, nDeviceType, sExtension, lRoomColumn)

            ' Keyset, single-line and phantom types all share OffNodeStations. A type that matches
            ' none of the branches gets no row in any type table.
            If nDeviceType = DEVICE_TYPE_OFF_NODE_KEYSET Or nDeviceType = DEVICE_TYPE_OFF_NODE_SINGLE_LINE Or nDeviceType = DEVICE_TYPE_OFF_NODE_PHANTOM Then
                AddGeneric.Add(dbDatabase, "OffNodeStations", nGenericId)
            ElseIf nDeviceType = DEVICE_TYPE_OFF_NODE_HUNT_GROUP Then
                AddGeneric.Add(dbDatabase, "OffNodeHuntGroups", nGenericId)
            ElseIf nDeviceType = DEVICE_TYPE_NODE_IP_CONNECTION Then
                AddGeneric.Add(dbDatabase, "IPConnectionsOffNode", nGenericId)
            End If
        Next

        AddDevice = Nothing
    End Sub

    Private Sub Change_QueryOffNodeDevices(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
        ' A non-object in slot 2 is taken as the new extension, with slot 0 naming the device and
        ' slot 1 passed to the mailbox helpers; an object there means delete.
        If VarType(arrTaskData(2)) <> vbObject Then
            ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
            ChangeAssociatedMailboxExtensions(dbDatabase, arrTaskData(1), arrTaskData(2))
        Else
            ' No device type reaches this method, so the id is removed from all three off-node
            ' type tables.
            Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Del_GenericTable(dbDatabase, "OffNodeStations", arrTaskData(0))
            Del_GenericTable(dbDatabase, "OffNodeHuntGroups", arrTaskData(0))
            Del_GenericTable(dbDatabase, "IPConnectionsOffNode", arrTaskData(0))

            DeleteAssociatedExtensionIDs(dbDatabase, arrTaskData(1))
            RemoveAssociatedMailboxFlags(dbDatabase, arrTaskData(1))
            CleanDatabase(dbDatabase, arrTaskData(0), 1)
        End If
    End Sub

End Class
