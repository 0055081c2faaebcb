-- Cost accounts.
CREATE TABLE abaZkKonten (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    Kto varchar(20) NULL,
    KtoGruppe varchar(20) NULL,
    Memo varchar(255) NULL,
    Aktiv bit NOT NULL DEFAULT 1,
    PRIMARY KEY (Mandant, Id)
)
