-- Pallet tables of belnetor.OfficeLine.Wawi.RENROZO.Paletten (plainest working form).
-- Flags are smallint 0/-1; TrackingEventType (belnetor.OfficeLine.Integration) numbers ReferenzTyp/EventType.

-- Company settings: GS1 company prefix (Betriebsnummer), NVE extension digit, export folder.
CREATE TABLE abaPalettenEinstellungen (
    Mandant smallint NOT NULL PRIMARY KEY,
    Betriebsnummer int NOT NULL,
    Reserveziffer smallint NOT NULL DEFAULT 0,
    ExportVerzeichnis varchar(255) NULL
)
GO
CREATE TABLE abaPaletten (
    Mandant smallint NOT NULL,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    PalID int NOT NULL,
    GUID varchar(40) NULL,
    Aktiv smallint NOT NULL DEFAULT -1,
    IstGeloescht smallint NOT NULL DEFAULT 0,
    VaterVersandeinheit varchar(20) NULL,
    VaterBelegjahr smallint NULL,
    LagerplatzID int NULL,
    IstInBestand smallint NULL,
    FreigabeStatus smallint NULL,
    Herstellungsdatum datetime NULL,
    Kunde varchar(20) NULL,
    KundeName1 varchar(50) NULL,
    Lieferant varchar(20) NULL,
    LieferantName1 varchar(50) NULL,
    Bestellnummer varchar(50) NULL,
    Transporteinheit varchar(50) NULL,
    Ladungstraeger varchar(20) NULL,
    LadungstraegerAnzahl int NULL,
    Nettogewicht decimal(21,6) NULL,
    Bruttogewicht decimal(21,6) NULL,
    Taragewicht decimal(21,6) NULL,
    PalettenEtikettenJob int NULL,
    ProdAuftragNummer int NULL,
    RFID varchar(30) NULL,
    -- also written by the handheld app (051)
    IstFreigegeben smallint NULL,
    Freigabedatum datetime NULL,
    FreigegebenVon varchar(50) NULL,
    Sperrgrund smallint NULL,
    ZielLagerPlatzID int NULL,
    IstAnbruchPalette smallint NULL,
    IstScanVerarbeitet smallint NULL,
    StatusBearbeiter varchar(50) NULL,
    StatusDatum datetime NULL,
    IstMdeRequest smallint NULL,
    AktuelleInventurBelegID int NULL,
    PpsVkVerursacherBelPosID int NULL,
    PRIMARY KEY (Mandant, Versandeinheit, Belegjahr)
)
GO
CREATE TABLE abaPalettenPositionen (
    Mandant smallint NOT NULL,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    StID int NOT NULL,
    Artikelnummer varchar(50) NOT NULL,
    AuspraegungID int NOT NULL,
    Bezeichnung1 varchar(80) NULL,
    Menge decimal(21,6) NOT NULL,
    Mengeart smallint NOT NULL,
    Mengeneinheit varchar(20) NULL,
    MengeBasis decimal(21,6) NOT NULL,
    MengeBasisEinheit varchar(20) NULL,
    PRIMARY KEY (Mandant, Versandeinheit, Belegjahr, StID)
)
GO
CREATE TABLE abaPalettenChargen (
    Mandant smallint NOT NULL,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    StID int NOT NULL,
    Charge varchar(50) NOT NULL,
    Menge decimal(21,6) NOT NULL,
    PRIMARY KEY (Mandant, Versandeinheit, Belegjahr, StID, Charge)
)
GO
-- Which pallet (line, batch) a document line, stock booking or production feedback moved, and how much.
CREATE TABLE abaPalettenReferenzen (
    Mandant smallint NOT NULL,
    ReferenzTyp smallint NOT NULL,
    ReferenzID int NOT NULL,
    ReferenzPosID int NOT NULL,
    Erfassungsart smallint NOT NULL,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    StID int NOT NULL,
    Charge varchar(50) NOT NULL,
    MengeBasis decimal(21,6) NOT NULL,
    PlatzID int NOT NULL,
    IstManuell smallint NOT NULL DEFAULT 0
)
GO
-- Behaviour per event kind and document/movement key (BehaviourConfigurationDataProvider).
CREATE TABLE abaPalettenVerhalten (
    Mandant smallint NOT NULL,
    EventType smallint NOT NULL,
    Kennzeichen varchar(10) NOT NULL,
    LagerWirkung smallint NOT NULL DEFAULT 0,
    PruefBestand smallint NOT NULL DEFAULT 0,
    GesperrteZulaessig smallint NOT NULL DEFAULT 0,
    NichtVorhandeneZulaessig smallint NOT NULL DEFAULT 0,
    NegativeMengeZulaessig smallint NOT NULL DEFAULT 0,
    MengeAenderbar smallint NOT NULL DEFAULT 0,
    LagerplatzAktualisieren smallint NOT NULL DEFAULT 0,
    VerteilteZusammenfassen smallint NOT NULL DEFAULT 0,
    OnlineKommissionierung smallint NOT NULL DEFAULT 0,
    Split smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, EventType, Kennzeichen)
)
GO
-- Load carriers and layer separators (Typ 0/1).
CREATE TABLE abaLadungstraeger (
    Mandant smallint NOT NULL,
    Kennzeichen varchar(20) NOT NULL,
    Typ smallint NOT NULL,
    Bezeichnung varchar(80) NULL,
    Matchcode varchar(50) NULL,
    Laenge decimal(21,6) NULL,
    Breite decimal(21,6) NULL,
    Hoehe decimal(21,6) NULL,
    Gewicht decimal(21,6) NULL,
    Artikelnummer varchar(50) NULL,
    PRIMARY KEY (Mandant, Kennzeichen, Typ)
)
GO
-- Carriers booked with a document.
CREATE TABLE abaBelegLadungstraeger (
    Mandant smallint NOT NULL,
    BelID int NOT NULL,
    Erfassungsart smallint NOT NULL,
    Kennzeichen varchar(20) NOT NULL,
    Typ smallint NOT NULL,
    Anzahl int NOT NULL
)
GO
-- Label print requests.
CREATE TABLE abaPalettenDruck (
    Mandant smallint NOT NULL,
    DruckJobID int NOT NULL,
    SubID int NOT NULL,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    BelID int NOT NULL,
    Erfassungsart smallint NOT NULL,
    Bericht varchar(255) NULL,
    Drucker varchar(255) NULL,
    Anzahl smallint NOT NULL,
    Vorschau smallint NOT NULL,
    IstGedruckt smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, DruckJobID, SubID)
)
GO
-- Transport units (truck, container) that pallets leave with, and their export.
CREATE TABLE abaTransporteinheiten (
    Mandant smallint NOT NULL,
    Transporteinheit varchar(50) NOT NULL,
    Kennzeichen varchar(50) NULL,
    Fahrer varchar(50) NULL,
    IstGeschlossen smallint NOT NULL DEFAULT 0,
    ExportBelegID int NULL,
    ExportDatei varchar(255) NULL,
    PRIMARY KEY (Mandant, Transporteinheit)
)
GO
-- Label configurations: one value per row for the article (Kto '') or a customer/supplier account;
-- Artikelnummer '' holds the company defaults.
CREATE TABLE abaEtikettenConfig (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(50) NOT NULL,
    AuspraegungID int NOT NULL,
    Kto varchar(20) NOT NULL,
    Name varchar(80) NOT NULL,
    Wert nvarchar(255) NULL,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID, Kto, Name)
)
GO
