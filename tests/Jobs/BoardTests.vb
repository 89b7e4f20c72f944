Imports Xunit
Imports DBAccessServer_6_3_9
Imports DBAccessServer_6_3_9.Common

''' <summary>Boards, BRI and T1 ports, SPID/DN/TEI and hardware addresses through DBServer.</summary>
Public Class BoardTests

    ''' <summary>
    ''' Holds the message boxes that TaskResult closed, so a test can count them;
    ''' BadRequestsAreRefusedAndChangeNothing expects exactly one after the first refused task and
    ''' still one after the second.
    ''' </summary>
    Private m_lstBoxes As List(Of String)

    ''' <summary>Runs one task as the caller does, closing (and keeping) any message box.</summary>
    Private Function Task(ByVal strDb As String, ByVal lTaskId As Integer, ByVal lFolderType As Integer, ByVal arrTaskData As Object) As Integer
        Return TaskResult(strDb, lTaskId, lFolderType, arrTaskData, m_lstBoxes)
    End Function

    ''' <summary>
    ''' Sorts by list, then by order, then by board and port, so each row reads
    ''' board|port|order|list and the entries of one clock list sit together in order, as in
    ''' "4|1|1|1".
    ''' </summary>
    Private Const ClockLists As String = "SELECT board_id, port, [order], reference_clock_list_type FROM PortsInfo ORDER BY 4, 3, 1, 2"

    <Fact>
    Public Sub AddBoardsWritesTheRowsOfEachBoardType()
        Dim strDb = NewDatabase("Default.accdb")

        ' Task 7 with the board type as folder; each row of the 2-D task data is one board.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardIndex, FolderAreaCodes.kWANBoardArea, New Object(,) {{2}, {3}}))
        ' The ELDERIX folder with board 1 and the IP resource folder with board 7 add boards too,
        ' but the PortFolders check below finds no ports for either.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardIndex, FolderAreaCodes.kELDERIXBoardArea, New Object(,) {{1}}))
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardIndex, FolderAreaCodes.kIPResourceBoardArea, New Object(,) {{7}}))
        ' A folder that is no board type reaches no handler.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardIndex, FolderAreaCodes.kAnalogPortArea, New Object(,) {{4}}))

        ' Each of WAN boards 2 and 3 gets ports 1 and 2 of port type 1011, while boards 1, 4 and 7
        ' add no PortFolders rows.
        Assert.Equal({"2|1|1011", "2|2|1011", "3|1|1011", "3|2|1011"}, Rows(strDb, "SELECT board_id, port, port_type_id FROM PortFolders ORDER BY 1, 2"))
        ' Each new WAN port starts at order 0 with 8 daily and 25 hourly T1 error-count rows.
        Assert.Equal({"2|1|0|8|25", "2|2|0|8|25", "3|1|0|8|25", "3|2|0|8|25"}, Rows(strDb,
            "SELECT board_id, port, [order], (SELECT count(*) FROM T1DailyErrorCounts d WHERE d.board_id = p.board_id AND d.port = p.port), " &
            "(SELECT count(*) FROM T1HourlyErrorCounts h WHERE h.board_id = p.board_id AND h.port = p.port) FROM PortsInfo p ORDER BY 1, 2"))
        ' Boards 2, 3 and 7 are listed here, but neither board 1 nor analog-folder board 4 is.
        Assert.Equal({"2", "3", "7"}, Rows(strDb, "SELECT board_id FROM T1ISDNBoards ORDER BY 1"))
        ' DSP and voice channel counts come from the meta database.
        Assert.Equal("1|16", Scalar(strDb, "SELECT min(board_id), count(*) FROM DSPs"))
        ' Board 7's 64 voice channels are numbered 1 through 64 in [order].
        Assert.Equal("7|64|64", Scalar(strDb, "SELECT min(board_id), count(*), max([order]) FROM IPVoiceChannels"))
    End Sub

    <Fact>
    Public Sub RemoveBoardsDeletesTheirRowsAndCleansUp()
        ' Boards 3 and 4 each hold one port in clock list 1, at orders 1 and 2, and station 100
        ' points its ringing board at board 3.
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO PortFolders (board_id, port) VALUES (3, 1), (4, 1);" &
            "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (3, 1, 1, 1), (4, 1, 2, 1);" &
            "INSERT INTO T1E1Ports (board_id, port) VALUES (3, 1), (4, 1);" &
            "INSERT INTO Stations (device_id, afc_ringing_this_dev_board_id) VALUES (100, 3);")

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardIndexByDescription, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {3}))

        ' Removing board 3 drops its entry and moves board 4 from order 2 up to 1.
        Assert.Equal({"4|1|1|1"}, Rows(strDb, ClockLists))
        ' Only board 4's rows are left, one in PortFolders and one in T1E1Ports.
        Assert.Equal({"4", "4"}, Rows(strDb, "SELECT board_id FROM PortFolders UNION ALL SELECT board_id FROM T1E1Ports"))
        ' The station's reference to the removed board is reset to 0, and the station row itself
        ' is kept.
        Assert.Equal("0", Scalar(strDb, "SELECT afc_ringing_this_dev_board_id FROM Stations"))
    End Sub

    ''' <summary>
    ''' List 1 holds 3/1, 3/2 and 4/1 at orders 1 to 3, and list 2 holds only 5/1 at order 1.
    ''' </summary>
    Private Const TwoClockLists As String =
        "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (3, 1, 1, 1), (3, 2, 2, 1), (4, 1, 3, 1), (5, 1, 1, 2);"

    <Fact>
    Public Sub MoveClockReferenceLinkToAnotherList()
        Dim strDb = NewDatabase("Default.accdb", TwoClockLists)

        ' Board 3 port 1 moves from list 1 to list 2, order 1: board, current list, new list, new order, port.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {3, 1, 2, 1, 1}))

        ' List 1 closes the gap, so 3/2 goes to order 1 and 4/1 to order 2. In list 2, 3/1 takes
        ' order 1 and 5/1 shifts from 1 to 2.
        Assert.Equal({"3|2|1|1", "4|1|2|1", "3|1|1|2", "5|1|2|2"}, Rows(strDb, ClockLists))
    End Sub

    <Fact>
    Public Sub MoveWithinOneListShiftsTheEntriesBetween()
        Dim strDb = NewDatabase("Default.accdb", TwoClockLists)

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {3, 1, 1, 3, 1}))
        ' Moving 3/1 from order 1 to order 3 pulls the entries at orders 2 and 3 down by one, and
        ' list 2 is untouched.
        Assert.Equal({"3|2|1|1", "4|1|2|1", "3|1|3|1", "5|1|1|2"}, Rows(strDb, ClockLists))

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBoardData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {4, 1, 1, 1, 1}))
        ' 4/1 moves from order 2 to order 1, which pushes 3/2 from 1 to 2, while 3/1 stays at 3.
        Assert.Equal({"4|1|1|1", "3|2|2|1", "3|1|3|1", "5|1|1|2"}, Rows(strDb, ClockLists))
    End Sub

    <Fact>
    Public Sub AddBriPortJoinsTheClockListAndWritesItsIsdnRows()
        ' Only list 1 has entries, so the port joins list 1 after its last entry.
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (5, 1, 1, 1), (6, 1, 0, 0);")

        ' Board, port, port type, switch type.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetBriPortData, FolderAreaCodes.kWSBoardArea, New Object() {6, 1, 606, 2}))

        ' Port 6/1 starts at order 0 and list 0, then joins list 1 at order 2, one past 5/1's
        ' order 1.
        Assert.Equal({"5|1|1|1", "6|1|2|1"}, Rows(strDb, ClockLists))
        ' For switch type 2 the test expects switch_type_id 14, with T305 at 30, K at 1 and
        ' propagation method 0.
        Assert.Equal("14|30|1|0", Scalar(strDb, "SELECT switch_type_id, disconnect_T305_timer, K, calling_name_propagation_method FROM ISDNPorts WHERE board_id = 6 AND port = 1"))
        ' Expects one BRIPorts row, two BRIPortsInfo rows, BRITei numbers 1 and 2, 11 call types,
        ' and 8 daily and 25 hourly error-count rows.
        Assert.Equal("1|2|1|2|11|8|25", Scalar(strDb,
            "SELECT (SELECT count(*) FROM BRIPorts), (SELECT count(*) FROM BRIPortsInfo), (SELECT min(number) FROM BRITei), (SELECT max(number) FROM BRITei), " &
            "(SELECT count(*) FROM T1CallType), (SELECT count(*) FROM BRIDailyErrorCounts), (SELECT count(*) FROM BRIHourlyErrorCounts)"))
    End Sub

    <Fact>
    Public Sub RemoveBriPortResetsItAndRenumbersTheClockList()
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (6, 1, 1, 1), (6, 2, 2, 1);" &
            "INSERT INTO ISDNPorts (board_id, port) VALUES (6, 1), (6, 2);" &
            "INSERT INTO BRIPorts (board_id, port) VALUES (6, 1), (6, 2);" &
            "INSERT INTO BRITei (board_id, port, number) VALUES (6, 1, 1), (6, 1, 2), (6, 2, 1);")

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskSaveBriPortData, FolderAreaCodes.kWSBoardArea, New Object(,) {{6, 1}}))

        ' The removed port leaves its list, getting order 0 and list 0, and 6/2 renumbers from
        ' order 2 to 1.
        Assert.Equal({"6|1|0|0", "6|2|1|1"}, Rows(strDb, ClockLists))
        ' Only port 2's rows remain: one each in ISDNPorts, BRIPorts and BRITei, out of the three
        ' TEI rows there were before.
        Assert.Equal({"6|2", "6|2", "6|2"}, Rows(strDb,
            "SELECT board_id || '|' || port FROM ISDNPorts UNION ALL SELECT board_id || '|' || port FROM BRIPorts UNION ALL SELECT board_id || '|' || port FROM BRITei"))
        ' The removal leaves one PortsErrorUpdate row naming port 6/1.
        Assert.Equal("6|1", Scalar(strDb, "SELECT board_id, port FROM PortsErrorUpdate"))
    End Sub

    <Fact>
    Public Sub AddT1PortSetsItsLineAndPriRows()
        ' List 2 has an entry, so the port joins list 2.
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (3, 1, 0, 0), (5, 1, 1, 2), (5, 2, 1, 1);" &
            "INSERT INTO T1E1Ports (board_id, port) VALUES (3, 1);")

        ' Board, port, port type (PRI T1), signalling.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetFTTData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {3, 1, 1045, 1}))

        ' Board 3 port 1 goes to list 2 at order 2, after 5/1, and 5/2 keeps its place in list 1.
        Assert.Equal({"5|2|1|1", "5|1|1|2", "3|1|2|2"}, Rows(strDb, ClockLists))
        ' The PRI T1 port with signalling 1 gets framing type 1 and zero-code suppression 2.
        Assert.Equal("1|2", Scalar(strDb, "SELECT framing_type_id, zero_code_suppression_id FROM T1E1Ports"))
        ' Expects switch type 20, propagation method -1, one PRIPorts row and 11 call types.
        Assert.Equal("20|-1|1|11", Scalar(strDb,
            "SELECT switch_type_id, calling_name_propagation_method, (SELECT count(*) FROM PRIPorts), (SELECT count(*) FROM T1CallType) FROM ISDNPorts WHERE board_id = 3 AND port = 1"))
    End Sub

    <Fact>
    Public Sub RemoveT1PortResetsItsRowsAndRenumbersTheClockList()
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (3, 1, 1, 1), (4, 1, 2, 1);" &
            "INSERT INTO T1E1Ports (board_id, port, framing_type_id) VALUES (3, 1, 1);" &
            "INSERT INTO ISDNPorts (board_id, port) VALUES (3, 1); INSERT INTO PRIPorts (board_id, port) VALUES (3, 1);" &
            "INSERT INTO T1CallType (board_id, port, call_type_id) VALUES (3, 1, 1);")

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskSaveFTTData, FolderAreaCodes.kDIPClockRTBoardArea, New Object(,) {{3, 1}}))

        ' Port 3/1 drops to order 0 and list 0, and 4/1 renumbers from order 2 to 1.
        Assert.Equal({"3|1|0|0", "4|1|1|1"}, Rows(strDb, ClockLists))
        ' The T1E1Ports row stays with its framing reset to 0, it gets 8 daily and 25 hourly error
        ' rows, and no ISDN, PRI or call-type rows remain.
        Assert.Equal("0|8|25|0", Scalar(strDb,
            "SELECT framing_type_id, (SELECT count(*) FROM T1DailyErrorCounts), (SELECT count(*) FROM T1HourlyErrorCounts), " &
            "(SELECT count(*) FROM ISDNPorts) + (SELECT count(*) FROM PRIPorts) + (SELECT count(*) FROM T1CallType) FROM T1E1Ports"))
    End Sub

    <Fact>
    Public Sub ChangeT1PortCountAddsAndRemovesTheSecondPort()
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO PortFolders (board_id, port, port_enum, port_type_id) VALUES (3, 1, 6, 1045);" &
            "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (3, 1, 1, 1);")
        ' The last column counts PortsInfo rows with the same port number on any board, which is
        ' enough here because only board 3 has ports.
        Const Ports As String = "SELECT f.board_id, f.port, f.port_enum, f.port_type_id, (SELECT count(*) FROM PortsInfo i WHERE i.port = f.port) FROM PortFolders f ORDER BY 2"

        ' Flag, board, port: a nonzero flag adds the port and turns port 1 into the two-port type.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetT1PortData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {1, 3, 2}))
        ' Port 1 turns into enum 10 and type 1014, and the added port 2 gets enum 0, type 0 and
        ' its own PortsInfo row.
        Assert.Equal({"3|1|10|1014|1", "3|2|0|0|1"}, Rows(strDb, Ports))
        Assert.Equal("8|25", Scalar(strDb, "SELECT (SELECT count(*) FROM T1DailyErrorCounts WHERE port = 2), (SELECT count(*) FROM T1HourlyErrorCounts WHERE port = 2)"))

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetT1PortData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {0, 3, 2}))
        ' Flag 0 removes port 2, and port 1 goes back to enum 6 and type 1045.
        Assert.Equal({"3|1|6|1045|1"}, Rows(strDb, Ports))
        ' No daily rows are left, because port 2's 8 go with it and port 1 never had any.
        Assert.Equal("0", Scalar(strDb, "SELECT count(*) FROM T1DailyErrorCounts"))
    End Sub

    <Fact>
    Public Sub MoveT1PortSwapsItsRowsWithTheDestination()
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO Boards (board_id, slot_number, type_id) VALUES (3, 3, 1006), (5, 5, 1007);" &
            "INSERT INTO PortFolders (board_id, port, port_enum, port_type_id) VALUES (3, 1, 6, 1045), (5, 2, 0, 1011);" &
            "INSERT INTO PortsInfo (board_id, port, [order], reference_clock_list_type) VALUES (3, 1, 1, 2), (5, 2, 0, 0);" &
            "INSERT INTO T1E1Ports (board_id, port, framing_type_id) VALUES (3, 1, 1), (5, 2, 0);" &
            "INSERT INTO ISDNPorts (board_id, port) VALUES (3, 1);")

        ' The folder carries the source port type: source board, port, requested type, destination board, port.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskSaveT1PortData, 1045, New Object() {3, 1, 1045, 5, 2}))

        ' The source is left as enum 0 and type 591, while the destination takes enum 10 and type
        ' 1014.
        Assert.Equal({"3|1|0|591", "5|2|10|1014"}, Rows(strDb, "SELECT board_id, port, port_enum, port_type_id FROM PortFolders ORDER BY 1"))
        ' The destination inherits the source's order 1 in list 2, and the source drops to order 0
        ' and list 0.
        Assert.Equal({"3|1|0|0", "5|2|1|2"}, Rows(strDb, ClockLists))
        ' Framing types 1 and 0 trade places between the two ports.
        Assert.Equal({"3|1|0", "5|2|1"}, Rows(strDb, "SELECT board_id, port, framing_type_id FROM T1E1Ports ORDER BY 1"))
        ' The source's only ISDN row now belongs to the destination, 5/2.
        Assert.Equal("5|2", Scalar(strDb, "SELECT board_id, port FROM ISDNPorts"))
    End Sub

    <Fact>
    Public Sub AddSpidDnTeiWritesBothTables()
        Dim strDb = NewDatabase("Default.accdb")

        ' Row ids, board, port.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskGetSpidDnTei, 0, New Object() {New Object() {3, 4}, 6, 2}))

        ' Row ids 3 and 4 become numbers 3 and 4 for port 6/2, in both BRIPortsInfo and BRITei.
        Assert.Equal({"6|2|3", "6|2|4", "6|2|3", "6|2|4"}, Rows(strDb,
            "SELECT board_id, port, number FROM BRIPortsInfo UNION ALL SELECT board_id, port, number FROM BRITei"))
    End Sub

    <Fact>
    Public Sub DeleteSpidDnTeiRenumbersTheRestOfThePort()
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO BRIPortsInfo (board_id, port, number) VALUES (6, 2, 1), (6, 2, 2), (6, 2, 3), (6, 1, 3);" &
            "INSERT INTO BRITei (board_id, port, number) VALUES (6, 2, 1), (6, 2, 2), (6, 2, 3), (6, 2, 4);")

        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskSaveSpidDnTei, 0, New Object(,) {{6, 2, 2}}))

        ' Deleting number 2 of port 6/2 leaves 1 and 3, which renumber to 1 and 2, and port 1's
        ' number 3 stays as it was.
        Assert.Equal({"1|3", "2|1", "2|2"}, Rows(strDb, "SELECT port, number FROM BRIPortsInfo ORDER BY 1, 2"))
        ' BRITei's remaining 1, 3 and 4 close up to 1, 2 and 3.
        Assert.Equal({"1", "2", "3"}, Rows(strDb, "SELECT number FROM BRITei ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub UpdateDeviceHardwareAddressMovesOneDevice()
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO PhysicalDevices (device_id, board_id, port, circuit) VALUES (100, 2, 1, 1), (101, 2, 1, 2);")

        ' Device, slot, port, circuit.
        Assert.Equal(0, Task(strDb, AcsTaskId.kTaskUpdateDeviceHWAddress, 0, New Object() {101, 9, 3, 7}))

        ' Only device 101 moves, with slot 9 stored as its board_id, and device 100 is unchanged.
        Assert.Equal({"100|2|1|1", "101|9|3|7"}, Rows(strDb, "SELECT device_id, board_id, port, circuit FROM PhysicalDevices ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub BadRequestsAreRefusedAndChangeNothing()
        Dim strDb = NewDatabase("Default.accdb", TwoClockLists)

        ' A port with no clock list entry.
        Assert.Equal(3000, Task(strDb, AcsTaskId.kTaskGetBoardData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {9, 1, 2, 1, 1}))
        ' Board 9 port 1 has no clock list entry, so the task returns 3000 and shows one box.
        Assert.Single(m_lstBoxes)
        ' A board id beyond a byte.
        Assert.Equal(6, Task(strDb, AcsTaskId.kTaskGetFTTData, FolderAreaCodes.kDIPClockRTBoardArea, New Object() {300, 1, 1045, 1}))
        ' The second refusal, for board id 300 with code 6, leaves the count of boxes at one.
        Assert.Single(m_lstBoxes)

        ' The clock lists are exactly as TwoClockLists set them up, so neither refusal wrote
        ' anything.
        Assert.Equal({"3|1|1|1", "3|2|2|1", "4|1|3|1", "5|1|1|2"}, Rows(strDb, ClockLists))
        ' The refused T1 add wrote no call types.
        Assert.Equal("0", Scalar(strDb, "SELECT count(*) FROM T1CallType"))
    End Sub

End Class
