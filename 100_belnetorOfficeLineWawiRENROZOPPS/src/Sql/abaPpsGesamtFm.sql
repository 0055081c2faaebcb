-- Production orders completely reported (complete finish report mark).
CREATE TABLE abaPpsGesamtFm (
    Mandant smallint NOT NULL,
    FaBelID int NOT NULL,
    Datum datetime NOT NULL,
    PRIMARY KEY (Mandant, FaBelID)
)
