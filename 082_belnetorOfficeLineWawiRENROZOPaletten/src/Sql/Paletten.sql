-- Pallet tables of belnetor.OfficeLine.Wawi.RENROZO.Paletten (plainest working form); abaPaletten,
-- abaPalettenPos, abaLadungstraeger and abaPalettenDruck are also those of belnetor.RENROZO.Paletten (111).
-- Versandeinheit (NVE) is a number, as the handheld app (051) and the C# module read it; 051 uses the
-- pallet tables under these names too.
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
    Versandeinheit bigint NOT NULL,
    Belegjahr smallint NOT NULL,
    PalID int NOT NULL,
    GUID varchar(40) NULL,
    Aktiv smallint NOT NULL DEFAULT -1,
    IstGeloescht smallint NOT NULL DEFAULT 0,
    VaterVersandeinheit bigint NULL,
    VaterBelegjahr smallint NULL,
    LagerplatzID int NOT NULL DEFAULT 0,
    IstInBestand smallint NOT NULL DEFAULT 0,
    FreigabeStatus smallint NOT NULL DEFAULT 0,
    Herstellungsdatum datetime NULL,
    Kunde varchar(20) NULL,
    KundeName1 varchar(50) NULL,
    Lieferant varchar(20) NULL,
    LieferantName1 varchar(50) NULL,
    Bestellnummer varchar(50) NULL,
    Transporteinheit varchar(50) NULL,
    Ladungstraeger varchar(20) NULL,
    LadungstraegerAnzahl int NULL,
    LadungstraegerID int NULL,
    Nettogewicht decimal(21,6) NULL,
    Bruttogewicht decimal(21,6) NOT NULL DEFAULT 0,
    Taragewicht decimal(21,6) NOT NULL DEFAULT 0,
    PalettenEtikettenJob int NULL,
    ProdAuftragNr int NULL,
    RFID varchar(40) NULL,
    -- also written by the handheld app (051)
    IstFreigegeben smallint NULL,
    Freigabedatum datetime NULL,
    FreigegebenVon varchar(50) NULL,
    Sperrgrund smallint NULL,
    ZielLagerPlatzID int NULL,
    IstAnbruchPalette smallint NOT NULL DEFAULT 0,
    StatusBearbeiter varchar(50) NULL,
    StatusDatum datetime NULL,
    IstMdeRequest smallint NULL,
    AktuelleInventurBelegID int NULL,
    PpsVkVerursacherBelPosID int NULL,
    PpsVkVerursacherVorID int NULL,
    -- label applicator and scan processing (belnetor.RENROZO.Paletten, 018's jobs)
    MaschinenNr varchar(20) NULL,
    SchichtID int NULL,
    Mitarbeiternummer varchar(20) NULL,
    Langtext nvarchar(max) NULL,
    GedrucktDatum datetime NULL,
    GescanntDatum datetime NULL,
    IstScanVerarbeitet smallint NOT NULL DEFAULT 0,
    IstScanVerarbeitetFehler smallint NOT NULL DEFAULT 0,
    ScanVerarbeitetMeldung nvarchar(max) NULL,
    IstVerarbeitet2Fertigmeldung smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Versandeinheit, Belegjahr)
)
GO
-- Pallet lines (the handheld app's abaPalettenPos). StID numbers the lines of a pallet; PalID/PalPosID/Position
-- are the C# module's names for them; the unit conversions, weights and origin come from the handheld app (051).
CREATE TABLE abaPalettenPos (
    Mandant smallint NOT NULL,
    Versandeinheit bigint NOT NULL,
    Belegjahr smallint NOT NULL,
    StID int NOT NULL,
    ReferenzStID int NULL,
    ReferenzBelPosStID int NULL,
    StuecklistenTyp smallint NULL,
    StuecklistenAndruck smallint NULL,
    PalID int NULL,
    PalPosID int NULL,
    Position int NULL,
    Artikelnummer varchar(50) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Bezeichnung1 varchar(80) NULL,
    Bezeichnung2 varchar(80) NULL,
    Menge decimal(21,6) NOT NULL DEFAULT 0,
    Mengeart smallint NOT NULL DEFAULT 0,
    Mengeneinheit varchar(20) NULL,
    MengeBasis decimal(21,6) NOT NULL DEFAULT 0,
    MengeBasisEinheit varchar(20) NULL,
    MengeBasisNKS smallint NULL,
    MengeHandelseinheiten decimal(21,6) NULL,
    MEHandelseinheit varchar(20) NULL,
    MengeartHandelseinheit smallint NULL,
    MengeHandelseinheitUmrechnung decimal(21,6) NULL,
    MengeVerbrauchereinheiten decimal(21,6) NULL,
    MEVerbrauchereinheit varchar(20) NULL,
    MengeartVerbrauchereinheit smallint NULL,
    MengeVerbrauchereinheitUmrechnung decimal(21,6) NULL,
    MengeVerbrauchereinheitenJeHandelseinheit decimal(21,6) NULL,
    MengeVKUmrechnung decimal(21,6) NULL,
    MengeVKEinheit varchar(20) NULL,
    MengeVKNKS smallint NULL,
    MengeEKUmrechnung decimal(21,6) NULL,
    MengeEKEinheit varchar(20) NULL,
    MengeEKNKS smallint NULL,
    MengeLagerUmrechnung decimal(21,6) NULL,
    MengeLagerEinheit varchar(20) NULL,
    MengeLagerNKS smallint NULL,
    MengeVPUmrechnung decimal(21,6) NULL,
    MengeVPEinheit varchar(20) NULL,
    MengeVPNKS smallint NULL,
    EANHandelseinheit varchar(20) NULL,
    EANVerbrauchereinheit varchar(20) NULL,
    AnzahlIEKartonProLage int NULL,
    AnzahlLagen int NULL,
    Charge varchar(50) NULL,
    Gewicht decimal(21,6) NOT NULL DEFAULT 0,
    Nettogewicht decimal(21,6) NULL,
    Bruttogewicht decimal(21,6) NULL,
    GewichtBasisNetto decimal(21,6) NULL,
    GewichtBasisBrutto decimal(21,6) NULL,
    GewichtLMENetto decimal(21,6) NULL,
    GewichtLMEBrutto decimal(21,6) NULL,
    GewichtVKNetto decimal(21,6) NULL,
    GewichtVKBrutto decimal(21,6) NULL,
    GewichtVPNetto decimal(21,6) NULL,
    GewichtVPBrutto decimal(21,6) NULL,
    UrsprungsMenge decimal(21,6) NULL,
    UrsprungsME varchar(20) NULL,
    UrsprungsVersandeinheit bigint NULL,
    UrsprungsBelegJahr smallint NULL,
    StatusBearbeiter varchar(50) NULL,
    StatusDatum datetime NULL,
    PRIMARY KEY (Mandant, Versandeinheit, Belegjahr, StID)
)
GO
CREATE TABLE abaPalettenPosChargen (
    Mandant smallint NOT NULL,
    Versandeinheit bigint NOT NULL,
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
-- Load carriers and layer separators (Typ 0/1); the C# module finds them by LadungstraegerID too.
CREATE TABLE abaLadungstraeger (
    Mandant smallint NOT NULL,
    LadungstraegerID int IDENTITY(1,1) NOT NULL,
    Kennzeichen varchar(20) NOT NULL,
    Typ smallint NOT NULL DEFAULT 0,
    Bezeichnung varchar(80) NULL,
    Matchcode varchar(50) NULL,
    Laenge decimal(21,6) NULL,
    Breite decimal(21,6) NULL,
    Hoehe decimal(21,6) NULL,
    Gewicht decimal(21,6) NOT NULL DEFAULT 0,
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
-- Label print requests: per print job (DruckJobID/SubID) of the pallet engine, or per pallet (PalID)
-- of the C# module, which marks them printed.
CREATE TABLE abaPalettenDruck (
    Mandant smallint NOT NULL,
    DruckID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DruckJobID int NOT NULL DEFAULT 0,
    SubID int NOT NULL DEFAULT 0,
    Versandeinheit bigint NULL,
    Belegjahr smallint NULL,
    PalID int NULL,
    BelID int NOT NULL DEFAULT 0,
    Erfassungsart smallint NOT NULL DEFAULT 0,
    Bericht varchar(255) NULL,
    Drucker varchar(255) NULL,
    Anzahl smallint NOT NULL DEFAULT 1,
    Vorschau smallint NOT NULL DEFAULT 0,
    IstGedruckt smallint NOT NULL DEFAULT 0,
    Mitarbeiternummer varchar(20) NULL,
    Erstellt datetime NULL,
    Gedruckt datetime NULL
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
-- Serial numbers of a pallet line (the handheld app reads Seriennummer, its offline save writes Tag).
CREATE TABLE abaPalettenPosSerienNr (
    Mandant smallint NOT NULL,
    Versandeinheit bigint NOT NULL,
    Belegjahr smallint NOT NULL,
    StID int NOT NULL,
    Seriennummer varchar(50) NULL,
    Tag varchar(50) NULL
)
GO
-- Load carrier of a pallet with its measures (handheld app, 051).
CREATE TABLE abaPalettenLadungstraeger (
    Mandant smallint NOT NULL,
    Versandeinheit bigint NOT NULL,
    BelegJahr smallint NOT NULL,
    Ladungstraeger varchar(20) NULL,
    Laenge decimal(21,6) NULL,
    Breite decimal(21,6) NULL,
    Hoehe decimal(21,6) NULL,
    Gewicht decimal(21,6) NULL,
    Lademeter decimal(21,6) NULL,
    GewichtsFaktor decimal(21,6) NULL,
    Artikelnummer varchar(50) NULL,
    Typ smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Versandeinheit, BelegJahr)
)
GO
-- Load carriers (master data; Typ 0 as the handheld app 051 lists and looks them up).
CREATE TABLE jallaRex (
    Mandant smallint NOT NULL,
    Ladungstraeger varchar(20) NOT NULL,
    Typ smallint NOT NULL DEFAULT 0,
    Bezeichnung varchar(50) NULL,
    Matchcode varchar(50) NULL,
    Aktiv smallint NOT NULL DEFAULT -1,
    Laenge decimal(21,6) NULL,
    Breite decimal(21,6) NULL,
    Hoehe decimal(21,6) NULL,
    Gewicht decimal(21,6) NULL,
    Lademeter decimal(21,6) NULL,
    Artikelnummer varchar(50) NULL,
    PRIMARY KEY (Mandant, Ladungstraeger, Typ)
)
GO
