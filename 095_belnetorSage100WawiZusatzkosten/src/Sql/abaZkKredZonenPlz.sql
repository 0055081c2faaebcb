-- Postcode ranges of freight zones.
CREATE TABLE abaZkKredZonenPlz (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZonenId int NOT NULL,
    Land varchar(3) NULL,
    PlzVon varchar(10) NULL,
    PlzBis varchar(10) NULL,
    Memo varchar(255) NULL,
    PRIMARY KEY (Mandant, Id)
)
