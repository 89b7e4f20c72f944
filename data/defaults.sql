-- Default.accdb: the rows a working 6.3.9 database holds beyond the static rows (the
-- pseudo-devices, the local node, default settings). The library works on such a database, and the
-- converter opens the country's copy as its default database.

-- The local node and the devices that adding a device reads: the auto extension lists (PP051
-- stations, PP052 keysets), the unused (PP011) and primary CO trunk groups, the default network
-- group, the primary attendant and the call-forward feature code. A node's devices carry its
-- device_id as node_id.
INSERT INTO Devices (device_id, extension, device_type, node_id, description, username) VALUES
(2, 'PP001', 148, 2, 'Local Node', ''),
(3, 'PP051', 133, 2, 'Auto Extension List Stations', ''),
(4, 'PP052', 131, 2, 'Auto Extension List Keysets', ''),
(5, 'PP011', 129, 2, 'Unused Trunk Group', ''),
(6, '92000', 129, 2, 'Trunk Group', ''),
(7, 'PP021', 746, 2, 'Default Network Group', ''),
(8, '1000', 119, 2, 'Attendant', ''),
(9, '355', 149, 2, 'Call Forward', '');

INSERT INTO Nodes (device_id, node_number, node_current_system_version) VALUES (2, 1, 17);
INSERT INTO COTrunkGroups (device_id) VALUES (5), (6);
INSERT INTO TrunkGroups (device_id) VALUES (5), (6);
INSERT INTO NetworkGroups (device_id) VALUES (7);
INSERT INTO Stations (device_id, attendant_flag, attendant_device_id, outgoing_device_id, emergency_device_id, transfer_recall_destination_device_id) VALUES (8, -1, 8, 6, 6, 8);
INSERT INTO Keysets (device_id) VALUES (8);
INSERT INTO UserExtensionListExtensions (user_extension_list_id, device_id) VALUES (3, 8), (4, 8);
INSERT INTO FeatureCodes (device_id, logical_number_id) VALUES (9, 1);

-- The DHCP server's default settings row, which DHCPServer task 65 copies back into a site database.
INSERT INTO DHCPServerSettings (settings_id) VALUES (1);

-- The converter's deltas read these: delta60948 the IP ports' DTMF payload, delta63516 adds the
-- Cloudlink row to a converted database that lacks it.
INSERT INTO CpcIPPorts (device_id, dtmf_decoding_payload) VALUES (0, 101);
INSERT INTO CloudlinkConfigurations (cloudlink_configurations_id) VALUES (1);
