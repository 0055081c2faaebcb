-- MDE tables of the company database shared by the handheld app 051 (writes them), the app-server
-- plug-in 009 (reads them) and the sync service: devices, users, document types, MDE documents with
-- positions and references, and the quantities scanned for target documents.
-- Columns are those the SQL of 051, 009 and the MDE engine (115) uses (051's user fields are added per installation).
-- Booleans are smallint in the ERP's way: -1 = true, 0 = false.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMDEGeraete')
BEGIN
    CREATE TABLE abaMDEGeraete (
        MachineID nvarchar(50) NOT NULL,
        AppName nvarchar(50) NOT NULL,
        AppVersion nvarchar(30) NULL,
        Bearbeiter nvarchar(50) NULL,
        Abonnement nvarchar(50) NULL,
        DatumLetzteAnmeldung datetime NULL,
        IpAddress nvarchar(50) NULL,
        Schluessel nvarchar(255) NULL,
        DefaultEmpfaenger nvarchar(50) NULL,
        CabMajor smallint NULL,
        CabMinor smallint NULL,
        CabBuild smallint NULL,
        CabRevision nvarchar(10) NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMDEGeraete PRIMARY KEY (MachineID, AppName)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeUser')
BEGIN
    CREATE TABLE abaMdeUser (
        UserName nvarchar(50) NOT NULL,
        Password nvarchar(50) NULL,
        Description nvarchar(255) NULL,
        CONSTRAINT PK_abaMdeUser PRIMARY KEY (UserName)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMDEBelegarten')
BEGIN
    CREATE TABLE abaMDEBelegarten (
        Kennzeichen nvarchar(50) NOT NULL,
        Bezeichnung nvarchar(50) NULL,
        Beschreibung nvarchar(255) NULL,
        Aktiv smallint NOT NULL DEFAULT -1,
        AnzeigeGruppe int NULL,
        AnzeigeIndex int NULL,
        ArtikelZuLagerplatzModus smallint NULL,
        Bestandswirkung smallint NULL,
        ChargenAnalysenModus smallint NULL,
        DefaultEmpfaenger nvarchar(50) NULL,
        DefaultLadungstraeger nvarchar(50) NULL,
        DefaultZiellagerplatzID int NULL,
        FreigabeStatusZulaessigModus int NULL,
        GesperrteLagerplaetzeZulaessig smallint NULL,
        GrundlageID int NULL,
        InfoField1 nvarchar(50) NULL,
        InfoField2 nvarchar(50) NULL,
        InfoLabel1 nvarchar(50) NULL,
        InfoLabel2 nvarchar(50) NULL,
        IstAktiveCharge smallint NULL,
        IstAutoVerarbeiten smallint NULL,
        IstBestelldispo smallint NULL,
        IstChargenWareneinsatz smallint NULL,
        IstEKBeleg smallint NULL,
        IstFalscheArtikelZulaessig smallint NULL,
        IstInfoField1Aenderbar smallint NULL,
        IstInfoField2Aenderbar smallint NULL,
        IstInventur smallint NULL,
        IstKommissionierung smallint NULL,
        IstLagerBestandAnzeigeDialog smallint NULL,
        IstLagerBestandAnzeigeInMengeFeld smallint NULL,
        IstLagerUmbuchung smallint NULL,
        IstLagerbestandPruefen int NULL,
        IstLagerbewegung smallint NULL,
        IstLagerplatzAenderbar smallint NULL,
        IstMDEBelegNichtSpeichern smallint NULL,
        IstNeuePaletteAnlegenZulaessig smallint NULL,
        IstOhneEmpfaenger smallint NULL,
        IstPPS smallint NULL,
        IstPalettenFreigabe smallint NULL,
        IstPositionAutoBestaetigen smallint NULL,
        IstPpsRueckmeldung smallint NULL,
        IstPpsVerladungVK smallint NULL,
        IstSammelbeleg smallint NULL,
        IstSeon smallint NULL,
        IstSollBeleg smallint NULL,
        IstSollPositionenZusammenfassen smallint NULL,
        IstSonderBeleg smallint NULL,
        IstVKBeleg smallint NULL,
        IstVersandVK smallint NULL,
        LadungstraegerAbfrageModus smallint NULL,
        MaxAnzahlPositionen int NULL,
        MaxMenge int NULL,
        MehrfachePalettenInBelegPosZulaessig smallint NULL,
        MehrfachePalettenInBelegZulaessig smallint NULL,
        MengeAenderbarModus smallint NULL,
        MengeArt int NULL,
        MinAnzahlPositionen int NULL,
        MitMHDListeBeiArtikelEingabe smallint NULL,
        MitNachweispflicht smallint NULL,
        MitPalettenPicken smallint NULL,
        MitPreis smallint NULL,
        MitPruefungAeltestesVerfallsdatum smallint NULL,
        MitTransporteinheit smallint NULL,
        MitUnterschrift smallint NULL,
        MultiBelegModus smallint NULL,
        NichtVorhandenePalettenZulaessig smallint NULL,
        OnlineEtikettierung smallint NULL,
        OnlineKommissionierungModus smallint NULL,
        OnlineProduktionModus smallint NULL,
        PalInPalWirkung int NULL,
        PpsLagerplatzFestlegen smallint NULL,
        PruefPalInBest int NULL,
        ScanModus smallint NULL,
        SelektionSollBelegPositionen int NULL,
        SelektionSollBelege int NULL,
        SeriennummernWareneinsatzModus smallint NULL,
        SollBelegBrowserID int NULL,
        SollChargenModus smallint NULL,
        SollSeriennummernModus smallint NULL,
        SollVersandeinheitenModus smallint NULL,
        SollbelegSperrModus smallint NULL,
        StammdatenAendern smallint NULL,
        StandardBelegartBezeichnung nvarchar(50) NULL,
        StandardBelegartKennzeichen nvarchar(50) NULL,
        ToleranzPruefung smallint NULL,
        VersandVKBrowserID int NULL,
        VorschlagLagerplatz smallint NULL,
        ZeitErfassungModus smallint NULL,
        ZielbelegFortsetzenModus smallint NULL,
        CONSTRAINT PK_abaMDEBelegarten PRIMARY KEY (Kennzeichen)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelege')
BEGIN
    CREATE TABLE abaMdeBelege (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelegKennzeichen nvarchar(50) NULL,
        MdeBelegart nvarchar(50) NULL,
        BelegKennzeichen nvarchar(50) NULL,
        Belegart nvarchar(50) NULL,
        VorgangID int NULL,
        Empfaenger nvarchar(50) NULL,
        Belegdatum datetime NULL,
        MdeErfasser nvarchar(50) NULL,
        IstVerarbeitet smallint NOT NULL DEFAULT 0,
        Referenznummer nvarchar(50) NULL,
        ReferenzBelID int NULL,
        IstSollBeleg smallint NOT NULL DEFAULT 0,
        Memo nvarchar(max) NULL,
        Transporteinheit nvarchar(50) NULL,
        EmpfaengerILN nvarchar(50) NULL,
        Bestellnummer nvarchar(50) NULL,
        IstBearbeitet smallint NOT NULL DEFAULT 0,
        TransporteinheitSchliessen smallint NOT NULL DEFAULT 0,
        InBearbeitung nvarchar(255) NULL,
        Liefertermin datetime NULL,
        Projektnummer nvarchar(50) NULL,
        ProjektMatchcode nvarchar(50) NULL,
        Endtermin datetime NULL,
        FaBelID int NULL,
        Kostenstelle nvarchar(50) NULL,
        Kostentraeger nvarchar(50) NULL,
        AnzahlPositionen int NULL,
        AnzahlGesamtElemente int NULL,
        IstSammelbeleg smallint NOT NULL DEFAULT 0,
        ReferenzTyp nvarchar(50) NULL,
        FarbeID int NULL,
        Matchcode nvarchar(50) NULL,
        BelIdKHK int NULL,
        BelegnummerKHK nvarchar(50) NULL,
        DefaultZiellagerplatzID int NULL,
        UnterschriftFormat nvarchar(10) NULL,
        Belegjahr smallint NULL,
        MdeErfassungDauer decimal(18, 4) NULL,
        MdeErfassungBeginn datetime NULL,
        MdeErfassungEnde datetime NULL,
        ReferenzMachineId nvarchar(50) NULL,
        ReferenzSessionId int NULL,
        ReferenzMdeBelId bigint NULL,
        ZielbelegDrucken smallint NULL,
        LagerPlatzID int NULL,
        SperrStatus smallint NOT NULL DEFAULT 0,
        ScanModus smallint NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelege PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionen')
BEGIN
    CREATE TABLE abaMdeBelegePositionen (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        PosIndex int NULL,
        Bezeichnung1 nvarchar(80) NULL,
        Bezeichnung2 nvarchar(80) NULL,
        MengeArt smallint NULL,
        Artikelnummer nvarchar(50) NULL,
        EANNummer nvarchar(50) NULL,
        AuspraegungID int NOT NULL DEFAULT 0,
        Menge decimal(18, 4) NOT NULL DEFAULT 0,
        MengeBasis decimal(18, 4) NOT NULL DEFAULT 0,
        Mengeneinheit nvarchar(10) NULL,
        LagerplatzID int NULL,
        HerkunftsLPKennung int NULL,
        ZielLPKennung int NULL,
        Einzelpreis decimal(18, 4) NULL,
        Rabatt decimal(18, 4) NULL,
        Gesamtpreis decimal(18, 4) NULL,
        Nachweispflicht smallint NULL,
        Chargenpflicht smallint NULL,
        SollbelegBelPosId int NULL,
        PosType smallint NULL,
        Ladungstraeger nvarchar(50) NULL,
        FarbeID int NULL,
        IstEinzelpreisManuell smallint NULL,
        StuecklistenTyp smallint NULL,
        MdeBelPosStID int NULL,
        MengeFaktor decimal(18, 4) NULL,
        IstErsatzartikel smallint NULL,
        PalettenEtikettAnzahl int NULL,
        MitUebernameInArtikelstamm smallint NULL,
        SollmengeHandelseinheitJePalette decimal(18, 4) NULL,
        MdeErfassungBeginn datetime NULL,
        MdeErfassungEnde datetime NULL,
        MdeErfassungDauer decimal(18, 4) NULL,
        MdeErfassungPauseBeginn datetime NULL,
        MdeErfassungPauseEnde datetime NULL,
        MdeErfassungPauseDauer decimal(18, 4) NULL,
        ZielSeriennummer nvarchar(50) NULL,
        MengeBasisMin decimal(18, 4) NULL,
        MengeBasisMax decimal(18, 4) NULL,
        MengeUmrechnung decimal(18, 6) NULL,
        MengeNKS smallint NULL,
        MengeBasiseinheit nvarchar(10) NULL,
        MengeBasisNKS smallint NULL,
        MengeVerarbeitet decimal(18, 4) NULL,
        RabattBetrag decimal(18, 4) NULL,
        InBearbeitung nvarchar(255) NULL,
        SperrStatus smallint NOT NULL DEFAULT 0,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionen PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionenReferenz')
BEGIN
    CREATE TABLE abaMdeBelegePositionenReferenz (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        ReferenzBelPosID int NOT NULL,
        Menge decimal(18, 4) NOT NULL DEFAULT 0,
        MengeBasis decimal(18, 4) NOT NULL DEFAULT 0,
        VorPosID int NOT NULL DEFAULT 0,
        Kostenstelle nvarchar(50) NULL,
        Kostentraeger nvarchar(50) NULL,
        ReferenzBelID int NOT NULL DEFAULT 0,
        Referenznummer nvarchar(50) NULL,
        ReferenzTyp nvarchar(50) NULL,
        IstVerarbeitet smallint NOT NULL DEFAULT 0,
        ReferenzBelPosStID int NULL,
        MengeVerarbeitet decimal(18, 4) NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionenReferenz PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, ReferenzBelPosID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionenReferenzPal')
BEGIN
    CREATE TABLE abaMdeBelegePositionenReferenzPal (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        MdeBelPosPalID int NOT NULL,
        ReferenzBelPosID int NOT NULL DEFAULT 0,
        Versandeinheit bigint NOT NULL,
        Belegjahr smallint NOT NULL,
        StID int NOT NULL DEFAULT 0,
        ReferenzStID int NOT NULL DEFAULT 0,
        Menge decimal(18, 4) NOT NULL DEFAULT 0,
        MengeBasis decimal(18, 4) NOT NULL DEFAULT 0,
        GescanntMitVersandeinheit bigint NULL,
        GescanntMitBelegjahr smallint NULL,
        ReferenzBelPosStID int NULL,
        Bruttogewicht decimal(18, 4) NULL,
        Nettogewicht decimal(18, 4) NULL,
        Taragewicht decimal(18, 4) NULL,
        Laenge decimal(18, 4) NULL,
        Breite decimal(18, 4) NULL,
        Hoehe decimal(18, 4) NULL,
        AnzahlLagen int NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionenReferenzPal PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaTmpMDEGescanntePositionen')
BEGIN
    CREATE TABLE abaTmpMDEGescanntePositionen (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        Artikelnummer nvarchar(50) NULL,
        MengeBasis decimal(18, 4) NOT NULL DEFAULT 0,
        LagerPlatzId int NULL,
        SollBelegMachineId nvarchar(50) NULL,
        SollBelegMdeBelId bigint NULL,
        SollBelegMdeBelPosId int NULL,
        Versandeinheit bigint NULL,
        Belegjahr smallint NULL,
        Charge nvarchar(50) NULL,
        MdeBelegKennzeichen nvarchar(50) NULL,
        Bestandswirkung smallint NULL,
        IstLagerUmbuchung smallint NULL,
        AuspraegungID int NULL,
        StID int NULL,
        CONSTRAINT PK_abaTmpMDEGescanntePositionen PRIMARY KEY (Mandant, MachineID, MdeBelID, MdeBelPosID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionenReferenzCh')
BEGIN
    -- batches (with best-before date) of a document position reference
    CREATE TABLE abaMdeBelegePositionenReferenzCh (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        MdeBelPosChID int NOT NULL,
        ReferenzBelPosID int NOT NULL DEFAULT 0,
        Charge nvarchar(50) NULL,
        Menge decimal(18, 4) NOT NULL DEFAULT 0,
        Verfallsdatum datetime NULL,
        ReferenzBelPosStID int NULL,
        ChargeExtern nvarchar(50) NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionenReferenzCh PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosChID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionenReferenzSN')
BEGIN
    -- serial numbers of a document position reference
    CREATE TABLE abaMdeBelegePositionenReferenzSN (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        MdeBelPosSnID int NOT NULL,
        ReferenzBelPosID int NOT NULL DEFAULT 0,
        Seriennummer nvarchar(50) NULL,
        Verfallsdatum datetime NULL,
        Tag nvarchar(128) NULL,
        ReferenzBelPosStID int NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionenReferenzSN PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosSnID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionenReferenzChAnalysen')
BEGIN
    -- analysis values measured for a batch of a position
    CREATE TABLE abaMdeBelegePositionenReferenzChAnalysen (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        MdeBelPosChID int NOT NULL,
        ReferenzBelPosID int NOT NULL DEFAULT 0,
        AnalyseID int NOT NULL,
        MerkmalID int NOT NULL,
        SollwertNum decimal(18, 4) NULL,
        ToleranzAbsolutMinNum decimal(18, 4) NULL,
        ToleranzAbsolutMaxNum decimal(18, 4) NULL,
        IstwertNum decimal(18, 4) NULL,
        Bemerkungen nvarchar(255) NULL,
        Bearbeiter nvarchar(50) NULL,
        Datum datetime NULL,
        ReferenzBelPosStID int NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionenReferenzChAnalysen PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosChID, AnalyseID, MerkmalID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegePositionenReferenzPalCollis')
BEGIN
    -- packages (collis, GRAI) of a pallet reference of a position
    CREATE TABLE abaMdeBelegePositionenReferenzPalCollis (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        MdeBelPosID int NOT NULL,
        MdeBelPosPalID int NOT NULL,
        MdeBelPosPalColliID int NOT NULL,
        ReferenzBelPosID int NOT NULL DEFAULT 0,
        Menge decimal(18, 4) NOT NULL DEFAULT 0,
        GRAI nvarchar(50) NULL,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegePositionenReferenzPalCollis PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, MdeBelPosPalID, MdeBelPosPalColliID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBelegeLadungstraeger')
BEGIN
    -- load carriers handed over with a document (Verursacher: who caused the exchange)
    CREATE TABLE abaMdeBelegeLadungstraeger (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        SessionID int NOT NULL,
        MdeBelID bigint NOT NULL,
        Ladungstraeger nvarchar(50) NOT NULL,
        Verursacher smallint NOT NULL DEFAULT 0,
        Anzahl int NOT NULL DEFAULT 0,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeBelegeLadungstraeger PRIMARY KEY (Mandant, MachineID, SessionID, MdeBelID, Ladungstraeger, Verursacher)
    )
END
GO
-- A deleted document takes its positions, their references and its load carriers with it: 051 deletes a live document
-- (parked, or cancelled) by its header only and saves it again under new keys.
IF OBJECT_ID('abaMdeBelege_Loeschen') IS NOT NULL
    DROP TRIGGER abaMdeBelege_Loeschen
GO
CREATE TRIGGER abaMdeBelege_Loeschen ON abaMdeBelege AFTER DELETE
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM abaMdeBelegePositionen WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionen.Mandant AND d.MachineID = abaMdeBelegePositionen.MachineID AND d.SessionID = abaMdeBelegePositionen.SessionID AND d.MdeBelID = abaMdeBelegePositionen.MdeBelID)
    DELETE FROM abaMdeBelegePositionenReferenz WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionenReferenz.Mandant AND d.MachineID = abaMdeBelegePositionenReferenz.MachineID AND d.SessionID = abaMdeBelegePositionenReferenz.SessionID AND d.MdeBelID = abaMdeBelegePositionenReferenz.MdeBelID)
    DELETE FROM abaMdeBelegePositionenReferenzCh WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionenReferenzCh.Mandant AND d.MachineID = abaMdeBelegePositionenReferenzCh.MachineID AND d.SessionID = abaMdeBelegePositionenReferenzCh.SessionID AND d.MdeBelID = abaMdeBelegePositionenReferenzCh.MdeBelID)
    DELETE FROM abaMdeBelegePositionenReferenzChAnalysen WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionenReferenzChAnalysen.Mandant AND d.MachineID = abaMdeBelegePositionenReferenzChAnalysen.MachineID AND d.SessionID = abaMdeBelegePositionenReferenzChAnalysen.SessionID AND d.MdeBelID = abaMdeBelegePositionenReferenzChAnalysen.MdeBelID)
    DELETE FROM abaMdeBelegePositionenReferenzSN WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionenReferenzSN.Mandant AND d.MachineID = abaMdeBelegePositionenReferenzSN.MachineID AND d.SessionID = abaMdeBelegePositionenReferenzSN.SessionID AND d.MdeBelID = abaMdeBelegePositionenReferenzSN.MdeBelID)
    DELETE FROM abaMdeBelegePositionenReferenzPal WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionenReferenzPal.Mandant AND d.MachineID = abaMdeBelegePositionenReferenzPal.MachineID AND d.SessionID = abaMdeBelegePositionenReferenzPal.SessionID AND d.MdeBelID = abaMdeBelegePositionenReferenzPal.MdeBelID)
    DELETE FROM abaMdeBelegePositionenReferenzPalCollis WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegePositionenReferenzPalCollis.Mandant AND d.MachineID = abaMdeBelegePositionenReferenzPalCollis.MachineID AND d.SessionID = abaMdeBelegePositionenReferenzPalCollis.SessionID AND d.MdeBelID = abaMdeBelegePositionenReferenzPalCollis.MdeBelID)
    DELETE FROM abaMdeBelegeLadungstraeger WHERE EXISTS (SELECT * FROM deleted d
        WHERE d.Mandant = abaMdeBelegeLadungstraeger.Mandant AND d.MachineID = abaMdeBelegeLadungstraeger.MachineID AND d.SessionID = abaMdeBelegeLadungstraeger.SessionID AND d.MdeBelID = abaMdeBelegeLadungstraeger.MdeBelID)
END
GO
