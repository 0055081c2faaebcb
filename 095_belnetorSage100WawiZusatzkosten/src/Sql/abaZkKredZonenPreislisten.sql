-- Price lists of freight zones.
CREATE TABLE abaZkKredZonenPreislisten (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZonenId int NOT NULL,
    Bezeichnung varchar(50) NULL,
    Gruppe varchar(20) NULL,
    GueltigVon datetime NULL,
    Preiseinheit smallint NOT NULL DEFAULT 0,
    Memo varchar(255) NULL,
    PRIMARY KEY (Mandant, Id)
)
