-- Stand-in for the ERP host's print processes of documents (Vorgangsbedruckung): id, print type and the document kind (Erfassungsart 0 sales / 1 purchase, Kennzeichen) each prints.
CREATE TABLE HostDruckprozesse (
    Mandant smallint NOT NULL,
    DruckprozessID int NOT NULL,
    Drucktyp smallint NOT NULL DEFAULT 0,
    Erfassungsart smallint NOT NULL,
    Belegkennzeichen varchar(3) NOT NULL,
    PRIMARY KEY (Mandant, DruckprozessID)
)
