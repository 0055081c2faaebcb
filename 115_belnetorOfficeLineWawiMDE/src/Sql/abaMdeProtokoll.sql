-- MDE protocol of the engine belnetor.OfficeLine.Wawi.MDE: one row per document built, warning or error of a
-- run (JobID groups the rows of one run). ProtokollTyp holds MdeEnum.MDE_PROTOKOLL_TYPEN.
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeProtokoll')
BEGIN
    CREATE TABLE abaMdeProtokoll (
        ID int IDENTITY(1, 1) NOT NULL PRIMARY KEY,
        Mandant smallint NOT NULL,
        JobID int NOT NULL,
        ProtokollTyp smallint NOT NULL,
        MdeMachineID nvarchar(50) NULL,
        MdeSessionID int NULL,
        MdeBelID bigint NULL,
        MdeBelegKennzeichen nvarchar(50) NULL,
        MdeBelegart nvarchar(50) NULL,
        Belegkennzeichen nvarchar(50) NULL,
        Belegart nvarchar(50) NULL,
        BelID int NULL,
        Belegnummer nvarchar(50) NULL,
        Belegdatum datetime NULL,
        Belegjahr smallint NULL,
        Empfaenger nvarchar(50) NULL,
        Matchcode nvarchar(50) NULL,
        Anzahl1 int NULL,
        Anzahl2 int NULL,
        Betrag1 decimal(18, 4) NULL,
        Betrag2 decimal(18, 4) NULL,
        Wkz nvarchar(10) NULL,
        FehlerText nvarchar(max) NULL,
        Bearbeiter nvarchar(50) NULL,
        Datum datetime NOT NULL DEFAULT (GETDATE())
    )
END
GO
