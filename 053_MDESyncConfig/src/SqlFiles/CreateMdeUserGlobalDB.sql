-- Windows account of the MDE service (https): login on the server and user reading abaMdeSyncConfig
-- in the service (global) database. 053 replaces the SET @USERNAME line with the account's name.
DECLARE @MACHINENAME nvarchar(128), @DEFAULT_USERNAME nvarchar(128), @USERNAME nvarchar(256)
SET @MACHINENAME = CONVERT(nvarchar(128), SERVERPROPERTY('MachineName'))
SET @DEFAULT_USERNAME = 'abaMdeUser'
SET @USERNAME = @MACHINENAME + '\' + @DEFAULT_USERNAME
IF NOT EXISTS (SELECT * FROM sys.server_principals WHERE name = @USERNAME)
    EXEC ('CREATE LOGIN [' + @USERNAME + '] FROM WINDOWS')
IF NOT EXISTS (SELECT * FROM sys.database_principals WHERE name = @USERNAME)
    EXEC ('CREATE USER [' + @USERNAME + '] FOR LOGIN [' + @USERNAME + ']')
EXEC ('GRANT SELECT ON abaMdeSyncConfig TO [' + @USERNAME + ']')
GO
