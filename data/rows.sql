-- Rows the code reads by name and needs present in every 6.3.9 database (empty.accdb).

INSERT INTO "VersionDatabase" ("product", "major_version", "minor_version", "db_version", "build_id", "minor_change", "release", "Version") VALUES
(64, 6, 3, 9, 0, 0, 0, 639);

INSERT INTO "VersionCP" ("Product", "Version") VALUES
(64, 639);

INSERT INTO "VersionAVDAP" ("os") VALUES
('6');

INSERT INTO "MetaDatabase" ("meta_database_id", "abs_pattern_table_size", "advanced_conferencing_ad_hoc_party_limit", "advanced_conferencing_concurrent_channel_limit", "agent_ids", "agent_ids_per_hunt_group", "aliases", "area_codes", "bri_boards", "call_cost_factors", "call_cost_rates", "call_cost_tables", "call_keys", "call_logging_entries", "call_routing_table_size", "call_routing_tables", "class_of_services", "cos_pattern_table_size", "dial_pattern_table_size", "dial_rules", "dnd_messages", "dsp_versions", "dsps", "dss_acp_keys", "dss_key_maps", "dss_keys", "emergency_numbers", "extended_area_codes", "extension_list_extensions", "facility_group_dial_rules", "facility_groups", "far_end_decoupling", "feature_codes", "forced_account_codes", "freeze_zones", "hardware_boards", "home_area_codes", "hunt_groups", "ip_call_configurations", "ip_voice_channels", "isdn_ports", "keyset_key_maps", "keyset_keys", "keyset_volumes", "near_end_decoupling", "network_groups", "npa_table_entries", "off_node_devices", "office_codes", "page_ports", "page_zones", "passwords", "phantom_devices", "pnn_hyphen_table_entries", "pnn_hyphenation_indices", "pnn_hyphenation_tables", "primary_rate_boards", "reminder_messages", "remote_nodes", "route_group_facility_groups", "route_groups", "single_line_programmable_keys", "sip_gateways", "sip_peer_trunks", "slc_aisn_filters", "slc_bfir_filters", "slc_biir_filters", "slc_gr_filters", "slc_gx_filters", "slc_rf_filters", "slc_xf_filters", "slc_zf_filters", "slm4_boards", "socket_max_desktop_oai", "socket_max_level2_oai", "socket_max_message_print", "socket_max_smdr", "socket_max_system_monitor", "spids", "standard_account_codes", "station_forwarding_paths", "station_programmable_keys", "station_speed_dial_numbers", "station_trunk_devices", "system_forwarding_paths", "system_forwarding_points", "system_speed_dial_numbers", "t1_boards", "t1_error_conditions", "trunk_groups", "user_destinations", "user_extension_lists", "user_step_destinations", "users_groups", "wildcard_table_size", "wildcards") VALUES
(1, 100, 8, 32, 1000, 100, 100, 100, 16, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 16, 120, 100, 60, 100, 100, 100, 100, 100, 100, 0, 100, 100, 100, 100, 300, 100, 64, 100, 100, 60, 100, 100, 100, 100, 3000, 100, 100, 100, 100, 250, 100, 100, 100, 16, 100, 99, 100, 100, 10, 100, 250, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 10, 100, 100, 100, 100, 100, 100, 60, 10, 100, 100, 100, 100, 16, 100, 100, 8, 100, 8, 100, 100, 100);

INSERT INTO "MetaDatabaseAVDAP" ("meta_database_avdap_id", "digit_translation_inputs", "star_entries", "uvm_enhanced_email_synchronization_mailbox_limit") VALUES
(1, 12, 10, 100);

INSERT INTO "HierarchyFolders" ("folder_type", "table_name") VALUES
(95, 'DSSKeyMaps'),
(96, 'KeysetKeyMaps'),
(665, 'DSSKeyMapsACP'),
(1001, 'CallRoutingEntries'),
(1002, 'UserGroupAllowedOfficeCodes'),
(1003, 'UserDestinations'),
(1004, 'UserSteps'),
(1005, 'UserStepDests'),
(1006, 'UserContacts'),
(1007, 'DHCPIPAddressRanges'),
(1008, 'DHCPServerStaticIPAddresses'),
(1009, 'DHCPServerOptions'),
(1010, 'HuntGroupMembers'),
(1011, 'HuntGroupACDAgentIDs'),
(1012, 'HuntGroupSupervisors'),
(1013, 'UserExtensionListExtensions'),
(1014, 'UserExtensionListAgentIDExtensions'),
(1015, 'FacilityGroupOutgoingAccess'),
(1016, 'ForwardingPoints'),
(1017, 'StandardAccountCodes'),
(1018, 'SpeedDialNumbers'),
(1019, 'ConferenceAccessCodes'),
(1020, 'COTrunkGroupAbsorbedPatterns'),
(1021, 'SIPAlternateIPAddressFQDN'),
(1022, 'SIPRouteSets'),
(1023, 'DeviceOrdering');

