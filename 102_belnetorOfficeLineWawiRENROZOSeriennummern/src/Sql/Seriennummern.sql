-- Serial numbers of article variants: origin, release state, marks.
CREATE TABLE abaSeriennummern (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Seriennummer varchar(50) NOT NULL,
    FaBelID int NOT NULL DEFAULT 0,
    Maschinennummer varchar(20) NOT NULL DEFAULT '',
    SchichtID int NOT NULL DEFAULT 0,
    FreigabeStatus smallint NOT NULL DEFAULT 0,
    Freigabedatum datetime NULL,
    FreigegebenVon varchar(50) NULL,
    Sperrgrund int NOT NULL DEFAULT 0,
    Massnahme varchar(255) NULL,
    Kommentar varchar(255) NULL,
    Bezeichnung varchar(80) NULL,
    Aktiv smallint NOT NULL DEFAULT -1,
    Sonderfreigabe int NOT NULL DEFAULT 0,
    SonderfreigabeBezeichnung varchar(80) NULL,
    Erstelldatum datetime NOT NULL,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID, Seriennummer)
)
GO
-- Number ranges for new serial numbers: per article, or for all articles (Artikelnummer '').
CREATE TABLE abaSeriennummernNummernkreise (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    Praefix varchar(20) NOT NULL DEFAULT '',
    Stellen smallint NOT NULL DEFAULT 6,
    LetzteNummer int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Artikelnummer)
)
GO
-- Work stations (machines) a serial number passed.
CREATE TABLE abaSeriennummernArbeitsplaetze (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Seriennummer varchar(50) NOT NULL,
    Maschinennummer varchar(20) NOT NULL,
    Datum datetime NOT NULL
)
GO
-- Serial numbers on pallets (pallet key as in abaPaletten).
CREATE TABLE abaPalettenSeriennummern (
    Mandant smallint NOT NULL,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Seriennummer varchar(50) NOT NULL
)
GO
-- Serial numbers used up (input) in making another serial number.
CREATE TABLE abaSeriennummernWareneinsatz (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Seriennummer varchar(50) NOT NULL,
    WeArtikelnummer varchar(20) NOT NULL,
    WeAuspraegungID int NOT NULL DEFAULT 0,
    WeSeriennummer varchar(50) NOT NULL,
    Datum datetime NOT NULL,
    Bemerkungen varchar(255) NULL
)
GO
-- Document kinds (key and entry kind) whose entry asks for serial numbers.
CREATE TABLE abaSeriennummernBelegarten (
    Mandant smallint NOT NULL,
    Kennzeichen varchar(10) NOT NULL,
    Erfassungsart smallint NOT NULL,
    PRIMARY KEY (Mandant, Kennzeichen, Erfassungsart)
)
GO
-- Label print requests for serial numbers (sample labels: IstProbe).
CREATE TABLE abaSerienNrDruck (
    DruckID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Seriennummer varchar(50) NOT NULL,
    Drucker varchar(255) NULL,
    Bericht varchar(255) NULL,
    Anzahl smallint NOT NULL DEFAULT 1,
    Vorschau smallint NOT NULL DEFAULT 0,
    IstProbe smallint NOT NULL DEFAULT 0,
    IstGedruckt smallint NOT NULL DEFAULT 0,
    Datum datetime NOT NULL
)
