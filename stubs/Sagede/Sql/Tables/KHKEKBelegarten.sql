-- Stand-in for the ERP host's table KHKEKBelegarten (document kinds), only the columns the stand-in keeps.
CREATE TABLE KHKEKBelegarten (
    Mandant smallint NOT NULL,
    Kennzeichen varchar(3) NOT NULL,
    Bezeichnung varchar(50) NULL,
    USER_WiederBelegeMitIntervallPruefung smallint NULL,
    PRIMARY KEY (Mandant, Kennzeichen)
)
