-- FlavorPackage.accdb: the 6.3.9 database plus, for each flavor, the static tables that the
-- converter refreshes (user_table) and the table of this file they are copied from (source_table).
CREATE TABLE FlavorTables (flavor TEXT(50) COLLATE NOCASE, source_table TEXT(64) COLLATE NOCASE, user_table TEXT(64) COLLATE NOCASE);

INSERT INTO FlavorTables (flavor, source_table, user_table) VALUES
('US_CClass', 'DeviceTypeInformation', 'DeviceTypeInformation'),
('US_CClass', 'FeatureCodesStaticInformation', 'FeatureCodesStaticInformation'),
('US_CClass', 'SocketConnectionsStaticInformation', 'SocketConnectionsStaticInformation'),
('UK_CClass', 'DeviceTypeInformation', 'DeviceTypeInformation'),
('UK_CClass', 'FeatureCodesStaticInformation', 'FeatureCodesStaticInformation'),
('UK_CClass', 'SocketConnectionsStaticInformation', 'SocketConnectionsStaticInformation');

INSERT INTO MSysQueries (Name, SQL) VALUES
('QueryFlavorUS_CClass', 'SELECT FlavorTables.source_table, FlavorTables.user_table FROM FlavorTables WHERE FlavorTables.flavor = "US_CClass";'),
('QueryFlavorUK_CClass', 'SELECT FlavorTables.source_table, FlavorTables.user_table FROM FlavorTables WHERE FlavorTables.flavor = "UK_CClass";');
