-- Shipping types of a cost area.
CREATE TABLE abaZkBerVersandarten (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZusatzkostenBereichId int NOT NULL,
    Versandart varchar(20) NULL,
    PRIMARY KEY (Mandant, Id)
)
