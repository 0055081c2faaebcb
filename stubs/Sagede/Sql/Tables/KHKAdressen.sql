-- Stand-in for the ERP host's table KHKAdressen (addresses), only the columns the stand-in keeps.
CREATE TABLE KHKAdressen (
    Mandant smallint NOT NULL,
    Adresse int NOT NULL,
    Matchcode varchar(50) NULL,
    Name1 varchar(50) NULL,
    Name2 varchar(50) NULL,
    Strasse varchar(50) NULL,
    PLZ varchar(10) NULL,
    PostfachPLZ varchar(10) NULL,
    Ort varchar(50) NULL,
    EMail varchar(255) NULL,
    USER_ILN varchar(13) NULL,
    PRIMARY KEY (Mandant, Adresse)
)
