-- Staging table of the sales-plan import: the file's records as text, by company and line.
CREATE TABLE abaUIImportAbsatz (
    Mandant smallint NOT NULL,
    Zeile int NOT NULL,
    Artikelnummer nvarchar(255) NULL,
    Periode nvarchar(255) NULL,
    Menge nvarchar(255) NULL,
    PRIMARY KEY (Mandant, Zeile)
)