INSERT INTO "StaticAccessTables" ("TableName") VALUES
('VersionDatabase'),
('VersionCP'),
('VersionAVDAP'),
('MetaDatabase'),
('MetaDatabaseAVDAP'),
('HierarchyFolders'),
('StaticAccessTables'),
('FieldDefaults'),
('StringTable'),
('FeatureCodesStaticInformation'),
('SocketConnectionsStaticInformation'),
('DeviceTypeInformation'),
('CleanUpAccountCodes'),
('CleanUpBoards'),
('CleanUpDHCPIPAddressRanges'),
('CleanUpDHCPServerElderixTags'),
('CleanUpDHCPServerStaticIPAddresses'),
('CleanUpDevices'),
('CleanUpFileBasedMoHs'),
('CleanUpIPCallConfigurations'),
('CleanUpKeymapsDSS'),
('CleanUpKeymapsDSSACP'),
('CleanUpKeymapsKeyset'),
('CleanUpMusicOnHoldProfiles'),
('CleanUpPhoneApplicationProfiles'),
('CleanUpPhoneApplications'),
('CleanUpSIPGateways'),
('CleanUpSpeedDials'),
('CleanUpSystemAccounts');

INSERT INTO "FieldDefaults" ("table_name", "field_name", "default_expression", "default_different_flag") VALUES
('Devices', 'description', '', 0),
('Devices', 'username', '', 0);

