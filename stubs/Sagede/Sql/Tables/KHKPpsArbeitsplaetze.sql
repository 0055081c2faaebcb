-- Stand-in for the ERP host's production work stations, only the columns the project reads (with its user field).
CREATE TABLE KHKPpsArbeitsplaetze (
    Mandant smallint NOT NULL,
    Arbeitsplatznummer varchar(20) NOT NULL,
    USER_PalettenScannen int NOT NULL DEFAULT 0,
    Kostensatz decimal(21,6) NOT NULL DEFAULT 0,
    Lohnkostensatz decimal(21,6) NOT NULL DEFAULT 0,
    Bezeichnung varchar(50) NULL,
    KapazitaetTag decimal(21,6) NOT NULL DEFAULT 0,
    Verpackungslinie varchar(20) NULL,
    PRIMARY KEY (Mandant, Arbeitsplatznummer)
)
