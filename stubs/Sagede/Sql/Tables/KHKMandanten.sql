-- Stand-in for the ERP host's table of companies and their properties (one row per company, property and year).
CREATE TABLE KHKMandanten (
    Mandant smallint NOT NULL,
    Eigenschaft int NOT NULL,
    Jahr smallint NOT NULL,
    Bezeichnung nvarchar(80) NULL,
    Wert nvarchar(255) NULL,
    Typ smallint NULL,
    Cache smallint NULL,
    Attribs int NULL,
    CONSTRAINT PK_KHKMandanten PRIMARY KEY (Mandant, Eigenschaft, Jahr)
)
