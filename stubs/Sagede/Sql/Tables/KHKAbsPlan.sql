-- Stand-in for the ERP host's table KHKAbsPlan (sales plans), only the columns the stand-in keeps.
CREATE TABLE KHKAbsPlan (
    Mandant smallint NOT NULL,
    PlanID int NOT NULL,
    Bezeichnung varchar(50) NULL,
    Mengeart smallint NOT NULL DEFAULT 0,
    PRIMARY KEY (Mandant, PlanID)
)
