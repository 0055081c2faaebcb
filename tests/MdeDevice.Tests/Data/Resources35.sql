-- Resource database (Resources35.sdf beside the app): the two tables the device reads its texts and messages from;
-- the rows come from 053's SqlFiles/abaSync_Texte.sql.
CREATE TABLE abaSysStrings (ID INT NOT NULL, Resource NVARCHAR(128) NOT NULL, Language NVARCHAR(50) NOT NULL, String NVARCHAR(500));
CREATE TABLE abaSysMessages (ID INT NOT NULL, Language NVARCHAR(50) NOT NULL, Message NVARCHAR(500), Type TINYINT, Icon TINYINT, [Default] INT);
