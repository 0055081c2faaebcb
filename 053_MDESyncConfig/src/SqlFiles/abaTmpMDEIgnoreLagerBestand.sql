-- Bins a device skipped for an article while scanning a document (051 drops them with the document, Beleg.DeleteTmpMDEGescanntePositionen).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaTmpMDEIgnoreLagerBestand')
BEGIN
    CREATE TABLE abaTmpMDEIgnoreLagerBestand (
        Mandant smallint NOT NULL,
        MachineID nvarchar(50) NOT NULL,
        MdeBelID bigint NOT NULL,
        Artikelnummer nvarchar(50) NOT NULL,
        AuspraegungID int NOT NULL DEFAULT 0,
        LagerPlatzId int NOT NULL,
        CONSTRAINT PK_abaTmpMDEIgnoreLagerBestand PRIMARY KEY (Mandant, MachineID, MdeBelID, Artikelnummer, AuspraegungID, LagerPlatzId)
    )
END
GO
