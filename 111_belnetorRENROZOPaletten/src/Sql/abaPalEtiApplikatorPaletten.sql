-- Pallet records written by the label applicator, with their batches; the import writes back its flags.
CREATE TABLE abaPalEtiApplikatorPaletten (
    Mandant smallint NOT NULL,
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Versandeinheit bigint NOT NULL DEFAULT 0,
    Belegjahr smallint NULL,
    MaschinenNr varchar(20) NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    PlatzID int NOT NULL DEFAULT 0,
    Herstellungsdatum datetime NULL,
    ProdAuftragNr int NULL,
    IstAnbruchPalette smallint NOT NULL DEFAULT 0,
    Ladungstraeger varchar(20) NULL,
    Menge decimal(21,6) NOT NULL DEFAULT 0,
    IgnoreDruck smallint NOT NULL DEFAULT 0,
    IstImportiert smallint NOT NULL DEFAULT 0,
    IstGeaendert smallint NOT NULL DEFAULT 0,
    IstAenderungImportiert smallint NOT NULL DEFAULT 0,
    IstFehler smallint NOT NULL DEFAULT 0,
    Meldungen nvarchar(max) NULL,
    USER_IgnoreVerarbeiten smallint NULL,
    USER_Hinweis nvarchar(255) NULL
)
GO
CREATE TABLE abaPalEtiApplikatorPalettenChargen (
    Mandant smallint NOT NULL,
    ApplikatorID int NOT NULL,
    Charge varchar(30) NOT NULL,
    Verfallsdatum datetime NULL
)
GO
