-- Price tiers of a price list.
CREATE TABLE abaZkKredZonenPreislistenPos (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    PreislistenId int NOT NULL,
    Kostenart varchar(20) NULL,
    AbMenge decimal(18,4) NOT NULL DEFAULT 0,
    Einzelpreis decimal(18,4) NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Id)
)
