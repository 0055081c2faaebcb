-- Stock-history bookings: the feedback booked against a stock count.
CREATE TABLE abaLagerbestaendeHistorieBuchungen (
    BuchungsID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Mandant smallint NOT NULL,
    HistorieID int NOT NULL DEFAULT 0,
    RueckmeldungID int NOT NULL,
    RueckmeldungTyp smallint NOT NULL,
    FaBelID int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    MengeBasis decimal(21,6) NOT NULL,
    Datum datetime NOT NULL
)
