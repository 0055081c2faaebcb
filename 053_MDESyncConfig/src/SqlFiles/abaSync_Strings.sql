-- Texts of the MDE device app's forms (051 reads ID, Resource, Language, String; Resource '*' is shared).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaSysStrings')
BEGIN
    CREATE TABLE abaSysStrings (
        ID int NOT NULL,
        Resource nvarchar(128) NOT NULL,
        Language nvarchar(50) NOT NULL,
        String nvarchar(max) NULL,
        CONSTRAINT PK_abaSysStrings PRIMARY KEY (ID, Resource, Language)
    )
END
GO
-- The device reads abaSysStrings from its own database, which is built from the 'mde' rows of abaSysSyncTables.
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaSysStrings')
BEGIN
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaSysStrings', 0)
END
GO
