Imports Xunit
Imports DBAccessServer_6_3_9
Imports DBAccessServer_6_3_9.Common

''' <summary>
''' Each device class adds devices, changes their extensions and deletes them
''' through DBServer.DoTask on the shipped Default.accdb; then the cleanup and extension rules the
''' handlers share.
''' </summary>
Public Class DevicesTests

    ''' <summary>Task data of the add tasks: one row per device.</summary>
    Private Function Table(ByVal ParamArray rows()() As Object) As Object(,)
        ' Copies the jagged rows into an array sized by the row count and the first row's length,
        ' so at least one row is needed and no row may be longer than the first. Shorter rows
        ' leave Nothing in their tail. Two five-value station rows give a 2 by 5 array.
        Dim arr(rows.Length - 1, rows(0).Length - 1) As Object
        For i As Integer = 0 To rows.Length - 1
            For j As Integer = 0 To rows(i).Length - 1
                arr(i, j) = rows(i)(j)
            Next
        Next
        Return arr
    End Function

    ''' <summary>
    ''' The folder area goes in as the task's second argument, and the tests expect it to pick which
    ''' device class the rows create.
    ''' </summary>
    Private Sub Add(ByVal strDb As String, ByVal folder As FolderAreaCodes, ByVal ParamArray rows()() As Object)
        TaskSucceeds(strDb, AcsTaskId.kTaskInsertDevice, folder, Table(rows))
    End Sub

    ''' <summary>
    ''' Renames use the same kTaskDeleteDevice task as deletes; passing Change a list of new
    ''' extensions is what makes the tests expect a rename.
    ''' </summary>
    Private Sub Rename(ByVal strDb As String, ByVal folder As FolderAreaCodes, ByVal id As Integer, ByVal strOld As String, ByVal strNew As String)
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, folder, Change({id}, {strOld}, {strNew}))
    End Sub

    ''' <summary>
    ''' With Nothing for the new extensions, the same task removes the device instead of renaming
    ''' it.
    ''' </summary>
    Private Sub Delete(ByVal strDb As String, ByVal folder As FolderAreaCodes, ByVal id As Integer, ByVal strExtension As String)
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, folder, Change({id}, {strExtension}, Nothing))
    End Sub

    ''' <summary>The ids holding rows in each table, "table:ids" joined by spaces.</summary>
    Private Function Holders(ByVal strDb As String, ByVal strColumn As String, ByVal ParamArray tables() As String) As String
        ' For each table, the inner query sorts the distinct ids above 8, and SQLite's
        ' group_concat joins them with commas. Ids of 8 and below are left out, so added rows
        ' stand apart from devices such as 2, 5, 6 and 8 that the tests treat as already present.
        ' An empty table gives no value, so its entry reads only "Name:", as in "SIPTrunks:".
        Return String.Join(" ", tables.Select(Function(t) t & ":" & Scalar(strDb, "SELECT group_concat(" & strColumn & ") FROM (SELECT DISTINCT " & strColumn & " FROM " & t & " WHERE " & strColumn & " > 8 ORDER BY 1)")))
    End Function

    ''' <summary>
    ''' Board 1, which every station row's board column points at.
    ''' </summary>
    Private Const StationBoards As String = "INSERT INTO Boards (board_id, slot_number, type_id) VALUES (1, 1, 247);"

    <Fact>
    Public Sub StationsAddRenameAndDelete()
        ' Station rows read device, extension, board, port and circuit, as the PhysicalDevices
        ' expectation confirms. The station area gives type 119 and the card area 120.
        Dim strDb = NewDatabase("Default.accdb", StationBoards)

        Add(strDb, FolderAreaCodes.kDigitalStationArea, {101, "1001", 1, 1, 1}, {102, "1002", 1, 2, 1})
        Add(strDb, FolderAreaCodes.kDigitalStationCardArea, {103, "1003", 1, 3, 1})
        ' After this, 101 must show 2001 while 102 and 103 keep their extensions.
        Rename(strDb, FolderAreaCodes.kDigitalStationArea, 101, "1001", "2001")

        Assert.Equal({"101|2001|119", "102|1002|119", "103|1003|120"}, Rows(strDb, "SELECT device_id, extension, device_type FROM Devices WHERE device_id > 100"))
        Assert.Equal({"101|1|1|1", "102|1|2|1", "103|1|3|1"}, Rows(strDb, "SELECT device_id, board_id, port, circuit FROM PhysicalDevices WHERE device_id > 8"))
        ' Keysets get key map 1's twelve keys and join both auto lists; single lines get ten keys.
        Assert.Equal({"101|12|10|5,6|8|3|1", "102|12|10|5,6|8|3|1", "103|10|10|5|8|3|0"}, Rows(strDb,
            "SELECT s.device_id, (SELECT count(*) FROM StationProgrammableKeys k WHERE k.device_id = s.device_id), " &
            "(SELECT count(*) FROM StationSpeedDialNumbers n WHERE n.device_id = s.device_id), " &
            "(SELECT group_concat(user_extension_list_id) FROM (SELECT user_extension_list_id FROM UserExtensionListExtensions u WHERE u.device_id = s.device_id ORDER BY 1)), " &
            "s.attendant_device_id, s.outgoing_device_id, EXISTS (SELECT 1 FROM Keysets y WHERE y.device_id = s.device_id) FROM Stations s WHERE s.device_id > 100"))

        ' Deleting 102 must clear it from every table listed below, not just Devices; each entry
        ' keeps only 101 and 103.
        Delete(strDb, FolderAreaCodes.kDigitalStationArea, 102, "1002")

        Assert.Equal("Devices:101,103 Stations:101,103 Keysets:101 SingleLines:103 PhysicalDevices:101,103 StationProgrammableKeys:101,103 StationSpeedDialNumbers:101,103 StationForwardInformation:101,103 StationsVolatile:101,103 UserExtensionListExtensions:101,103",
                     Holders(strDb, "device_id", "Devices", "Stations", "Keysets", "SingleLines", "PhysicalDevices", "StationProgrammableKeys", "StationSpeedDialNumbers", "StationForwardInformation", "StationsVolatile", "UserExtensionListExtensions"))
    End Sub

    <Fact>
    Public Sub StationsConvertToIPStationsAndElderixEndpoints()
        Dim strDb = NewDatabase("Default.accdb", StationBoards)
        Add(strDb, FolderAreaCodes.kDigitalStationArea, {101, "1001", 1, 1, 1}, {102, "1002", 1, 2, 1})

        ' Each row holds device, device type and MAC address; this call converts both stations.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetChassisBoard, FolderAreaCodes.kDigitalStationArea, Table({101, 119, "00:00:00:00:01:01"}, {102, 119, "00:00:00:00:01:02"}))
        ' Only 101 goes through this second task, with 741 and a new MAC.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetDeviceData, FolderAreaCodes.kDigitalStationArea, Table({101, 741, "00:00:00:00:02:01"}))

        ' 102, converted once, ends as type 741 with its first MAC, receive port 0 and ic_volume
        ' 0. 101 ends as 1058 with the second MAC, port 50100 and ic_volume 2052. Both keep
        ' network group 4 and key map 1.
        Assert.Equal({"101|1058|4|00:00:00:00:02:01|50100|1|2052", "102|741|4|00:00:00:00:01:02|0|1|0"}, Rows(strDb,
            "SELECT d.device_id, d.device_type, i.network_group_device_id, n.device_mac_address, n.audio_stream_receive_port, k.keyset_key_map_id, k.ic_volume " &
            "FROM Devices d JOIN IPDevices i USING (device_id) JOIN IPNetworkConfigurations n USING (device_id) JOIN Keysets k USING (device_id) WHERE d.device_id > 100"))
    End Sub

    <Fact>
    Public Sub DigitalStationsConvertToElderixEndpoints()
        Dim strDb = NewDatabase("Default.accdb", StationBoards)
        Add(strDb, FolderAreaCodes.kDigitalStationArea, {101, "1001", 1, 1, 1}, {102, "1002", 1, 2, 1})

        ' Only 101 is converted; 102 stays a plain station to compare against.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetAllPilotNos, FolderAreaCodes.kDigitalStationArea, Table({101, 119, "00:00:00:00:03:01"}))

        ' The converted station leaves its port and the keyset auto list (PP052, device 6).
        Assert.Equal({"101|1058|00:00:00:00:03:01|4|2052", "102|119|||0"}, Rows(strDb,
            "SELECT d.device_id, d.device_type, n.device_mac_address, i.network_group_device_id, k.ic_volume FROM Devices d JOIN Keysets k USING (device_id) " &
            "LEFT JOIN IPNetworkConfigurations n USING (device_id) LEFT JOIN IPDevices i USING (device_id) WHERE d.device_id > 100"))
        ' 101 no longer holds a PhysicalDevices row while 102 keeps its port; both stay on user
        ' extension lists.
        Assert.Equal("PhysicalDevices:102 UserExtensionListExtensions:101,102", Holders(strDb, "device_id", "PhysicalDevices", "UserExtensionListExtensions"))
        ' 101 is left in list 5 alone, whereas keysets added earlier join both 5 and 6.
        Assert.Equal("5", Scalar(strDb, "SELECT group_concat(user_extension_list_id) FROM UserExtensionListExtensions WHERE device_id = 101"))
    End Sub

    <Fact>
    Public Sub StationsConvertToPhantomsAndSwitchWithThem()
        ' 103 sits on circuit 2 of board 1 port 1, the same port as 101, so the conversion can be
        ' seen taking it along.
        Dim strDb = NewDatabase("Default.accdb", StationBoards)
        Add(strDb, FolderAreaCodes.kDigitalStationArea, {101, "1001", 1, 1, 1}, {102, "1002", 1, 2, 1})
        Add(strDb, FolderAreaCodes.kDigitalStationCardArea, {103, "1003", 1, 1, 2})
        ' Tags each station's password and first key with its own id so the later switch can be
        ' traced, and points device 8's second key at 102 with type 5 so the reference can be
        ' followed.
        Execute(strDb, "UPDATE Stations SET password = 'p' || device_id; UPDATE StationProgrammableKeys SET field_value = 'k' || device_id WHERE station_programmable_key_id = 1;" &
                       "UPDATE StationProgrammableKeys SET field_device_id = 102, type_id = 5 WHERE device_id = 8 AND station_programmable_key_id = 2")

        ' A new phantom: 101 becomes type 850 and gives up its port, taking the single line on
        ' circuit 2 of that port with it.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetAllCorIDs, FolderAreaCodes.kDigitalStationArea, Table({101, 119, 0}))
        ' 103 has gone, and 101 keeps extension 1001 as a phantom.
        Assert.Equal({"101|1001|850", "102|1002|119"}, Rows(strDb, "SELECT device_id, extension, device_type FROM Devices WHERE device_id > 100"))
        Assert.Equal("PhysicalDevices:102", Holders(strDb, "device_id", "PhysicalDevices"))

        ' Switching: station 102 keeps its port and takes the phantom's extension and settings;
        ' the phantom takes the station's, with its keys, and references to 102 follow to 101.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetAllCorIDs, FolderAreaCodes.kDigitalStationArea, Table({102, 119, 101}))
        ' Before the swap, 101 held 1001, p101 and k101. Afterwards it holds 1002, p102 and k102,
        ' and 102 holds the reverse, with the hot desk flags set on opposite sides.
        Assert.Equal({"101|1002|850|p102|True|False|k102", "102|1001|119|p101|False|True|k101"}, Rows(strDb,
            "SELECT d.device_id, d.extension, d.device_type, s.password, s.hot_desk_user_enable_flag, s.hot_desk_destination_enable_flag, k.field_value " &
            "FROM Devices d JOIN Stations s USING (device_id) JOIN StationProgrammableKeys k USING (device_id) WHERE d.device_id > 100 AND k.station_programmable_key_id = 1 ORDER BY 1"))
        Assert.Equal("PhysicalDevices:102", Holders(strDb, "device_id", "PhysicalDevices"))
        ' Device 8's key that named 102 now names 101.
        Assert.Equal("101", Scalar(strDb, "SELECT field_device_id FROM StationProgrammableKeys WHERE device_id = 8 AND station_programmable_key_id = 2"))
    End Sub

    <Fact>
    Public Sub TrunksAddRenameAndDelete()
        ' Board 2 takes the loop starts and board 3 an ISDN port 1. Device 150 is a node trunk
        ' group on board 3 port 1, which the B channel added there can join.
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO Boards (board_id, slot_number, type_id) VALUES (2, 2, 880), (3, 3, 1006); INSERT INTO ISDNPorts (board_id, port, switch_type_id) VALUES (3, 1, 55);" &
            "INSERT INTO Devices VALUES (150, 'N150', 199, 1, '', ''); INSERT INTO NodeTrunkGroups (device_id, board_id, port) VALUES (150, 3, 1)")

        ' Trunk rows read device, extension, board, port and a trailing 0.
        Add(strDb, FolderAreaCodes.kAnalogTrunkArea, {201, "T201", 2, 1, 0}, {202, "T202", 2, 2, 0})
        Add(strDb, FolderAreaCodes.kDigitalTrunkArea, {211, "B211", 3, 1, 0})
        ' SIP trunks take only device and extension, and get an IPDevices row instead of a port.
        Add(strDb, FolderAreaCodes.kIPNETArea, {221, "S221"})
        Rename(strDb, FolderAreaCodes.kAnalogTrunkArea, 201, "T201", "X201")

        ' Loop starts on an LS2 board get echo config 4; a B channel joins its port's node trunk
        ' group, the others the unused group PP011 (device 2).
        Assert.Equal({"201|X201|123|4|2", "202|T202|123|4|2", "211|B211|126|4|150", "221|S221|802|0|2"},
                     Rows(strDb, "SELECT d.device_id, d.extension, d.device_type, t.system_echo_config_id, t.trunk_group_device_id FROM Devices d JOIN Trunks t USING (device_id) WHERE d.device_id > 200"))
        Assert.Equal("LoopStarts:201,202 Bchannels:211 SIPTrunks:221 PhysicalDevices:201,202,211 IPDevices:221",
                     Holders(strDb, "device_id", "LoopStarts", "Bchannels", "SIPTrunks", "PhysicalDevices", "IPDevices"))

        ' 201 must leave every table and 221 must empty SIPTrunks and IPDevices. Node trunk group
        ' 150, inserted by the test, stays in Devices.
        Delete(strDb, FolderAreaCodes.kAnalogTrunkArea, 201, "X201")
        Delete(strDb, FolderAreaCodes.kIPNETArea, 221, "S221")

        Assert.Equal("Devices:150,202,211 Trunks:202,211 LoopStarts:202 SIPTrunks: PhysicalDevices:202,211 IPDevices:",
                     Holders(strDb, "device_id", "Devices", "Trunks", "LoopStarts", "SIPTrunks", "PhysicalDevices", "IPDevices"))
    End Sub

    <Fact>
    Public Sub DeletingAnMGCPGatewayDeletesItsEndpoints()
        Dim strDb = NewDatabase("Default.accdb")
        ' Two gateways, then three endpoints, each row with only device and extension.
        Add(strDb, FolderAreaCodes.kInterconnectedArea, {231, "G231"}, {232, "G232"})
        Add(strDb, FolderAreaCodes.kCDNetArea, {241, "E241"}, {242, "E242"}, {243, "E243"})
        ' Endpoints 241 and 242 belong to gateway 231 and 243 to gateway 232.
        Execute(strDb, "UPDATE MGCPEndpoints SET mgcp_gateway_device_id = 231 WHERE device_id < 243; UPDATE MGCPEndpoints SET mgcp_gateway_device_id = 232 WHERE device_id = 243")

        Delete(strDb, FolderAreaCodes.kInterconnectedArea, 231, "G231")

        ' 241 and 242 vanish from every table along with gateway 231, while 243 and gateway 232
        ' remain.
        Assert.Equal("Devices:232,243 MGCPGateways:232 MGCPEndpoints:243 Trunks:232,243 IPDevices:232,243",
                     Holders(strDb, "device_id", "Devices", "MGCPGateways", "MGCPEndpoints", "Trunks", "IPDevices"))
    End Sub

    <Fact>
    Public Sub TrunkGroupsAddRenameAndDelete()
        ' Facility group 400 lists device 3 at order 1, trunk group 301 at order 2 and device 8 at
        ' order 3, so deleting 301 opens a gap.
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO FacilityGroupOutgoingAccess VALUES (400, 1, 3), (400, 2, 301), (400, 3, 8)")

        Add(strDb, FolderAreaCodes.kInitialRoutesArea, {0, "92002"}, {301, "92003"})
        ' The third and fourth columns come back as the NodeTrunkGroups board and port, 3 and 1.
        Add(strDb, FolderAreaCodes.kAlternateRoutesArea, {311, "N311", 3, 1})
        Add(strDb, FolderAreaCodes.kBackupRoutesArea, {321, "S321"})
        Rename(strDb, FolderAreaCodes.kInitialRoutesArea, 301, "92003", "93003")
        ' Every station goes out on 301, so deleting it must redirect them all.
        Execute(strDb, "UPDATE Stations SET outgoing_device_id = 301")

        ' Every group lets the all-stations list (PP051, device 5) out; a device id of 0 is numbered.
        Assert.Equal({"9|92002|129|False|5", "301|93003|129|False|5", "311|N311|199|True|5", "321|S321|1096|False|5"}, Rows(strDb,
            "SELECT d.device_id, d.extension, d.device_type, g.isdn_data_calls_allowed_flag, a.device_id FROM Devices d JOIN TrunkGroups g USING (device_id) " &
            "JOIN TrunkGroupNightOutgoingAccessList a ON a.trunk_group_id = d.device_id WHERE d.device_id > 8 ORDER BY 1"))
        Assert.Equal("311|3|1", Scalar(strDb, "SELECT device_id, board_id, port FROM NodeTrunkGroups"))
        ' The SIP translator added with only an id and extension gets network group 4 and a
        ' keep-alive ping every 60.
        Assert.Equal("321|4|True|60", Scalar(strDb, "SELECT device_id, network_group_device_id, keep_alive_ping_enabled, keep_alive_ping_interval FROM SIPTranslators"))

        Delete(strDb, FolderAreaCodes.kInitialRoutesArea, 301, "93003")

        ' Facility group access closes its gap; stations going out on it fall back to PP011.
        Assert.Equal({"400|1|3", "400|2|8"}, Rows(strDb, "SELECT * FROM FacilityGroupOutgoingAccess ORDER BY 2"))
        Assert.Equal({"2"}, Rows(strDb, "SELECT DISTINCT outgoing_device_id FROM Stations"))
        Assert.Equal("Devices:9,311,321 TrunkGroups:9,311,321 COTrunkGroups:9,321 NodeTrunkGroups:311 SIPTranslators:321",
                     Holders(strDb, "device_id", "Devices", "TrunkGroups", "COTrunkGroups", "NodeTrunkGroups", "SIPTranslators"))
        ' This list is keyed by group_device_id, and all three remaining groups still appear in
        ' it.
        Assert.Equal("EmergencyDayOutgoingAccessList:9,311,321", Holders(strDb, "group_device_id", "EmergencyDayOutgoingAccessList"))

        ' Groups deleted together each close their gap, after one whose row was the last.
        Add(strDb, FolderAreaCodes.kInitialRoutesArea, {302, "92004"})
        ' Facility group 400 now holds 3 at order 1, group 9 at 2 and 8 at 3, and facility group
        ' 401 holds only 302.
        Execute(strDb, "UPDATE FacilityGroupOutgoingAccess SET [order] = 3 WHERE device_id = 8; INSERT INTO FacilityGroupOutgoingAccess VALUES (400, 2, 9), (401, 1, 302)")
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kInitialRoutesArea, Change({302, 9}, {"92004", "92002"}, Nothing))
        ' After deleting 302 and 9 together, 401 has no row left and 400 closes back to 3 and 8.
        Assert.Equal({"400|1|3", "400|2|8"}, Rows(strDb, "SELECT * FROM FacilityGroupOutgoingAccess ORDER BY 1, 2"))
    End Sub

    <Fact>
    Public Sub SIPTrunksAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")
        ' Translator 321 is added first because each SIP trunk row names it in its third column,
        ' which the test expects back as sip_device_peer_extension.
        Add(strDb, FolderAreaCodes.kBackupRoutesArea, {321, "S321"})

        Add(strDb, FolderAreaCodes.kSIPTrunkArea, {331, "S331", 321}, {332, "S332", 321})
        Rename(strDb, FolderAreaCodes.kSIPTrunkArea, 332, "S332", "T332")
        ' maximum_concurrent_calls counts the trunks on the translator: 2 after both adds.
        Assert.Equal("2", Scalar(strDb, "SELECT maximum_concurrent_calls FROM SIPTranslators"))

        Delete(strDb, FolderAreaCodes.kSIPTrunkArea, 331, "S331")

        Assert.Equal({"332|T332|1106|321"}, Rows(strDb, "SELECT device_id, extension, device_type, sip_device_peer_extension FROM Devices JOIN SIPDevices ON sip_device_id = device_id"))
        ' Deleting 331 brings the count back down to 1.
        Assert.Equal("1", Scalar(strDb, "SELECT maximum_concurrent_calls FROM SIPTranslators"))
    End Sub

    <Fact>
    Public Sub MailboxesAddCascadeLevelsRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        ' Voice mail rows read device, mailbox number and True. The auto attendant row has False
        ' and 600, which comes back as the node_avdap_id of an off-node mailbox.
        Add(strDb, FolderAreaCodes.kVoiceMailPortArea, {501, "2001", True}, {502, "2002", True})
        Add(strDb, FolderAreaCodes.kAutoAttendantPortArea, {511, "3001", False, 600})
        ' Device, mailbox number, cascade levels, primary, AMIS, outgoing access.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetMailboxIndex, FolderAreaCodes.kVoiceMailPortArea, New Object() {501, "2001", New Object() {1, 2, 3}, True, False, "9"})
        ' With primary False, 502's level 1 stays out of LocalMailboxPrimaryCascadeLevels, which
        ' below holds only 501's rows.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetMailboxIndex, FolderAreaCodes.kVoiceMailPortArea, New Object() {502, "2002", New Object() {1}, False, False, "8"})
        ' The expectation below shows this call taking level 2 from 501's primary levels, leaving
        ' 1 and 3 with access "9".
        TaskSucceeds(strDb, AcsTaskId.kTaskGetMailboxIndexByDescription, FolderAreaCodes.kVoiceMailPortArea, New Object() {501, "2001", New Object() {2}, True})
        Rename(strDb, FolderAreaCodes.kAutoAttendantPortArea, 511, "3001", "3101")

        Assert.Equal({"501|2001|201", "502|2002|201", "511|3101|202"}, Rows(strDb, "SELECT d.device_id, extension, device_type FROM Devices d JOIN Mailboxes USING (device_id)"))
        Assert.Equal("511|600", Scalar(strDb, "SELECT device_id, node_avdap_id FROM OffNodeMailboxes"))
        Assert.Equal({"501|1|9", "501|3|9"}, Rows(strDb, "SELECT device_id, cascade_level, primary_outgoing_access FROM LocalMailboxPrimaryCascadeLevels ORDER BY 2"))

        Delete(strDb, FolderAreaCodes.kVoiceMailPortArea, 501, "2001")
        Delete(strDb, FolderAreaCodes.kVoiceMailPortArea, 502, "2002")
        Delete(strDb, FolderAreaCodes.kAutoAttendantPortArea, 511, "3101")

        ' The three deletes also empty the local, off-node and cascade level tables.
        Assert.Equal("Devices: Mailboxes: LocalMailboxes: OffNodeMailboxes: LocalMailboxPrimaryCascadeLevels: LocalMailboxAlternateCascadeLevels:",
                     Holders(strDb, "device_id", "Devices", "Mailboxes", "LocalMailboxes", "OffNodeMailboxes", "LocalMailboxPrimaryCascadeLevels", "LocalMailboxAlternateCascadeLevels"))
    End Sub

    <Fact>
    Public Sub SIPMailboxesAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        ' The third column is stored as sip_mb_type.
        Add(strDb, FolderAreaCodes.kSIPVMIMAPArea, {521, "4001", 2}, {522, "4002", 3})
        Rename(strDb, FolderAreaCodes.kSIPVMIMAPArea, 522, "4002", "4102")
        Delete(strDb, FolderAreaCodes.kSIPVMIMAPArea, 521, "4001")

        ' Only 522 remains, with type 1108, sip_mb_type 3 and smdi_flag set.
        Assert.Equal({"522|4102|1108|3|True"}, Rows(strDb, "SELECT device_id, extension, device_type, sip_mb_type, smdi_flag FROM Devices JOIN SIPMBDevices ON sip_device_id = device_id"))
    End Sub

    <Fact>
    Public Sub HuntGroupsAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        Add(strDb, FolderAreaCodes.kHuntGroupArea, {601, "HG1"}, {602, "HG2"})
        Rename(strDb, FolderAreaCodes.kHuntGroupArea, 601, "HG1", "HG11")
        ' Ties 602 to a member, a supervisor, an ACD agent and user extension list 631, so the
        ' delete can be checked against each.
        Execute(strDb, "INSERT INTO HuntGroupMembers VALUES (602, 1, 8); INSERT INTO HuntGroupSupervisors VALUES (602, 8); INSERT INTO HuntGroupACDAgentIDs VALUES (602, 1, 611); INSERT INTO UserExtensionListExtensions VALUES (631, 602)")

        ' New groups recall to the primary attendant.
        Assert.Equal({"601|HG11|8", "602|HG2|8"}, Rows(strDb, "SELECT d.device_id, extension, recall_device_id FROM Devices d JOIN HuntGroups USING (device_id)"))

        Delete(strDb, FolderAreaCodes.kHuntGroupArea, 602, "HG2")

        ' All of 602's member and supervisor rows must be gone.
        Assert.Equal("Devices:601 HuntGroups:601 HuntGroupMembers: HuntGroupSupervisors:", Holders(strDb, "device_id", "Devices", "HuntGroups", "HuntGroupMembers", "HuntGroupSupervisors"))
        ' The agent table is keyed by hunt_group_id, so it is queried by that column instead.
        Assert.Equal("HuntGroupACDAgentIDs:", Holders(strDb, "hunt_group_id", "HuntGroupACDAgentIDs"))
        Assert.Null(Scalar(strDb, "SELECT * FROM UserExtensionListExtensions WHERE device_id = 602"))
    End Sub

    <Fact>
    Public Sub AgentIDsAddRenameAndDelete()
        ' Hunt group 601 orders agents 611, 612 and 613, and 602 has only 612, so deleting 612
        ' opens a gap in 601 and empties 602.
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO HuntGroupACDAgentIDs VALUES (601, 1, 611), (601, 2, 612), (601, 3, 613), (602, 1, 612)")

        Add(strDb, FolderAreaCodes.kAgentIDSetDeviceArea, {611, "7001"}, {612, "7002"}, {613, "7003"})
        Rename(strDb, FolderAreaCodes.kAgentIDSetDeviceArea, 611, "7001", "7101")
        ' kAgentIDArea renames agent ID devices that kAgentIDSetDeviceArea added.
        Rename(strDb, FolderAreaCodes.kAgentIDArea, 613, "7003", "7103")
        Delete(strDb, FolderAreaCodes.kAgentIDSetDeviceArea, 612, "7002")

        ' Both areas produce type 150, and 612 is gone.
        Assert.Equal({"611|7101|150", "613|7103|150"}, Rows(strDb, "SELECT d.device_id, extension, device_type FROM Devices d JOIN ACDAgentIDs USING (device_id)"))
        ' The hunt groups' agents close the gap the deleted one left.
        Assert.Equal({"601|1|611", "601|2|613"}, Rows(strDb, "SELECT * FROM HuntGroupACDAgentIDs ORDER BY 1, 2"))
    End Sub

    <Fact>
    Public Sub GroupListsAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        Add(strDb, FolderAreaCodes.kGroupListArea, {621, "GL1"})
        ' Modular list rows take a third column stored as sip_mb_type. These lists become type
        ' 1109 with a SIPMBDevices row, while the plain group list gets type 215.
        Add(strDb, FolderAreaCodes.kModularGroupListArea, {622, "GL2", 4}, {623, "GL3", 5})
        Rename(strDb, FolderAreaCodes.kGroupListArea, 621, "GL1", "GL11")
        Delete(strDb, FolderAreaCodes.kModularGroupListArea, 622, "GL2")

        Assert.Equal({"621|GL11|215", "623|GL3|1109"}, Rows(strDb, "SELECT device_id, extension, device_type FROM Devices WHERE device_id > 600"))
        Assert.Equal("623|5", Scalar(strDb, "SELECT sip_device_id, sip_mb_type FROM SIPMBDevices"))
    End Sub

    <Fact>
    Public Sub UserExtensionListsAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        Add(strDb, FolderAreaCodes.kCODChassisArea, {631, "L1"}, {632, "L2"})
        ' Both lists hold device 8 and 632 also holds agent 611, so its delete must empty both
        ' member tables for it.
        Execute(strDb, "INSERT INTO UserExtensionListExtensions VALUES (631, 8), (632, 8); INSERT INTO UserExtensionListAgentIDExtensions VALUES (632, 611)")
        Rename(strDb, FolderAreaCodes.kCODChassisArea, 631, "L1", "L11")
        Delete(strDb, FolderAreaCodes.kCODChassisArea, 632, "L2")

        ' Lists added under kCODChassisArea come back as type 133.
        Assert.Equal({"631|L11|133"}, Rows(strDb, "SELECT device_id, extension, device_type FROM Devices WHERE device_id > 600"))
        Assert.Equal("UserExtensionListExtensions:631 UserExtensionListAgentIDExtensions:", Holders(strDb, "user_extension_list_id", "UserExtensionListExtensions", "UserExtensionListAgentIDExtensions"))
    End Sub

    <Fact>
    Public Sub PagePortsAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        ' Page port rows read device, extension, board 4, port and 0.
        Add(strDb, FolderAreaCodes.kAnalogPortArea, {701, "P1", 4, 1, 0}, {702, "P2", 4, 2, 0})
        Rename(strDb, FolderAreaCodes.kAnalogPortArea, 702, "P2", "P22")
        Delete(strDb, FolderAreaCodes.kAnalogPortArea, 701, "P1")

        ' 702 keeps board 4 port 2 with page_port_number 4 after its rename, and 701 leaves
        ' PhysicalDevices too.
        Assert.Equal({"702|P22|138|4|4|2"}, Rows(strDb, "SELECT d.device_id, extension, d.device_type, page_port_number, board_id, port FROM Devices d JOIN PagePorts USING (device_id) JOIN PhysicalDevices USING (device_id)"))
        Assert.Equal("PhysicalDevices:702", Holders(strDb, "device_id", "PhysicalDevices"))
    End Sub

    <Fact>
    Public Sub PageZonesAddRenameAndDelete()
        Dim strDb = NewDatabase("Default.accdb")

        Add(strDb, FolderAreaCodes.kZoneArea, {711, "Z1"}, {712, "Z2"}, {713, "Z3"})
        Rename(strDb, FolderAreaCodes.kZoneArea, 713, "Z3", "Z33")
        ' Z1 held number 0 and order 1. Afterwards Z2 keeps number 1 at order 1, and Z33 keeps
        ' number 2 at order 2.
        Delete(strDb, FolderAreaCodes.kZoneArea, 711, "Z1")

        ' Zones are numbered from 0 and ordered from 1; the delete closes the order's gap.
        Assert.Equal({"712|Z2|1|1", "713|Z33|2|2"}, Rows(strDb, "SELECT d.device_id, extension, page_zone_number, o.[order] FROM Devices d JOIN PageZones USING (device_id) JOIN DeviceOrdering o USING (device_id)"))
    End Sub

    <Fact>
    Public Sub RouteGroupsMoveWithinTheirOrder()
        ' Four route groups of type 272 at orders 1 to 4 in DeviceOrdering.
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO Devices VALUES (731, 'R1', 272, 1, '', ''), (732, 'R2', 272, 1, '', ''), (733, 'R3', 272, 1, '', ''), (734, 'R4', 272, 1, '', '');" &
                                                  "INSERT INTO DeviceOrdering VALUES (731, 1), (732, 2), (733, 3), (734, 4)")

        ' Each row: a device of the type, then the position that the device at the second one moves to.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetFirstDeviceOfClass, FolderAreaCodes.kRouteGroupArea, Table({731, 0, 2}, {734, 3, 1}))

        ' R3, R2, R4, R1 is the same order the reroute entries test expects from the same two
        ' moves.
        Assert.Equal({"R3", "R2", "R4", "R1"}, Rows(strDb, "SELECT extension FROM Devices JOIN DeviceOrdering USING (device_id) ORDER BY [order]"))
    End Sub

    <Fact>
    Public Sub RerouteEntriesMoveWithinTheirDevice()
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO SIPRouteSets VALUES (800, 1), (800, 2), (800, 3), (800, 4), (801, 1)")

        ' In these two areas the tests expect kTaskDeleteDevice to move entries instead of
        ' deleting: each row reads device, position, and the position that entry moves to.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kRerouteEntriesFromArea, Table({800, 0, 2}))
        ' After both moves, device 800's rowids read 3, 2, 4, 1, matching the route group order,
        ' and device 801's rowid 5 stays last.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kRerouteEntriesToArea, Table({800, 3, 1}))

        ' Rows are told apart by the rowid they were inserted with.
        Assert.Equal({"3", "2", "4", "1", "5"}, Rows(strDb, "SELECT rowid FROM SIPRouteSets ORDER BY device_id, [order]"))
    End Sub

    <Fact>
    Public Sub FacilityGroupsAddRenameAndDelete()
        ' 721 is both the owner of a list and a member of 400's list, so its delete must clear
        ' both kinds of row.
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO FacilityGroupOutgoingAccess VALUES (721, 1, 3), (400, 1, 721)")

        Add(strDb, FolderAreaCodes.kPublicChargePlanArea, {721, "F1"}, {722, "F2"})
        Rename(strDb, FolderAreaCodes.kPublicChargePlanArea, 722, "F2", "F22")
        Delete(strDb, FolderAreaCodes.kPublicChargePlanArea, 721, "F1")

        ' Product 64 (And 15 = 0) gives every group dial rules 1 to 4.
        Assert.Equal({"722|F22|1,2,3,4"}, Rows(strDb, "SELECT d.device_id, extension, group_concat(dial_rule_id) FROM Devices d JOIN FacilityGroupDialRules r ON r.facility_group_id = d.device_id GROUP BY 1, 2"))
        ' No FacilityGroupOutgoingAccess row is left at all.
        Assert.Null(Scalar(strDb, "SELECT * FROM FacilityGroupOutgoingAccess"))
    End Sub

    <Fact>
    Public Sub DeletingAStationCleansUpItsReferences()
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO HuntGroupMembers VALUES (600, 1, 101), (600, 2, 102), (600, 3, 103), (601, 1, 102);" &
            "INSERT INTO ForwardingPoints VALUES (900, 1, 101), (900, 2, 102), (900, 3, 103), (900, 4, 8)")
        ' Phone rows carry only device and extension.
        Add(strDb, FolderAreaCodes.kDigitalPhoneArea, {101, "1001"}, {102, "1002"}, {103, "1003"})
        ' Mailboxes 501 and 502 share station 101's extension 1001.
        Add(strDb, FolderAreaCodes.kVoiceMailPortArea, {501, "1001", True})
        Add(strDb, FolderAreaCodes.kVoiceProcessorPortArea, {502, "1001", True})
        ' Marks every mailbox associated, puts 501 on node 5, and points 103's key 3 and its
        ' message source, emergency and attendant fields at 102.
        Execute(strDb, "UPDATE Mailboxes SET associated_flag = -1; UPDATE Devices SET node_id = 5 WHERE device_id = 501;" &
                       "UPDATE StationProgrammableKeys SET field_device_id = 102, type_id = 7 WHERE device_id = 103 AND station_programmable_key_id = 3;" &
                       "UPDATE Stations SET alternate_message_source_device_id = 102, emergency_device_id = 102, attendant_device_id = 102 WHERE device_id = 103")

        ' Both stations are deleted in one call.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kDigitalPhoneArea, Change({101, 102}, {"1001", "1002"}, Nothing))

        ' Group 600 keeps only 103, moved from order 3 to order 1, and 601 loses its only member.
        Assert.Equal({"600|1|103"}, Rows(strDb, "SELECT * FROM HuntGroupMembers"))
        ' Forwarding points fall back to device 1 and move behind the others.
        Assert.Equal({"1|103", "2|8", "3|1", "4|1"}, Rows(strDb, "SELECT [order], device_id FROM ForwardingPoints ORDER BY 1"))
        ' Key 3 that named 102 is emptied to device 0 and type 0.
        Assert.Equal("0|0", Scalar(strDb, "SELECT field_device_id, type_id FROM StationProgrammableKeys WHERE device_id = 103 AND station_programmable_key_id = 3"))
        ' Itself, the unused trunk group PP011, and none.
        Assert.Equal("103|2|0", Scalar(strDb, "SELECT alternate_message_source_device_id, emergency_device_id, attendant_device_id FROM Stations WHERE device_id = 103"))
        ' The station's mailbox stays, unassociated, on the local node; its extension id goes.
        Assert.Equal({"501|1001|1|False"}, Rows(strDb, "SELECT d.device_id, extension, node_id, associated_flag FROM Devices d JOIN Mailboxes USING (device_id)"))
    End Sub

    <Fact>
    Public Sub ChangingAStationExtensionRenamesItsMailboxAndSoftphoneAddress()
        Dim strDb = NewDatabase("Default.accdb")
        Add(strDb, FolderAreaCodes.kReceptionStationArea, {104, "1204"})
        Add(strDb, FolderAreaCodes.kVoiceMailPortArea, {504, "1204", True}, {505, "1205", True})

        ' Renames station 104 from 1204 to 1203.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kReceptionStationArea, Change({104}, {"1204"}, {"1203"}))

        ' Mailbox 504, sharing 1204, follows to 1203, while 505 on 1205 is left as it was.
        Assert.Equal({"104|1203", "504|1203", "505|1205"}, Rows(strDb, "SELECT device_id, extension FROM Devices WHERE device_id > 100"))
        Assert.Equal("A1:21:00:00:12:A3", Scalar(strDb, "SELECT device_mac_address FROM IPNetworkConfigurations WHERE device_id = 104"))
    End Sub

    <Fact>
    Public Sub AFailedAddShowsAndReturnsItsError()
        ' A single line needs its board's type, and board 9 does not exist.
        Dim strDb = NewDatabase("Default.accdb", "INSERT INTO FileBasedMOH VALUES (1); INSERT INTO PasswordsSystem (password_id) VALUES (1)")
        ' TaskResult fills this with the message boxes each call raised.
        Dim boxes As List(Of String) = Nothing

        Dim nResult = TaskResult(strDb, AcsTaskId.kTaskInsertDevice, FolderAreaCodes.kDigitalStationCardArea, Table({101, "1001", 9, 1, 1}), boxes)

        Assert.Single(boxes)
        Assert.NotEqual(0, nResult)

        ' The same in the other handlers, whose adds here meet an id that is already taken.
        For Each task In {Tuple.Create(AcsTaskId.kTaskInsertDevice, CInt(FolderAreaCodes.kPublicChargePlanArea), CObj(Table({8, "F8"}))),
                          Tuple.Create(AcsTaskId.kTaskInsertDevice, CInt(FolderAreaCodes.kIPConnectionGroupArea), CObj(Table({8, "G8", 2}))),
                          Tuple.Create(AcsTaskId.kTaskGetMoHFileData, 0, CObj(New Object() {New Object() {1}})),
                          Tuple.Create(AcsTaskId.kTaskInsertSystemAccount, 0, CObj(New Object() {New Object() {1}})),
                          Tuple.Create(AcsTaskId.kTaskGetKeyMapData, CInt(KEY_MAP_KEYSET), CObj(New Object() {New Object() {1}}))}
            ' Each tuple holds task id, folder or key map argument, and data. The ids collide with
            ' device 8, the rows of id 1 inserted above, and key map 1.
            nResult = TaskResult(strDb, task.Item1, task.Item2, task.Item3, boxes)
            ' Single holds on every pass, so each call hands back its own boxes instead of adding
            ' to the last call's list.
            Assert.Single(boxes)
            Assert.NotEqual(0, nResult)
        Next
    End Sub

End Class
