-- Stand-in for the ERP host's production order documents (header), only the columns the handheld app reads.
CREATE TABLE KHKPpsFaBelege (
    Mandant smallint NOT NULL,
    BelID int NOT NULL,
    Matchcode varchar(50) NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Sollmenge decimal(21,6) NOT NULL DEFAULT 0,
    Istmenge decimal(21,6) NOT NULL DEFAULT 0,
    PlatzID int NOT NULL DEFAULT 0,
    IstEingelastet smallint NOT NULL DEFAULT 0,
    IstBeendet smallint NOT NULL DEFAULT 0,
    IstGesperrt smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, BelID)
)
