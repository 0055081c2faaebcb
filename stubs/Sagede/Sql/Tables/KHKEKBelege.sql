-- Stand-in for the ERP host's table KHKEKBelege (document heads), only the columns the stand-in keeps.
CREATE TABLE KHKEKBelege (
    Mandant smallint NOT NULL,
    BelID int NOT NULL,
    Belegjahr smallint NOT NULL,
    Belegkennzeichen varchar(3) NOT NULL,
    Belegnummer int NOT NULL,
    Belegdatum datetime NULL,
    A0Empfaenger varchar(20) NULL,
    PRIMARY KEY (Mandant, BelID)
)
