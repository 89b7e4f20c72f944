-- Default.accdb: the rows a working 6.3.9 database holds beyond the static rows (the
-- pseudo-devices, the local node, default settings). The library works on such a database, and the
-- converter opens the country's copy as its default database.

-- The DHCP server's default settings row, which DHCPServer task 65 copies back into a site database.
INSERT INTO DHCPServerSettings (settings_id) VALUES (1);
