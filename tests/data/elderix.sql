-- Turns site.sql into a site database of the other platform (product 32, Elderix 7.1, North America),
-- the source of the frConfigure conversion: its cards and devices (QueryDevices), the rows the layout
-- and the act* steps read. Slot 8 holds the 128 CPU with a page port; 1 a digital keyset card, 2 a
-- single line card, 3 a loop start card, 4 a T1 card, 5 an IP resource card, 6 an options card; 7 is empty.
UPDATE VersionDatabase SET product = 32, major_version = 7, minor_version = 1, db_version = 0, build_id = 0;
UPDATE VersionCP SET Product = 32;
DELETE FROM Boards;
INSERT INTO Boards VALUES (8, 8, 250), (1, 1, 247), (2, 2, 254), (3, 3, 251), (4, 4, 253), (5, 5, 845), (6, 6, 248), (7, 7, 262);
ALTER TABLE Devices ADD COLUMN UserName TEXT(20) COLLATE NOCASE;
INSERT INTO Devices (device_id, extension, device_type, node_id, description, UserName) VALUES
  (20, '1100', 119, 2, '', 'Ann'), (21, '1101', 119, 2, '', ''), (22, '1102', 119, 2, '', ''),
  (23, '2000', 120, 2, '', ''), (24, '2001', 120, 2, '', ''),
  (25, '3000', 123, 2, '', ''), (26, '3001', 123, 2, '', ''),
  (27, '4000', 123, 2, '', ''), (28, '4001', 120, 2, '', ''),
  (29, '5000', 741, 2, '', ''), (30, '5001', 741, 2, '', ''), (31, 'P6001', 695, 2, '', ''),
  (32, 'PP100', 138, 2, '', ''), (33, 'PP028', 746, 2, 'IP network group', ''), (34, '7000', 0, 2, 'Mailbox', ''),
  (35, 'TG1', 129, 2, 'Trunk group', ''), (36, 'P0002', 131, 2, 'Auto: All Keysets', ''), (37, 'P0001', 133, 2, 'Def DB: All Stations', '');
CREATE TABLE PhysicalDevices (device_id LONG PRIMARY KEY, board_id BYTE DEFAULT 0, port BYTE DEFAULT 0, circuit BYTE DEFAULT 0);
INSERT INTO PhysicalDevices VALUES (20, 1, 1, 1), (21, 1, 2, 1), (22, 1, 3, 1), (23, 2, 1, 1), (24, 2, 2, 1),
  (25, 3, 1, 1), (26, 3, 2, 1), (27, 4, 1, 1), (28, 4, 1, 2), (29, 5, 1, 1), (30, 5, 2, 1), (31, 5, 3, 1), (32, 8, 1, 1);
