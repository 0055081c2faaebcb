-- Weighings of the scales (written by belnetor.Waage.Core); the app server finds a machine's last scale here.
IF OBJECT_ID('abaWaageProtokoll') IS NULL
CREATE TABLE abaWaageProtokoll (
    ProtokollId INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    WaageId INT NOT NULL,
    MachineId NVARCHAR(50) NOT NULL,
    Speicherplatz INT NOT NULL DEFAULT 0,
    MdeBelID BIGINT NOT NULL DEFAULT 0,
    MdeBelPosID INT NOT NULL DEFAULT 0,
    Memo NVARCHAR(1000) NULL,
    Benutzer NVARCHAR(50) NULL,
    Bruttogewicht DECIMAL(18,3) NOT NULL DEFAULT 0,
    Nettogewicht DECIMAL(18,3) NOT NULL DEFAULT 0,
    Taragewicht DECIMAL(18,3) NOT NULL DEFAULT 0,
    ReferenzGewicht DECIMAL(18,6) NOT NULL DEFAULT 0,
    Anzahl INT NOT NULL DEFAULT 0,
    Datum DATETIME NOT NULL
)
