-- Date of the last automatic processing per originator (Verursacher: the job or device that processes MDE
-- documents on its own), read and set by the engine belnetor.OfficeLine.Wawi.MDE.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeAutomatischeVerarbeitung')
BEGIN
    CREATE TABLE abaMdeAutomatischeVerarbeitung (
        Mandant smallint NOT NULL,
        Verursacher nvarchar(50) NOT NULL,
        Datum datetime NOT NULL,
        CONSTRAINT PK_abaMdeAutomatischeVerarbeitung PRIMARY KEY (Mandant, Verursacher)
    )
END
GO
