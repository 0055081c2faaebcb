-- Stand-in for the ERP host's article table, only the columns the project reads.
CREATE TABLE KHKArtikel (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    Bezeichnung1 varchar(50) NULL,
    Lagermengeneinheit varchar(10) NULL,
    Basismengeneinheit varchar(10) NULL,
    Verkaufsmengeneinheit varchar(10) NULL,
    Verpackungsmengeneinheit varchar(10) NULL,
    Gewicht decimal(21,6) NOT NULL DEFAULT 0,
    IstVerkaufsartikel smallint NOT NULL DEFAULT 0,
    IstBestellartikel smallint NOT NULL DEFAULT 0,
    IstFertigungsartikel smallint NOT NULL DEFAULT 0,
    Aktiv smallint NOT NULL DEFAULT -1,
    IstFavorit smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Artikelnummer)
)
