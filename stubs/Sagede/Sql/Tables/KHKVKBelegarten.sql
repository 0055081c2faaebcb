-- Stand-in for the ERP host's table KHKVKBelegarten (document kinds), only the columns the stand-in keeps.
CREATE TABLE KHKVKBelegarten (
    Mandant smallint NOT NULL,
    Kennzeichen varchar(3) NOT NULL,
    Bezeichnung varchar(50) NULL,
    USER_WiederBelegeMitIntervallPruefung smallint NULL,
    PRIMARY KEY (Mandant, Kennzeichen)
)
