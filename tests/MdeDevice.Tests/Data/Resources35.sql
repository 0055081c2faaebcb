-- Resource database (Resources35.sdf beside the app) made for the tests and the start check:
-- a few of the device's texts (abaSysStrings) and messages (abaSysMessages) by id.
CREATE TABLE abaSysStrings (ID INT NOT NULL, Resource NVARCHAR(128) NOT NULL, Language NVARCHAR(50) NOT NULL, String NVARCHAR(500));
CREATE TABLE abaSysMessages (ID INT NOT NULL, Language NVARCHAR(50) NOT NULL, Message NVARCHAR(500), Type TINYINT, Icon TINYINT, [Default] INT);
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (39, '*', 'Deutsch', 'Administrator');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (174, '*', 'Deutsch', 'Belegerfassung');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (205, '*', 'Deutsch', 'Beenden');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (206, '*', 'Deutsch', 'Menü');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (207, '*', 'Deutsch', 'Einstellungen');
INSERT INTO abaSysMessages (ID, Language, Message, Type, Icon, [Default]) VALUES (5120, 'Deutsch', 'Dieses Gerät wird nicht unterstützt.', 0, 0, 0);
INSERT INTO abaSysMessages (ID, Language, Message, Type, Icon, [Default]) VALUES (5079, 'Deutsch', 'Beleg speichern?', 4, 32, 0);
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (205, '*', 'English', 'Exit');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (206, '*', 'English', 'Menu');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (207, '*', 'English', 'Settings');
INSERT INTO abaSysMessages (ID, Language, Message, Type, Icon, [Default]) VALUES (5120, 'English', 'This device is not supported.', 0, 0, 0);
