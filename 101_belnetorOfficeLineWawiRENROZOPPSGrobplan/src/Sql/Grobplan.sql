-- Rough planning settings of a company: interval kind and count, working days per week, planning unit, colours.
CREATE TABLE abaGrobplanEinstellungen (
    Mandant smallint NOT NULL PRIMARY KEY,
    IntervallDauer smallint NOT NULL DEFAULT 0,
    AnzahlIntervalleVorschau smallint NOT NULL DEFAULT 8,
    AnzahlWerktage smallint NOT NULL DEFAULT 5,
    Mengenart smallint NOT NULL DEFAULT 3,
    MengeneinheitDezimalstellen smallint NOT NULL DEFAULT 2,
    ArtikelgruppenGrundproduktion varchar(255) NULL,
    FarbeFaBegonnen int NOT NULL DEFAULT 65280,
    FarbeFaBeendet int NOT NULL DEFAULT 12632256,
    FarbeFaNichtEingelastet int NOT NULL DEFAULT 65535,
    FarbeFaNeu int NOT NULL DEFAULT 16776960,
    FarbeKalenderwocheMemo int NOT NULL DEFAULT 16711935,
    FarbeKalenderwocheSumme int NOT NULL DEFAULT 255,
    FarbeArbeitsplatzgruppeSumme int NOT NULL DEFAULT 16711680
)
GO
-- Which work station makes an article in the rough plan, its unit time (minutes per base unit) and stock units per pallet.
CREATE TABLE abaGrobplanArtikel (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Arbeitsplatz varchar(20) NOT NULL,
    Arbeitsgangnummer varchar(20) NOT NULL DEFAULT '',
    Stueckzeit decimal(21,6) NOT NULL DEFAULT 0,
    MengeProPalette decimal(21,6) NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID)
)
GO
-- Basic production per interval: stock at its start, minimum stock, receipts of the detailed plan, memo.
CREATE TABLE abaGrobplanGrundproduktion (
    Mandant smallint NOT NULL,
    Intervall datetime NOT NULL,
    BestandIntervallanfang decimal(21,6) NOT NULL DEFAULT 0,
    Mindestbestand decimal(21,6) NOT NULL DEFAULT 0,
    ZugangFeinplan decimal(21,6) NOT NULL DEFAULT 0,
    Memo varchar(255) NULL,
    PRIMARY KEY (Mandant, Intervall)
)
GO
-- Work stations of the basic production per interval (Industrie: the industry list), unit time and conversion factor.
CREATE TABLE abaGrobplanGrundproduktionAp (
    Mandant smallint NOT NULL,
    Intervall datetime NOT NULL,
    Arbeitsplatz varchar(20) NOT NULL,
    Industrie smallint NOT NULL DEFAULT 0,
    Stueckzeit decimal(21,6) NOT NULL DEFAULT 0,
    Umrechnungsfaktor decimal(21,6) NOT NULL DEFAULT 1,
    PRIMARY KEY (Mandant, Intervall, Arbeitsplatz, Industrie)
)
