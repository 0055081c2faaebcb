-- Stand-in for the ERP host's production resource heads (routings of an article), only the columns the project reads.
CREATE TABLE KHKPpsRessourcenkopf (
    Mandant smallint NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, Artikelnummer, AuspraegungID)
)
