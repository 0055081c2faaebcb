-- Cost areas.
CREATE TABLE abaZkBereiche (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    Bereich varchar(20) NULL,
    Bezeichnung varchar(50) NULL,
    Memo varchar(255) NULL,
    Aktiv bit NOT NULL DEFAULT 1,
    PRIMARY KEY (Mandant, Id)
)
