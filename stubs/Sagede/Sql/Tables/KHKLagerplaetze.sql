-- Stand-in for the ERP host's table KHKLagerplaetze (storage bins), only the columns the stand-in keeps.
CREATE TABLE KHKLagerplaetze (
    Mandant smallint NOT NULL,
    PlatzID int NOT NULL,
    Lagerkennung varchar(20) NULL,
    Kurzbezeichnung varchar(50) NULL,
    IstGesperrt smallint NOT NULL DEFAULT 0,
    IstGesperrtInventur smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, PlatzID)
)