ALTER TABLE Stations ADD COLUMN hot_desk_destination_enable_flag YESNO DEFAULT 0;
INSERT INTO Stations (device_id, hot_desk_destination_enable_flag) VALUES (20, -1), (21, 0), (22, 0), (23, 0), (24, 0), (28, 0), (29, 0), (30, 0);
CREATE TABLE Keysets (device_id LONG PRIMARY KEY, attached_device_type_id SHORT DEFAULT 0, keyset_key_map_id LONG DEFAULT 1);
INSERT INTO Keysets (device_id, attached_device_type_id) VALUES (20, 2), (21, 1), (22, 0), (29, 0), (30, 0);
CREATE TABLE KeysetKeyMaps (keyset_key_map_id LONG PRIMARY KEY, description TEXT(50));
INSERT INTO KeysetKeyMaps VALUES (1, 'Default');
CREATE TABLE KeysetKeyMapKeys (keyset_key_map_id LONG DEFAULT 0, "order" SHORT DEFAULT 0, type_id SHORT DEFAULT 0, field_value TEXT(50) DEFAULT '0');
INSERT INTO KeysetKeyMapKeys VALUES (1, 1, 101, '0');
CREATE TABLE KeysetDefaultProgrammableKeys (keyset_key_map_id LONG DEFAULT 0, keyset_default_programmable_key_id LONG DEFAULT 0, type_id SHORT DEFAULT 0, field_value TEXT(50) DEFAULT '0');
INSERT INTO KeysetDefaultProgrammableKeys VALUES (1, 1, 101, '0');
CREATE TABLE SingleLines (device_id LONG PRIMARY KEY);
INSERT INTO SingleLines VALUES (23), (24), (28);
CREATE TABLE Trunks (device_id LONG PRIMARY KEY);
INSERT INTO Trunks VALUES (25), (26), (27);
CREATE TABLE LoopStarts (device_id LONG PRIMARY KEY, hybrid_balance_id LONG DEFAULT 0);
INSERT INTO LoopStarts VALUES (25, 0), (26, 7), (27, 0);
CREATE TABLE IPDevices (device_id LONG PRIMARY KEY, network_group_device_id LONG DEFAULT 0);
INSERT INTO IPDevices VALUES (29, 33), (30, 33);
INSERT INTO NetworkGroups VALUES (33);
CREATE TABLE PagePorts (device_id LONG DEFAULT 0, page_port_number LONG DEFAULT 0);
INSERT INTO PagePorts VALUES (32, 1);
CREATE TABLE MetaDatabase (meta_database_id LONG PRIMARY KEY, ip_call_configurations LONG DEFAULT 0, npa_table_entries LONG DEFAULT 0);
INSERT INTO MetaDatabase VALUES (1, 25, 25);
CREATE TABLE MSysQueries (Name TEXT(64) PRIMARY KEY, SQL MEMO);
INSERT INTO MSysQueries VALUES ('QueryDevices', 'SELECT Devices.device_id, Devices.extension, Devices.UserName, Devices.device_type AS folder_type, PhysicalDevices.board_id, PhysicalDevices.Port, PhysicalDevices.Circuit FROM Devices LEFT JOIN PhysicalDevices ON Devices.device_id = PhysicalDevices.device_id;');
-- Site settings the act* steps change.
CREATE TABLE SoftwareLicenseInfo (cat_A_endpoints LONG DEFAULT 0, max_devices LONG DEFAULT 0);
INSERT INTO SoftwareLicenseInfo VALUES (8, 64);
CREATE TABLE Flags (all_ring_hg_setup_request_priority_threshold LONG DEFAULT 0);
INSERT INTO Flags VALUES (10);
CREATE TABLE IPChannelAllocations (ip_channel_allocation_id LONG DEFAULT 0, ip_networking_channels LONG DEFAULT 0);
INSERT INTO IPChannelAllocations VALUES (1, 4);
CREATE TABLE TimersAndLimits (lsgs_caller_id_relay_hold_timer LONG DEFAULT 0, lsgs_caller_id_ring_idle_timer LONG DEFAULT 0, lsgs_trunk_ring_detection_timer LONG DEFAULT 0);
INSERT INTO TimersAndLimits VALUES (2500, 9, 9);
CREATE TABLE IPCallConfigurations (call_configuration_id LONG PRIMARY KEY, echo_suppression_sensitivity_level SHORT DEFAULT 0);
INSERT INTO IPCallConfigurations VALUES (1, 0), (2, 30), (3, 70), (4, 100);
CREATE TABLE CallConfigurationsIP (device_id LONG DEFAULT 0, dtmf_encoding_setting LONG DEFAULT 0);
INSERT INTO CallConfigurationsIP VALUES (3, 1);
CREATE TABLE T1E1Ports (board_id BYTE DEFAULT 0, port BYTE DEFAULT 0, line_build_out_id LONG DEFAULT 0);
INSERT INTO T1E1Ports VALUES (4, 1, 4);
CREATE TABLE Reports (report_type_id SHORT DEFAULT 0);
INSERT INTO Reports VALUES (545), (559);
CREATE TABLE ReportT1Cards (report_id LONG DEFAULT 0);
INSERT INTO ReportT1Cards VALUES (1);
CREATE TABLE TrunkGroups (device_id LONG PRIMARY KEY, music_on_hold_board_id LONG DEFAULT 0, audio_on_transfer_board_id LONG DEFAULT 0);
INSERT INTO TrunkGroups VALUES (35, 3, 3);
CREATE TABLE UserExtensionListExtensions (user_extension_list_id LONG DEFAULT 0, device_id LONG DEFAULT 0);
INSERT INTO UserExtensionListExtensions VALUES (37, 20), (37, 23), (36, 20);
CREATE TABLE AVDAP (os TEXT(10), voice_mail_type BYTE DEFAULT 0);
INSERT INTO AVDAP VALUES ('5', 0);
CREATE TABLE AVDAPInformation (avdap_information_id LONG DEFAULT 0, email_system BYTE DEFAULT 0, alternate_tone_detection_flag YESNO DEFAULT 0, email_smtp_port LONG DEFAULT 0,
  administrator_email_address TEXT(100) DEFAULT '', email_address TEXT(100) DEFAULT '', email_password TEXT(20) DEFAULT '', email_pop_server TEXT(100) DEFAULT '',
  email_real_name TEXT(100) DEFAULT '', email_smtp_server TEXT(100) DEFAULT '', email_username TEXT(100) DEFAULT '');
INSERT INTO AVDAPInformation (avdap_information_id, email_system, alternate_tone_detection_flag, email_smtp_port, email_address) VALUES (1, 1, -1, 25, 'pbx@example.com');
CREATE TABLE LocalMailboxes (device_id LONG PRIMARY KEY, email_gateway_type_id SHORT DEFAULT 0, initialized_flag YESNO DEFAULT 0);
INSERT INTO LocalMailboxes VALUES (34, 3, 0);
CREATE TABLE MaintenanceAVDAP (auto_reboot_enable_flag YESNO DEFAULT 0, auto_reboot_time TEXT(8), auto_reboot_monday YESNO DEFAULT 0);
INSERT INTO MaintenanceAVDAP VALUES (-1, '2', -1);
