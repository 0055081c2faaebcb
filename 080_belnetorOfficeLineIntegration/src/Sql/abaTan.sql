-- Own running numbers per company and key (BasicFunctions.GetBelnetorTan).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaTan')
BEGIN
    CREATE TABLE abaTan (
        Mandant smallint NOT NULL,
        Schluessel nvarchar(50) NOT NULL,
        Tan int NOT NULL DEFAULT 0,
        CONSTRAINT PK_abaTan PRIMARY KEY (Mandant, Schluessel)
    )
END
GO
