-- Document control: recorded services are collected into one sales order per account
-- (view abavwBelegSteuerungCreate_Leis_SammelAuftrag, read by BelegCreator); the rows a document
-- was made from are noted in abaBelegSteuerungErstellt and leave the view.
CREATE TABLE abaBelegSteuerungLeistungen (
    Mandant smallint NOT NULL,
    LeistungID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Konto varchar(20) NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Menge decimal(21,6) NOT NULL,
    Leistungsdatum datetime NULL
)
GO
CREATE TABLE abaBelegSteuerungErstellt (
    Mandant smallint NOT NULL,
    QueryName varchar(128) NOT NULL,
    QuellID int NOT NULL,
    BelID int NOT NULL,
    Erstellt datetime NOT NULL,
    PRIMARY KEY (Mandant, QueryName, QuellID)
)
GO
CREATE VIEW abavwBelegSteuerungCreate_Leis_SammelAuftrag AS
SELECT l.Mandant, l.LeistungID AS QuellID, 'VVA' AS Belegkennzeichen, l.Konto, l.Artikelnummer, l.AuspraegungID, l.Menge
FROM abaBelegSteuerungLeistungen l
WHERE NOT EXISTS (SELECT 1 FROM abaBelegSteuerungErstellt e WHERE e.Mandant = l.Mandant AND e.QueryName = 'abavwBelegSteuerungCreate_Leis_SammelAuftrag' AND e.QuellID = l.LeistungID)
GO
