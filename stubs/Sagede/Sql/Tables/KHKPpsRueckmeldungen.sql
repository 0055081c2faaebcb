-- Stand-in for the ERP host's production feedback table: the rows the stand-in's Rueckmeldung.Save writes.
CREATE TABLE KHKPpsRueckmeldungen (
    Mandant smallint NOT NULL,
    RueckmeldungID int NOT NULL,
    RueckmeldungTyp smallint NOT NULL,
    FaBelID int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Menge decimal(21,6) NOT NULL,
    PlatzID int NOT NULL DEFAULT 0,
    MaterialZugangArt smallint NOT NULL DEFAULT 0,
    Charge varchar(30) NOT NULL DEFAULT '',
    Arbeitsplatz varchar(20) NULL,
    Stunden decimal(21,6) NOT NULL DEFAULT 0,
    Datum datetime NULL
)
