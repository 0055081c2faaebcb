-- Stand-in for the ERP host's bin bookings: the rows the stand-in's LagerplatzBuchung.Save writes (one per bin).
CREATE TABLE KHKLagerplatzbuchungen (
    Mandant smallint NOT NULL,
    BuchungID int NOT NULL,
    JobID int NOT NULL DEFAULT 0,
    Bewegungsart varchar(20) NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    PlatzID int NOT NULL,
    Menge decimal(21,6) NOT NULL,
    Buchungsdatum datetime NULL,
    Referenz varchar(50) NULL
)
