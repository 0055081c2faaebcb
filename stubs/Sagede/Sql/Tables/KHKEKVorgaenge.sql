-- Stand-in for the ERP host's table KHKEKVorgaenge (document processes), only the columns the stand-in keeps.
CREATE TABLE KHKEKVorgaenge (
    Mandant smallint NOT NULL,
    VorID int NOT NULL,
    GGErfuellt smallint NULL,
    A0Empfaenger varchar(20) NULL,
    PRIMARY KEY (Mandant, VorID)
)
