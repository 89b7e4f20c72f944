Option Explicit On

Friend Class Trunk
    Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef nDeviceType As Short, ByRef arrTaskData As Object) As Integer

        ' Errors raised in any called routine arrive here, because none of them has a handler of
        ' its own. DoTask returns 0 on success and Err.Number on failure. Rows already written for
        ' earlier devices are not undone by this code.
        On Error GoTo ErrHandler
        Select Case lTaskId
            Case 1 'Add Task
                Add_QueryTrunks(dbCurrent, nDeviceType, arrTaskData)
            Case 2 'Change Task
                Change_QueryTrunks(dbCurrent, arrTaskData, nDeviceType)
            Case Else
                ' Raised inside this function, so it is caught by the handler below and returned
                ' as vbObjectError + 1.
                Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
        End Select

ExitHere:
        Exit Function
ErrHandler:
        DoTask = Err.Number
        Resume ExitHere

    End Function

    Private Sub Add_QueryTrunks(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef nDeviceType As Short, ByRef arrTaskData As Object)
        Dim lID As Integer
        Dim i As Short
        Dim nBoard As Short
        Dim nNetworkGroup As Short
        Dim nBit As Short
        Dim lDeviceID As Integer
        Dim lNetworkGroupId As Integer
        Dim nBoardType As Short
        Dim nProduct As Short
        Dim nLineType As Short
        Dim strDeviceName As String
        Dim [byVal] As Byte
        Dim strSql As String

        'Add row to devices added with networkgroup
        Dim cAddNetworkGroup As AddDevices
        cAddNetworkGroup = New AddDevices
        cAddNetworkGroup.Init(dbDatabase)

        'Add row (if a Trunk) to PhysicalDevices table with board and bit
        Dim cPhysical As AddPhysicalDevices
        cPhysical = New AddPhysicalDevices

        'Add row to trunks
        Dim cAddTrunks As AddTrunks
        cAddTrunks = New AddTrunks
        cAddTrunks.Init(dbDatabase)

        'Add row to specific trunk table
        Dim cAddTrunkSpecific As AddGenericTable
        cAddTrunkSpecific = New AddGenericTable

        ' arrTaskData is two-dimensional, one row per device. Columns are counted from the first
        ' column: +0 device id, +1 name, +2 board, +3 bit, +4 network group.
        Dim nFirstCol As Short = LBound(arrTaskData, 2)
        Dim nCol As Short = UBound(arrTaskData, 2)
        Dim qdf As Microsoft.Office.Interop.Access.Dao.QueryDef
        Dim qdf2 As Microsoft.Office.Interop.Access.Dao.QueryDef

        'Get the default network group
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        rs = dbDatabase.OpenRecordset("QueryDefaultNetworkGroup", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        lNetworkGroupId = rs.Fields("device_id").Value
        rs.Close()
        rs = Nothing

        ' nDeviceType is fixed for the whole call, so a type matching none of the branches below
        ' leaves this as set here for every row.
        Dim strSpecificTrunkTable As String = "" 'assign to eliminate warning

        ' i is a Short, so more than 32767 rows would overflow the loop counter.
        For i = LBound(arrTaskData, 1) To UBound(arrTaskData, 1)

            ' The lID returned by the Devices insert, not lDeviceID, keys every later row for this
            ' device.
            lDeviceID = arrTaskData(i, nFirstCol)
            strDeviceName = CStr(arrTaskData(i, nFirstCol + 1))

            'Grab common paramaters for all trunks
            'regardless of type (ie. board, bitchannel, environment, etc..)
            'Note: Loop Trunks are ports not boards, so this does not apply to Loop Trunks
            'Note: MGCP Endpoints are ports not boards, so this does not apply to MGCP Trunks

            If nDeviceType <> AddDeleteTypes.DEVICE_MGCP_ENDPOINT And nDeviceType <> AddDeleteTypes.DEVICE_MGCP_GATEWAY And nDeviceType <> AddDeleteTypes.DEVICE_SIPTRUNK Then
                'not a MGCP board or SIP trunk
                nBoard = arrTaskData(i, nFirstCol + 2)
                ' For MGCP and SIP types these are not read. They keep the previous row's values,
                ' or 0 on the first row, and nBoard and nBit are still passed to the Trunks
                ' insert.
                nBit = arrTaskData(i, nFirstCol + 3)
                nNetworkGroup = arrTaskData(i, nFirstCol + 4)
            End If

            'Add to devices table
            lID = cAddNetworkGroup.Add(dbDatabase, lDeviceID, nDeviceType, strDeviceName)

            'Add row (if Bch, North-Am-T1 or Brazil-T1) to PhysicalDevices table with board and bit
            If nDeviceType <> AddDeleteTypes.DEVICE_MGCP_ENDPOINT And nDeviceType <> AddDeleteTypes.DEVICE_MGCP_GATEWAY And nDeviceType <> AddDeleteTypes.DEVICE_SIPTRUNK Then
                'don't add if MGCP Board, Endpoint or SIP trunk
                cPhysical.Add(dbDatabase, lID, nBoard, nBit, nNetworkGroup)
            End If

            'Add row to trunks table
            cAddTrunks.Add(dbDatabase, lID, nDeviceType, nBoard, nBit)

            'Add row to specific trunk table
            If nDeviceType = AddDeleteTypes.DEVICE_LOOP_START Then
                strSpecificTrunkTable = "LoopStarts"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_MGCP_GATEWAY Then
                strSpecificTrunkTable = "MGCPGateways"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_MGCP_ENDPOINT Then
                strSpecificTrunkTable = "MGCPEndpoints"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_GROUND_START Then
                strSpecificTrunkTable = "GroundStarts"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_DID Then
                strSpecificTrunkTable = "DIDs"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_E_AND_M Then
                strSpecificTrunkTable = "EAndMs"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_BCHANNEL Then
                strSpecificTrunkTable = "Bchannels"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_MFC Then
                strSpecificTrunkTable = "MFCs"
            ElseIf nDeviceType = AddDeleteTypes.DEVICE_SIPTRUNK Then
                strSpecificTrunkTable = "SIPTrunks"
            End If

            cAddTrunkSpecific.Add(dbDatabase, strSpecificTrunkTable, lID)


            'Based on the board type add other extensions
            If nDeviceType = AddDeleteTypes.DEVICE_LOOP_START Then
                'This is a Loop start
                qdf = dbDatabase.QueryDefs.Item("QueryBoardType")
                qdf.Parameters.Item(0).Value = (nBoard)
                rs = qdf.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                ' This reads the first row of the board lookup. If the board has no row, reading
                ' the field raises an error, which ends the whole add.
                nBoardType = rs.Fields("type_id").Value
                rs.Close()

                ' Every branch writes the value 4. The board type only selects the column:
                ' dual_t1_config_id for 1007, system_echo_config_id otherwise.
                If (nBoardType = 880) Or (nBoardType = 885) Then

                    'Need to update the system echo config ID in the trunks table

                    'Get the dual_t1 info from version database.
                    rs = dbDatabase.OpenRecordset("VersionDatabase")
                    nProduct = rs.Fields("product").Value
                    rs.Close()
                    rs = Nothing

                    nLineType = (nProduct And 15)

                    'For now use the same number for both types of systems
                    [byVal] = 4

                    'Redefine values in the trunks table.
                    strSql = "UPDATE Trunks SET Trunks.system_echo_config_id = " & [byVal]
                    'Add WHERE condition.
                    strSql = strSql & " WHERE Trunks.device_id = " & lID
                    ' This updates the Trunks row that cAddTrunks.Add created for this device in
                    ' the same pass of the loop.
                    dbDatabase.Execute(strSql)

                ElseIf (nBoardType = 1007) Then
                    [byVal] = 4

                    'Redefine values in the trunks table.
                    strSql = "UPDATE Trunks SET Trunks.dual_t1_config_id = " & [byVal]
                    'Add WHERE condition.
                    strSql = strSql & " WHERE Trunks.device_id = " & lID
                    dbDatabase.Execute(strSql)

                Else
                    'default
                    [byVal] = 4
                    'Redefine values in the trunks table.
                    strSql = "UPDATE Trunks SET Trunks.system_echo_config_id = " & [byVal]
                    'Add WHERE condition.
                    strSql = strSql & " WHERE Trunks.device_id = " & lID
                    dbDatabase.Execute(strSql)
                End If
            ElseIf (nDeviceType = AddDeleteTypes.DEVICE_GROUND_START) Or (nDeviceType = AddDeleteTypes.DEVICE_DID) Or (nDeviceType = AddDeleteTypes.DEVICE_E_AND_M) Then
                'This is a Ground Start, DID, or E&M
                qdf = dbDatabase.QueryDefs.Item("QueryBoardType")
                qdf.Parameters.Item(0).Value = (nBoard)
                rs = qdf.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                nBoardType = rs.Fields("type_id").Value
                rs.Close()

                ' For Ground Start, DID and E&M, a board type other than 1007 or 1006 leaves the
                ' Trunks row unchanged.
                If (nBoardType = 1007) Then
                    [byVal] = 4

                    'Redefine values in the trunks table.
                    strSql = "UPDATE Trunks SET Trunks.dual_t1_config_id = " & [byVal]
                    'Add WHERE condition.
                    strSql = strSql & " WHERE Trunks.device_id = " & lID
                    dbDatabase.Execute(strSql)

                ElseIf (nBoardType = 1006) Then
                    'Need to update the system echo config ID in the trunks table
                    [byVal] = 4

                    'Redefine values in the trunks table.
                    strSql = "UPDATE Trunks SET Trunks.system_echo_config_id = " & [byVal]
                    'Add WHERE condition.
                    strSql = strSql & " WHERE Trunks.device_id = " & lID
                    dbDatabase.Execute(strSql)

                End If

            ElseIf (nDeviceType = AddDeleteTypes.DEVICE_BCHANNEL) Then
                'This is a Bchannel
                qdf = dbDatabase.QueryDefs.Item("QueryBoardType")
                qdf.Parameters.Item(0).Value = (nBoard)
                rs = qdf.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
                nBoardType = rs.Fields("type_id").Value
                rs.Close()

                If (nBoardType = 1007) Or (nBoardType = 1006) Then

                    'Need to check the switch type
                    'to see if this is Brazil or N.A.
                    qdf2 = dbDatabase.QueryDefs.Item("QueryT1PrimaryRateBoards")
                    qdf2.Parameters.Item(0).Value = (nBoard)
                    'For now, use all T1 interfaces to check, in the future
                    'see how do I determine which T1 interface is which
                    qdf2.Parameters.Item(1).Value = (nBit)
                    rs = qdf2.OpenRecordset(Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)

                    Dim nType As Byte = 0
                    ' nType is a Byte, so a switch_type_id above 255 raises an overflow error, and
                    ' DoTask returns that error.
                    nType = rs.Fields("switch_type_id").Value

                    rs.Close()

                    ' Both outcomes of the switch type test write the same column and value. Only
                    ' the board type decides which column is set.
                    If (nType <> 55) Then
                        'Need to update the system echo config ID in the trunks table

                        If (nBoardType = 1007) Then

                            'Redefine values in the trunks table.
                            [byVal] = 4
                            strSql = "UPDATE Trunks SET Trunks.dual_t1_config_id = " & [byVal]
                            'Add WHERE condition.
                            strSql = strSql & " WHERE Trunks.device_id = " & lID
                            dbDatabase.Execute(strSql)

                        Else
                            'Redefine values in the trunks table.
                            [byVal] = 4
                            strSql = "UPDATE Trunks SET Trunks.system_echo_config_id = " & [byVal]
                            'Add WHERE condition.
                            strSql = strSql & " WHERE Trunks.device_id = " & lID
                            dbDatabase.Execute(strSql)

                        End If
                    Else

                        If (nBoardType = 1007) Then

                            'Redefine values in the trunks table.
                            [byVal] = 4
                            strSql = "UPDATE Trunks SET Trunks.dual_t1_config_id = " & [byVal]
                            'Add WHERE condition.
                            strSql = strSql & " WHERE Trunks.device_id = " & lID
                            dbDatabase.Execute(strSql)
                        Else
                            'Redefine values in the trunks table.
                            [byVal] = 4
                            strSql = "UPDATE Trunks SET Trunks.system_echo_config_id = " & [byVal]
                            'Add WHERE condition.
                            strSql = strSql & " WHERE Trunks.device_id = " & lID
                            dbDatabase.Execute(strSql)

                        End If
                    End If
                Else ' for offhook

                    'Redefine values in the trunks table.
                    [byVal] = 4
                    strSql = "UPDATE Trunks SET Trunks.system_echo_config_id = " & [byVal]
                    'Add WHERE condition.
                    strSql = strSql & " WHERE Trunks.device_id = " & lID
                    dbDatabase.Execute(strSql)

                End If
            End If

        Next i

        'Class clean up.
        cAddNetworkGroup = Nothing
        cAddTrunks = Nothing
        cAddTrunkSpecific = Nothing

    End Sub

    Private Sub Change_QueryTrunks(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object, ByRef nDeviceType As Short)


        ' arrTaskData is one-dimensional here. When element 2 is an object, including Nothing, the
        ' call is a delete of the id or ids in element 0. Any other value is passed to
        ' ChangeExtensions.
        If VarType(arrTaskData(2)) <> vbObject Then
            ChangeExtensions(dbDatabase, arrTaskData(0), arrTaskData(2))
        Else

            'If this is a Device Delete then will cleanup MGCP Gateway
            If nDeviceType = AddDeleteTypes.DEVICE_MGCP_GATEWAY Then
                ' Endpoint rows are found through their mgcp_gateway_device_id, so they are
                ' removed while the gateway id is still in hand, before its own rows go.
                CleanupMGCPEndpoints(dbDatabase, arrTaskData(0))
            End If

            'Delete from all possible Trunk Tables
            If (nDeviceType <> AddDeleteTypes.DEVICE_MGCP_ENDPOINT And nDeviceType <> AddDeleteTypes.DEVICE_MGCP_GATEWAY And nDeviceType <> AddDeleteTypes.DEVICE_SIPTRUNK) Then
                'Don't try to delete datalink record from trunks
                'if MGCP Gateway or Endpoint
                'SIP Trunk doesn't have a PhysicalDevices table
                Del_GenericTable(dbDatabase, "PhysicalDevices", arrTaskData(0))
            End If
            ' Every trunk-specific table is cleared whatever the device type, so a delete does not
            ' need to know which specific table the add used.
            Del_GenericTable(dbDatabase, "Devices", arrTaskData(0))
            Del_GenericTable(dbDatabase, "Trunks", arrTaskData(0))
            Del_GenericTable(dbDatabase, "Bchannels", arrTaskData(0))
            Del_GenericTable(dbDatabase, "LoopStarts", arrTaskData(0))
            Del_GenericTable(dbDatabase, "MGCPGateways", arrTaskData(0))
            Del_GenericTable(dbDatabase, "MGCPEndpoints", arrTaskData(0))
            Del_GenericTable(dbDatabase, "GroundStarts", arrTaskData(0))
            Del_GenericTable(dbDatabase, "DIDs", arrTaskData(0))
            Del_GenericTable(dbDatabase, "EAndMs", arrTaskData(0))
            Del_GenericTable(dbDatabase, "MFCs", arrTaskData(0))
            Del_GenericTable(dbDatabase, "IPDevices", arrTaskData(0))
            Del_GenericTable(dbDatabase, "SIPTrunks", arrTaskData(0))

            CleanDatabase(dbDatabase, arrTaskData(0), 1)

        End If

    End Sub

    Private Sub CleanupMGCPEndpoints(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef arrTaskData As Object)

        ' Each ReDim Preserve below resizes arrID to exactly nCtr + 1 elements, so the starting
        ' contents are cut away by the first endpoint found. After three endpoints, arrID holds
        ' exactly three ids in elements 0 to 2. The starting array itself is never passed on,
        ' because the deletes below only run when nCtr > 0.
        Dim arrID() As Object = {1, Nothing}
        Dim lID As Integer
        Dim i As Short
        Dim lBegUBound As Integer
        Dim nEndUBound As Integer
        Dim nCtr As Short
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String

        ' arrTaskData here is element 0 of the caller's task data. It must be an array of gateway
        ' ids, or LBound raises an error.
        lBegUBound = LBound(arrTaskData)
        nEndUBound = UBound(arrTaskData)
        nCtr = 0

        'Get ids for each
        For i = lBegUBound To nEndUBound

            ' CLng raises an error on a gateway id that is not numeric, before any endpoint is
            ' deleted.
            strSQL = "SELECT * FROM MGCPEndpoints WHERE mgcp_gateway_device_id = " & CLng(arrTaskData(i))
            rs = dbDatabase.OpenRecordset(strSQL)

            While Not rs.EOF
                ' The first field of MGCPEndpoints is taken as the endpoint's device id.
                lID = rs.Fields(0).Value
                ReDim Preserve arrID(nCtr)
                arrID(nCtr) = lID
                ' nCtr is a Short, so more than 32767 endpoints across all gateways would overflow
                ' it.
                nCtr = nCtr + 1
                rs.MoveNext()

            End While

            rs.Close()
            rs = Nothing

        Next i

        ' With no endpoints found, nothing is deleted, and the caller goes on to remove the
        ' gateway itself.
        If nCtr > 0 Then
            'Do deletes
            Del_GenericTable(dbDatabase, "Devices", arrID)
            Del_GenericTable(dbDatabase, "IPDevices", arrID)
            Del_GenericTable(dbDatabase, "Trunks", arrID)
            Del_GenericTable(dbDatabase, "MGCPEndpoints", arrID)

            CleanDatabase(dbDatabase, arrID, 1)

        End If

    End Sub
End Class
