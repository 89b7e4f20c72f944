Imports Xunit
Imports DBAccessServer_6_3_9
Imports DBAccessServer_6_3_9.Common

''' <summary>
''' Reference data through DBServer.DoTask, as the caller runs each task; deletes also clear
''' the references their cleanup rules name.
''' </summary>
Public Class ReferenceDataTests

    ''' <summary>The rows of a query joined by spaces.</summary>
    Private Function Text(ByVal strDb As String, ByVal strSql As String) As String
        ' Rows gives each row as its columns joined by "|", and Text joins those rows with spaces.
        ' So two rows of two columns read as "100|0 101|1", and no rows give an empty string.
        Return String.Join(" ", Rows(strDb, strSql))
    End Function

    ''' <summary>
    ''' Group 3 starts with no rows. The first task gives it 555, 556 and 557. The second task takes
    ''' away 555 and 557 again, so only 556 is left for it.
    ''' </summary>
    <Fact>
    Public Sub OfficeCodesAreAllowedAndRestrictedForOneGroup()
        ' Group 4 already holds 555, a code that group 3 later loses. The row must survive, which
        ' shows the removal is limited to the group named in the task.
        Dim strDb = NewDatabase(, "INSERT INTO UserGroupAllowedOfficeCodes VALUES (4, '212', '555');")

        ' The task data is the code list, then the group id 3, then 212. All three values show up
        ' in the stored rows as group|212|code.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetAllRecords, 1002, New Object() {New Object() {"555", "556", "557"}, 3, 212})
        TaskSucceeds(strDb, AcsTaskId.kTaskGetChangeRecords, 1002, New Object() {New Object() {"555", "557"}, 3, 212})

        ' ORDER BY 1 sorts on the group column, so group 3's one remaining row comes before group
        ' 4's row.
        Assert.Equal("3|212|556 4|212|555", Text(strDb, "SELECT * FROM UserGroupAllowedOfficeCodes ORDER BY 1"))
        ' The restrict query is saved only while it runs.
        Assert.Equal("0", Scalar(strDb, "SELECT count(*) FROM MSysQueries WHERE Name = 'DeleteOfficeCodes'"))
    End Sub

    ''' <summary>
    ''' Dials 2 and 3 are deleted and dial 1 is kept. Station key 1 (type 15, dial 2) and the keyset
    ''' default key (type 15, dial 3) lose both values. Station key 2 (type 7, dial 3) keeps its
    ''' type but loses the dial. Station key 3, which dials the kept dial 1, stays as it was.
    ''' </summary>
    <Fact>
    Public Sub DeletingSpeedDialsClearsTheKeysThatDialThem()
        Dim strDb = NewDatabase(, "INSERT INTO SpeedDialNumbers VALUES (1), (2), (3);" &
            "INSERT INTO StationProgrammableKeys (device_id, station_programmable_key_id, type_id, field_system_speed_dial_id) VALUES (100, 1, 15, 2), (100, 2, 7, 3), (100, 3, 15, 1);" &
            "INSERT INTO KeysetDefaultProgrammableKeys (keyset_key_map_id, keyset_default_programmable_key_id, type_id, field_system_speed_dial_id) VALUES (1, 1, 15, 3);")

        ' With folder type 0, the task data is a flat list of the speed dial ids to delete.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetSpeedDialData, 0, New Object() {2, 3})

        Assert.Equal("1", Text(strDb, "SELECT * FROM SpeedDialNumbers"))
        ' The key type is reset only where it is the speed dial type, 15.
        Assert.Equal("0|0 7|0 15|1", Text(strDb, "SELECT type_id, field_system_speed_dial_id FROM StationProgrammableKeys ORDER BY station_programmable_key_id"))
        ' The only keyset default key named dial 3, so both its columns drop to 0.
        Assert.Equal("0|0", Text(strDb, "SELECT type_id, field_system_speed_dial_id FROM KeysetDefaultProgrammableKeys"))
    End Sub

    ''' <summary>
    ''' Codes 2 and 3 are deleted. Station 100 (code 2, type 1) becomes 0|0. Station 101 (code 3,
    ''' type 2) keeps type 2 with code 0. Station 102 still uses the kept code 1.
    ''' </summary>
    <Fact>
    Public Sub DeletingAccountCodesClearsTheStationsThatUseThem()
        Dim strDb = NewDatabase(, "INSERT INTO StandardAccountCodes VALUES (1), (2), (3);" &
            "INSERT INTO Stations (device_id, standard_account_code_id, account_code_type_id) VALUES (100, 2, 1), (101, 3, 2), (102, 1, 1);")

        ' Folder type 0 again; the data lists the account code ids to delete.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetLoginIDData, 0, New Object() {2, 3})

        Assert.Equal("1", Text(strDb, "SELECT * FROM StandardAccountCodes"))
        ' The account code type is reset only where it is the standard type, 1.
        Assert.Equal("100|0|0 101|0|2 102|1|1", Text(strDb, "SELECT device_id, standard_account_code_id, account_code_type_id FROM Stations ORDER BY 1"))
    End Sub

    ''' <summary>
    ''' Two entries go into table 5 at order 2, where A holds 1 and B holds 2. N1 takes 2, N2 takes
    ''' 3, and B moves to 4. Table 6 also has an order 2, and its X must not move.
    ''' </summary>
    <Fact>
    Public Sub CallRoutingEntriesAreInsertedAtTheirOrder()
        Dim strDb = NewDatabase(, "INSERT INTO CallRoutingEntries (call_routing_table_id, [order], pattern_name) VALUES (5, 1, 'A'), (5, 2, 'B'), (6, 2, 'X');")

        ' The data is the names, the order 2, the table 5, and one row per name. In each row the
        ' four numbers after the name land in ring_in_type_id, ring_in_device_id,
        ' ring_in_call_routing_table_id and moh_profile_id.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetCallRoutingData, 1001, New Object() {New Object() {"N1", "N2"}, 2, 5, New Object(,) {{"N1", 1, 7, 2, 3}, {"N2", 1, 7, 2, 3}}})

        ' The rows that already existed read 0 in those four columns, which separates them from
        ' the inserted pair.
        Assert.Equal("5|1|A|0|0|0|0 5|2|N1|1|7|2|3 5|3|N2|1|7|2|3 5|4|B|0|0|0|0 6|2|X|0|0|0|0",
                     Text(strDb, "SELECT call_routing_table_id, [order], pattern_name, ring_in_type_id, ring_in_device_id, ring_in_call_routing_table_id, moh_profile_id FROM CallRoutingEntries ORDER BY 1, 2"))
    End Sub

    ''' <summary>
    ''' Map 1, with keys L1 and L2 and one default key, is the source that new keyset maps copy.
    ''' Keyset maps 4 and 5 and DSS map 2 are added, then keyset map 4 and DSS map 2 are deleted
    ''' once Keysets rows point at them.
    ''' </summary>
    <Fact>
    Public Sub KeyMapsAreAddedWithTheirKeysAndDeletedWithTheirReferences()
        Dim strDb = NewDatabase(, "INSERT INTO KeysetKeyMaps (keyset_key_map_id) VALUES (1);" &
            "INSERT INTO KeysetKeyMapKeys (keyset_key_map_id, [order], field_value) VALUES (1, 1, 'L1'), (1, 2, 'L2');" &
            "INSERT INTO KeysetDefaultProgrammableKeys (keyset_key_map_id, keyset_default_programmable_key_id, type_id) VALUES (1, 1, 5);")

        ' Keyset maps copy key map 1 through the append queries; DSS maps get MetaDatabase.dss_keys keys.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetKeyMapData, KEY_MAP_KEYSET, New Object() {New Object() {4, 5}})
        ' The DSS map takes its keys from MetaDatabase, not from map 1.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetKeyMapData, KEY_MAP_DSS, New Object() {New Object() {2}})
        ' The filter keyset_key_map_id > 1 hides map 1's own keys, so only the copies are counted.
        Assert.Equal("4|1|L1 4|2|L2 5|1|L1 5|2|L2", Text(strDb, "SELECT keyset_key_map_id, [order], field_value FROM KeysetKeyMapKeys WHERE keyset_key_map_id > 1 ORDER BY 1, 2"))
        Assert.Equal("4|1|5 5|1|5", Text(strDb, "SELECT keyset_key_map_id, keyset_default_programmable_key_id, type_id FROM KeysetDefaultProgrammableKeys WHERE keyset_key_map_id > 1 ORDER BY 1"))
        ' Map 2 has sixty keys, and its highest order is 60.
        Assert.Equal("2|60|60", Text(strDb, "SELECT dss_key_map_id, count(*), max([order]) FROM DSSKeyMapKeys GROUP BY 1"))

        ' The Keysets rows are added only after the maps exist. Device 100 names 4, 5 and 2;
        ' device 101 names 5 and 4, and its 0 means no DSS map.
        Execute(strDb, "INSERT INTO Keysets (device_id, keyset_key_map_id, alternate_keyset_key_map_id, dss_key_map_id) VALUES (100, 4, 5, 2), (101, 5, 4, 0);")
        ' The keyset folder deletes map 4, and the DSS folder then deletes map 2. Each call takes
        ' a flat list of ids.
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveKeyMapData, KEY_MAP_KEYSET, New Object() {4})
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveKeyMapData, KEY_MAP_DSS, New Object() {2})

        ' Map 1 and map 5 both outlive the delete of map 4, with their keys and default keys.
        Assert.Equal("1 5", Text(strDb, "SELECT keyset_key_map_id FROM KeysetKeyMaps ORDER BY 1"))
        Assert.Equal("1 5", Text(strDb, "SELECT DISTINCT keyset_key_map_id FROM KeysetKeyMapKeys ORDER BY 1"))
        Assert.Equal("1 5", Text(strDb, "SELECT keyset_key_map_id FROM KeysetDefaultProgrammableKeys ORDER BY 1"))
        ' Deleting map 2 leaves no DSS map and no DSS keys at all.
        Assert.Equal("0|0", Text(strDb, "SELECT (SELECT count(*) FROM DSSKeyMaps), (SELECT count(*) FROM DSSKeyMapKeys)"))
        ' Each of the three Keysets columns is cleared on its own where it held a deleted map. So
        ' device 100 keeps its alternate 5, and device 101 loses only its alternate 4.
        Assert.Equal("100|0|5|0 101|5|0|0", Text(strDb, "SELECT device_id, keyset_key_map_id, alternate_keyset_key_map_id, dss_key_map_id FROM Keysets ORDER BY 1"))
    End Sub

    ''' <summary>
    ''' The pattern repeats in the next tests: add ids 1 and 2 from a nested list, point two rows at
    ''' them, delete id 2 from a flat list. Only the row that named 2 is reset to 0.
    ''' </summary>
    <Fact>
    Public Sub IPCallConfigurationsAreAddedAndDeletedWithTheirReferences()
        Dim strDb = NewDatabase()

        TaskSucceeds(strDb, AcsTaskId.kTaskGetIPVCPhoneSetData, 0, New Object() {New Object() {1, 2}})
        ' The referencing rows are added after the configurations exist and before the delete, so
        ' the delete has something to clear.
        Execute(strDb, "INSERT INTO IPDevices (device_id, call_configuration_id) VALUES (100, 2), (101, 1);")
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveIPVCPhoneSetData, 0, New Object() {2})

        Assert.Equal("1", Text(strDb, "SELECT call_configuration_id FROM IPCallConfigurations"))
        Assert.Equal("100|0 101|1", Text(strDb, "SELECT device_id, call_configuration_id FROM IPDevices ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub SIPGatewaysAreAddedAndDeletedWithTheirReferences()
        ' Same add, reference and delete steps as the IP call configurations, here for SIP
        ' gateways and the SIPTranslators that name them.
        Dim strDb = NewDatabase()

        TaskSucceeds(strDb, AcsTaskId.kTaskGetGatewayData, 0, New Object() {New Object() {1, 2}})
        Execute(strDb, "INSERT INTO SIPTranslators (device_id, sip_gateway_id) VALUES (100, 2), (101, 1);")
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveGatewayData, 0, New Object() {2})

        Assert.Equal("1", Text(strDb, "SELECT sip_gateway_id FROM SIPGateways"))
        Assert.Equal("100|0 101|1", Text(strDb, "SELECT device_id, sip_gateway_id FROM SIPTranslators ORDER BY 1"))
    End Sub

    ''' <summary>
    ''' Here no other table refers to these ids. Adding 1, 2 and 3 and then deleting 1 and 3 leaves
    ''' only 2.
    ''' </summary>
    <Fact>
    Public Sub EchoCancellerConfigurationsAreAddedAndDeleted()
        Dim strDb = NewDatabase()

        TaskSucceeds(strDb, AcsTaskId.kTaskGetEchoCancellerConfigData, 0, New Object() {New Object() {1, 2, 3}})
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveEchoCancellerConfigData, 0, New Object() {1, 3})

        Assert.Equal("2", Text(strDb, "SELECT * FROM EchoCancellerConfigurations"))
    End Sub

    ''' <summary>
    ''' Profile 2 is named both by a call routing entry and by trunk group 100. Deleting it clears
    ''' both, while trunk group 101 keeps profile 1.
    ''' </summary>
    <Fact>
    Public Sub MoHProfilesAreAddedAndDeletedWithTheirReferences()
        Dim strDb = NewDatabase()

        TaskSucceeds(strDb, AcsTaskId.kTaskGetMOHProfileData, 0, New Object() {New Object() {1, 2}})
        Execute(strDb, "INSERT INTO CallRoutingEntries (call_routing_table_id, [order], moh_profile_id) VALUES (1, 1, 2);" &
                "INSERT INTO TrunkGroups (device_id, moh_profile_id) VALUES (100, 2), (101, 1);")
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveMOHProfileData, 0, New Object() {2})

        Assert.Equal("1", Text(strDb, "SELECT moh_profile_id FROM MusicOnHoldProfiles"))
        Assert.Equal("0", Text(strDb, "SELECT moh_profile_id FROM CallRoutingEntries"))
        Assert.Equal("100|0 101|1", Text(strDb, "SELECT device_id, moh_profile_id FROM TrunkGroups ORDER BY 1"))
    End Sub

    ''' <summary>
    ''' Station 100 names MoH 2 in two of its three columns and MoH 1 in the holding column. Only
    ''' the columns that held 2 are cleared.
    ''' </summary>
    <Fact>
    Public Sub FileBasedMoHsAreAddedAndDeletedWithTheirReferences()
        Dim strDb = NewDatabase()

        TaskSucceeds(strDb, AcsTaskId.kTaskGetMoHFileData, 0, New Object() {New Object() {1, 2}})
        Execute(strDb, "INSERT INTO Stations (device_id, afc_camped_on_to_this_dev_fbmoh_id, afc_holding_for_this_dev_fbmoh_id, afc_ringing_this_dev_fbmoh_id) VALUES (100, 2, 1, 2);")
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveMoHFileData, 0, New Object() {2})

        Assert.Equal("1", Text(strDb, "SELECT * FROM FileBasedMOH"))
        Assert.Equal("0|1|0", Text(strDb, "SELECT afc_camped_on_to_this_dev_fbmoh_id, afc_holding_for_this_dev_fbmoh_id, afc_ringing_this_dev_fbmoh_id FROM Stations"))
    End Sub

    ''' <summary>
    ''' Password 2 has two folder-access rows and one menu-access row. Deleting it removes all three
    ''' rows and clears user 10's password_id, while user 11 keeps 1.
    ''' </summary>
    <Fact>
    Public Sub SystemAccountsAreAddedAndDeletedWithTheirReferences()
        Dim strDb = NewDatabase()

        TaskSucceeds(strDb, AcsTaskId.kTaskInsertSystemAccount, 0, New Object() {New Object() {1, 2}})
        Execute(strDb, "INSERT INTO PasswordsSystemFolderAccess VALUES (2), (1), (2); INSERT INTO PasswordsSystemMenuAccess VALUES (2);" &
                "INSERT INTO Users (user_id, password_id) VALUES (10, 2), (11, 1);")
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteSystemAccount, 0, New Object() {2})

        Assert.Equal("1", Text(strDb, "SELECT password_id FROM PasswordsSystem"))
        ' group_concat over the remaining folder-access rows gives just "1".
        Assert.Equal("1|0", Text(strDb, "SELECT (SELECT group_concat(password_id) FROM PasswordsSystemFolderAccess), (SELECT count(*) FROM PasswordsSystemMenuAccess)"))
        Assert.Equal("10|0 11|1", Text(strDb, "SELECT user_id, password_id FROM Users ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub ConferencesAreAddedAndDeleted()
        Dim strDb = NewDatabase()

        ' Add three conference ids, delete 1 and 3; only 2 should be left.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetScheduledConferenceData, 0, New Object() {New Object() {1, 2, 3}})
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveScheduledConferenceData, 0, New Object() {1, 3})

        Assert.Equal("2", Text(strDb, "SELECT * FROM ConferenceAccessCodes"))
    End Sub

    <Fact>
    Public Sub UsersStepsAndDestinationsAreAddedAndDeleted()
        Dim strDb = NewDatabase(, "INSERT INTO Users (user_id) VALUES (1), (2);" &
            "INSERT INTO UserDestinations (user_id, [order], dest_type) VALUES (1, 1, 1), (1, 2, 2), (1, 3, 3);" &
            "INSERT INTO UserSteps VALUES (1, 1, 11), (1, 2, 12), (1, 3, 13); INSERT INTO UserContacts VALUES (1, 1, 'x'), (2, 1, 'y');")

        ' Ids 100 and 101 each get a UserStepDests row keyed 12 and 50. The next task deletes the
        ' (12, 50, 101) row and keeps the one for 100.
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveNewOfficeData, 0, New Object() {New Object() {100, 101}, 12, 50})
        TaskSucceeds(strDb, AcsTaskId.kTaskGetOfficeData, 0, New Object(,) {{12, 50, 101}})
        Assert.Equal("12|50|100", Text(strDb, "SELECT * FROM UserStepDests"))

        ' Deleting a step or a destination closes the gap in its user's order.
        TaskSucceeds(strDb, AcsTaskId.kTaskInitializeOfficeData, 0, New Object() {New Object(,) {{1, 2}}})
        ' Before these deletes, user 1 had steps 11, 12 and 13 and destinations of type 1, 2 and
        ' 3. Step order 2 and destination order 1 are deleted. Step 13 moves from 3 to 2, and the
        ' destinations of type 2 and 3 move to orders 1 and 2.
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveOfficeData, 0, New Object() {New Object(,) {{1, 1}}})
        Assert.Equal("1|1|11 1|2|13", Text(strDb, "SELECT * FROM UserSteps ORDER BY 2"))
        Assert.Equal("1|1|2 1|2|3", Text(strDb, "SELECT user_id, [order], dest_type FROM UserDestinations ORDER BY 2"))

        ' Deleting user 1 also removes its steps, destinations and contact x. User 2 and its
        ' contact y stay.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeleteOfficeData, 0, New Object() {1})
        Assert.Equal("2|0|0|y", Text(strDb, "SELECT (SELECT group_concat(user_id) FROM Users), (SELECT count(*) FROM UserSteps), (SELECT count(*) FROM UserDestinations), (SELECT group_concat(contact) FROM UserContacts)"))
    End Sub

    <Fact>
    Public Sub DHCPRangesStaticAddressesOptionsAndTagsAreDeletedWithTheirReferences()
        Dim strDb = NewDatabase(, "INSERT INTO DHCPIPAddressRanges VALUES (10, 1), (11, 2), (12, 3), (13, 4);" &
            "INSERT INTO DHCPServerStaticIPAddresses VALUES (20, 1), (21, 2); INSERT INTO DHCPServerElderixTags VALUES (1), (2);" &
            "INSERT INTO DHCPServerOptions VALUES (1, 3, 2, 11, 0), (2, 3, 3, 0, 20), (3, 3, 1, 0, 0);")

        ' Range orders are unique in the whole table, so the later ranges move up.
        TaskSucceeds(strDb, AcsTaskId.kTaskInsertDHCPServer, 0, New Object() {New Object(,) {{11, 2}, {12, 3}}})
        ' Ranges 11 and 12 (orders 2 and 3) are deleted, so range 13 moves from order 4 to order
        ' 2.
        Assert.Equal("10|1 13|2", Text(strDb, "SELECT * FROM DHCPIPAddressRanges ORDER BY 1"))
        ' The next three checks come only after both deletes, so they show the combined result,
        ' not which delete changed which row.
        TaskSucceeds(strDb, AcsTaskId.kTaskInsertIPConnection, 0, New Object() {20})
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveIPConnectionData, 0, New Object() {2})
        ' Static address 20 is gone. Address 21 stays, but its second column, which held 2, now
        ' reads 0.
        Assert.Equal("21|0", Text(strDb, "SELECT * FROM DHCPServerStaticIPAddresses"))
        Assert.Equal("1", Text(strDb, "SELECT * FROM DHCPServerElderixTags"))
        Assert.Equal("3", Text(strDb, "SELECT option_definition_id FROM DHCPServerOptions"))
        ' This last task deletes option 3, the only option left, which empties the table.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetIPConnectionData, 0, New Object() {3})
        Assert.Equal("0", Scalar(strDb, "SELECT count(*) FROM DHCPServerOptions"))
    End Sub

    <Fact>
    Public Sub DHCPServerConfigurationIsRefreshedFromTheRegisteredDefaultDatabase()
        ' A fresh folder per test keeps its registry entries away from other tests and other runs.
        Dim strRegistry = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim strBin = AppDomain.CurrentDomain.BaseDirectory
        Dim strDb = NewDatabase("Default.accdb", "DELETE FROM DHCPServerSettings; INSERT INTO DHCPServerOptions (option_definition_id, option_id) VALUES (5, 6);")
        ' ProductStandIn.exe is started with the same MONO_REGISTRY_PATH as the later run, so what
        ' it registers under the v639 folder is what the library reads.
        Run(IO.Path.Combine(strBin, "ProductStandIn.exe"), "register 6.3.9.0 " & IO.Path.Combine(strRegistry, "v639"), strRegistry)

        ' The caller runs the task with the product's registry, where the library finds the folder.
        Dim strOut = Run(IO.Path.Combine(strBin, "DBServerExample.exe"), strDb & " kTaskGetBoardRelatedIPConnectionSlots 0 x", strRegistry)

        ' Run already throws on a non-zero exit. This checks what the program printed: stdout and
        ' stderr together, trimmed.
        Assert.Equal("0", strOut.Trim())
        ' The settings row removed at setup is back, and the option inserted at setup is gone.
        Assert.Equal("1|0", Scalar(strDb, "SELECT (SELECT count(*) FROM DHCPServerSettings), (SELECT count(*) FROM DHCPServerOptions)"))

        ' A database of a version with no folder of its own takes the highest one below it.
        Execute(strDb, "UPDATE VersionDatabase SET build_id = 1; DELETE FROM DHCPServerSettings")
        ' After build_id is changed, the same command must again refill DHCPServerSettings.
        Assert.Equal("0", Run(IO.Path.Combine(strBin, "DBServerExample.exe"), strDb & " kTaskGetBoardRelatedIPConnectionSlots 0 x", strRegistry).Trim())
        Assert.Equal("1", Scalar(strDb, "SELECT count(*) FROM DHCPServerSettings"))
    End Sub

    <Fact>
    Public Sub VoiceProcessorDefaultsFillTheSingleRowTablesOnce()
        Dim strDb = NewDatabase(, "INSERT INTO AVDAP (voice_mail_type) VALUES (0);" &
            "INSERT INTO FeatureCodesStaticInformation VALUES (468, 40); INSERT INTO FeatureCodes (device_id, logical_number_id) VALUES (77, 40);")

        ' The task runs twice. The counts below must still be one per table, which shows the
        ' second run adds no rows.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetGlobalData, 0, New Object() {3, 0})
        TaskSucceeds(strDb, AcsTaskId.kTaskGetGlobalData, 0, New Object() {3, 0})

        ' Each table gets one row, keyed 1, and only while it is empty.
        For Each strTable In {"SubscriberStatistics", "TimersAndLimitsAVDAP", "ReportsAVDAP", "SMDRAVDAP", "MaintenanceAVDAP", "FaxOnDemand",
                              "DTMFDetection", "VoiceMail", "AutoAttendant", "NetworkingAVDAP", "AVDAPInformation", "DiskStatistics"}
            Assert.Equal("1", Scalar(strDb, "SELECT count(*) FROM " & strTable))
        Next
        Assert.Equal("1|1|1", Text(strDb, "SELECT (SELECT maintenance_avdap_id FROM MaintenanceAVDAP), (SELECT logo_document_id FROM FaxOnDemand), (SELECT system_administrator_mailbox_id FROM AVDAPInformation)"))
        ' AVDAP changes from 0 to 3, the same 3 the task was given. The 77 is the device of
        ' feature code 40, which is the logical number FeatureCodesStaticInformation pairs with
        ' 468.
        Assert.Equal("3|3|1|77", Text(strDb, "SELECT (SELECT voice_mail_type FROM AVDAP), (SELECT os FROM VersionAVDAP), (SELECT auto_print_day FROM ReportsAVDAP), (SELECT amis_outgoing_access FROM NetworkingAVDAP)"))
    End Sub

    <Fact>
    Public Sub GenericTablesAddAndDeleteInOrder()
        Dim strDb = NewDatabase(, "INSERT INTO HuntGroupMembers VALUES (100, 1, 301), (100, 2, 302), (101, 1, 301);" &
            "INSERT INTO DHCPIPAddressRanges VALUES (10, 1), (11, 2), (12, 3);")

        ' Folder 1012 is given -1 for the order and adds supervisors 201 and 202 for key 100.
        ' Folder 1010 inserts members 401 and 402 at order 2 of group 100, which pushes 302 from 2
        ' to 4. Group 101 keeps its order 1.
        TaskSucceeds(strDb, AcsTaskId.kTaskInitializeData, 1012, New Object() {New Object() {201, 202}, -1, 100})
        TaskSucceeds(strDb, AcsTaskId.kTaskInitializeData, 1010, New Object() {New Object() {401, 402}, 2, 100})
        Assert.Equal("100|1|301 100|2|401 100|3|402 100|4|302 101|1|301", Text(strDb, "SELECT * FROM HuntGroupMembers ORDER BY 1, 2"))

        ' An ordered delete closes the gap within the key's group, the unique-order one in the whole table.
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveNewData, 1010, New Object() {New Object(,) {{100, 1}, {100, 3}}, 0})
        TaskSucceeds(strDb, AcsTaskId.kTaskSaveNewData, 1012, New Object() {New Object(,) {{100, 201}}, -1})
        TaskSucceeds(strDb, AcsTaskId.kTaskGetAllScheduleNumbers, 1007, New Object() {New Object(,) {{10, 1}}, 0})
        Assert.Equal("100|1|401 100|2|302 101|1|301", Text(strDb, "SELECT * FROM HuntGroupMembers ORDER BY 1, 2"))
        Assert.Equal("100|202", Text(strDb, "SELECT * FROM HuntGroupSupervisors"))
        Assert.Equal("11|1 12|2", Text(strDb, "SELECT * FROM DHCPIPAddressRanges ORDER BY 1"))
    End Sub

    ''' <summary>
    ''' The extra tag column gives each row a name, so a reorder can be seen. Device 7 has a to d at
    ''' orders 1 to 4; device 8 has y and z.
    ''' </summary>
    Private Const ROUTE_SETS As String = "ALTER TABLE SIPRouteSets ADD COLUMN tag TEXT;" &
        "INSERT INTO SIPRouteSets VALUES (7, 1, 'a'), (7, 2, 'b'), (7, 3, 'c'), (7, 4, 'd'), (8, 1, 'y'), (8, 2, 'z');"
    ''' <summary>
    ''' Each row reads as tag plus order, in device and then order sequence, as in "a1 b2".
    ''' </summary>
    Private Const ROUTE_SET_ORDER As String = "SELECT group_concat(tag || [order], ' ') FROM (SELECT * FROM SIPRouteSets ORDER BY device_id, [order])"

    <Fact>
    Public Sub TrunkDescriptionReorderMovesTheEntryAtTheOldPositionToTheNew()
        Dim strDb = NewDatabase(, ROUTE_SETS)

        ' Each row of the data is device, new position, old position, all zero-based. {7, 0, 2}
        ' moves c from 2 to 0. {8, 0, 1} swaps y and z.
        TaskSucceeds(strDb, AcsTaskId.kTaskGetTrunkDescription, 1022, New Object(,) {{7, 0, 2}, {7, 3, 1}, {8, 0, 1}})

        ' As DBServer reorders SIPRouteSets: c moves to 0 (c a b d), then a moves to 3 (c b d a).
        Assert.Equal("c1 b2 d3 a4 z1 y2", Scalar(strDb, ROUTE_SET_ORDER))
    End Sub

    <Fact>
    Public Sub TrunkDescriptionReorderPastTheLastEntryRollsBackEveryRow()
        Dim strDb = NewDatabase(, ROUTE_SETS)
        ' TaskResult fills this list through its ByRef parameter.
        Dim boxes As List(Of String) = Nothing

        ' The second move names old position 5, past device 7's last entry at 3.
        Dim nResult = TaskResult(strDb, AcsTaskId.kTaskGetTrunkDescription, 1022, New Object(,) {{7, 0, 2}, {7, 5, 1}}, boxes)

        Assert.Single(boxes)
        Assert.NotEqual(0, nResult)
        ' The first, valid move is undone too, so both devices read exactly as they were set up.
        Assert.Equal("a1 b2 c3 d4 y1 z2", Scalar(strDb, ROUTE_SET_ORDER))
    End Sub

    <Fact>
    Public Sub PhoneApplicationsAndProfilesAreDeletedWithTheirReferences()
        Dim strDb = NewDatabase(, "INSERT INTO PhoneApplications VALUES (1), (2), (3); INSERT INTO PhoneApplicationProfiles VALUES (10), (11);" &
            "INSERT INTO PhoneApplicationProfileApplications VALUES (1, 10), (2, 10), (2, 11);" &
            "INSERT INTO Keysets (device_id, application_profile_id) VALUES (100, 10), (101, 11);")

        ' Deleting application 2 removes its links to profiles 10 and 11, and the link from
        ' application 1 to profile 10 stays.
        TaskSucceeds(strDb, AcsTaskId.kTaskInsertPhoneApplication, 0, New Object() {2})
        Assert.Equal("1 3", Text(strDb, "SELECT * FROM PhoneApplications ORDER BY 1"))
        Assert.Equal("1|10", Text(strDb, "SELECT * FROM PhoneApplicationProfileApplications"))

        ' Deleting profile 10 removes its last link, (1, 10), and clears keyset 100. Keyset 101
        ' keeps profile 11.
        TaskSucceeds(strDb, AcsTaskId.kTaskDeletePhoneApplication, 0, New Object() {10})
        Assert.Equal("11", Text(strDb, "SELECT * FROM PhoneApplicationProfiles"))
        Assert.Equal("0", Scalar(strDb, "SELECT count(*) FROM PhoneApplicationProfileApplications"))
        Assert.Equal("100|0 101|11", Text(strDb, "SELECT device_id, application_profile_id FROM Keysets ORDER BY 1"))
    End Sub

End Class
