-- With elderix.sql: 74 more IP phones on the IP resource card, one more than the 75 IP voice channels
-- of hardware value 1 leave room for (devices 100-173, extensions 6000-6073).
WITH RECURSIVE n(i) AS (SELECT 0 UNION ALL SELECT i + 1 FROM n WHERE i < 73)
INSERT INTO Devices (device_id, extension, device_type, node_id, description, UserName) SELECT 100 + i, 6000 + i, 741, 2, '', '' FROM n;
INSERT INTO PhysicalDevices SELECT device_id, 5, device_id - 96, 1 FROM Devices WHERE device_id >= 100;
INSERT INTO Stations (device_id) SELECT device_id FROM Devices WHERE device_id >= 100;
INSERT INTO Keysets (device_id) SELECT device_id FROM Devices WHERE device_id >= 100;
INSERT INTO IPDevices SELECT device_id, 33 FROM Devices WHERE device_id >= 100;
