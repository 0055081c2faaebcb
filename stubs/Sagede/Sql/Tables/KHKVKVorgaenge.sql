-- Stand-in for the ERP host's table KHKVKVorgaenge (document processes), only the columns the stand-in keeps.
CREATE TABLE KHKVKVorgaenge (
    Mandant smallint NOT NULL,
    VorID int NOT NULL,
    GGErfuellt smallint NULL,
    A0Empfaenger varchar(20) NULL,
    PRIMARY KEY (Mandant, VorID)
)
