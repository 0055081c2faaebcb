-- Label jobs of belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs: the head, its plain values one per
-- row, and the per-pallet production feedback. Flags are smallint 0/-1.
CREATE TABLE abaEtikettenJobs (
    Mandant smallint NOT NULL,
    JobID int NOT NULL,
    Artikelnummer varchar(50) NOT NULL,
    AuspraegungID int NOT NULL,
    FaID int NOT NULL DEFAULT 0,
    IstFreigegeben smallint NOT NULL DEFAULT 0,
    IstBeendet smallint NOT NULL DEFAULT 0,
    AnzahlPaletten int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, JobID)
)
GO
CREATE TABLE abaEtikettenJobWerte (
    Mandant smallint NOT NULL,
    JobID int NOT NULL,
    Name varchar(80) NOT NULL,
    Wert nvarchar(255) NULL,
    PRIMARY KEY (Mandant, JobID, Name)
)
GO
CREATE TABLE abaPalettenRueckmeldungen (
    Mandant smallint NOT NULL,
    PalettenRueckmeldungID int NOT NULL,
    FaBelID int NOT NULL,
    ParentFaBelID int NOT NULL DEFAULT 0,
    FaBelPosID int NOT NULL DEFAULT 0,
    EtikettenJobID int NOT NULL DEFAULT 0,
    Versandeinheit varchar(20) NOT NULL,
    Belegjahr smallint NOT NULL,
    StID int NOT NULL DEFAULT 0,
    Artikelnummer varchar(50) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    MengeBasis decimal(21,6) NOT NULL,
    MengeLager decimal(21,6) NOT NULL,
    PlatzID int NOT NULL DEFAULT 0,
    RueckmeldungID int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, PalettenRueckmeldungID)
)
GO
