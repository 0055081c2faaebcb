-- Import logs: one row per message (info, warning, error) of a log.
CREATE TABLE abaUIProtokoll (
    ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Mandant smallint NOT NULL,
    ProtokollID int NOT NULL,
    ImportID int NOT NULL,
    ProtokollTyp smallint NOT NULL,
    Schluessel nvarchar(255) NULL,
    Meldung nvarchar(max) NULL,
    Quelle nvarchar(255) NULL,
    MeldungsTyp smallint NOT NULL,
    Zeitpunkt datetime NULL
)
