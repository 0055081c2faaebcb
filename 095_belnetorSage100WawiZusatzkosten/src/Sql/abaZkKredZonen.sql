-- Freight zones of creditors.
CREATE TABLE abaZkKredZonen (
    Mandant smallint NOT NULL,
    Id int NOT NULL,
    Kreditor varchar(20) NULL,
    Zone varchar(20) NULL,
    Bezeichnung varchar(50) NULL,
    Memo varchar(255) NULL,
    PRIMARY KEY (Mandant, Id)
)
