-- Accruals of document costs owed to creditors.
CREATE TABLE abaZkRueckstellungen (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZkId int NOT NULL DEFAULT 0,
    BelId int NOT NULL DEFAULT 0,
    Kreditor varchar(20) NULL,
    Kostenart varchar(20) NULL,
    Sachkonto varchar(20) NULL,
    Gegenkonto varchar(20) NULL,
    Datum datetime NULL,
    Betrag decimal(18,2) NOT NULL DEFAULT 0,
    BetragOffen decimal(18,2) NOT NULL DEFAULT 0,
    Ausgebucht bit NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Id)
)
