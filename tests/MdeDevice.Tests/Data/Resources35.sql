-- Resource database (Resources35.sdf beside the app) made for the tests and the start check:
-- a few of the device's texts (abaSysStrings) and messages (abaSysMessages) by id.
CREATE TABLE abaSysStrings (ID INT NOT NULL, Resource NVARCHAR(50) NOT NULL, Language NVARCHAR(10) NOT NULL, String NVARCHAR(255));
CREATE TABLE abaSysMessages (ID INT NOT NULL, Language NVARCHAR(10) NOT NULL, Message NVARCHAR(500), Type INT, Icon INT, [Default] INT);
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (39, '*', 'DE', 'Administrator');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (174, '*', 'DE', 'Belegerfassung');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (205, '*', 'DE', 'Beenden');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (206, '*', 'DE', 'Menü');
INSERT INTO abaSysStrings (ID, Resource, Language, String) VALUES (207, '*', 'DE', 'Einstellungen');
INSERT INTO abaSysMessages (ID, Language, Message, Type, Icon, [Default]) VALUES (5120, 'DE', 'Dieses Gerät wird nicht unterstützt.', 0, 0, 0);
