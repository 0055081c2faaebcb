-- Cost types.
CREATE TABLE abaZkArten (
    Mandant smallint NOT NULL,
    Id int NOT NULL DEFAULT 0,
    Kostenart varchar(20) NOT NULL,
    Bezeichnung varchar(50) NULL,
    Memo varchar(255) NULL,
    Aktiv bit NOT NULL DEFAULT 1,
    MitRueckstellung bit NOT NULL DEFAULT 0,
    Preisfindung int NOT NULL DEFAULT 0,
    Zuordnungsart int NOT NULL DEFAULT 0,
    Umlageverfahren int NOT NULL DEFAULT 0,
    Prioritaet smallint NOT NULL DEFAULT 0,
    MindestgewichtVE decimal(18,4) NOT NULL DEFAULT 0,
    ZusatzkostenBereichId int NOT NULL DEFAULT 0,
    Sachkonto varchar(20) NULL,
    Gegenkonto varchar(20) NULL,
    Artikelnummer varchar(50) NULL,
    Rechnungskostenart varchar(20) NULL,
    PRIMARY KEY (Mandant, Kostenart)
)
