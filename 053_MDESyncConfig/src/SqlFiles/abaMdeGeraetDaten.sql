-- Tables of the MDE database that the handheld app 051 reads or writes besides abaMdeBelege.sql:
-- the sync version, the device's number counters (TAN), base settings, and the rows of
-- abaSysSyncTables that copy what the device reads into its own database.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaSysSync')
BEGIN
    -- version = major.minor.build.revision of the device app this database is set up for
    CREATE TABLE abaSysSync (
        app nvarchar(50) NOT NULL,
        version nvarchar(30) NOT NULL,
        CONSTRAINT PK_abaSysSync PRIMARY KEY (app)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeTan')
BEGIN
    CREATE TABLE abaMdeTan (
        Tabelle nvarchar(128) NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        Tan int NOT NULL DEFAULT 0,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeTan PRIMARY KEY (Tabelle, MachineID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeGrundlagen')
BEGIN
    CREATE TABLE abaMdeGrundlagen (
        Eigenschaft int NOT NULL,
        Bezeichnung nvarchar(80) NULL,
        Wert nvarchar(255) NULL,
        Typ smallint NULL,
        CONSTRAINT PK_abaMdeGrundlagen PRIMARY KEY (Eigenschaft)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdePruefungen')
BEGIN
    -- checks offered on the device per document type (Aktiv, PruefungAufMdeGeraet: -1 = yes)
    CREATE TABLE abaMdePruefungen (
        PruefID int NOT NULL,
        PruefBezeichnung nvarchar(80) NULL,
        AnzeigeIndex int NULL,
        BelegKennzeichen nvarchar(50) NULL,
        IstEinkauf smallint NULL,
        IstVerkauf smallint NULL,
        IstWarnung smallint NULL,
        MeldungsText nvarchar(255) NULL,
        Aktiv smallint NOT NULL DEFAULT 0,
        PruefungAufMdeGeraet smallint NOT NULL DEFAULT 0,
        CONSTRAINT PK_abaMdePruefungen PRIMARY KEY (PruefID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegartenMessages')
BEGIN
    -- per document type: a message (abaSysMessages.ID) answered without a box (Property 1 OK, 2 Yes, 3 No)
    CREATE TABLE abaMdeBelegartenMessages (
        ID int NOT NULL,
        Belegkennzeichen nvarchar(50) NOT NULL,
        Type tinyint NULL,
        Icon tinyint NULL,
        [Default] int NULL,
        Property int NULL,
        CONSTRAINT PK_abaMdeBelegartenMessages PRIMARY KEY (ID, Belegkennzeichen)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegartenUser')
BEGIN
    -- document types switched on (Aktiv = -1) or off (0) for one operator
    CREATE TABLE abaMdeBelegartenUser (
        Mandant smallint NOT NULL,
        UserName nvarchar(50) NOT NULL,
        Kennzeichen nvarchar(50) NOT NULL,
        Aktiv smallint NOT NULL DEFAULT -1,
        CONSTRAINT PK_abaMdeBelegartenUser PRIMARY KEY (Mandant, UserName, Kennzeichen)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegartenUserFields')
BEGIN
    -- user fields asked for per document type and class (document, position)
    CREATE TABLE abaMdeBelegartenUserFields (
        Mandant smallint NOT NULL,
        Kennzeichen nvarchar(50) NOT NULL,
        Class nvarchar(50) NOT NULL,
        Field nvarchar(128) NOT NULL,
        Aktiv smallint NOT NULL DEFAULT -1,
        CONSTRAINT PK_abaMdeBelegartenUserFields PRIMARY KEY (Mandant, Kennzeichen, Class, Field)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeGruppen')
BEGIN
    -- groups by type (250203802 = blocking reasons of pallets)
    CREATE TABLE abaMdeGruppen (
        Mandant smallint NOT NULL,
        Typ int NOT NULL,
        Gruppe int NOT NULL,
        Bezeichnung nvarchar(80) NULL,
        CONSTRAINT PK_abaMdeGruppen PRIMARY KEY (Mandant, Typ, Gruppe)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeGeraeteSetup')
BEGIN
    -- device app versions for the self-update: the CAB file valid from GueltigVon to GueltigBis
    CREATE TABLE abaMdeGeraeteSetup (
        ID int NOT NULL,
        CabMajor smallint NOT NULL,
        CabMinor smallint NOT NULL,
        CabBuild smallint NOT NULL,
        CabRevision smallint NOT NULL,
        GueltigVon datetime NULL,
        GueltigBis datetime NULL,
        CabFile varbinary(max) NULL,
        CONSTRAINT PK_abaMdeGeraeteSetup PRIMARY KEY (ID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaAiSchema')
BEGIN
    -- GS1-128 application identifier schemas the device parses barcodes with (schema 1 is used)
    CREATE TABLE abaAiSchema (
        AiSchemaID int NOT NULL,
        Bezeichnung nvarchar(80) NULL,
        CONSTRAINT PK_abaAiSchema PRIMARY KEY (AiSchemaID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaAiSchemaDetails')
BEGIN
    -- one AI of a schema: lengths of identifier, placeholder, decimal part and data; booleans -1/0
    CREATE TABLE abaAiSchemaDetails (
        AiSchemaID int NOT NULL,
        AI nvarchar(10) NOT NULL,
        Bezeichnung nvarchar(80) NULL,
        Kurzbezeichnung nvarchar(30) NULL,
        BezeichnerLaenge int NOT NULL DEFAULT 2,
        PlatzhalterLaenge int NOT NULL DEFAULT 0,
        AnbruchLaenge int NOT NULL DEFAULT 0,
        Datenlaenge int NOT NULL DEFAULT 0,
        Typ int NOT NULL DEFAULT 0,
        VariableDatenlaenge smallint NOT NULL DEFAULT 0,
        HerkunftID int NULL,
        Pflichtfeld smallint NOT NULL DEFAULT 0,
        Aenderbar smallint NOT NULL DEFAULT 0,
        Cache smallint NOT NULL DEFAULT 0,
        Format nvarchar(30) NULL,
        CONSTRAINT PK_abaAiSchemaDetails PRIMARY KEY (AiSchemaID, AI)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaAiSchemaDetailsHerkunft')
BEGIN
    CREATE TABLE abaAiSchemaDetailsHerkunft (
        HerkunftID int NOT NULL,
        Typ int NULL,
        Wert nvarchar(255) NULL,
        CONSTRAINT PK_abaAiSchemaDetailsHerkunft PRIMARY KEY (HerkunftID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaArtikelEAN')
BEGIN
    -- further EAN numbers of an article (variant), registered from the device
    CREATE TABLE abaArtikelEAN (
        Mandant smallint NOT NULL,
        Artikel nvarchar(50) NOT NULL,
        AuspraegungID int NOT NULL DEFAULT 0,
        EANNummer nvarchar(50) NOT NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaArtikelEAN PRIMARY KEY (Mandant, Artikel, AuspraegungID, EANNummer)
    )
END
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKMandanten')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKMandanten', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeUser')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeUser', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMDEGeraete')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMDEGeraete', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeTan')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeTan', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeGrundlagen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeGrundlagen', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMDEBelegarten')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMDEBelegarten', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKArtikel')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKArtikel', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKLagerplaetze')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKLagerplaetze', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKChargen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKChargen', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdePruefungen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdePruefungen', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegartenMessages')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeBelegartenMessages', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegartenUser')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeBelegartenUser', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeBelegartenUserFields')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeBelegartenUserFields', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeGruppen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeGruppen', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaAiSchema')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaAiSchema', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaAiSchemaDetails')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaAiSchemaDetails', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaAiSchemaDetailsHerkunft')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaAiSchemaDetailsHerkunft', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'USysClassFields')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'USysClassFields', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaArtikelEAN')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaArtikelEAN', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKArtikelVarianten')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKArtikelVarianten', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKVarianten')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKVarianten', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKVariantenAuspraegungen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKVariantenAuspraegungen', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKLagerorte')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKLagerorte', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'abaMdeRueckMeldungen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'abaMdeRueckMeldungen', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKMitarbeiter')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKMitarbeiter', 0)
GO
IF NOT EXISTS (SELECT * FROM abaSysSyncTables WHERE app = 'mde' AND article = 'KHKPpsStillstandsbegruendungen')
    INSERT INTO abaSysSyncTables (app, article, is_optional_article) VALUES ('mde', 'KHKPpsStillstandsbegruendungen', 0)
GO
