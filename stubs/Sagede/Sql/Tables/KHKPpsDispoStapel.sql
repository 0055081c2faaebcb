-- Stand-in for the ERP host's production MRP batch (proposals to produce), only the columns the project writes and reads.
CREATE TABLE KHKPpsDispoStapel (
    Mandant smallint NOT NULL,
    DispoStapelPosId int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    MengeBasis decimal(21,6) NOT NULL,
    Bedarfstermin datetime NULL,
    PRIMARY KEY (Mandant, DispoStapelPosId)
)
