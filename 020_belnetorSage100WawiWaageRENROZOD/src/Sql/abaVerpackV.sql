-- Packaging-ordinance (VerpackV) data of a batch: the filling orders given to the scale and the
-- weighing statistics read back from it.
CREATE TABLE abaVerpackVAuftraege (
    Mandant smallint NOT NULL,
    AuftragID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    Charge varchar(30) NOT NULL,
    Nennfuellmenge decimal(18,4) NOT NULL DEFAULT 0,
    Tara decimal(18,4) NOT NULL DEFAULT 0,
    IstUebertragen smallint NOT NULL DEFAULT 0,
    Erstellt datetime NULL
)
GO
CREATE TABLE abaVerpackVStatistik (
    Mandant smallint NOT NULL,
    StatistikID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AuftragID int NOT NULL,
    Anzahl int NOT NULL DEFAULT 0,
    Mittelwert decimal(18,4) NOT NULL DEFAULT 0,
    Standardabweichung decimal(18,4) NOT NULL DEFAULT 0,
    AnzahlTU1 int NOT NULL DEFAULT 0,
    AnzahlTU2 int NOT NULL DEFAULT 0,
    Datum datetime NULL,
    Datei nvarchar(260) NULL,
    IstGedruckt smallint NOT NULL DEFAULT 0
)
GO
