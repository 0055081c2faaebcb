-- Properties of the MDE device app per client (Mandant 0 = all clients) and scope (Bereich: '*',
-- a document type code or a list of codes); 051 reads Mandant, Typ, Eigenschaft, Bereich,
-- Bezeichnung, Wert, Datentyp, Cache.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaEigenschaften')
BEGIN
    CREATE TABLE abaEigenschaften (
        Mandant smallint NOT NULL,
        Typ smallint NOT NULL,
        Eigenschaft int NOT NULL,
        Bereich nvarchar(255) NOT NULL,
        Bezeichnung nvarchar(255) NULL,
        Wert nvarchar(max) NULL,
        Datentyp smallint NULL,
        Cache smallint NULL,
        CONSTRAINT PK_abaEigenschaften PRIMARY KEY (Mandant, Typ, Eigenschaft, Bereich)
    )
END
GO
-- The device reads abaEigenschaften from its own database, which is built from the 'mde' rows of abaSysSyncTables.
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaEigenschaften')
BEGIN
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaEigenschaften', 0)
END
GO
