-- Stand-in for the ERP host's table KHKVersandarten (shipping types), only the columns the stand-in keeps.
CREATE TABLE KHKVersandarten (
    Mandant smallint NOT NULL,
    Versandart varchar(20) NOT NULL,
    Bezeichnung varchar(50) NULL,
    Versender varchar(20) NULL,
    PRIMARY KEY (Mandant, Versandart)
)
