-- The 6.3.9 database: every table the two parts name. Access type names; the DAO stand-in maps them.
-- Leading columns follow the order the code reads by position (AddGenericTable, Del_GenericTable, Fields(0..2)).

CREATE TABLE "85X8FarEndDecouplingValues" (
  "order" SHORT DEFAULT 0
);
CREATE TABLE "85X8NearEndDecouplingValues" (
  "85x8_near_end_decoupling_value" LONG DEFAULT 0,
  "order" SHORT DEFAULT 0
);
CREATE TABLE ACDAgentIDs (
  device_id LONG DEFAULT 0
);
CREATE TABLE AdministrationConsole (
  ad_con_id LONG DEFAULT 0
);
CREATE TABLE Applications (
  device_id LONG DEFAULT 0,
  afc_camped_on_to_this_dev_board_id LONG DEFAULT 0,
  afc_holding_for_this_dev_board_id LONG DEFAULT 0,
  afc_ringing_this_dev_board_id LONG DEFAULT 0,
  alternate_message_source_device_id LONG DEFAULT 0,
  attendant_device_id LONG DEFAULT 0,
  transfer_recall_destination_device_id LONG DEFAULT 0
);
CREATE TABLE Applications_EM (
  device_id LONG DEFAULT 0
);
CREATE TABLE AppSuiteConfigurations (
  appsuite_configurations_id LONG DEFAULT 0
);
CREATE TABLE AudioDiagnosticsFlags (
  choppy_audio_flag YESNO DEFAULT 0,
  clipping_flag YESNO DEFAULT 0,
  cross_talk_flag YESNO DEFAULT 0,
  delayed_audio_flag YESNO DEFAULT 0,
  distorted_flag YESNO DEFAULT 0,
  echo_flag YESNO DEFAULT 0,
  no_audio_flag YESNO DEFAULT 0,
  one_way_audio_flag YESNO DEFAULT 0,
  other_flag YESNO DEFAULT 0,
  static_flag YESNO DEFAULT 0,
  too_loud_flag YESNO DEFAULT 0,
  too_soft_flag YESNO DEFAULT 0
);
CREATE TABLE AudiotexRecordings (
  audiotex_recording_id LONG DEFAULT 0
);
CREATE TABLE AutoAttendant (
  auto_attendant_id LONG DEFAULT 0
);
CREATE TABLE AutomaticDiagnosticsDelivery (
  automatically_send_error_rpts_flag YESNO DEFAULT 0
);
CREATE TABLE AVDAP (
  enable_flag YESNO DEFAULT 0,
  os TEXT(10) COLLATE NOCASE,
  voice_mail_type BYTE DEFAULT 0
);
CREATE TABLE AVDAPInformation (
  additional_recording_playback_gain_trunks SINGLE DEFAULT 0,
  administrator_email_address TEXT(100) COLLATE NOCASE,
  alternate_tone_detection_flag YESNO DEFAULT 0,
  avdap_information_id LONG DEFAULT 0,
  email_address TEXT(100) COLLATE NOCASE,
  email_attachment_level SHORT DEFAULT 0,
  email_password TEXT(20) COLLATE NOCASE,
  email_pop_server TEXT(100) COLLATE NOCASE,
  email_real_name TEXT(100) COLLATE NOCASE,
  email_smtp_port LONG DEFAULT 0,
  email_smtp_server TEXT(100) COLLATE NOCASE,
  email_system BYTE DEFAULT 0,
  email_username TEXT(100) COLLATE NOCASE,
  monitor_password TEXT(20) COLLATE NOCASE,
  nt_password TEXT(20) COLLATE NOCASE,
  recording_codec LONG DEFAULT 0,
  spare_byte_data_1 LONG DEFAULT 0,
  spare_byte_data_2 LONG DEFAULT 0,
  spare_long_data_1 LONG DEFAULT 0,
  spare_long_data_2 LONG DEFAULT 0,
  spare_word_data_1 LONG DEFAULT 0,
  spare_word_data_2 LONG DEFAULT 0,
  system_administrator_mailbox_id LONG DEFAULT 0
);
CREATE TABLE Bchannels (
  device_id LONG DEFAULT 0
);
CREATE TABLE BChannelStations (
  device_id LONG DEFAULT 0
);
CREATE TABLE Boards (
  board_id BYTE PRIMARY KEY,
  slot_number BYTE DEFAULT 0,
  type_id SHORT DEFAULT 0
);
CREATE TABLE BoardsInformation (
  board_id BYTE DEFAULT 0
);
CREATE TABLE BRIDailyErrorCounts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "day" BYTE DEFAULT 0
);
CREATE TABLE BRIHourlyErrorCounts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "hour" BYTE DEFAULT 0
);
CREATE TABLE BRIPorts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0
);
CREATE TABLE BRIPortsInfo (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "number" BYTE DEFAULT 0
);
CREATE TABLE BRITei (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "number" BYTE DEFAULT 0
);
CREATE TABLE CallConfigurationsIP (
  device_id LONG DEFAULT 0,
  dtmf_encoding_setting LONG DEFAULT 0,
  fax_encoding_setting LONG DEFAULT 0,
  transmit_dtmf_level SHORT DEFAULT 0
);
CREATE TABLE CallConfigurationsPCMA (
  device_id LONG DEFAULT 0,
  echo_suppression_sensitivity_level SHORT DEFAULT 0,
  receive_dtmf_level SHORT DEFAULT 0
);
CREATE TABLE CallRoutingAnnouncements (
  device_id LONG DEFAULT 0
);
CREATE TABLE CallRoutingEntries (
  call_routing_table_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  pattern_name TEXT(50) COLLATE NOCASE,
  moh_profile_id LONG DEFAULT 0,
  ring_in_call_routing_table_id LONG DEFAULT 0,
  ring_in_device_id LONG DEFAULT 0,
  ring_in_type_id SHORT DEFAULT 0
);
CREATE TABLE CleanUpAccountCodes (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpBoards (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpDevices (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpDHCPIPAddressRanges (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpDHCPServerElderixTags (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpDHCPServerStaticIPAddresses (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpFileBasedMoHs (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpIPCallConfigurations (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpKeymapsDSS (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpKeymapsDSSACP (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpKeymapsKeyset (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpMusicOnHoldProfiles (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpPhoneApplicationProfiles (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpPhoneApplications (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpSIPGateways (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpSpeedDials (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CleanUpSystemAccounts (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  "Action" TEXT(20) COLLATE NOCASE,
  "Default" LONG DEFAULT 0,
  dependant_field_name TEXT(64) COLLATE NOCASE,
  dependant_field_default LONG DEFAULT 0,
  LookUp TEXT(20) COLLATE NOCASE
);
CREATE TABLE CloudlinkConfigurations (
  cloudlink_configurations_id LONG DEFAULT 0
);
CREATE TABLE ConferenceAccessCodes (
  conference_access_code_id LONG DEFAULT 0
);
CREATE TABLE ConferenceGlobalSettings (
  conference_global_id LONG DEFAULT 0
);
CREATE TABLE COTrunkGroupAbsorbedPatterns (
  device_id LONG DEFAULT 0,
  pattern TEXT(20) COLLATE NOCASE
);
CREATE TABLE COTrunkGroupDayAnswerAccessList (
  co_trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE COTrunkGroupDayMultipleRingInList (
  co_trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE COTrunkGroupNightAnswerAccessList (
  co_trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE COTrunkGroupNightMultipleRingInList (
  co_trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE COTrunkGroups (
  device_id LONG PRIMARY KEY,
  afc_camped_on_to_this_dev_board_id LONG DEFAULT 0,
  do_not_propagate_orig_cid_to_pa_identity YESNO DEFAULT 0
);
CREATE TABLE CpcIPPorts (
  current_hostname TEXT(64) COLLATE NOCASE DEFAULT '',
  default_ip_gateway_address TEXT(64) COLLATE NOCASE,
  device_id LONG DEFAULT 0,
  dns_search_list TEXT(255) COLLATE NOCASE,
  dtmf_decoding_payload BYTE DEFAULT 0,
  enable_ssh_server YESNO DEFAULT 0,
  hostname TEXT(64) COLLATE NOCASE DEFAULT '',
  ip_address_assignment_dhcp YESNO DEFAULT 0,
  listening_port LONG DEFAULT 0,
  primary_dns_ip_address TEXT(64) COLLATE NOCASE,
  secondary_dns_ip_address TEXT(64) COLLATE NOCASE,
  ssh_server_port LONG DEFAULT 0,
  web_listening_port LONG DEFAULT 0,
  web_server YESNO DEFAULT 0,
  web_theme SHORT DEFAULT 0
);
CREATE TABLE CPInformation (
  chassis_type SHORT DEFAULT 0,
  defaulted_trunk_gains_on_upgrade YESNO DEFAULT 0,
  hybrid_balance_retest_time LONG DEFAULT 0,
  ip_ports_password TEXT(20) COLLATE NOCASE,
  keyset_database_programming_password TEXT(20) COLLATE NOCASE,
  loop_start_ac_impedance LONG DEFAULT 0,
  power_supply_type SHORT DEFAULT 0,
  processing_server YESNO DEFAULT 0,
  processor_expansion_card YESNO DEFAULT 0,
  spare_byte_data_1 LONG DEFAULT 0,
  spare_byte_data_2 LONG DEFAULT 0,
  spare_byte_data_3 LONG DEFAULT 0,
  spare_byte_data_4 LONG DEFAULT 0,
  spare_byte_data_5 LONG DEFAULT 0,
  spare_long_data_1 LONG DEFAULT 0,
  spare_long_data_2 LONG DEFAULT 0,
  spare_long_data_3 LONG DEFAULT 0,
  spare_long_data_4 LONG DEFAULT 0,
  spare_long_data_5 LONG DEFAULT 0,
  spare_word_data_1 LONG DEFAULT 0,
  spare_word_data_2 LONG DEFAULT 0,
  spare_word_data_3 LONG DEFAULT 0,
  spare_word_data_4 LONG DEFAULT 0,
  spare_word_data_5 LONG DEFAULT 0,
  suppress_automatic_reboot_on_a1007 YESNO DEFAULT 0
);
CREATE TABLE CPLogsSettings (
  cp_type_of_logs_id LONG DEFAULT 0
);
CREATE TABLE DateAndTime (
  enable_ntp YESNO DEFAULT 0
);
CREATE TABLE DelayedMajor (
  default_time TEXT(8) COLLATE NOCASE
);
CREATE TABLE DeviceBaseLineExtensions (
  device_type SHORT DEFAULT 0,
  extension TEXT(20) COLLATE NOCASE
);
CREATE TABLE DeviceDayClassOfServices (
  device_id LONG DEFAULT 0,
  class_of_service_id LONG DEFAULT 0
);
CREATE TABLE DeviceDayGreetings (
  device_id LONG DEFAULT 0,
  greeting_number LONG DEFAULT 0,
  greeting_id LONG DEFAULT 0
);
CREATE TABLE DeviceDigitTranslation (
  device_id LONG DEFAULT 0,
  input_id LONG DEFAULT 0,
  action_type_id SHORT DEFAULT 0
);
CREATE TABLE DeviceNightClassOfServices (
  device_id LONG DEFAULT 0,
  class_of_service_id LONG DEFAULT 0
);
CREATE TABLE DeviceNightGreetings (
  device_id LONG DEFAULT 0,
  greeting_number LONG DEFAULT 0,
  greeting_id LONG DEFAULT 0
);
CREATE TABLE DeviceOrdering (
  device_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0
);
CREATE TABLE Devices (
  device_id COUNTER PRIMARY KEY,
  extension TEXT(20) COLLATE NOCASE,
  device_type SHORT DEFAULT 0,
  node_id LONG DEFAULT 0,
  description TEXT(50) COLLATE NOCASE,
  username TEXT(50) COLLATE NOCASE
);
CREATE TABLE DeviceTypeInformation (
  device_type SHORT PRIMARY KEY,
  Espace LONG DEFAULT 0
);
CREATE TABLE DHCPIPAddressRanges (
  range_id LONG PRIMARY KEY,
  "order" SHORT DEFAULT 0
);
CREATE TABLE DHCPServerElderixTags (
  tag_id LONG PRIMARY KEY
);
CREATE TABLE DHCPServerOptions (
  option_definition_id LONG DEFAULT 0,
  option_id BYTE DEFAULT 0,
  option_scope BYTE DEFAULT 0,
  ip_address_range_id LONG DEFAULT 0,
  static_ip_address_id LONG DEFAULT 0
);
CREATE TABLE DHCPServerSettings (
  settings_id LONG DEFAULT 0
);
CREATE TABLE DHCPServerStaticIPAddresses (
  assignment_id LONG PRIMARY KEY,
  elderix_tag_id LONG DEFAULT 0
);
CREATE TABLE DHCPServerSubnets (
  subnet_id LONG DEFAULT 0
);
CREATE TABLE DIDs (
  device_id LONG DEFAULT 0
);
CREATE TABLE DiskStatistics (
  disk_statistics_id LONG DEFAULT 0
);
CREATE TABLE DSPs (
  board_id BYTE DEFAULT 0,
  dsp_number LONG DEFAULT 0
);
CREATE TABLE DSSKeyMapKeys (
  dss_key_map_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  type_id SHORT DEFAULT 0,
  field_device_id LONG DEFAULT 0,
  field_value TEXT(50) COLLATE NOCASE
);
CREATE TABLE DSSKeyMapKeysACP (
  dss_key_map_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  type_id SHORT DEFAULT 0,
  field_device_id LONG DEFAULT 0,
  field_value TEXT(50) COLLATE NOCASE
);
CREATE TABLE DSSKeyMaps (
  dss_key_map_id LONG PRIMARY KEY
);
CREATE TABLE DSSKeyMapsACP (
  dss_key_map_id LONG PRIMARY KEY
);
CREATE TABLE DSSsACP (
  device_id LONG DEFAULT 0,
  dss_key_map_id LONG DEFAULT 0
);
CREATE TABLE DTMFDetection (
  dtmf_detection_id LONG DEFAULT 0,
  min_level_threshold SHORT DEFAULT 0
);
CREATE TABLE E1MfcR2 (
  board_id BYTE DEFAULT 0
);
CREATE TABLE EAndMs (
  device_id LONG DEFAULT 0
);
CREATE TABLE EchoCancellerConfigurations (
  config_id LONG PRIMARY KEY
);
CREATE TABLE EchoCancellerSettings (
  echo_canceller_settings_id LONG DEFAULT 0,
  voip_echo_canceller_setting LONG DEFAULT 0
);
CREATE TABLE EmailGatewaySettings (
  administrator_email_address TEXT(100) COLLATE NOCASE,
  email_address TEXT(100) COLLATE NOCASE,
  email_gw_id LONG DEFAULT 0,
  email_password TEXT(20) COLLATE NOCASE,
  email_pop_server TEXT(100) COLLATE NOCASE,
  email_real_name TEXT(100) COLLATE NOCASE,
  email_smtp_port LONG DEFAULT 0,
  email_smtp_server TEXT(100) COLLATE NOCASE,
  email_system BYTE DEFAULT 0,
  email_username TEXT(100) COLLATE NOCASE
);
CREATE TABLE EmergencyDayOutgoingAccessList (
  group_device_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE EmergencyNightOutgoingAccessList (
  group_device_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE FacilityGroupDialRules (
  facility_group_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  dial_rule_id LONG DEFAULT 0
);
CREATE TABLE FacilityGroupOutgoingAccess (
  facility_group_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE FaxDocuments (
  device_id LONG DEFAULT 0
);
CREATE TABLE FaxOnDemand (
  fax_on_demand_id LONG DEFAULT 0,
  logo_document_id LONG DEFAULT 0
);
CREATE TABLE FeatureCodes (
  device_id LONG PRIMARY KEY,
  logical_number_id LONG DEFAULT 0,
  administrators_only_flag YESNO DEFAULT 0,
  diagnostics_only_flag YESNO DEFAULT 0,
  directory_entry_flag YESNO DEFAULT 0
);
CREATE TABLE FeatureCodesStaticInformation (
  description_id LONG DEFAULT 0,
  feature_code_logical_number_id LONG PRIMARY KEY
);
CREATE TABLE FieldDefaults (
  table_name TEXT(64) COLLATE NOCASE,
  field_name TEXT(64) COLLATE NOCASE,
  default_expression TEXT(255) COLLATE NOCASE,
  default_different_flag YESNO DEFAULT 0
);
CREATE TABLE FileBasedMOH (
  fbmoh_id LONG PRIMARY KEY
);
CREATE TABLE Flags (
  all_ring_hg_setup_request_priority_threshold LONG DEFAULT 0,
  companding_type_id SHORT DEFAULT 0,
  dsp_for_adhoc_conf_flag YESNO DEFAULT 0
);
CREATE TABLE FlashDatabaseSave (
  flash_save_time TEXT(8) COLLATE NOCASE
);
CREATE TABLE ForwardingPoints (
  forwarding_path_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE GroundStarts (
  device_id LONG DEFAULT 0
);
CREATE TABLE HierarchyFolders (
  folder_type LONG DEFAULT 0,
  table_name TEXT(64) COLLATE NOCASE
);
CREATE TABLE HuntGroupACDAgentIDs (
  hunt_group_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE HuntGroupMembers (
  device_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  member_device_id LONG DEFAULT 0
);
CREATE TABLE HuntGroups (
  device_id LONG PRIMARY KEY,
  afc_camped_on_to_this_dev_board_id LONG DEFAULT 0,
  afc_ringing_this_dev_board_id LONG DEFAULT 0,
  recall_device_id LONG DEFAULT 0
);
CREATE TABLE HuntGroupSupervisors (
  device_id LONG DEFAULT 0,
  supervisor_device_id LONG DEFAULT 0
);
CREATE TABLE IPBoards (
  board_id BYTE DEFAULT 0,
  card_password TEXT(20) COLLATE NOCASE
);
CREATE TABLE IPCallConfigurations (
  call_configuration_id LONG PRIMARY KEY,
  dtmf_encoding_setting LONG DEFAULT 0,
  echo_suppression_sensitivity_level SHORT DEFAULT 0,
  speech_encoding_setting LONG DEFAULT 0,
  transmit_dtmf_level SHORT DEFAULT 0
);
CREATE TABLE IPChannelAllocations (
  "911_emergency" SHORT DEFAULT 0,
  basic_voicemail_ports LONG DEFAULT 0,
  ip_channel_allocation_id LONG DEFAULT 0,
  ip_endpoint_channels LONG DEFAULT 0,
  ip_fax_channels LONG DEFAULT 0,
  ip_networking_channels LONG DEFAULT 0
);
CREATE TABLE IPConnections (
  device_id LONG DEFAULT 0,
  audio_stream_receive_port LONG DEFAULT 0,
  network_group_device_id LONG DEFAULT 0
);
CREATE TABLE IPConnectionsOffNode (
  device_id LONG DEFAULT 0
);
CREATE TABLE IPDevices (
  device_id LONG PRIMARY KEY,
  call_configuration_id LONG DEFAULT 0,
  network_group_device_id LONG DEFAULT 0,
  remote_server_nat_type SHORT DEFAULT 0
);
CREATE TABLE IPNetworkConfigurations (
  device_id LONG PRIMARY KEY,
  audio_stream_receive_port LONG DEFAULT 0,
  authentication_password TEXT(20) COLLATE NOCASE,
  device_mac_address TEXT(64) COLLATE NOCASE
);
CREATE TABLE IPSSettings (
  current_ip_address TEXT(64) COLLATE NOCASE,
  current_ips_hostname TEXT(64) COLLATE NOCASE DEFAULT '',
  current_network_subnet_mask TEXT(64) COLLATE NOCASE,
  current_wins_dns_ip_address TEXT(64) COLLATE NOCASE,
  default_ip_gateway_address TEXT(64) COLLATE NOCASE,
  default_network_subnet_mask TEXT(64) COLLATE NOCASE,
  enable_ssh_server YESNO DEFAULT 0,
  hostname TEXT(64) COLLATE NOCASE,
  ip_address_assignment_dhcp YESNO DEFAULT 0,
  ips_current_ip_address TEXT(64) COLLATE NOCASE,
  ips_current_network_subnet_mask TEXT(64) COLLATE NOCASE,
  ips_current_wins_dns_ip_address TEXT(64) COLLATE NOCASE,
  ips_default_ip_gateway_address TEXT(64) COLLATE NOCASE,
  ips_default_network_subnet_mask TEXT(64) COLLATE NOCASE,
  ips_enable_ssh_server YESNO DEFAULT 0,
  ips_hostname TEXT(64) COLLATE NOCASE DEFAULT '',
  ips_ip_address_assignment_dhcp YESNO DEFAULT 0,
  ips_listening_port LONG DEFAULT 0,
  ips_setting_id LONG DEFAULT 0,
  ips_ssh_server_port LONG DEFAULT 0,
  ips_static_default_ip_address TEXT(64) COLLATE NOCASE,
  ips_tftp_address TEXT(64) COLLATE NOCASE,
  ips_tftp_pathname TEXT(100) COLLATE NOCASE,
  ips_tftp_port LONG DEFAULT 0,
  ips_web_listening_port LONG DEFAULT 0,
  ips_web_server YESNO DEFAULT 0,
  ips_web_ssh_password TEXT(20) COLLATE NOCASE,
  ips_web_theme SHORT DEFAULT 0,
  ips_wins_dns_ip_address TEXT(64) COLLATE NOCASE,
  listening_port LONG DEFAULT 0,
  ssh_server_port LONG DEFAULT 0,
  static_default_ip_address TEXT(64) COLLATE NOCASE,
  tftp_address TEXT(64) COLLATE NOCASE,
  tftp_pathname TEXT(100) COLLATE NOCASE,
  tftp_port LONG DEFAULT 0,
  web_listening_port LONG DEFAULT 0,
  web_server YESNO DEFAULT 0,
  web_ssh_password TEXT(20) COLLATE NOCASE,
  web_theme SHORT DEFAULT 0,
  wins_dns_ip_address TEXT(64) COLLATE NOCASE
);
CREATE TABLE IPVoiceChannels (
  board_id BYTE DEFAULT 0,
  "order" SHORT DEFAULT 0,
  type_id SHORT DEFAULT 0
);
CREATE TABLE ISDNPorts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  calling_name_propagation_method LONG DEFAULT 0,
  calling_party_number_type SHORT DEFAULT 0,
  calling_party_numbering_plan LONG DEFAULT 0,
  co_provides_progress_tones YESNO DEFAULT 0,
  disconnect_T305_timer LONG DEFAULT 0,
  K LONG DEFAULT 0,
  switch_type_id SHORT DEFAULT 0
);
CREATE TABLE IVRBaseConfiguration (
  device_id LONG DEFAULT 0,
  enabled YESNO DEFAULT 0,
  maximum_concurrent_calls LONG DEFAULT 0
);
CREATE TABLE KeysetDefaultProgrammableKeys (
  keyset_key_map_id LONG DEFAULT 0,
  keyset_default_programmable_key_id LONG DEFAULT 0,
  type_id SHORT DEFAULT 0,
  field_device_id LONG DEFAULT 0,
  field_system_speed_dial_id LONG DEFAULT 0,
  field_value TEXT(50) COLLATE NOCASE,
  number_of_calls LONG DEFAULT 0
);
CREATE TABLE KeysetKeyMapKeys (
  keyset_key_map_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  type_id SHORT DEFAULT 0,
  field_device_id LONG DEFAULT 0,
  field_value TEXT(50) COLLATE NOCASE
);
CREATE TABLE KeysetKeyMaps (
  keyset_key_map_id LONG PRIMARY KEY,
  description TEXT(50) COLLATE NOCASE
);
CREATE TABLE Keysets (
  device_id LONG PRIMARY KEY,
  administrator_flag YESNO DEFAULT 0,
  all_transient_displays_flag YESNO DEFAULT 0,
  allow_duplicate_call_data_entries YESNO DEFAULT 0,
  alternate_key_map_flag YESNO DEFAULT 0,
  alternate_keyset_key_map_id LONG DEFAULT 1,
  alternate_transient_display_flag YESNO DEFAULT 0,
  application_profile_id LONG DEFAULT 0,
  attached_device_baud_rate_id LONG DEFAULT 0,
  attached_device_type_id SHORT DEFAULT 0,
  auto_co_answer_flag YESNO DEFAULT 0,
  auto_ic_answer_flag YESNO DEFAULT 0,
  auxiliary_version LONG DEFAULT 0,
  background_music_flag YESNO DEFAULT 0,
  background_volume SHORT DEFAULT 0,
  call_data_logs_enabled YESNO DEFAULT 0,
  call_data_num_log_entries LONG DEFAULT 0,
  co_ic_reseize_flag YESNO DEFAULT 0,
  co_volume SHORT DEFAULT 0,
  data_port_device_id LONG DEFAULT 0,
  display_missed_calls_on_phone YESNO DEFAULT 0,
  display_outside_party_name_flag YESNO DEFAULT 0,
  dnd_override_flag YESNO DEFAULT 0,
  dss_key_map_id LONG DEFAULT 0,
  elderix_endpoint_brightness_level SHORT DEFAULT 0,
  elderix_screen_saver_enabled YESNO DEFAULT 0,
  elderix_screen_saver_timeout LONG DEFAULT 0,
  expanded_co_call_info_flag YESNO DEFAULT 0,
  handset_side_tone_gain SINGLE DEFAULT 0,
  handsfree_flag YESNO DEFAULT -1,
  headset_co_volume SHORT DEFAULT 0,
  headset_connect_flag YESNO DEFAULT 0,
  headset_flag YESNO DEFAULT 0,
  headset_ic_volume SHORT DEFAULT 0,
  headset_side_tone_gain SINGLE DEFAULT 0,
  headset_tone_volume SHORT DEFAULT 0,
  ic_volume SHORT DEFAULT 0,
  information_display_flag YESNO DEFAULT 0,
  keyset_key_map_id LONG DEFAULT 1,
  major_version BYTE DEFAULT 0,
  menu_display_flag YESNO DEFAULT 0,
  minor_version BYTE DEFAULT 0,
  outside_call_priority_flag YESNO DEFAULT 0,
  page_mode_flag YESNO DEFAULT 0,
  ring_tone LONG DEFAULT 0,
  send_alert_burst_to_keyset_flag YESNO DEFAULT 0,
  show_record_a_call_display_flag YESNO DEFAULT 0,
  tone_volume SHORT DEFAULT 0,
  transfer_to_connect_allowed_flag YESNO DEFAULT 0,
  transient_call_indication_flag YESNO DEFAULT 0
);
CREATE TABLE LocalMailboxAlternateCascadeLevels (
  device_id LONG DEFAULT 0,
  cascade_level BYTE DEFAULT 0,
  alternate_notification_number TEXT(20) COLLATE NOCASE,
  alternate_outgoing_access TEXT(20) COLLATE NOCASE,
  primary_notification_number TEXT(20) COLLATE NOCASE,
  primary_outgoing_access TEXT(20) COLLATE NOCASE
);
CREATE TABLE LocalMailboxEmailReaderProfile (
  password TEXT(20) COLLATE NOCASE
);
CREATE TABLE LocalMailboxes (
  device_id LONG PRIMARY KEY,
  email_gateway_type_id SHORT DEFAULT 0,
  initialized_flag YESNO DEFAULT 0,
  message_notification_station_id LONG DEFAULT 0,
  password TEXT(20) COLLATE NOCASE
);
CREATE TABLE LocalMailboxPrimaryCascadeLevels (
  device_id LONG DEFAULT 0,
  cascade_level BYTE DEFAULT 0,
  primary_notification_number TEXT(20) COLLATE NOCASE,
  primary_outgoing_access TEXT(20) COLLATE NOCASE
);
CREATE TABLE LoggingOptions (
  logging_file_id LONG DEFAULT 0
);
CREATE TABLE LoopStarts (
  device_id LONG DEFAULT 0,
  auto_hybrid_balance_flag YESNO DEFAULT 0,
  hybrid_balance_id LONG DEFAULT 0,
  hybrid_balance_needs_test YESNO DEFAULT 0,
  service_type_id SHORT DEFAULT 0
);
CREATE TABLE Mailboxes (
  device_id LONG PRIMARY KEY,
  associated_flag YESNO DEFAULT 0,
  password TEXT(20) COLLATE NOCASE
);
CREATE TABLE MaintenanceAVDAP (
  auto_reboot_enable_flag YESNO DEFAULT 0,
  auto_reboot_friday YESNO DEFAULT 0,
  auto_reboot_monday YESNO DEFAULT 0,
  auto_reboot_saturday YESNO DEFAULT 0,
  auto_reboot_sunday YESNO DEFAULT 0,
  auto_reboot_thursday YESNO DEFAULT 0,
  auto_reboot_time TEXT(8) COLLATE NOCASE,
  auto_reboot_tuesday YESNO DEFAULT 0,
  auto_reboot_wednesday YESNO DEFAULT 0,
  maintenance_avdap_id LONG DEFAULT 0
);
CREATE TABLE MetaDatabase (
  meta_database_id LONG PRIMARY KEY,
  abs_pattern_table_size LONG DEFAULT 0,
  advanced_conferencing_ad_hoc_party_limit LONG DEFAULT 0,
  advanced_conferencing_concurrent_channel_limit LONG DEFAULT 0,
  agent_ids LONG DEFAULT 0,
  agent_ids_per_hunt_group LONG DEFAULT 0,
  aliases LONG DEFAULT 0,
  area_codes LONG DEFAULT 0,
  bri_boards LONG DEFAULT 0,
  call_cost_factors LONG DEFAULT 0,
  call_cost_rates LONG DEFAULT 0,
  call_cost_tables LONG DEFAULT 0,
  call_keys LONG DEFAULT 0,
  call_logging_entries LONG DEFAULT 0,
  call_routing_table_size LONG DEFAULT 0,
  call_routing_tables LONG DEFAULT 0,
  class_of_services LONG DEFAULT 0,
  cos_pattern_table_size LONG DEFAULT 0,
  dial_pattern_table_size LONG DEFAULT 0,
  dial_rules LONG DEFAULT 0,
  dnd_messages LONG DEFAULT 0,
  dsp_versions LONG DEFAULT 0,
  dsps LONG DEFAULT 0,
  dss_acp_keys LONG DEFAULT 0,
  dss_key_maps LONG DEFAULT 0,
  dss_keys LONG DEFAULT 0,
  emergency_numbers LONG DEFAULT 0,
  extended_area_codes LONG DEFAULT 0,
  extension_list_extensions LONG DEFAULT 0,
  facility_group_dial_rules LONG DEFAULT 0,
  facility_groups LONG DEFAULT 0,
  far_end_decoupling LONG DEFAULT 0,
  feature_codes LONG DEFAULT 0,
  forced_account_codes LONG DEFAULT 0,
  freeze_zones LONG DEFAULT 0,
  hardware_boards LONG DEFAULT 0,
  home_area_codes LONG DEFAULT 0,
  hunt_groups LONG DEFAULT 0,
  ip_call_configurations LONG DEFAULT 0,
  ip_voice_channels LONG DEFAULT 0,
  isdn_ports LONG DEFAULT 0,
  keyset_key_maps LONG DEFAULT 0,
  keyset_keys LONG DEFAULT 0,
  keyset_volumes LONG DEFAULT 0,
  near_end_decoupling LONG DEFAULT 0,
  network_groups LONG DEFAULT 0,
  npa_table_entries LONG DEFAULT 0,
  off_node_devices LONG DEFAULT 0,
  office_codes LONG DEFAULT 0,
  page_ports LONG DEFAULT 0,
  page_zones LONG DEFAULT 0,
  passwords LONG DEFAULT 0,
  phantom_devices LONG DEFAULT 0,
  pnn_hyphen_table_entries LONG DEFAULT 0,
  pnn_hyphenation_indices LONG DEFAULT 0,
  pnn_hyphenation_tables LONG DEFAULT 0,
  primary_rate_boards LONG DEFAULT 0,
  reminder_messages LONG DEFAULT 0,
  remote_nodes LONG DEFAULT 0,
  route_group_facility_groups LONG DEFAULT 0,
  route_groups LONG DEFAULT 0,
  single_line_programmable_keys LONG DEFAULT 0,
  sip_gateways LONG DEFAULT 0,
  sip_peer_trunks LONG DEFAULT 0,
  slc_aisn_filters LONG DEFAULT 0,
  slc_bfir_filters LONG DEFAULT 0,
  slc_biir_filters LONG DEFAULT 0,
  slc_gr_filters LONG DEFAULT 0,
  slc_gx_filters LONG DEFAULT 0,
  slc_rf_filters LONG DEFAULT 0,
  slc_xf_filters LONG DEFAULT 0,
  slc_zf_filters LONG DEFAULT 0,
  slm4_boards LONG DEFAULT 0,
  socket_max_desktop_oai LONG DEFAULT 0,
  socket_max_level2_oai LONG DEFAULT 0,
  socket_max_message_print LONG DEFAULT 0,
  socket_max_smdr LONG DEFAULT 0,
  socket_max_system_monitor LONG DEFAULT 0,
  spids LONG DEFAULT 0,
  standard_account_codes LONG DEFAULT 0,
  station_forwarding_paths LONG DEFAULT 0,
  station_programmable_keys LONG DEFAULT 0,
  station_speed_dial_numbers LONG DEFAULT 0,
  station_trunk_devices LONG DEFAULT 0,
  system_forwarding_paths LONG DEFAULT 0,
  system_forwarding_points LONG DEFAULT 0,
  system_speed_dial_numbers LONG DEFAULT 0,
  t1_boards LONG DEFAULT 0,
  t1_error_conditions LONG DEFAULT 0,
  trunk_groups LONG DEFAULT 0,
  user_destinations LONG DEFAULT 0,
  user_extension_lists LONG DEFAULT 0,
  user_step_destinations LONG DEFAULT 0,
  users_groups LONG DEFAULT 0,
  wildcard_table_size LONG DEFAULT 0,
  wildcards LONG DEFAULT 0
);
CREATE TABLE MetaDatabaseAVDAP (
  meta_database_avdap_id LONG PRIMARY KEY,
  digit_translation_inputs LONG DEFAULT 0,
  star_entries LONG DEFAULT 0,
  uvm_enhanced_email_synchronization_mailbox_limit LONG DEFAULT 0
);
CREATE TABLE MFCs (
  device_id LONG DEFAULT 0
);
CREATE TABLE MGCPEndpoints (
  device_id LONG DEFAULT 0,
  mgcp_gateway_device_id LONG DEFAULT 0
);
CREATE TABLE MGCPGateways (
  device_id LONG DEFAULT 0,
  service_type_id SHORT DEFAULT 0
);
CREATE TABLE Modems (
  device_id LONG DEFAULT 0
);
CREATE TABLE MusicOnHoldProfiles (
  moh_profile_id LONG PRIMARY KEY,
  music_on_hold_board_id LONG DEFAULT 0
);
CREATE TABLE NetworkGroups (
  device_id LONG DEFAULT 0
);
CREATE TABLE Networking (
  check_outgoing_access_for_offnode_devices YESNO DEFAULT 0
);
CREATE TABLE NetworkingAVDAP (
  amis_outgoing_access TEXT(20) COLLATE NOCASE,
  networking_id LONG DEFAULT 0
);
CREATE TABLE NodeIPConnectionGroup (
  device_id LONG DEFAULT 0
);
CREATE TABLE NodeNodeTrunkGroups (
  device_id LONG DEFAULT 0
);
CREATE TABLE Nodes (
  device_id LONG PRIMARY KEY,
  node_number LONG DEFAULT 0,
  afc_camped_on_to_this_dev_board_id LONG DEFAULT 0,
  node_current_system_version LONG DEFAULT 0
);
CREATE TABLE NodesAVDAP (
  device_id LONG DEFAULT 0,
  dialup_password TEXT(20) COLLATE NOCASE
);
CREATE TABLE NodeTrunkGroups (
  device_id LONG DEFAULT 0,
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  trunk_group_device_id LONG DEFAULT 0
);
CREATE TABLE NumberingPlanTables (
  method BYTE DEFAULT 0,
  numbering_plan_table_id LONG DEFAULT 0
);
CREATE TABLE OffNodeHuntGroups (
  device_id LONG DEFAULT 0
);
CREATE TABLE OffNodeMailboxes (
  device_id LONG DEFAULT 0,
  node_avdap_id LONG DEFAULT 0,
  remote_mailbox_extension TEXT(20) COLLATE NOCASE
);
CREATE TABLE OffNodeStations (
  device_id LONG DEFAULT 0
);
CREATE TABLE OptionsBoards (
  board_id BYTE DEFAULT 0
);
CREATE TABLE PagePorts (
  device_id LONG DEFAULT 0,
  page_port_number LONG DEFAULT 0
);
CREATE TABLE PageZones (
  device_id LONG DEFAULT 0,
  page_zone_number LONG DEFAULT 0
);
CREATE TABLE PasswordsSystem (
  password_id LONG PRIMARY KEY,
  dbp_access YESNO DEFAULT 0,
  Description TEXT(50) COLLATE NOCASE,
  Enabled YESNO DEFAULT 0,
  linux_account YESNO DEFAULT 0,
  Password TEXT(20) COLLATE NOCASE,
  Password_4_0_plus TEXT(64) COLLATE NOCASE,
  UserName TEXT(50) COLLATE NOCASE,
  username_6_0_plus TEXT(50) COLLATE NOCASE,
  web_page_and_diagnostics YESNO DEFAULT 0
);
CREATE TABLE PasswordsSystemFolderAccess (
  password_id LONG DEFAULT 0
);
CREATE TABLE PasswordsSystemMenuAccess (
  password_id LONG DEFAULT 0
);
CREATE TABLE PhoneApplicationProfileApplications (
  application_id LONG DEFAULT 0,
  application_profile_id LONG DEFAULT 0
);
CREATE TABLE PhoneApplicationProfiles (
  application_profile_id LONG PRIMARY KEY
);
CREATE TABLE PhoneApplications (
  application_id LONG PRIMARY KEY
);
CREATE TABLE PhysicalDevices (
  device_id LONG PRIMARY KEY,
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  circuit BYTE DEFAULT 0,
  device_type SHORT DEFAULT 0
);
CREATE TABLE PortFolders (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  port_enum SHORT DEFAULT 0,
  port_type_id SHORT DEFAULT 0
);
CREATE TABLE PortsErrorUpdate (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0
);
CREATE TABLE PortsInfo (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "order" SHORT DEFAULT 0,
  reference_clock_list_type SHORT DEFAULT 0
);
CREATE TABLE PRIPorts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  send_restarts YESNO DEFAULT 0
);
CREATE TABLE RemoteConfigSettings (
  remote_config_id LONG DEFAULT 0,
  remote_password TEXT(20) COLLATE NOCASE
);
CREATE TABLE ReportE1Cards (
  report_id LONG DEFAULT 0
);
CREATE TABLE ReportOptionsE1 (
  e1_flags_flag YESNO DEFAULT 0,
  error_statistics_flag YESNO DEFAULT 0,
  error_thresholds_flag YESNO DEFAULT 0,
  primary_rate_timers_flag YESNO DEFAULT 0,
  reference_clock_list_flag YESNO DEFAULT 0,
  report_id LONG DEFAULT 0
);
CREATE TABLE ReportOptionsT1 (
  error_statistics_flag YESNO DEFAULT 0,
  error_thresholds_flag YESNO DEFAULT 0,
  primary_rate_timers_flag YESNO DEFAULT 0,
  reference_clock_list_flag YESNO DEFAULT 0,
  report_id LONG DEFAULT 0,
  t1_flags_flag YESNO DEFAULT 0
);
CREATE TABLE Reports (
  report_type_id SHORT DEFAULT 0
);
CREATE TABLE ReportsAVDAP (
  auto_print_day BYTE DEFAULT 0,
  reports_avdap_id LONG DEFAULT 0
);
CREATE TABLE ReportT1Cards (
  report_id LONG DEFAULT 0
);
CREATE TABLE RouteGroups (
  afc_camped_on_to_this_dev_board_id LONG DEFAULT 0
);
CREATE TABLE RoutingTemplates (
  template_id LONG DEFAULT 0
);
CREATE TABLE RoutingTemplateStepDests (
  template_id LONG DEFAULT 0
);
CREATE TABLE RoutingTemplateSteps (
  template_id LONG DEFAULT 0
);
CREATE TABLE SerialPorts (
  device_id LONG DEFAULT 0
);
CREATE TABLE SingleLines (
  device_id LONG PRIMARY KEY,
  dual_t1_config_id LONG DEFAULT 0
);
CREATE TABLE SIPAlternateIPAddressFQDN (
  device_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0
);
CREATE TABLE SIPDevices (
  sip_device_id LONG DEFAULT 0,
  sip_device_peer_extension LONG DEFAULT 0
);
CREATE TABLE SIPGateways (
  sip_gateway_id LONG PRIMARY KEY,
  authentication_password TEXT(20) COLLATE NOCASE
);
CREATE TABLE SIPKeyset (
  device_id LONG DEFAULT 0
);
CREATE TABLE SIPMBDevices (
  sip_device_id LONG DEFAULT 0,
  sip_mb_type SHORT DEFAULT 0,
  smdi_flag YESNO DEFAULT 0,
  message_notification_station_id LONG DEFAULT 0
);
CREATE TABLE SIPRouteSets (
  device_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0
);
CREATE TABLE SIPTranslators (
  device_id LONG PRIMARY KEY,
  authentication_password TEXT(20) COLLATE NOCASE,
  call_failure_threshold LONG DEFAULT 0,
  display_supported YESNO DEFAULT 0,
  do_not_use_outbound_username_in_register YESNO DEFAULT 0,
  early_media_supported YESNO DEFAULT 0,
  enable_authentication YESNO DEFAULT 0,
  keep_alive_ping_enabled YESNO DEFAULT 0,
  keep_alive_ping_interval LONG DEFAULT 0,
  maximum_concurrent_calls LONG DEFAULT 0,
  message_waiting_indication_enabled YESNO DEFAULT 0,
  network_group_device_id LONG DEFAULT 0,
  sip_account_password TEXT(20) COLLATE NOCASE,
  sip_device_peer_extension LONG DEFAULT 0,
  sip_gateway_id LONG DEFAULT 0,
  sip_pg_dtmf_decoding_payload LONG DEFAULT 0,
  static_binding YESNO DEFAULT 0
);
CREATE TABLE SIPTrunks (
  device_id LONG DEFAULT 0
);
CREATE TABLE SIPVMApps (
  sip_vm_device_id LONG DEFAULT 0,
  attendant_device_id LONG DEFAULT 0,
  prompt_for_mb_on_xfr YESNO DEFAULT 0,
  transfer_recall_destination_device_id LONG DEFAULT 0
);
CREATE TABLE SMDRAVDAP (
  smdravdap_id LONG DEFAULT 0
);
CREATE TABLE SocketConnections (
  enable_flag YESNO DEFAULT 0,
  password TEXT(20) COLLATE NOCASE,
  socket_connection_id LONG DEFAULT 0
);
CREATE TABLE SocketConnectionsStaticInformation (
  description_id LONG DEFAULT 0,
  socket_connection_id LONG PRIMARY KEY
);
CREATE TABLE SoftwareLicenseInfo (
  bvm_ports LONG DEFAULT 0,
  cat_A_endpoints LONG DEFAULT 0,
  cat_N_endpoints LONG DEFAULT 0,
  cpu_type SHORT DEFAULT 0,
  enable_dei_four YESNO DEFAULT 0,
  enable_dei_one YESNO DEFAULT 0,
  enable_dei_three YESNO DEFAULT 0,
  enable_dei_two YESNO DEFAULT 0,
  enable_ip_endpoints YESNO DEFAULT 0,
  mac_address TEXT(20) COLLATE NOCASE,
  max_devices LONG DEFAULT 0,
  max_ip_devices LONG DEFAULT 0,
  max_networking_voips LONG DEFAULT 0,
  max_sip_trunks LONG DEFAULT 0,
  pri_count LONG DEFAULT 0
);
CREATE TABLE SpeedDialNumbers (
  speed_dial_number_id LONG PRIMARY KEY
);
CREATE TABLE StandardAccountCodes (
  standard_account_code_id LONG PRIMARY KEY
);
CREATE TABLE STAREntries (
  device_id LONG DEFAULT 0,
  star_entry_number LONG DEFAULT 0
);
CREATE TABLE STARs (
  device_id LONG DEFAULT 0
);
CREATE TABLE StaticAccessTables (
  TableName TEXT(64) COLLATE NOCASE PRIMARY KEY
);
CREATE TABLE StationForwardInformation (
  device_id LONG PRIMARY KEY
);
CREATE TABLE StationForwardingPaths (
  device_id LONG DEFAULT 0,
  forwarding_path_id LONG DEFAULT 0
);
CREATE TABLE StationProgrammableKeys (
  device_id LONG DEFAULT 0,
  station_programmable_key_id LONG DEFAULT 0,
  field_device_id LONG DEFAULT 0,
  field_system_speed_dial_id LONG DEFAULT 0,
  field_value TEXT(50) COLLATE NOCASE,
  number_of_calls LONG DEFAULT 0,
  type_id SHORT DEFAULT 0
);
CREATE TABLE Stations (
  device_id LONG PRIMARY KEY,
  account_code_type_id SHORT DEFAULT 0,
  afc_camped_on_to_this_dev_board_id LONG DEFAULT 0,
  afc_camped_on_to_this_dev_fbmoh_id LONG DEFAULT 0,
  afc_camped_on_to_this_dev_type_id SHORT DEFAULT 0,
  afc_holding_for_this_dev_board_id LONG DEFAULT 0,
  afc_holding_for_this_dev_fbmoh_id LONG DEFAULT 0,
  afc_holding_for_this_dev_type_id SHORT DEFAULT 0,
  afc_ringing_this_dev_board_id LONG DEFAULT 0,
  afc_ringing_this_dev_fbmoh_id LONG DEFAULT 0,
  afc_ringing_this_dev_type_id SHORT DEFAULT 0,
  agent_help_device_id LONG DEFAULT 0,
  alternate_hold_timer_flag YESNO DEFAULT 0,
  alternate_message_source_device_id LONG DEFAULT 0,
  attendant_device_id LONG DEFAULT 0,
  attendant_flag YESNO DEFAULT 0,
  audio_diagnostics_enable_flag YESNO DEFAULT 0,
  calling_party_name TEXT(100) COLLATE NOCASE,
  calling_party_number LONG DEFAULT 0,
  camp_on_indications_flag YESNO DEFAULT 0,
  camp_on_to_ars_flag YESNO DEFAULT 0,
  ddi_receive_busy_flag YESNO DEFAULT 0,
  did_em_receive_busy_flag YESNO DEFAULT 0,
  different_alerting_cadences_flag YESNO DEFAULT 0,
  different_ringback_cadences_flag YESNO DEFAULT 0,
  dnd_allowed_flag YESNO DEFAULT 0,
  dnd_canned_message TEXT(100) COLLATE NOCASE,
  dnd_custom_message TEXT(100) COLLATE NOCASE,
  door_relay_control_flag YESNO DEFAULT 0,
  emergency_device_id LONG DEFAULT 0,
  external_pbx_enable_flag YESNO DEFAULT 0,
  forced_validated_flag YESNO DEFAULT 0,
  generic_station_message_waiting YESNO DEFAULT 0,
  hot_desk_destination_enable_flag YESNO DEFAULT 0,
  hot_desk_user_enable_flag YESNO DEFAULT 0,
  house_phone_flag YESNO DEFAULT 0,
  hunt_group_camp_on_flag YESNO DEFAULT 0,
  hunt_group_remove_type_id SHORT DEFAULT 0,
  immediate_ohva_transmit_flag YESNO DEFAULT 0,
  language_type_id SHORT DEFAULT 0,
  mailbox_node_id LONG DEFAULT 0,
  manual_forward_public_network_flag YESNO DEFAULT 0,
  message_center_device_id LONG DEFAULT 0,
  ohva_receive_flag YESNO DEFAULT 0,
  ohva_transmit_flag YESNO DEFAULT 0,
  outgoing_device_id LONG DEFAULT 0,
  password TEXT(20) COLLATE NOCASE,
  propagate_original_cid_on_xfr YESNO DEFAULT 0,
  record_a_call_application_id LONG DEFAULT 0,
  record_a_call_mailbox_id LONG DEFAULT 0,
  redial_mode_type_id SHORT DEFAULT 0,
  remote_configuration_access_flag YESNO DEFAULT 0,
  ring_ic_always_flag YESNO DEFAULT 0,
  rx_busy_instead_of_dnd_flag YESNO DEFAULT 0,
  secondary_language_type_id SHORT DEFAULT 0,
  standard_account_code_id LONG DEFAULT 0,
  standard_tone_frequency_flag YESNO DEFAULT 0,
  system_echo_config_id LONG DEFAULT 0,
  system_forwarding_flag YESNO DEFAULT 0,
  transfer_recall_destination_device_id LONG DEFAULT 0,
  user_keyed_extension_flag YESNO DEFAULT 0,
  user_keyed_mailbox_flag YESNO DEFAULT 0,
  user_main_extension_id LONG DEFAULT 0,
  voice_mail_device_id LONG DEFAULT 0
);
CREATE TABLE StationSpeedDialNumbers (
  device_id LONG DEFAULT 0,
  station_speed_dial_number_id LONG DEFAULT 0
);
CREATE TABLE StationsVolatile (
  device_id LONG PRIMARY KEY,
  active_hot_desk_device_id LONG DEFAULT 0
);
CREATE TABLE StorageArchiveTool (
  storage_archive_tool_id LONG DEFAULT 0
);
CREATE TABLE StringTable (
  string_id LONG PRIMARY KEY,
  string_text MEMO COLLATE NOCASE
);
CREATE TABLE SubscriberStatistics (
  subscriber_statistics_id LONG DEFAULT 0
);
CREATE TABLE SystemHealthCareReportSettings (
  sys_report_id LONG DEFAULT 0
);
CREATE TABLE SystemLossPlan (
  loss_plan_id LONG DEFAULT 0
);
CREATE TABLE SystemManager (
  omni_password TEXT(20) COLLATE NOCASE
);
CREATE TABLE T1CallType (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  call_type_id SHORT DEFAULT 0,
  number_plan LONG DEFAULT 0,
  number_type SHORT DEFAULT 0
);
CREATE TABLE T1DailyErrorCounts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "day" BYTE DEFAULT 0
);
CREATE TABLE T1E1Ports (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  crc_processing LONG DEFAULT 0,
  framing_type_id SHORT DEFAULT 0,
  line_build_out_id LONG DEFAULT 0,
  line_impedance_id LONG DEFAULT 0,
  remote_companding_type SHORT DEFAULT 0,
  zero_code_suppression_id LONG DEFAULT 0
);
CREATE TABLE T1HourlyErrorCounts (
  board_id BYTE DEFAULT 0,
  port BYTE DEFAULT 0,
  "hour" BYTE DEFAULT 0
);
CREATE TABLE T1ISDNBoards (
  board_id BYTE DEFAULT 0
);
CREATE TABLE TimersAndLimits (
  final_heap_warning_percentage SINGLE DEFAULT 0,
  initial_heap_warning_percentage SINGLE DEFAULT 0,
  isdn_disconnect_wait_timer LONG DEFAULT 0,
  ls_dial_wait_after_connect_timer LONG DEFAULT 0,
  lsgs_caller_id_relay_hold_timer LONG DEFAULT 0,
  lsgs_caller_id_ring_idle_timer LONG DEFAULT 0,
  lsgs_inter_ring_silence_timer LONG DEFAULT 0,
  lsgs_trunk_ring_detection_timer LONG DEFAULT 0,
  vm_port_delay LONG DEFAULT 0
);
CREATE TABLE TimersAndLimitsAVDAP (
  timers_and_limits_avdap_id LONG DEFAULT 0
);
CREATE TABLE TrunkGroupDayOutgoingAccessList (
  trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE TrunkGroupNightOutgoingAccessList (
  trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE TrunkGroups (
  device_id LONG PRIMARY KEY,
  audio_on_transfer_board_id LONG DEFAULT 0,
  audio_on_transfer_hold_board_id LONG DEFAULT 0,
  audio_on_transfer_to_hold_board_id LONG DEFAULT 0,
  isdn_data_calls_allowed_flag YESNO DEFAULT 0,
  moh_profile_id LONG DEFAULT 0,
  music_on_hold_board_id LONG DEFAULT 0
);
CREATE TABLE Trunks (
  device_id LONG PRIMARY KEY,
  dual_t1_config_id LONG DEFAULT 0,
  receive_gain SINGLE DEFAULT 0,
  system_echo_config_id LONG DEFAULT 0,
  transmit_gain SINGLE DEFAULT 0,
  trunk_group_device_id LONG DEFAULT 0
);
CREATE TABLE UserContacts (
  user_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  contact TEXT(100) COLLATE NOCASE
);
CREATE TABLE UserDestinations (
  user_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  dest_type SHORT DEFAULT 0,
  mwi YESNO DEFAULT 0
);
CREATE TABLE UserExtensionListAgentIDExtensions (
  user_extension_list_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE UserExtensionListExtensions (
  user_extension_list_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE UserGlobalSettings (
  user_global_settings_id LONG DEFAULT 0
);
CREATE TABLE UserGroupAllowedOfficeCodes (
  user_group_id LONG DEFAULT 0,
  extended_area_code TEXT(10) COLLATE NOCASE,
  office_code TEXT(10) COLLATE NOCASE
);
CREATE TABLE Users (
  user_id LONG PRIMARY KEY,
  login TEXT(50) COLLATE NOCASE,
  password TEXT(20) COLLATE NOCASE,
  password_id LONG DEFAULT 0
);
CREATE TABLE UserStepDests (
  user_step_id LONG DEFAULT 0,
  trunk_group_id LONG DEFAULT 0,
  device_id LONG DEFAULT 0
);
CREATE TABLE UserSteps (
  user_id LONG DEFAULT 0,
  "order" SHORT DEFAULT 0,
  user_step_id LONG DEFAULT 0
);
CREATE TABLE VersionAVDAP (
  os TEXT(10) COLLATE NOCASE
);
CREATE TABLE VersionCP (
  Product SHORT DEFAULT 0,
  "Version" LONG DEFAULT 0
);
CREATE TABLE VersionDatabase (
  product SHORT DEFAULT 0,
  major_version BYTE DEFAULT 0,
  minor_version BYTE DEFAULT 0,
  db_version BYTE DEFAULT 0,
  build_id BYTE DEFAULT 0,
  minor_change BYTE DEFAULT 0,
  "release" BYTE DEFAULT 0,
  "Version" LONG DEFAULT 0
);
CREATE TABLE VoiceMail (
  voice_mail_id LONG DEFAULT 0
);
