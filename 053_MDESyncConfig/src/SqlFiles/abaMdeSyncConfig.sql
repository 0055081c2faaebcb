-- Service (global) database of the MDE sync service: the databases the devices sync with.
-- 006 DataHelper reads DatenbankName (and ServerName) per alias; 053 lists Alias, ServerName, DatenbankName.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeSyncConfig')
BEGIN
    CREATE TABLE abaMdeSyncConfig (
        Alias nvarchar(50) NOT NULL,
        ServerName nvarchar(128) NULL,
        DatenbankName nvarchar(128) NOT NULL,
        CONSTRAINT PK_abaMdeSyncConfig PRIMARY KEY (Alias)
    )
END
GO
