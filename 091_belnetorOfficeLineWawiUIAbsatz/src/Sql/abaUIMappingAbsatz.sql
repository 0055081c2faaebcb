-- Column rules of the sales-plan import: mandatory and visible fields, alternative fields (separated by ";").
CREATE TABLE abaUIMappingAbsatz (
    Feld nvarchar(128) NOT NULL PRIMARY KEY,
    Pflichtfeld bit NOT NULL DEFAULT 0,
    Sichtbar bit NOT NULL DEFAULT 1,
    AlternativFelder nvarchar(255) NULL
)
GO
INSERT INTO abaUIMappingAbsatz (Feld, Pflichtfeld, Sichtbar, AlternativFelder) VALUES
    ('Artikelnummer', 1, 1, NULL), ('Periode', 1, 1, NULL), ('Menge', 1, 1, NULL)
