-- A platform-64 (North America) site database of version 6.0.2.20: the converter's test source.
-- Tables and columns as that version has them (ForwardingPoints still names system_forwarding_path_id,
-- Devices.description is 100 long); rows that the conversion steps read or change.
CREATE TABLE VersionDatabase (product SHORT, major_version BYTE, minor_version BYTE, db_version BYTE, build_id BYTE, minor_change BYTE, "release" BYTE, "Version" LONG);
CREATE TABLE VersionCP (Product SHORT, "Version" LONG);
CREATE TABLE VersionAVDAP (os TEXT(10));
CREATE TABLE Boards (board_id BYTE PRIMARY KEY, slot_number BYTE DEFAULT 0, type_id SHORT DEFAULT 0);
CREATE TABLE CPInformation (chassis_type SHORT DEFAULT 0, processing_server YESNO DEFAULT 0, processor_expansion_card YESNO DEFAULT 0, spare_byte_data_1 LONG DEFAULT 0);
CREATE TABLE Devices (device_id COUNTER PRIMARY KEY, extension TEXT(20) COLLATE NOCASE, device_type SHORT DEFAULT 0, node_id LONG DEFAULT 0, description TEXT(100) COLLATE NOCASE);
CREATE TABLE Nodes (device_id LONG PRIMARY KEY, node_number LONG DEFAULT 0);
CREATE TABLE Stations (device_id LONG PRIMARY KEY, afc_camped_on_to_this_dev_type_id SHORT DEFAULT 0);
CREATE TABLE NetworkGroups (device_id LONG DEFAULT 0);
CREATE TABLE ForwardingPoints (system_forwarding_path_id LONG DEFAULT 0, "order" SHORT DEFAULT 0, device_id LONG DEFAULT 0);
CREATE TABLE AudiotexRecordings (audiotex_recording_id LONG DEFAULT 0);
CREATE TABLE CpcIPPorts (device_id LONG DEFAULT 0, dtmf_decoding_payload BYTE DEFAULT 0);
CREATE TABLE PasswordsSystem (password_id LONG PRIMARY KEY, dbp_access YESNO DEFAULT 0, Description TEXT(50), Password_4_0_plus TEXT(64), UserName TEXT(50), username_6_0_plus TEXT(50));
CREATE TABLE Users (user_id LONG PRIMARY KEY, login TEXT(50) COLLATE NOCASE, password_id LONG DEFAULT 0);

INSERT INTO VersionDatabase VALUES (64, 6, 0, 2, 20, 0, 0, 602);
INSERT INTO VersionCP VALUES (64, 602);
INSERT INTO VersionAVDAP VALUES ('5');
INSERT INTO Boards VALUES (0, 0, 0), (8, 8, 1270);
INSERT INTO CPInformation (chassis_type) VALUES (0);
INSERT INTO Devices VALUES (1, 'PP001', 0, 2, ''), (2, '', 148, 2, 'Local node'), (3, 'NG1', 0, 2, 'Network group'),
  (10, '1000', 0, 2, 'Front desk station at the main entrance of the building, first floor'), (11, '1001', 1107, 2, 'SIP phone');
INSERT INTO Nodes VALUES (2, 1);
INSERT INTO Stations VALUES (10, 0), (11, 3);
INSERT INTO NetworkGroups VALUES (3);
INSERT INTO ForwardingPoints VALUES (4, 1, 10);
INSERT INTO AudiotexRecordings VALUES (1), (32763);
INSERT INTO CpcIPPorts VALUES (0, 96);
INSERT INTO PasswordsSystem VALUES (1, -1, 'Administrator', 'a1', 'admin', NULL), (2, -1, 'Support', 's1', 'support', NULL),
  (3, 0, NULL, 'j1', 'jsmith', NULL);
