-- Conditions (discounts, surcharges as negative percentages) per level: for one customer or all (Konto NULL),
-- one article or all (Artikelnummer NULL), from a quantity on (MengeAb, the article's quantity on the document).
CREATE TABLE abaKonditionen (
    Mandant smallint NOT NULL,
    KonditionID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Konto varchar(20) NULL,
    Artikelnummer varchar(20) NULL,
    Ebene smallint NOT NULL DEFAULT 1,
    Bezeichnung varchar(50) NOT NULL,
    Prozentsatz decimal(9,4) NOT NULL DEFAULT 0,
    MengeAb decimal(21,6) NOT NULL DEFAULT 0
)
