-- Stand-in for the ERP host's stock per bin, only the columns the project reads.
CREATE TABLE KHKLagerplatzbestaende (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    PlatzID int NOT NULL,
    Bestand decimal(21,6) NOT NULL DEFAULT 0,
    IDSchwebendeBuchung int NULL,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID, PlatzID)
)