-- A station's own rows (Stations, Keysets, its keys, speed dials, forwarding, ports) are not listed:
-- the handlers delete them, and SwapReferences (phantom switching) must leave them in place.
INSERT INTO "CleanUpDevices" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('ACDAgentIDs', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Applications', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Applications', 'alternate_message_source_device_id', 'LookUp', NULL, NULL, NULL, 'Me'),
('Applications', 'attendant_device_id', 'Default', 0, NULL, NULL, NULL),
('Applications', 'transfer_recall_destination_device_id', 'LookUp', NULL, NULL, NULL, 'Me'),
('Applications_EM', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Bchannels', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('CallConfigurationsIP', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('CallConfigurationsPCMA', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('CallRoutingAnnouncements', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('CallRoutingEntries', 'ring_in_device_id', 'Default', 0, NULL, NULL, NULL),
('COTrunkGroupAbsorbedPatterns', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupDayAnswerAccessList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupDayAnswerAccessList', 'co_trunk_group_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupDayMultipleRingInList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupDayMultipleRingInList', 'co_trunk_group_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupNightAnswerAccessList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupNightAnswerAccessList', 'co_trunk_group_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupNightMultipleRingInList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroupNightMultipleRingInList', 'co_trunk_group_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DeviceDayClassOfServices', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DeviceDayGreetings', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DeviceDigitTranslation', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DeviceNightClassOfServices', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DeviceNightGreetings', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DeviceOrdering', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DIDs', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('DSSKeyMapKeys', 'field_device_id', 'Default', 0, 'type_id', 0, NULL),
('DSSKeyMapKeysACP', 'field_device_id', 'Default', 0, 'type_id', 0, NULL),
('DSSsACP', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('EAndMs', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('EmergencyDayOutgoingAccessList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('EmergencyDayOutgoingAccessList', 'group_device_id', 'Delete', NULL, NULL, NULL, NULL),
('EmergencyNightOutgoingAccessList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('EmergencyNightOutgoingAccessList', 'group_device_id', 'Delete', NULL, NULL, NULL, NULL),
('FacilityGroupDialRules', 'facility_group_id', 'Delete', NULL, NULL, NULL, NULL),
('FacilityGroupOutgoingAccess', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('FacilityGroupOutgoingAccess', 'facility_group_id', 'Delete', NULL, NULL, NULL, NULL),
('FaxDocuments', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('FeatureCodes', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('ForwardingPoints', 'device_id', 'Default', 1, NULL, NULL, NULL),
('GroundStarts', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('HuntGroupACDAgentIDs', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('HuntGroupMembers', 'member_device_id', 'Delete', NULL, NULL, NULL, NULL),
('HuntGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('HuntGroups', 'recall_device_id', 'Default', 0, NULL, NULL, NULL),
('HuntGroupSupervisors', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('HuntGroupSupervisors', 'supervisor_device_id', 'Delete', NULL, NULL, NULL, NULL),
('IPConnections', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('IPConnections', 'network_group_device_id', 'LookUp', NULL, NULL, NULL, 'NetworkingNetworkGroup'),
('IPConnectionsOffNode', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('IPDevices', 'network_group_device_id', 'LookUp', NULL, NULL, NULL, 'DefaultNetworkGroup'),
('IPNetworkConfigurations', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('IVRBaseConfiguration', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('KeysetDefaultProgrammableKeys', 'field_device_id', 'Default', 0, 'type_id', 0, NULL),
('KeysetKeyMapKeys', 'field_device_id', 'Default', 0, 'type_id', 0, NULL),
('Keysets', 'data_port_device_id', 'Default', 0, NULL, NULL, NULL),
('LocalMailboxAlternateCascadeLevels', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('LocalMailboxes', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('LocalMailboxes', 'message_notification_station_id', 'Default', 0, NULL, NULL, NULL),
('LocalMailboxPrimaryCascadeLevels', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('LoopStarts', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Mailboxes', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('MFCs', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('MGCPEndpoints', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('MGCPEndpoints', 'mgcp_gateway_device_id', 'Delete', NULL, NULL, NULL, NULL),
('MGCPGateways', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Modems', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('NetworkGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('NodeIPConnectionGroup', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('NodeNodeTrunkGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Nodes', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('NodesAVDAP', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('NodeTrunkGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('NodeTrunkGroups', 'trunk_group_device_id', 'Default', 0, NULL, NULL, NULL),
('OffNodeHuntGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('OffNodeMailboxes', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('OffNodeStations', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('PagePorts', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('PageZones', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SerialPorts', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPAlternateIPAddressFQDN', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPDevices', 'sip_device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPKeyset', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPMBDevices', 'sip_device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPMBDevices', 'message_notification_station_id', 'Default', 0, NULL, NULL, NULL),
('SIPRouteSets', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPTranslators', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPTranslators', 'network_group_device_id', 'LookUp', NULL, NULL, NULL, 'DefaultNetworkGroup'),
('SIPTrunks', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPVMApps', 'sip_vm_device_id', 'Delete', NULL, NULL, NULL, NULL),
('SIPVMApps', 'attendant_device_id', 'Default', 0, NULL, NULL, NULL),
('SIPVMApps', 'transfer_recall_destination_device_id', 'Default', 0, NULL, NULL, NULL),
('STAREntries', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('STARs', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('StationProgrammableKeys', 'field_device_id', 'Default', 0, 'type_id', 0, NULL),
('Stations', 'agent_help_device_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'alternate_message_source_device_id', 'LookUp', NULL, NULL, NULL, 'Me'),
('Stations', 'attendant_device_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'emergency_device_id', 'LookUp', NULL, NULL, NULL, 'UnusedTrunkGroup'),
('Stations', 'message_center_device_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'outgoing_device_id', 'LookUp', NULL, NULL, NULL, 'UnusedTrunkGroup'),
('Stations', 'transfer_recall_destination_device_id', 'LookUp', NULL, NULL, NULL, 'Me'),
('Stations', 'voice_mail_device_id', 'Default', 0, NULL, NULL, NULL),
('StationsVolatile', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('StationsVolatile', 'active_hot_desk_device_id', 'Default', 0, NULL, NULL, NULL),
('TrunkGroupDayOutgoingAccessList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('TrunkGroupDayOutgoingAccessList', 'trunk_group_id', 'Delete', NULL, NULL, NULL, NULL),
('TrunkGroupNightOutgoingAccessList', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('TrunkGroupNightOutgoingAccessList', 'trunk_group_id', 'Delete', NULL, NULL, NULL, NULL),
('TrunkGroups', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('Trunks', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('UserExtensionListAgentIDExtensions', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('UserExtensionListAgentIDExtensions', 'user_extension_list_id', 'Delete', NULL, NULL, NULL, NULL),
('UserExtensionListExtensions', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('UserExtensionListExtensions', 'user_extension_list_id', 'Delete', NULL, NULL, NULL, NULL),
('UserStepDests', 'device_id', 'Delete', NULL, NULL, NULL, NULL),
('UserStepDests', 'trunk_group_id', 'Delete', NULL, NULL, NULL, NULL);

INSERT INTO "CleanUpBoards" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('Applications', 'afc_camped_on_to_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('Applications', 'afc_holding_for_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('Applications', 'afc_ringing_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('BRIDailyErrorCounts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('BRIHourlyErrorCounts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('BRIPorts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('BRIPortsInfo', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('BRITei', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('COTrunkGroups', 'afc_camped_on_to_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('DSPs', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('E1MfcR2', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('HuntGroups', 'afc_camped_on_to_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('HuntGroups', 'afc_ringing_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('IPBoards', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('IPVoiceChannels', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('ISDNPorts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('MusicOnHoldProfiles', 'music_on_hold_board_id', 'Default', 0, NULL, NULL, NULL),
('Nodes', 'afc_camped_on_to_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('NodeTrunkGroups', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('OptionsBoards', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('PortFolders', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('PortsErrorUpdate', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('PortsInfo', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('PRIPorts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('RouteGroups', 'afc_camped_on_to_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'afc_camped_on_to_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'afc_holding_for_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'afc_ringing_this_dev_board_id', 'Default', 0, NULL, NULL, NULL),
('T1CallType', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('T1DailyErrorCounts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('T1E1Ports', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('T1HourlyErrorCounts', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('T1ISDNBoards', 'board_id', 'Delete', NULL, NULL, NULL, NULL),
('TrunkGroups', 'audio_on_transfer_board_id', 'Default', 0, NULL, NULL, NULL),
('TrunkGroups', 'audio_on_transfer_hold_board_id', 'Default', 0, NULL, NULL, NULL),
('TrunkGroups', 'audio_on_transfer_to_hold_board_id', 'Default', 0, NULL, NULL, NULL),
('TrunkGroups', 'music_on_hold_board_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpSpeedDials" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('KeysetDefaultProgrammableKeys', 'field_system_speed_dial_id', 'Default', 0, 'type_id', 0, NULL),
('StationProgrammableKeys', 'field_system_speed_dial_id', 'Default', 0, 'type_id', 0, NULL);

INSERT INTO "CleanUpAccountCodes" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('Stations', 'standard_account_code_id', 'Default', 0, 'account_code_type_id', 0, NULL);

INSERT INTO "CleanUpKeymapsDSS" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('Keysets', 'dss_key_map_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpKeymapsKeyset" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('Keysets', 'alternate_keyset_key_map_id', 'Default', 0, NULL, NULL, NULL),
('Keysets', 'keyset_key_map_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpKeymapsDSSACP" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('DSSsACP', 'dss_key_map_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpIPCallConfigurations" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('IPDevices', 'call_configuration_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpSIPGateways" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('SIPTranslators', 'sip_gateway_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpMusicOnHoldProfiles" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('CallRoutingEntries', 'moh_profile_id', 'Default', 0, NULL, NULL, NULL),
('TrunkGroups', 'moh_profile_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpFileBasedMoHs" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('Stations', 'afc_camped_on_to_this_dev_fbmoh_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'afc_holding_for_this_dev_fbmoh_id', 'Default', 0, NULL, NULL, NULL),
('Stations', 'afc_ringing_this_dev_fbmoh_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpSystemAccounts" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('PasswordsSystemFolderAccess', 'password_id', 'Delete', NULL, NULL, NULL, NULL),
('PasswordsSystemMenuAccess', 'password_id', 'Delete', NULL, NULL, NULL, NULL),
('Users', 'password_id', 'Default', 0, NULL, NULL, NULL);

INSERT INTO "CleanUpPhoneApplications" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('PhoneApplicationProfileApplications', 'application_id', 'Delete', NULL, NULL, NULL, NULL);

INSERT INTO "CleanUpPhoneApplicationProfiles" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('Keysets', 'application_profile_id', 'Default', 0, NULL, NULL, NULL),
('PhoneApplicationProfileApplications', 'application_profile_id', 'Delete', NULL, NULL, NULL, NULL);

INSERT INTO "CleanUpDHCPIPAddressRanges" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('DHCPServerOptions', 'ip_address_range_id', 'Delete', NULL, NULL, NULL, NULL);

INSERT INTO "CleanUpDHCPServerStaticIPAddresses" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('DHCPServerOptions', 'static_ip_address_id', 'Delete', NULL, NULL, NULL, NULL);

INSERT INTO "CleanUpDHCPServerElderixTags" ("table_name", "field_name", "Action", "Default", "dependant_field_name", "dependant_field_default", "LookUp") VALUES
('DHCPServerStaticIPAddresses', 'elderix_tag_id', 'Default', 0, NULL, NULL, NULL);


-- The extension space of the device types dialed like a station: a new device's extension must not
-- clash with theirs (GetFirstValidExtension, for the modem that the other platform's conversion adds).
INSERT INTO "DeviceTypeInformation" ("device_type", "Espace") VALUES
(119, 1), (120, 1), (129, 1), (131, 1), (133, 1), (138, 1), (578, 1), (721, 1), (741, 1), (742, 1), (890, 1), (1058, 1), (1107, 1);
