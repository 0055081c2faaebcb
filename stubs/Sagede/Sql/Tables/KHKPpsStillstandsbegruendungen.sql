-- Stand-in for the ERP host's standstill reasons, only the columns the handheld app reads.
CREATE TABLE KHKPpsStillstandsbegruendungen (
    Mandant smallint NOT NULL,
    Stillstandnummer varchar(20) NOT NULL,
    Bezeichnung varchar(50) NULL,
    PRIMARY KEY (Mandant, Stillstandnummer)
)
