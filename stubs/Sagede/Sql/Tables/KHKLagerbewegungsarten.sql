-- Stand-in for the ERP host's table KHKLagerbewegungsarten (stock movement kinds), only the columns the stand-in keeps.
CREATE TABLE KHKLagerbewegungsarten (
    Mandant smallint NOT NULL,
    Kennzeichen varchar(10) NOT NULL,
    Bezeichnung varchar(50) NULL,
    PRIMARY KEY (Mandant, Kennzeichen)
)
