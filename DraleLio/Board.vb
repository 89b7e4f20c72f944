''' <summary>
''' Builds the database footprint for a newly added board. DoTask accepts only task 7, sends the E1
''' board types 491 and 483 to Add_QueryBoardsE1, and sends every other type to Add_QueryBoards.
''' Both add routines create rows through AddGenericTable, AddT1Boards or AddE1Boards helpers keyed
''' by the board id, then set defaults with UPDATE statements that only work once those rows exist.
''' Neither add routine has its own error handler, so a failure surfaces in DoTask, which shows a
''' message and returns the error number. MoveClockRefLink separately renumbers the order column of
''' PortsInfo rows within reference clock lists.
''' </summary>
Class Board
    Function DoTask _
    (ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, _
    ByRef nBoardType As Short, ByRef nBoardID As Short) As Integer
        ' Errors raised here or inside the add routines land at L1, and any rows already written
        ' before the failure stay in the database.
        On Error GoTo L1

        Select Case lTaskId
        Case 7
            ' A type that no branch in Add_QueryBoards matches still goes there, and the only
            ' effect is the task board Init call.
            If (nBoardType = 491) Or (nBoardType = 483) Then
                Add_QueryBoardsE1(dbCurrent, nBoardType, nBoardID)
            Else
                Add_QueryBoards(dbCurrent, nBoardType, nBoardID)
            End If
        Case Else
            ' Any task id other than 7 raises a custom error, which the handler turns into the
            ' return value.
            Err.Raise(vbObjectError + 1, "DBAccessServer.HuntGroup", "Invalid Task ID is specified!")
        End Select

        ' Zero tells the caller the task succeeded; the handler path returns the nonzero error
        ' number instead.
        DoTask = 0
L0:
        Exit Function
L1:
        ErrorMessageBox()
        DoTask = Err.Number
        ' Resume L0 clears the error and leaves through the normal exit, so the caller gets a
        ' return code rather than an exception.
        Resume L0
    End Function

    'Add_QueryBoards is responsible for adding boards specified in QueryBoards table.
    Private Sub Add_QueryBoards _
    (ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
    ByRef nBoardType As Short, ByRef nBoardID As Short)

        'Declare variables
        Dim nIndex As Short, nIDX As Short, bBoardId As Byte, nSwitchType As Short
        Dim nBrdID As Short, nDSPs As Short, nIVCs, nMaxCallTypes As Short
        Dim nLoadTbl As Short, i, j As Short, nNumberPlan As Short, nNumberType As Short
        Dim pTaskBoards As AddT1Boards, pGenericTables As AddGenericTable
        Dim pOptionsBoards As AddGenericTable
        Dim pDSPs As AddGenericTable, pErrorCounts As AddGenericTable
        Dim pHourlyErrorCounts As AddGenericTable, pPortUpdate As AddGenericTable
        Dim pPorts As AddGenericTable, pT1ISDNBoards As AddGenericTable
        Dim pIPBoards As AddGenericTable, pIPVoiceChannels As AddGenericTable
        Dim pPortFolders As AddGenericTable, pPortsInfo As AddGenericTable
        Dim pPRIPorts As AddGenericTable
        Dim strSQL As String


        ' Each table gets its own helper instance, and all are created up front even though one
        ' board type uses only a few of them.
        pTaskBoards = New AddT1Boards
        pOptionsBoards = New AddGenericTable
        pDSPs = New AddGenericTable
        pErrorCounts = New AddGenericTable
        pHourlyErrorCounts = New AddGenericTable
        pPortUpdate = New AddGenericTable
        pGenericTables = New AddGenericTable
        pPorts = New AddGenericTable
        pT1ISDNBoards = New AddGenericTable
        pIPBoards = New AddGenericTable
        pIPVoiceChannels = New AddGenericTable
        pPortFolders = New AddGenericTable
        pPortsInfo = New AddGenericTable
        pPRIPorts = New AddGenericTable

        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        'Set the number of DSPs or ip voice channels
        If nBoardType = 248 Or nBoardType = 693 Or nBoardType = 740 Or nBoardType = 845 Then
            ' For these four types, the DSP and voice channel counts come from the first row of
            ' QueryMetaDatabase. Every other type skips this read and initializes the task board
            ' helper instead.
            rsTemp = dbDatabase.OpenRecordset("QueryMetaDatabase", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
            ' nDSPs drives the DSP loop for type 248, and nIVCs drives the voice channel loop for
            ' types 693, 740 and 845. A count of zero makes those loops add nothing.
            nDSPs = rsTemp.Fields("dsps").Value
            nIVCs = rsTemp.Fields("ip_voice_channels").Value
            rsTemp.Close()
        Else
            'Intialize the DT18, DTXI2, etc boards.
            pTaskBoards.Init(dbDatabase)
        End If

        'Add the footprint to the meta database
        bBoardId = nBoardID
        ' The Short board id was narrowed to a Byte just above, so an id outside 0 to 255 raises
        ' an overflow that DoTask reports before any footprint row is added here. Types 253 and
        ' 261 share the T1 rows, and 261 then adds the ISDN rows on top.
        If nBoardType = 253 Or nBoardType = 261 Then
            'Add the data to the task board table.
            pTaskBoards.Add(dbDatabase, bBoardId, nBoardType)
            'Add the data to the board table for T1/DS1
            pT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", bBoardId)
            'Add to PortsErrorUpdate.
            pPortUpdate.Add(dbDatabase, "PortsErrorUpdate", bBoardId)
            'Add to the DailyErrorCounts.
            For nIndex = 1 To 8
                pErrorCounts.Add(dbDatabase, "T1DailyErrorCounts", bBoardId, nIndex)
            Next
            'Add to the HourlyErrorCounts.
            For nIDX = 1 To 25
                ' Daily counts use indexes 1 to 8 and hourly counts use 1 to 25. These ranges are
                ' fixed in code, not read from the database.
                pHourlyErrorCounts.Add(dbDatabase, "T1HourlyErrorCounts", bBoardId, nIDX)
            Next
            If nBoardType = 261 Then
                'Add to the ISDNPorts table.
                pPorts.Add(dbDatabase, "ISDNPorts", bBoardId)
                'Add the data to PRIPorts table.
                pPRIPorts.Add(dbDatabase, "PRIPorts", bBoardId)
                'Update the switch type of the newly added board.
                rsTemp = dbDatabase.OpenRecordset("VersionDatabase")
                Dim prodId As Short
                ' The low four bits of Product select the switch type. For example, a Product of
                ' &H32 gives appType 2 and switch type 25, while &H31 gives 1 and switch type 20.
                prodId = rsTemp.Fields("Product").Value
                rsTemp.Close()
                rsTemp = Nothing
                Dim appType As Short
                appType = (prodId And &HF)
                Dim switchType As Short
                If appType = 2 Then
                    switchType = 25
                Else
                    switchType = 20
                End If
                ' This update must follow pPorts.Add, because it only changes ISDNPorts rows that
                ' already exist for this board id.
                strSQL = "UPDATE ISDNPorts SET ISDNPorts.switch_type_id = " & Format(switchType, "") & " "
                strSQL = strSQL & "WHERE ISDNPorts.board_id = " & CStr(bBoardId)
                dbDatabase.Execute(strSQL)
                Dim PORT As Byte
                Dim type_idn As Short
                ' Call type rows are written for port 1 only.
                PORT = 1
                'Add the data to the call type table.
                For type_idn = 1 To 11
                    ' Each call type row is inserted first and then given its number plan and
                    ' number type by the UPDATE, which matches on board, port and call type id.
                    ' For example, type 1 gets plan 1 and type 4, and types 3 and 4 get 0 and 0.
                    pGenericTables.Add(dbDatabase, "T1CallType", bBoardId, PORT, type_idn)
                    ' The cases cover ids 1 to 11 exactly, so every pass sets both values before
                    ' the UPDATE string is built. Add_QueryBoardsE1 repeats the same mapping.
                    Select Case type_idn
                    Case 1
                        nNumberPlan = 1
                        nNumberType = 4
                    Case 2, 5, 6, 7, 8, 11
                        nNumberPlan = 1
                        nNumberType = 2
                    Case 3, 4
                        nNumberPlan = 0
                        nNumberType = 0
                    Case 9, 10
                        nNumberPlan = 1
                        nNumberType = 1
                    End Select
                    strSQL = "UPDATE T1CallType SET T1CallType.number_plan = " & CStr(nNumberPlan)
                    strSQL = strSQL & ", [number_type] = " & CStr(nNumberType)
                    strSQL = strSQL & " WHERE T1CallType.board_id = " & CStr(bBoardId)
                    strSQL = strSQL & " AND T1CallType.port = " & CStr(PORT)
                    strSQL = strSQL & " AND T1CallType.call_type_id = " & CStr(type_idn)
                    dbDatabase.Execute(strSQL)
                Next
            End If
        End If


        'If the Options board is dropped add that
        If nBoardType = 248 Then
            'Add the data to the task board table.
            pOptionsBoards.Add(dbDatabase, "OptionsBoards", bBoardId)
            'Add to the DSP board table
            With pDSPs
                ' Adds one DSPs row per DSP, numbered from 1 up to the count read from
                ' QueryMetaDatabase.
                For nBrdID = 1 To nDSPs
                    .Add(dbDatabase, "DSPs", bBoardId, nBrdID)
                Next
            End With
        End If

        ''''''''''''''''''
        'TWO T1 ADDITION.
        ''''''''''''''''''
        If nBoardType = 576 Or nBoardType = 577 Then
            ' Types 576 and 577 add per-port rows for eight ports and then one T1ISDNBoards row.
            ' Unlike the 253/261 path, they pass a port index to PortsErrorUpdate.
            Dim nJIDX As Short

            'Add it to the ports table and the portsfolder table.
            For nJIDX = 1 To 8
                pPortFolders.Add(dbDatabase, "PortFolders", bBoardId, nJIDX)
                pPortsInfo.Add(dbDatabase, "PortsInfo", bBoardId, nJIDX)
                'Add to PortsErrorUpdate.
                pPortUpdate.Add(dbDatabase, "PortsErrorUpdate", bBoardId, nJIDX)
            Next
            'Add the data to the board table for two T1.
            pT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", bBoardId)
        End If

        ''''''''''''''''''
        'TitanII T1 ADDITION.
        ''''''''''''''''''
        If nBoardType = 882 Then
            ' Follows the same per-port pattern as the 576/577 case, but for two ports.
            Dim nJIDX As Short

            'Add it to the ports table and the portsfolder table.
            For nJIDX = 1 To 2
                pPortFolders.Add(dbDatabase, "PortFolders", bBoardId, nJIDX)
                pPortsInfo.Add(dbDatabase, "PortsInfo", bBoardId, nJIDX)
                'Add to PortsErrorUpdate.
                pPortUpdate.Add(dbDatabase, "PortsErrorUpdate", bBoardId, nJIDX)
            Next
            'Add the data to the board table.
            pT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", bBoardId)
        End If

        'Add the IP Voice Channels and IPBoards
        If nBoardType = 693 Or (nBoardType = 740 Or nBoardType = 845) Then
            ' Voice channel rows run from 1 to nIVCs, the count read at the top, which is only
            ' read for these three types and 248.
            Dim nJIDX As Short

            ' Add to the IP T1 table.
            pT1ISDNBoards.Add(dbDatabase, "T1ISDNBoards", bBoardId)
            ' Add the Ethernet IP board.
            pIPBoards.Add(dbDatabase, "IPBoards", bBoardId)
            'Add to the IPVoiceChannels table.
            For nJIDX = 1 To nIVCs
                pIPVoiceChannels.Add(dbDatabase, "IPVoiceChannels", bBoardId, nJIDX)
            Next
        End If

        ' Clearing the references lets the helper objects be released once the sub ends.
        pTaskBoards = Nothing
        pOptionsBoards = Nothing
        pErrorCounts = Nothing
        pHourlyErrorCounts = Nothing
        pPortUpdate = Nothing
        pPorts = Nothing
        pT1ISDNBoards = Nothing
        pIPBoards = Nothing
        pPortFolders = Nothing
        pPortsInfo = Nothing
        pPRIPorts = Nothing

    End Sub

    'Add_QueryBoardsE1 is responsible for adding E1 boards.
    Private Sub Add_QueryBoardsE1 _
    (ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
    ByRef nBoardType As Short, ByRef nBoardID As Short)

        Dim nIDX As Short, nBoardID0 As Byte
        Dim i As Short, j As Short, tblNum As Byte
        Dim nDriverType As Short, NumberPlan As Short, NumberType As Short
        Dim bCoSync As Boolean
        Dim taskBoards As New AddE1Boards
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset

        Dim objectType As New AddGenericTable
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim errCount As AddGenericTable
        Dim hourErr As New AddGenericTable
        Dim avpt_prty As New AddGenericTable
        Dim isdnBoards As New AddGenericTable
        Dim portUpdate As New AddGenericTable
        Dim ISDNPorts As AddGenericTable
        Dim PRIPorts As AddGenericTable
        Dim strSQL As String

        ISDNPorts = New AddGenericTable
        PRIPorts = New AddGenericTable
        errCount = New AddGenericTable

        ' Product is read first because its low four bits, held in appType, pick the ISDN switch
        ' type and the PRI and ISDN flags further down.
        rs = dbDatabase.OpenRecordset("VersionDatabase", , )
        nDriverType = rs.Fields("Product").Value
        rs.Close()
        rs = Nothing

        Dim appType As Short
        appType = (nDriverType And &HF)

        'Add the E1 boards.
        taskBoards.Init(dbDatabase)
        ' The id narrows to Byte here, so a value outside 0 to 255 raises an overflow that DoTask
        ' reports. As in the T1 path, Init on the board helper comes before Add.
        nBoardID0 = nBoardID
        taskBoards.Add(dbDatabase, nBoardID0, nBoardType)

        'Add the data to the board table.
        isdnBoards.Add(dbDatabase, "T1ISDNBoards", nBoardID0)

        'Add to PortsErrorUpdate.
        portUpdate.Add(dbDatabase, "PortsErrorUpdate", nBoardID0)

        ' Add to the DailyErrorCounts.
        For nIDX = 1 To 8
            ' Both E1 types get the same board, error update, eight daily and 25 hourly count rows
            ' before their type-specific rows.
            objectType.Add(dbDatabase, "T1DailyErrorCounts", nBoardID0, nIDX)
        Next

        ' Add to the HourlyErrorCounts.
        For nIDX = 1 To 25
            hourErr.Add(dbDatabase, "T1HourlyErrorCounts", nBoardID0, nIDX)
        Next


        ' Type 491 adds only the E1MfcR2 row beyond the shared set, while 483 takes the ISDN
        ' branch below.
        If nBoardType = 491 Then
            ' Add footprint for nation specific setting.
            errCount.Add(dbDatabase, "E1MfcR2", nBoardID0)
        End If

        If nBoardType = 483 Then
            ' Add to the ISDNPorts table.
            ISDNPorts.Add(dbDatabase, "ISDNPorts", nBoardID0)
            ' Add footprint for nation specific setting.
            PRIPorts.Add(dbDatabase, "PRIPorts", nBoardID0)
            ' The switch type defaults to 34 and becomes 0 only when appType is 2. For example, a
            ' Product whose low nibble is 8 keeps 34 and also gets send_restarts cleared.
            Dim switchType As Short = 34
            If appType = 2 Then
                switchType = 0
            End If
            strSQL = "UPDATE ISDNPorts SET ISDNPorts.switch_type_id = " & CStr(switchType)
            strSQL = strSQL & " WHERE ISDNPorts.board_id = " & CStr(nBoardID0)
            dbDatabase.Execute(strSQL)
            ' appType 1 gets both updates: send_restarts false on PRIPorts and
            ' co_provides_progress_tones true on ISDNPorts. appType 8 gets only the first.
            If appType = 8 Or appType = 1 Then
                strSQL = "UPDATE PRIPorts SET PRIPorts.send_restarts = false "
                strSQL = strSQL & "WHERE PRIPorts.board_id = " & CStr(nBoardID0)
                dbDatabase.Execute(strSQL)
            End If
            If appType = 1 Then
                strSQL = "UPDATE ISDNPorts SET ISDNPorts.co_provides_progress_tones = True"
                strSQL = strSQL & " WHERE ISDNPorts.board_id = " & CStr(nBoardID0)
                dbDatabase.Execute(strSQL)
            End If

            ' Call types are written for port 1 only, using the same plan and type table as the T1
            ' ISDN path in Add_QueryBoards.
            tblNum = 1
            'Add the data to the call type table.
            For j = 1 To 11
                avpt_prty.Add(dbDatabase, "T1CallType", nBoardID0, tblNum, j)
                Select Case j
                Case 1
                    NumberPlan = 1
                    NumberType = 4
                Case 2, 5, 6, 7, 8, 11
                    NumberPlan = 1
                    NumberType = 2
                Case 3, 4
                    NumberPlan = 0
                    NumberType = 0
                Case 9, 10
                    NumberPlan = 1
                    NumberType = 1
                End Select
                strSQL = "UPDATE T1CallType SET T1CallType.number_plan = " & CStr(NumberPlan)
                strSQL = strSQL & ", [number_type] = " & CStr(NumberType)
                strSQL = strSQL & " WHERE T1CallType.board_id = " & CStr(nBoardID0)
                strSQL = strSQL & " AND T1CallType.port = " & CStr(tblNum)
                strSQL = strSQL & " AND T1CallType.call_type_id = " & CStr(j)
                dbDatabase.Execute(strSQL)
            Next
        End If

        ' Drops the helper references once every row for the board has been written.
        taskBoards = Nothing
        objectType = Nothing
        hourErr = Nothing
        isdnBoards = Nothing
        portUpdate = Nothing
        ISDNPorts = Nothing
        PRIPorts = Nothing

    End Sub

    ''' <summary>
    ''' Moves one PortsInfo entry to position currId in a reference clock list and shifts the other
    ''' entries, so a contiguous order sequence stays contiguous. arrTaskData holds, in this order,
    ''' the previous board id, the previous list type, the new list type, the new position and the
    ''' previous port.
    ''' </summary>
    Private Sub MoveClockRefLink _
    (ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                 ByRef nBoardType As Short, ByRef arrTaskData As Object)
        Dim prevBoardId As Short = arrTaskData(0)
        Dim prevCat As Byte = arrTaskData(1)
        Dim currCat As Byte = arrTaskData(2)
        Dim currId As Short = arrTaskData(3)
        Dim prevPort As Short = arrTaskData(4)
        Dim prevOrder As Short
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rs1 As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strSQL As String
        Dim strWhere As String
        strSQL = "SELECT * FROM PortsInfo "
        strWhere = strSQL & "WHERE board_id = " & CStr(prevBoardId)
        strWhere = strWhere & " AND port = " & CStr(prevPort)
        ' The entry's current position comes from its own row, found by board and port. If no row
        ' matches, reading order fails, and this routine has no handler of its own.
        rs = dbDatabase.OpenRecordset(strWhere, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
        prevOrder = rs.Fields("order").Value
        rs.Close()
        If prevCat = currCat Then
            strWhere = strSQL & "WHERE [reference_clock_list_type] = "
            strWhere = strWhere & prevCat
            strWhere = strWhere & " ORDER BY [order];"
            rs = dbDatabase.OpenRecordset(strWhere, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
            ' Moving down, for example from prevOrder 2 to currId 5: the entry at 2 becomes 5, and
            ' the entries at 3, 4 and 5 each drop by one to 2, 3 and 4.
            If currId > prevOrder Then
                Do While Not rs.EOF
                    ' The moved entry is recognised by its order value within the list, not by
                    ' board and port, so this relies on positions being unique per list.
                    If rs.Fields("order").Value = prevOrder Then
                        rs.Edit()
                        rs.Fields("order").Value = currId
                        rs.Update(, False)
                    ElseIf (rs.Fields("order").Value > prevOrder And rs.Fields("order").Value <= currId) Then
                        rs.Edit()
                        rs.Fields("order").Value = rs.Fields("order").Value - 1
                        rs.Update(, False)
                    End If
                    rs.MoveNext()
                Loop
            Else
                ' Moving up, for example from prevOrder 5 to currId 2: the entry at 5 becomes 2,
                ' and the entries at 2, 3 and 4 rise to 3, 4 and 5. When currId equals prevOrder,
                ' only the entry itself is rewritten.
                Do While Not rs.EOF
                    If rs.Fields("order").Value = prevOrder Then
                        rs.Edit()
                        rs.Fields("order").Value = currId
                        rs.Update(, False)
                    ElseIf (rs.Fields("order").Value >= currId And rs.Fields("order").Value < prevOrder) Then
                        rs.Edit()
                        rs.Fields("order").Value = rs.Fields("order").Value + 1
                        rs.Update(, False)
                    End If
                    rs.MoveNext()
                Loop

            End If
        Else
            strWhere = strSQL & "WHERE [reference_clock_list_type] = "
            strWhere = strWhere & prevCat
            strWhere = strWhere & " ORDER BY [order];"
            rs = dbDatabase.OpenRecordset(strWhere, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
            strWhere = strSQL & "WHERE [reference_clock_list_type] = "
            strWhere = strWhere & currCat
            strWhere = strWhere & " ORDER BY [order];"
            ' Both lists are opened before any edit, so rs1 is opened while the moved entry still
            ' carries its old list type.
            rs1 = dbDatabase.OpenRecordset(strWhere, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenDynaset)
            ' Across lists, the entry takes position currId and the new list type, and the later
            ' entries in the old list close the gap by one. Then every entry in the new list at
            ' currId or beyond moves up one. For example, moving from prevOrder 3 to currId 2: old
            ' entries 4 and 5 become 3 and 4, and new entries 2 and 3 become 3 and 4.
            Do While Not rs.EOF
                If rs.Fields("order").Value = prevOrder Then
                    rs.Edit()
                    rs.Fields("order").Value = currId
                    rs.Fields("reference_clock_list_type").Value = currCat
                    rs.Update(, False)
                ElseIf rs.Fields("order").Value > prevOrder Then
                    rs.Edit()
                    rs.Fields("order").Value = rs.Fields("order").Value - 1
                    rs.Update(, False)
                End If
                rs.MoveNext()
            Loop
            Do While Not rs1.EOF
                If rs1.Fields("order").Value >= currId Then
                    rs1.Edit()
                    rs1.Fields("order").Value = rs1.Fields("order").Value + 1
                    rs1.Update(, False)
                End If
                rs1.MoveNext()
            Loop
            rs1.Close()
        End If
        rs.Close()

    End Sub

End Class
