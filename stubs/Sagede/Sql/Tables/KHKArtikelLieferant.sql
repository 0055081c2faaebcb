-- Stand-in for the ERP host's suppliers of an article (order number, purchase unit), only the columns the project reads.
CREATE TABLE KHKArtikelLieferant (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Lieferant varchar(20) NOT NULL,
    Bestellnummer varchar(50) NULL,
    Bezeichnung1 varchar(50) NULL,
    Bezeichnung2 varchar(50) NULL,
    Einkaufsmengeneinheit varchar(10) NULL,
    MengenberechnungEK smallint NOT NULL DEFAULT 0,
    DezimalstellenEK smallint NOT NULL DEFAULT 0,
    UmrechnungsfaktorEK decimal(21,6) NOT NULL DEFAULT 1,
    UmrechnungsfaktorVPEK decimal(21,6) NOT NULL DEFAULT 1,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID, Lieferant)
)
