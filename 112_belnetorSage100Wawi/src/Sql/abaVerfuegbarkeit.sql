-- Availability: the demand coverer made for a sales line (purchase order line, purchase or
-- production MRP batch line, production order) and the availability computed per sales line.
CREATE TABLE abaBedarfsDeckerRef (
    Mandant smallint NOT NULL,
    Uuid varchar(36) NOT NULL PRIMARY KEY,
    BelPosID int NOT NULL,
    Liefertermin datetime NOT NULL,
    Bedarfsverursacher smallint NOT NULL DEFAULT 0,
    ModeName varchar(30) NOT NULL,
    MengeBasis decimal(21,6) NOT NULL,
    DispoStapelPosId int NOT NULL DEFAULT 0,
    FaBelId int NOT NULL DEFAULT 0,
    BelPosIdEinkauf int NOT NULL DEFAULT 0,
    DeckerTermin datetime NULL
)
GO
CREATE TABLE abaVerfuegbarkeit (
    Mandant smallint NOT NULL,
    BelPosID int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    MengeBasis decimal(21,6) NOT NULL,
    MengeHeute decimal(21,6) NOT NULL,
    Liefertermin datetime NULL,
    LieferterminNeu datetime NULL,
    Berechnet datetime NOT NULL,
    PRIMARY KEY (Mandant, BelPosID)
)
GO
