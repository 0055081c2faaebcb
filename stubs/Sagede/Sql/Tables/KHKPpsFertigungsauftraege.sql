-- Stand-in for the ERP host's production orders, only the columns the stand-in reads.
CREATE TABLE KHKPpsFertigungsauftraege (
    Mandant smallint NOT NULL,
    FaBelID int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Menge decimal(21,6) NOT NULL DEFAULT 0,
    Istmenge decimal(21,6) NOT NULL DEFAULT 0,
    Status smallint NOT NULL DEFAULT 0,
    Lagerkennung varchar(20) NOT NULL DEFAULT '',
    Arbeitsplatz varchar(20) NULL,
    Sollstarttermin datetime NULL,
    Reihenfolge int NOT NULL DEFAULT 0,
    Eingelastet smallint NOT NULL DEFAULT 0,
    VaterFaBelID int NOT NULL DEFAULT 0,
    StuecklistenMenge decimal(21,6) NOT NULL DEFAULT 0,
    Beendetdatum datetime NULL,
    VerursacherTyp varchar(10) NULL,
    VerursacherID int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, FaBelID)
)
