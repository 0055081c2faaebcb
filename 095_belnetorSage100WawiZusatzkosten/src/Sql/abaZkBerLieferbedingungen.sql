-- Delivery terms of a cost area.
CREATE TABLE abaZkBerLieferbedingungen (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZusatzkostenBereichId int NOT NULL,
    Lieferbedingung varchar(20) NULL,
    PRIMARY KEY (Mandant, Id)
)
