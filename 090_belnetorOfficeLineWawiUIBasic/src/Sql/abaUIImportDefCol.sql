-- Columns of an import definition: which column of the file (by number or header title) fills which field.
CREATE TABLE abaUIImportDefCol (
    Mandant smallint NOT NULL,
    ProgrammID int NOT NULL,
    Definition nvarchar(50) NOT NULL,
    Feld nvarchar(128) NOT NULL,
    Nr int NOT NULL DEFAULT 0,
    Spalte int NOT NULL DEFAULT 0,
    Titel nvarchar(255) NULL,
    Options nvarchar(max) NULL,
    PRIMARY KEY (Mandant, ProgrammID, Definition, Feld)
)
