-- Default.accdb: the rows a working 6.3.9 database holds beyond the static rows (the
-- pseudo-devices, the local node, default settings). The library works on such a database, and the
-- converter opens the country's copy as its default database.

-- Devices (job 8, stations to facility groups): the local node, the pseudo-devices the device
-- handlers look up (QueryLocalNodeNumber, QueryUnusedCOTrunkGroup PP011, QueryPrimaryCOTrunkGroup,
-- QueryDefaultNetworkGroup PP028, QueryAutoExtensionListStation PP051 and ...Keyset PP052,
-- QueryFeatureCodeCallForward), the primary attendant (QueryPrimaryDevices) and key map 1, whose
-- keys every new station copies. Device 1, the local node, is also the "no device" value that
-- forwarding points and SIP mailboxes fall back to.
INSERT INTO Devices (device_id, extension, device_type, node_id, description, username) VALUES
(1, 'PP001', 148, 1, 'Local Node', ''),
(2, 'PP011', 129, 1, 'Unused Trunk Group', ''),
(3, '92001', 129, 1, 'CO Trunk Group', ''),
(4, 'PP028', 746, 1, 'Default Network Group', ''),
(5, 'PP051', 133, 1, 'All Stations', ''),
(6, 'PP052', 131, 1, 'All Keysets', ''),
(7, '355', 149, 1, 'Call Forward', ''),
(8, '1000', 741, 1, 'Attendant', '');
INSERT INTO Nodes (device_id, node_number, node_current_system_version) VALUES (1, 1, 17);
INSERT INTO TrunkGroups (device_id) VALUES (2), (3);
INSERT INTO COTrunkGroups (device_id) VALUES (2), (3);
INSERT INTO NetworkGroups (device_id) VALUES (4);
INSERT INTO FeatureCodes (device_id, logical_number_id) VALUES (7, 1);
INSERT INTO Stations (device_id, attendant_flag, attendant_device_id, message_center_device_id, outgoing_device_id, emergency_device_id, transfer_recall_destination_device_id) VALUES
(8, -1, 8, 8, 3, 3, 8);
INSERT INTO Keysets (device_id, keyset_key_map_id, alternate_keyset_key_map_id) VALUES (8, 1, 1);
INSERT INTO StationsVolatile (device_id) VALUES (8);
INSERT INTO StationForwardInformation (device_id) VALUES (8);
INSERT INTO IPDevices (device_id, network_group_device_id) VALUES (8, 4);
INSERT INTO IPNetworkConfigurations (device_id) VALUES (8);
INSERT INTO UserExtensionListExtensions (user_extension_list_id, device_id) VALUES (5, 8), (6, 8);
INSERT INTO KeysetKeyMaps (keyset_key_map_id, description) VALUES (1, 'Default');
INSERT INTO KeysetDefaultProgrammableKeys (keyset_key_map_id, keyset_default_programmable_key_id) VALUES
(1, 1), (1, 2), (1, 3), (1, 4), (1, 5), (1, 6), (1, 7), (1, 8), (1, 9), (1, 10), (1, 11), (1, 12);
INSERT INTO StationProgrammableKeys (device_id, station_programmable_key_id)
SELECT 8, keyset_default_programmable_key_id FROM KeysetDefaultProgrammableKeys WHERE keyset_key_map_id = 1;
INSERT INTO StationSpeedDialNumbers (device_id, station_speed_dial_number_id) VALUES
(8, 1), (8, 2), (8, 3), (8, 4), (8, 5), (8, 6), (8, 7), (8, 8), (8, 9), (8, 10);

-- The DHCP server's default settings row, which DHCPServer task 65 copies back into a site database.
INSERT INTO DHCPServerSettings (settings_id) VALUES (1);

-- The converter's deltas read these: delta60948 the IP ports' DTMF payload, delta63516 adds the
-- Cloudlink row to a converted database that lacks it.
INSERT INTO CpcIPPorts (device_id, dtmf_decoding_payload) VALUES (0, 101);
INSERT INTO CloudlinkConfigurations (cloudlink_configurations_id) VALUES (1);

-- The other platform's conversion runs the deltas from 2.1.0.7 on: delta2400 copies the default key
-- map's keys, each of which holds a value; delta3000 the echo canceller and e-mail gateway settings.
UPDATE KeysetDefaultProgrammableKeys SET field_value = '0';
INSERT INTO EchoCancellerSettings (echo_canceller_settings_id, voip_echo_canceller_setting) VALUES (1, 1);
INSERT INTO EmailGatewaySettings (email_gw_id, administrator_email_address, email_address, email_password, email_pop_server, email_real_name, email_smtp_server, email_username) VALUES (1, '', '', '', '', '', '', '');
