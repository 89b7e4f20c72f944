Imports Xunit
Imports DBAccessServer_6_3_9
Imports DBAccessServer_6_3_9.Common

''' <summary>
''' Off-node devices, nodes, applications, fax documents, digit translation,
''' feature codes, DSS devices, IP connections and groups, network groups, SIP peers, phones and
''' applications and voice portals, added, renamed and deleted through DBServer.DoTask on the
''' shipped database (its own devices end at device_id 8, so new ones are numbered from 9).
''' </summary>
Public Class NetworkDeviceTests

    Private Const NewDevices As String = "SELECT device_id, extension, device_type FROM Devices WHERE device_id > 8 ORDER BY 1"

    ''' <summary>Runs one task as the caller does; a task that fails shows one message box.</summary>
    ''' <summary>
    ''' Adds the rows, renames every new device to the given extensions, then deletes one device
    ''' (the first new one unless lDeleteId is given).
    ''' </summary>
    Private Function AddRenameDelete(ByVal lFolder As Integer, ByVal arrRows As Object(,), ByVal newExtensions() As Object, Optional ByVal lDeleteId As Integer = 0, Optional ByVal strSql As String = "") As String
        Dim strDb = NewDatabase("Default.accdb", strSql)
        TaskSucceeds(strDb, AcsTaskId.kTaskInsertDevice, lFolder, arrRows)
        Dim ids = Rows(strDb, "SELECT device_id FROM Devices WHERE device_id > 8 ORDER BY 1").Select(Function(s) CObj(CInt(s))).ToArray()
        Dim oldExtensions = Rows(strDb, "SELECT extension FROM Devices WHERE device_id > 8 ORDER BY device_id").Cast(Of Object)().ToArray()
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, lFolder, Change(ids, oldExtensions, newExtensions))
        If lDeleteId = 0 Then lDeleteId = ids(0)
        Dim strExtension = Scalar(strDb, "SELECT extension FROM Devices WHERE device_id = " & lDeleteId)
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, lFolder, Change({lDeleteId}, {strExtension}, Nothing))
        Return strDb
    End Function

    <Fact>
    Public Sub OffNodeDevices()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kOffNodeDeviceArea, {{0, "5001", 2}, {0, "5002", 2}}, {"6001", "6002"})

        Assert.Equal({"10|6002|143|2"}, Rows(strDb, "SELECT device_id, extension, device_type, node_id FROM Devices WHERE device_id > 8"))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM OffNodeStations"))
    End Sub

    <Fact>
    Public Sub Nodes()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kRiasArea, {{20, "Node2", 2}, {21, "Node3", 3}}, {"Boston", "Chicago"})

        Assert.Equal({"21|Chicago|147|21"}, Rows(strDb, "SELECT device_id, extension, device_type, node_id FROM Devices WHERE device_id > 8"))
        ' The local node's system version (17) gives new nodes version 0.
        Assert.Equal({"1|1|17", "21|3|0"}, Rows(strDb, "SELECT device_id, node_number, node_current_system_version FROM Nodes ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub AVDAPNodes()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kAVDAPNodeArea, {{0, "VM1"}, {0, "VM2"}}, {"VMA", "VMB"})

        Assert.Equal({"10|VMB|239"}, Rows(strDb, NewDevices))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM NodesAVDAP"))
    End Sub

    <Fact>
    Public Sub Applications()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kAXSGNonIRLPhonesArea, {{0, "7001"}, {0, "7002"}}, {"7101", "7102"})

        Assert.Equal({"10|7102|212"}, Rows(strDb, NewDevices))
        ' The primary attendant (8) answers; recall and message source are the application itself.
        Assert.Equal({"10|8|10|10"}, Rows(strDb, "SELECT device_id, attendant_device_id, transfer_recall_destination_device_id, alternate_message_source_device_id FROM Applications"))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM Applications_EM"))
        Assert.Equal({"5|10"}, Rows(strDb, "SELECT user_extension_list_id, device_id FROM UserExtensionListExtensions WHERE device_id > 8"))
        Assert.Equal({"10|1|1"}, Rows(strDb, "SELECT * FROM DeviceDayGreetings"))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM CallRoutingAnnouncements"))
        ' One input per digit_translation_inputs (12); input 1 hangs up.
        Assert.Equal({"10|12|8"}, Rows(strDb, "SELECT device_id, count(*), sum(action_type_id) FROM DeviceDigitTranslation GROUP BY 1"))
    End Sub

    <Fact>
    Public Sub FaxDocuments()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kFaxDocumentArea, {{0, "Menu"}, {0, "Prices"}}, {"Lunch", "Rates"})

        Assert.Equal({"10|Rates|216"}, Rows(strDb, NewDevices))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM FaxDocuments"))
        ' A task the handler does not know returns the error it shows.
        Dim boxes As List(Of String) = Nothing
        Assert.Equal(vbObjectError + 1, TaskResult(strDb, AcsTaskId.kTaskSaveDeviceData, FolderAreaCodes.kFaxDocumentArea, New Object(,) {{0, "Menu"}}, boxes))
        Assert.Single(boxes)
    End Sub

    <Fact>
    Public Sub DigitTranslation()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kDigitTranslationArea, {{0, "DT1"}, {0, "DT2"}}, {"Sales", "Support"})

        Assert.Equal({"10|Support|217"}, Rows(strDb, NewDevices))
        Assert.Equal({"10|12|8"}, Rows(strDb, "SELECT device_id, count(*), sum(action_type_id) FROM DeviceDigitTranslation GROUP BY 1"))
    End Sub

    <Fact>
    Public Sub FeatureCodesAreRenamedButNotDeleted()
        Dim strDb = NewDatabase("Default.accdb")
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kFeatureCodeArea, Change({7}, {"355"}, {"356"}))

        ' The refusal is shown and its error returned.
        Dim boxes As List(Of String) = Nothing
        Assert.Equal(vbObjectError + 1, TaskResult(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kFeatureCodeArea, Change({7}, {"356"}, Nothing), boxes))
        Assert.Single(boxes)
        Assert.Equal("7|356|1", Scalar(strDb, "SELECT Devices.device_id, extension, logical_number_id FROM Devices JOIN FeatureCodes ON Devices.device_id = FeatureCodes.device_id"))
    End Sub

    <Fact>
    Public Sub DssDevicesAreAddedAndDeleted()
        Dim strDb = NewDatabase("Default.accdb")
        TaskSucceeds(strDb, AcsTaskId.kTaskInsertDevice, FolderAreaCodes.kDssDeviceArea, New Object(,) {{0, "DSS1", 1, 2, 1}, {0, "DSS2", 1, 3, 2}})

        ' A DSS device has no extension to change: task 2 deletes it.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kDssDeviceArea, Change({9}, {"DSS1"}, {"DSS9"}))

        Assert.Equal({"10|DSS2|653"}, Rows(strDb, NewDevices))
        Assert.Equal({"10|1|3|2"}, Rows(strDb, "SELECT device_id, board_id, port, circuit FROM PhysicalDevices"))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM DSSsACP"))
    End Sub

    <Fact>
    Public Sub IPConnections()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kIPConnectionArea, {{0, "IPC1", 1, 2, 3}, {0, "IPC2", 1, 2, 4}}, {"East", "West"})

        Assert.Equal({"10|West|695"}, Rows(strDb, NewDevices))
        Assert.Equal({"10|1|2|4"}, Rows(strDb, "SELECT device_id, board_id, port, circuit FROM PhysicalDevices"))
        Assert.Equal({"10|4"}, Rows(strDb, "SELECT device_id, network_group_device_id FROM IPConnections"))
        Assert.Equal({"10"}, Rows(strDb, "SELECT device_id FROM CallConfigurationsPCMA"))
    End Sub

    <Fact>
    Public Sub IPConnectionGroups()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kIPConnectionGroupArea, {{0, "G1", 2}, {0, "G2", 2}}, {"East", "West"})

        Assert.Equal({"10|West|700"}, Rows(strDb, NewDevices))
        Assert.Equal({"10", "10"}, Rows(strDb, "SELECT device_id FROM CallConfigurationsIP UNION ALL SELECT device_id FROM NodeIPConnectionGroup"))
        ' Each of the four outgoing access lists starts with the auto extension list of stations.
        Assert.Equal({"10|5", "10|5", "10|5", "10|5"}, Rows(strDb,
            "SELECT * FROM EmergencyDayOutgoingAccessList UNION ALL SELECT * FROM EmergencyNightOutgoingAccessList UNION ALL " &
            "SELECT * FROM TrunkGroupDayOutgoingAccessList UNION ALL SELECT * FROM TrunkGroupNightOutgoingAccessList"))
    End Sub

    <Fact>
    Public Sub NetworkGroups()
        ' Deleting the default group (4) moves its SIP translator and IP connection to the next group.
        Dim strDb = AddRenameDelete(FolderAreaCodes.kNetworkGroupArea, {{0, "NG1"}, {0, "NG2"}}, {"East", "West"}, 4,
            "INSERT INTO SIPTranslators (device_id, network_group_device_id) VALUES (30, 4); INSERT INTO IPConnections (device_id, network_group_device_id) VALUES (31, 4);")

        Assert.Equal({"9|East|746", "10|West|746"}, Rows(strDb, NewDevices))
        Assert.Equal({"9", "10"}, Rows(strDb, "SELECT device_id FROM NetworkGroups ORDER BY 1"))
        Assert.Equal({"30|9", "31|9"}, Rows(strDb, "SELECT device_id, network_group_device_id FROM SIPTranslators UNION ALL SELECT device_id, network_group_device_id FROM IPConnections"))
    End Sub

    <Fact>
    Public Sub SIPPeers()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kSIPPeerArea, {{0, "Peer1"}, {0, "Peer2"}}, {"VM1", "VM2"})

        Assert.Equal({"10|VM2|1095"}, Rows(strDb, NewDevices))
        Assert.Equal({"10|4|1"}, Rows(strDb, "SELECT device_id, network_group_device_id, display_supported <> 0 FROM SIPTranslators"))
    End Sub

    <Fact>
    Public Sub SIPPhones()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kSIPPhoneArea, {{0, "2001", 5}, {0, "2002", 6}}, {"3001", "3002"})

        Assert.Equal({"10|3002|1105"}, Rows(strDb, NewDevices))
        ' Attendant and message centre 8, outgoing and emergency trunk group 3, recall to itself.
        Assert.Equal({"10|8|8|3|3|10"}, Rows(strDb, "SELECT device_id, attendant_device_id, message_center_device_id, outgoing_device_id, emergency_device_id, transfer_recall_destination_device_id FROM Stations WHERE device_id > 8"))
        Assert.Equal({"10|6"}, Rows(strDb, "SELECT * FROM SIPDevices"))
        Assert.Equal({"10", "10"}, Rows(strDb, "SELECT device_id FROM StationsVolatile WHERE device_id > 8 UNION ALL SELECT device_id FROM StationForwardInformation WHERE device_id > 8"))
        Assert.Equal({"5|10"}, Rows(strDb, "SELECT * FROM UserExtensionListExtensions WHERE device_id > 8"))
    End Sub

    <Fact>
    Public Sub SIPApplications()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kSIPeVMArea, {{0, "VM", 1}, {0, "VM2", 1}}, {"5500", "5501"})

        Assert.Equal({"10|5501|1098"}, Rows(strDb, NewDevices))
        Assert.Equal({"10|1"}, Rows(strDb, "SELECT * FROM SIPDevices"))
        Assert.Equal({"10|8|True|10"}, Rows(strDb, "SELECT sip_vm_device_id, attendant_device_id, prompt_for_mb_on_xfr, transfer_recall_destination_device_id FROM SIPVMApps"))
    End Sub

    <Fact>
    Public Sub VoicePortals()
        Dim strDb = AddRenameDelete(FolderAreaCodes.kVoicePortalArea, {{0, "4100"}, {0, "4101"}}, {"4110", "4111"})

        Assert.Equal({"10|4111|1267|Config Assistant|ASSISTANT"}, Rows(strDb, "SELECT device_id, extension, device_type, description, username FROM Devices WHERE device_id > 8"))
        Assert.Equal({"10|0"}, Rows(strDb, "SELECT device_id, maximum_concurrent_calls FROM IVRBaseConfiguration"))
    End Sub

    <Fact>
    Public Sub DeletingADeviceCleansItsReferences()
        ' Device 9 is the second of three hunt group members, the first of two forwarding points,
        ' on a user extension list, and the station's message source and outgoing device.
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO Devices (device_id, extension, device_type, node_id) VALUES (9, '5001', 143, 1);" &
            "INSERT INTO OffNodeStations VALUES (9);" &
            "INSERT INTO HuntGroupMembers VALUES (20, 1, 8), (20, 2, 9), (20, 3, 3);" &
            "INSERT INTO ForwardingPoints VALUES (1, 1, 9), (1, 2, 8);" &
            "INSERT INTO UserExtensionListExtensions VALUES (5, 9);" &
            "UPDATE Stations SET alternate_message_source_device_id = 9, outgoing_device_id = 9 WHERE device_id = 8;")

        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kOffNodeDeviceArea, Change({9}, {"5001"}, Nothing))

        Assert.Empty(Rows(strDb, NewDevices))
        Assert.Empty(Rows(strDb, "SELECT * FROM OffNodeStations"))
        Assert.Equal({"20|1|8", "20|2|3"}, Rows(strDb, "SELECT * FROM HuntGroupMembers ORDER BY 2"))
        ' The point falls back to device 1 and goes behind the other point.
        Assert.Equal({"1|1|8", "1|4|1"}, Rows(strDb, "SELECT * FROM ForwardingPoints ORDER BY 2"))
        Assert.Equal({"5|8", "6|8"}, Rows(strDb, "SELECT * FROM UserExtensionListExtensions ORDER BY 1"))
        ' The message source looks up the station itself, the outgoing device the unused trunk group (2).
        Assert.Equal("8|2", Scalar(strDb, "SELECT alternate_message_source_device_id, outgoing_device_id FROM Stations"))
    End Sub

    <Fact>
    Public Sub AssociatedMailboxesFollowTheirDevice()
        ' SIP phones 9 and 10 with mailboxes 50 and 51 of the same extensions, associated with
        ' them on node 30; 52 is phone 10's extension ID.
        Dim strDb = NewDatabase("Default.accdb",
            "INSERT INTO Devices (device_id, extension, device_type, node_id) VALUES (9, '2001', 1105, 1), (10, '2002', 1105, 1), (50, '2001', 201, 30), (51, '2002', 201, 30), (52, '3002', 203, 30);" &
            "INSERT INTO Stations (device_id) VALUES (9), (10);" &
            "INSERT INTO Mailboxes (device_id, associated_flag) VALUES (50, -1), (51, -1), (52, 0);")

        ' A device id that is not there (99) is skipped.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kSIPPhoneArea, Change({9, 99, 10}, {"2001", "2099", "2002"}, {"3001", "3099", "3002"}))
        Assert.Equal({"9|3001", "10|3002", "50|3001", "51|3002", "52|3002"}, Rows(strDb, "SELECT device_id, extension FROM Devices WHERE device_id > 8 ORDER BY 1"))

        ' Deleting phone 10 deletes its extension ID and returns its mailbox to the local node.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteDevice, FolderAreaCodes.kSIPPhoneArea, Change({10}, {"3002"}, Nothing))
        Assert.Equal({"9|3001|1|-1", "50|3001|30|-1", "51|3002|1|0"}, Rows(strDb, "SELECT Devices.device_id, extension, node_id, ifnull(associated_flag, -1) FROM Devices LEFT JOIN Mailboxes ON Devices.device_id = Mailboxes.device_id WHERE Devices.device_id > 8 ORDER BY 1"))
    End Sub

End Class
