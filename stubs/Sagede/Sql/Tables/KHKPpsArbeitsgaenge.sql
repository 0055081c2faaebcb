-- Stand-in for the ERP host's work steps, only the columns the handheld app reads.
CREATE TABLE KHKPpsArbeitsgaenge (
    Mandant smallint NOT NULL,
    Arbeitsgangnummer varchar(20) NOT NULL,
    Matchcode varchar(50) NULL,
    USER_MDEStandardZeit varchar(8) NULL,
    PRIMARY KEY (Mandant, Arbeitsgangnummer)
)
