-- Staging table of the address import: the file's records as text, by company and line.
CREATE TABLE abaUIImportAdressen (
    Mandant smallint NOT NULL,
    Zeile int NOT NULL,
    Kto nvarchar(255) NULL,
    Matchcode nvarchar(255) NULL,
    Name1 nvarchar(255) NULL,
    Name2 nvarchar(255) NULL,
    Strasse nvarchar(255) NULL,
    PLZ nvarchar(255) NULL,
    PostfachPLZ nvarchar(255) NULL,
    Ort nvarchar(255) NULL,
    EMail nvarchar(255) NULL,
    PRIMARY KEY (Mandant, Zeile)
)
