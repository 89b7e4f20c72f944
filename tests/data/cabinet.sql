-- Added to site.sql for the hardware upgrade conversions: what the cabinet upgrade steps and the
-- voice-mail analysis read. An empty slot 9 for the IP board, the default network group (PP028) the
-- IP board's connection joins, the IP ports' settings, voice mail on SMTP, the single-row settings
-- tables, and the source's meta database. Tests set the slot 8 CPU type (878 CS-5200, 879 CS-5400,
-- 990 CS-5600, 1270 5000 CP) and CPInformation as each upgrade path needs.
INSERT INTO Boards VALUES (9, 9, 262);
UPDATE Devices SET extension = 'PP028', device_type = 746, description = 'Default Network Group' WHERE device_id = 3;
ALTER TABLE CPInformation ADD COLUMN ip_ports_password TEXT(20);
UPDATE CPInformation SET ip_ports_password = 'ipsecret';
DROP TABLE CpcIPPorts;
CREATE TABLE CpcIPPorts (device_id LONG DEFAULT 0, dtmf_decoding_payload BYTE DEFAULT 0, hostname TEXT(64), ip_address_assignment_dhcp YESNO DEFAULT 0,
  dns_search_list LONG DEFAULT 0, primary_dns_ip_address TEXT(64), listening_port LONG DEFAULT 0, web_listening_port LONG DEFAULT 0,
  web_server YESNO DEFAULT 0, ssh_server_port LONG DEFAULT 0, enable_ssh_server YESNO DEFAULT 0);
INSERT INTO CpcIPPorts VALUES (0, 96, '', 0, 0, '0.0.0.0', 4000, 8080, -1, 2222, -1);
CREATE TABLE AVDAP (enable_flag YESNO DEFAULT 0, voice_mail_type BYTE DEFAULT 0);
INSERT INTO AVDAP VALUES (-1, 5);
CREATE TABLE AVDAPInformation (avdap_information_id LONG DEFAULT 0, email_system BYTE DEFAULT 0, alternate_tone_detection_flag YESNO DEFAULT 0, recording_codec LONG DEFAULT 0);
INSERT INTO AVDAPInformation VALUES (1, 3, 0, 0);
CREATE TABLE Flags (all_ring_hg_setup_request_priority_threshold LONG DEFAULT 0);
INSERT INTO Flags VALUES (5);
CREATE TABLE IPChannelAllocations (ip_channel_allocation_id LONG DEFAULT 0, ip_endpoint_channels LONG DEFAULT 0, ip_fax_channels LONG DEFAULT 0, ip_networking_channels LONG DEFAULT 0);
INSERT INTO IPChannelAllocations VALUES (1, 90, 4, 4);
CREATE TABLE MetaDatabase (meta_database_id LONG PRIMARY KEY, ip_voice_channels LONG DEFAULT 0, socket_max_level2_oai LONG DEFAULT 0);
INSERT INTO MetaDatabase VALUES (1, 64, 100);
