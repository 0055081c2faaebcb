-- Stand-in for the ERP host's purchase MRP batch (proposals to order), only the columns the project writes and reads.
CREATE TABLE KHKDispoStapel (
    Mandant smallint NOT NULL,
    DispoStapelPosId int NOT NULL,
    Artikelnummer varchar(20) NOT NULL,
    AuspraegungID int NOT NULL DEFAULT 0,
    MengeBasis decimal(21,6) NOT NULL,
    Bedarfstermin datetime NULL,
    Lieferant varchar(20) NULL,
    PRIMARY KEY (Mandant, DispoStapelPosId)
)
