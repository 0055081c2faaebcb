-- Stock counts kept per bin (historic stock), the base of stock-driven material feedback.
CREATE TABLE abaLagerbestaendeHistorie (
    HistorieID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Mandant smallint NOT NULL,
    Datum datetime NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    PlatzID int NOT NULL,
    Bestand decimal(21,6) NOT NULL
)
