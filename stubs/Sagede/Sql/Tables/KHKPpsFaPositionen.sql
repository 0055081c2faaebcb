-- Stand-in for the ERP host's production order material lines, only the columns the project reads.
CREATE TABLE KHKPpsFaPositionen (
    Mandant smallint NOT NULL,
    FaBelID int NOT NULL,
    Position int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Menge decimal(21,6) NOT NULL DEFAULT 0,
    Istmenge decimal(21,6) NOT NULL DEFAULT 0,
    PlatzID int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, FaBelID, Position)
)
