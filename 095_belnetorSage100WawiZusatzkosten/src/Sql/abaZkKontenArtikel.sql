-- Default costs of an article per cost account.
CREATE TABLE abaZkKontenArtikel (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZusatzkostenKontoId int NOT NULL,
    Artikelnummer varchar(50) NULL,
    Kostenart varchar(20) NULL,
    Kreditor varchar(20) NULL,
    Betrag decimal(18,4) NOT NULL DEFAULT 0,
    Prozentsatz decimal(18,4) NOT NULL DEFAULT 0,
    Sachkonto varchar(20) NULL,
    Gegenkonto varchar(20) NULL,
    Memo varchar(255) NULL,
    Aktiv bit NOT NULL DEFAULT 1,
    PRIMARY KEY (Mandant, Id)
)
