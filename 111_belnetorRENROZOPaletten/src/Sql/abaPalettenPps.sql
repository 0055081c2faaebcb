-- Work stations of the pallet jobs and the links of pallet positions to production feedback. The pallets,
-- their positions, the load carriers and the print jobs are those of the pallet engine:
-- 082_belnetorOfficeLineWawiRENROZOPaletten/src/Sql/Paletten.sql (copied beside this script).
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
