-- Production feedback the handhelds record (051: time records per order line, feedback references of MDE lines)
-- and the host's state of turning them into ERP production feedback. Booleans -1/0.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeRueckMeldungen')
BEGIN
    CREATE TABLE abaMdeRueckMeldungen (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        MdeRueckMeldungID bigint NOT NULL,
        ReferenzBelID int NOT NULL,
        ReferenzBelPosID int NOT NULL,
        SessionID int NULL,
        MdeBelID bigint NULL,
        MdeBelPosID int NULL,
        Typ smallint NOT NULL DEFAULT 0,
        Arbeitsplatznummer nvarchar(50) NULL,
        MdeErfasserStart nvarchar(50) NULL,
        MdeErfasserEnde nvarchar(50) NULL,
        Mitarbeiternummer nvarchar(50) NULL,
        IstRuesten smallint NOT NULL DEFAULT 0,
        DatumZeitStart datetime NULL,
        DatumZeitEnde datetime NULL,
        PauseStart datetime NULL,
        PauseEnde datetime NULL,
        Menge decimal(18, 4) NOT NULL DEFAULT 0,
        MengeGut decimal(18, 4) NOT NULL DEFAULT 0,
        IstEnde smallint NOT NULL DEFAULT 0,
        Stillstandnummer nvarchar(50) NULL,
        FARueckmeldungID int NULL,
        RueckmeldungNummer nvarchar(50) NULL,
        Status smallint NOT NULL DEFAULT 0,
        Statusbearbeiter nvarchar(50) NULL,
        Statusdatum datetime NULL,
        MdeFehler nvarchar(max) NULL,
        MdeWarnungen nvarchar(max) NULL,
        AenderungsNummer int NOT NULL DEFAULT 0,
        RowGuid uniqueidentifier NOT NULL DEFAULT (NEWID()),
        CONSTRAINT PK_abaMdeRueckMeldungen PRIMARY KEY (Mandant, MachineID, MdeRueckMeldungID, ReferenzBelID, ReferenzBelPosID)
    )
END
GO
