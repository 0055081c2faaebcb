-- Document kinds of a cost area.
CREATE TABLE abaZkBerBelegarten (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    ZusatzkostenBereichId int NOT NULL,
    Belegkennzeichen varchar(3) NULL,
    PRIMARY KEY (Mandant, Id)
)
