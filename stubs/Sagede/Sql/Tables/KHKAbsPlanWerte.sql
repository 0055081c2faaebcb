-- Stand-in for the ERP host's table KHKAbsPlanWerte (planned quantities of a sales plan per article and period).
CREATE TABLE KHKAbsPlanWerte (
    Mandant smallint NOT NULL,
    PlanID int NOT NULL,
    Artikelnummer varchar(50) NOT NULL,
    Periode datetime NOT NULL,
    Menge decimal(18, 4) NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, PlanID, Artikelnummer, Periode)
)
