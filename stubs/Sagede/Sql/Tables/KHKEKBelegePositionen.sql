-- Stand-in for the ERP host's table KHKEKBelegePositionen (document lines), only the columns the stand-in keeps.
CREATE TABLE KHKEKBelegePositionen (
    Mandant smallint NOT NULL,
    BelPosID int NOT NULL,
    BelID int NOT NULL,
    Position int NOT NULL,
    Artikelnummer varchar(50) NULL,
    AuspraegungID int NOT NULL,
    Menge decimal(21,6) NOT NULL,
    MengeBasis decimal(21,6) NOT NULL,
    Mengeneinheit varchar(20) NULL,
    Charge varchar(30) NOT NULL DEFAULT '',
    Einzelpreis decimal(21,6) NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, BelPosID)
)
