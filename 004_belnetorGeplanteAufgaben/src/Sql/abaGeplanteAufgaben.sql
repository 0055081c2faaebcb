-- Scheduled tasks (belnetor.GeplanteAufgaben.TaskData), in the database of each connection; key Name + Mandant.
-- Enum columns hold the numbers of TriggerTypeEnum, TriggerDayTypeEnum, MandantModeEnum, PrioritaetEnum,
-- LicenseModeEnum and ExecutionStatusEnum.
IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'abaGeplanteAufgaben')
BEGIN
    CREATE TABLE abaGeplanteAufgaben (
        Name NVARCHAR(100) NOT NULL,
        Mandant SMALLINT NOT NULL,
        Bezeichnung NVARCHAR(255) NULL,
        Handler NVARCHAR(500) NULL,
        MandantModus INT NOT NULL DEFAULT 0,
        Parameter NVARCHAR(MAX) NULL,
        TriggerType INT NOT NULL DEFAULT 0,
        TriggerMonat NVARCHAR(100) NULL,
        TriggerWoche NVARCHAR(100) NULL,
        TriggerTag NVARCHAR(255) NULL,
        TriggerTagType INT NOT NULL DEFAULT 0,
        TriggerMinute DECIMAL(18, 4) NOT NULL DEFAULT 0,
        StartDatum DATETIME NULL,
        EndExecutionPeriodTime DATETIME NULL,
        Verarbeitungszeitueberschreitung INT NOT NULL DEFAULT 0,
        DeaktivierungAbwaertszaehler SMALLINT NOT NULL DEFAULT 0,
        Memo NVARCHAR(MAX) NULL,
        IstAktiv BIT NOT NULL DEFAULT 0,
        Prioritaet INT NOT NULL DEFAULT 0,
        LizenzModus INT NOT NULL DEFAULT 0,
        LetzteAusfuerung DATETIME NULL,
        Status INT NOT NULL DEFAULT 0,
        Dauer INT NOT NULL DEFAULT 0,
        CONSTRAINT PK_abaGeplanteAufgaben PRIMARY KEY (Name, Mandant)
    )
END
