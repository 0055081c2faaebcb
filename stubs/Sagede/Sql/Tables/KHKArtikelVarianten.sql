-- Stand-in for the ERP host's article variants table, only the columns the project reads.
CREATE TABLE KHKArtikelVarianten (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    EANNummer varchar(20) NULL,
    Hauptlieferant varchar(20) NULL,
    LetzterLieferant varchar(20) NULL,
    Verfuegbarkeit smallint NULL,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID)
)
