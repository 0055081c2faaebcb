-- Stand-in for the ERP host's units of an article: how many base units one unit holds.
CREATE TABLE KHKArtikelMengeneinheiten (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    Mengeneinheit varchar(10) NOT NULL,
    Umrechnungsfaktor decimal(21,6) NOT NULL DEFAULT 1,
    PRIMARY KEY (Mandant, Artikelnummer, Mengeneinheit)
)
