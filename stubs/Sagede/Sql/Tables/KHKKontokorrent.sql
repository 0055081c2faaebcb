-- Stand-in for the ERP host's table KHKKontokorrent (customer and supplier accounts), only the columns the stand-in keeps.
CREATE TABLE KHKKontokorrent (
    Mandant smallint NOT NULL,
    Kto varchar(20) NOT NULL,
    Adresse int NULL,
    Besteuerung smallint NULL,
    EULand varchar(3) NULL,
    Formularvariante varchar(50) NULL,
    KtoArt varchar(1) NULL,
    Matchcode varchar(50) NULL,
    IstGesperrt smallint NULL,
    Gruppe varchar(10) NULL,
    PRIMARY KEY (Mandant, Kto)
)
