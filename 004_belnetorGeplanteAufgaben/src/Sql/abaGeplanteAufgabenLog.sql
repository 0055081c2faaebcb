-- Log rows that task handlers write (belnetor.GeplanteAufgaben.TaskExecutionLogger); Level is NLog's level ordinal.
IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'abaGeplanteAufgabenLog')
BEGIN
    CREATE TABLE abaGeplanteAufgabenLog (
        Id INT IDENTITY(1, 1) NOT NULL PRIMARY KEY,
        Mandant SMALLINT NOT NULL,
        TaskName NVARCHAR(100) NOT NULL,
        LogTime DATETIME NOT NULL,
        Level INT NOT NULL,
        Message NVARCHAR(MAX) NULL
    )
END
