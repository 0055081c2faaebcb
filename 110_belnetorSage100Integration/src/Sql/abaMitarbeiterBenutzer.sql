-- The staff number of each user of a company (MandantExtensions.GetMitarbeiternummer).
CREATE TABLE abaMitarbeiterBenutzer (
    Mandant smallint NOT NULL,
    Benutzer nvarchar(50) NOT NULL,
    Mitarbeiternummer varchar(20) NOT NULL,
    PRIMARY KEY (Mandant, Benutzer)
)
GO
