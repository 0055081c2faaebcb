-- Import definitions of the file import (one per company, program and name).
CREATE TABLE abaUIImportDef (
    Mandant smallint NOT NULL,
    ProgrammID int NOT NULL,
    Definition nvarchar(50) NOT NULL,
    HasColumnTitles bit NOT NULL DEFAULT 0,
    Oem2Ansi bit NOT NULL DEFAULT 0,
    Utf8ToAnsi bit NOT NULL DEFAULT 0,
    ColumnSeparator nvarchar(5) NULL,
    TextSeparator nvarchar(5) NULL,
    DecimalSign nvarchar(5) NULL,
    Format smallint NOT NULL DEFAULT 0,
    Options nvarchar(max) NULL,
    MdeBelegartPositive nvarchar(4) NULL,
    MdeBelegartNegative nvarchar(4) NULL,
    MdeBelegartUmbuchung nvarchar(4) NULL,
    PRIMARY KEY (Mandant, ProgrammID, Definition)
)
