-- Scales of a client (Mandant); the core reads the scale's address and format from here.
IF OBJECT_ID('abaWaage') IS NULL
CREATE TABLE abaWaage (
    WaageId INT NOT NULL PRIMARY KEY,
    Mandant SMALLINT NOT NULL,
    Waage NVARCHAR(50) NULL,
    IPAdresse NVARCHAR(50) NOT NULL,
    Port INT NOT NULL,
    Decimalstellen INT NOT NULL DEFAULT 3,
    Masseneinheit NVARCHAR(10) NOT NULL DEFAULT 'kg',
    MaxGewicht DECIMAL(18,3) NOT NULL DEFAULT 0
)
