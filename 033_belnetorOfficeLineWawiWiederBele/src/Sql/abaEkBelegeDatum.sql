-- Recurring document templates (purchase): the template document (BelegID), the kind of document
-- to create (BelegArt), its interval (IntervallIndex 0-8 and Detail1-3, see abaEnum.INTERVALL_INDEX), the
-- period the position text names (Periode, abaEnum.ZEIT_BEGIN), contract dates and the last and next issue date.
CREATE TABLE abaEkBelegeDatum (
    Mandant smallint NOT NULL,
    BelegID int NOT NULL,
    BelegArt varchar(3) NOT NULL,
    BelegDatum datetime NULL,
    IntervallIndex int NOT NULL,
    Detail1 int NOT NULL DEFAULT 0,
    Detail2 int NOT NULL DEFAULT 0,
    Detail3 int NOT NULL DEFAULT 0,
    Periode smallint NOT NULL DEFAULT 0,
    Vertragsbeginn datetime NULL,
    Vertragsende datetime NULL,
    EndeDatum datetime NULL,
    letztesBelegdatum datetime NULL,
    naechstesBelegdatum datetime NULL,
    Ausgabetext varchar(4000) NULL,
    Standardtext varchar(4000) NULL,
    PRIMARY KEY (Mandant, BelegID)
)
