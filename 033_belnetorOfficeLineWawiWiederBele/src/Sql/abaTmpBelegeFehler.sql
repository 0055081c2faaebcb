-- Log of the recurring documents a job created (or failed to create), per company, connection and job.
CREATE TABLE abaTmpBelegeFehler (
    Mandant smallint NOT NULL,
    ConnID int NOT NULL,
    JobID int NOT NULL,
    ID int NOT NULL,
    Quellebelegnummer int NULL,
    Belegdatum datetime NULL,
    BelID int NULL,
    Belegnummer int NULL,
    Belegjahr smallint NULL,
    BelegBezeichnung varchar(50) NULL,
    BelegKennzeichen varchar(3) NULL,
    Empfaenger varchar(20) NULL,
    Matchcode varchar(50) NULL,
    Nettobetrag decimal(21,6) NULL,
    Bruttobetrag decimal(21,6) NULL,
    Wkz varchar(3) NULL,
    Bemerkung varchar(4000) NULL,
    PRIMARY KEY (Mandant, ConnID, JobID, ID)
)
