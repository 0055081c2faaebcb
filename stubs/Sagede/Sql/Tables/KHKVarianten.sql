-- Stand-in for the ERP host's variant definitions (names of the two characteristics).
CREATE TABLE KHKVarianten (
    Mandant smallint NOT NULL,
    Variante int NOT NULL,
    BezAuspraegung1 nvarchar(50) NULL,
    BezAuspraegung2 nvarchar(50) NULL,
    Auspraegungen int NULL,
    PRIMARY KEY (Mandant, Variante)
)
