-- Languages.accdb: the string table of each language; the converter copies the country's table
-- (LanguageUS, or LanguageUK for the United Kingdom) into StringTable.
CREATE TABLE LanguageUS (string_id LONG PRIMARY KEY, string_text MEMO COLLATE NOCASE);
CREATE TABLE LanguageUK (string_id LONG PRIMARY KEY, string_text MEMO COLLATE NOCASE);

INSERT INTO LanguageUS (string_id, string_text) VALUES (1, 'Color');
INSERT INTO LanguageUK (string_id, string_text) VALUES (1, 'Colour');
