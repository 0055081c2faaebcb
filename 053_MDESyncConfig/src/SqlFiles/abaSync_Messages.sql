-- Message texts of the MDE device app (051 reads ID, Language, Message, Type, Icon, Default;
-- Type/Icon/Default are the MessageBox buttons, icon and default button).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaSysMessages')
BEGIN
    CREATE TABLE abaSysMessages (
        ID int NOT NULL,
        Language nvarchar(50) NOT NULL,
        Message nvarchar(max) NULL,
        Type tinyint NULL,
        Icon tinyint NULL,
        [Default] int NULL,
        CONSTRAINT PK_abaSysMessages PRIMARY KEY (ID, Language)
    )
END
GO
-- The device reads abaSysMessages from its own database, which is built from the 'mde' rows of abaSysSyncTables.
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaSysMessages')
BEGIN
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaSysMessages', 0)
END
GO
