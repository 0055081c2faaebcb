-- Stand-in for the ERP host's variant values (one row per characteristic combination).
CREATE TABLE KHKVariantenAuspraegungen (
    Mandant smallint NOT NULL,
    AuspraegungID int NOT NULL,
    Variante int NOT NULL,
    Auspraegung1 nvarchar(50) NULL,
    Auspraegung2 nvarchar(50) NULL,
    PRIMARY KEY (Mandant, AuspraegungID)
)
