-- Pallets (shipping units) with their positions, the load carriers, the work stations and the
-- links of pallet positions to production feedback.
CREATE TABLE abaPaletten (
    Mandant smallint NOT NULL,
    PalID int NOT NULL PRIMARY KEY,
    Versandeinheit bigint NOT NULL,
    BelegJahr smallint NOT NULL,
    MaschinenNr varchar(20) NULL,
    SchichtID int NULL,
    RFID varchar(40) NULL,
    LagerplatzID int NOT NULL DEFAULT 0,
    Herstellungsdatum datetime NULL,
    ProdAuftragNr int NULL,
    IstAnbruchPalette smallint NOT NULL DEFAULT 0,
    IstInBestand smallint NOT NULL DEFAULT 0,
    LadungstraegerID int NULL,
    Tara decimal(18,4) NOT NULL DEFAULT 0,
    Bruttogewicht decimal(18,4) NOT NULL DEFAULT 0,
    FreigabeStatus smallint NOT NULL DEFAULT 0,
    Mitarbeiternummer varchar(20) NULL,
    Langtext nvarchar(max) NULL,
    GedrucktDatum datetime NULL,
    GescanntDatum datetime NULL,
    IstScanVerarbeitet smallint NOT NULL DEFAULT 0,
    IstScanVerarbeitetFehler smallint NOT NULL DEFAULT 0,
    ScanVerarbeitetMeldung nvarchar(max) NULL,
    IstVerarbeitet2Fertigmeldung smallint NOT NULL DEFAULT 0,
    IstGeloescht smallint NOT NULL DEFAULT 0
)
GO
CREATE TABLE abaPalettenPositionen (
    Mandant smallint NOT NULL,
    PalPosID int NOT NULL PRIMARY KEY,
    PalID int NOT NULL,
    Position int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Menge decimal(21,6) NOT NULL DEFAULT 0,
    MengeBasis decimal(21,6) NOT NULL DEFAULT 0,
    Mengeneinheit varchar(10) NULL,
    Charge varchar(30) NULL,
    Gewicht decimal(18,4) NOT NULL DEFAULT 0
)
GO
CREATE TABLE abaLadungstraeger (
    Mandant smallint NOT NULL,
    LadungstraegerID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Kennung varchar(20) NOT NULL,
    Bezeichnung nvarchar(50) NULL,
    Tara decimal(18,4) NOT NULL DEFAULT 0
)
GO
CREATE TABLE abaPalettenArbeitsplaetze (
    Mandant smallint NOT NULL,
    Arbeitsplatznummer varchar(20) NOT NULL,
    USER_PalettenScannen int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Arbeitsplatznummer)
)
GO
CREATE TABLE abaPalettenPpsRm (
    Mandant smallint NOT NULL,
    PalID int NOT NULL,
    PalPosID int NOT NULL,
    RueckmeldungID int NOT NULL,
    FaBelID int NOT NULL,
    PlatzID int NOT NULL DEFAULT 0,
    Menge decimal(21,6) NOT NULL DEFAULT 0
)
GO
CREATE TABLE abaPalettenDruck (
    Mandant smallint NOT NULL,
    DruckID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PalID int NOT NULL,
    Mitarbeiternummer varchar(20) NULL,
    Erstellt datetime NOT NULL,
    Gedruckt datetime NULL
)
GO
