-- Stand-in for the ERP host's employees, only the columns the handheld app reads (UserName: the device user it is preselected for).
CREATE TABLE KHKMitarbeiter (
    Mandant smallint NOT NULL,
    Nummer varchar(20) NOT NULL,
    Matchcode varchar(50) NULL,
    UserName varchar(50) NULL,
    Aktiv smallint NOT NULL DEFAULT -1,
    PRIMARY KEY (Mandant, Nummer)
)
