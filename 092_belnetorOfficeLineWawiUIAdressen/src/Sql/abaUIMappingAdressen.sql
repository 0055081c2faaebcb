-- Column rules of the address import: mandatory and visible fields, alternative fields (separated by ";").
CREATE TABLE abaUIMappingAdressen (
    Feld nvarchar(128) NOT NULL PRIMARY KEY,
    Pflichtfeld bit NOT NULL DEFAULT 0,
    Sichtbar bit NOT NULL DEFAULT 1,
    AlternativFelder nvarchar(255) NULL
)
GO
INSERT INTO abaUIMappingAdressen (Feld, Pflichtfeld, Sichtbar, AlternativFelder) VALUES
    ('Kto', 0, 1, NULL), ('Matchcode', 0, 1, NULL), ('Name1', 1, 1, NULL), ('Name2', 0, 1, NULL), ('Strasse', 0, 1, NULL),
    ('PLZ', 1, 1, 'PostfachPLZ'), ('PostfachPLZ', 0, 1, NULL), ('Ort', 1, 1, NULL), ('EMail', 0, 1, NULL), ('Adresse', 0, 0, NULL)
