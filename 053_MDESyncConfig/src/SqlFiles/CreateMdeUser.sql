-- Windows account of the MDE service (https): login on the server and user with read/write access
-- in this sync database. 053 replaces the SET @USERNAME line with the account's name.
DECLARE @MACHINENAME nvarchar(128), @DEFAULT_USERNAME nvarchar(128), @USERNAME nvarchar(256)
SET @MACHINENAME = CONVERT(nvarchar(128), SERVERPROPERTY('MachineName'))
SET @DEFAULT_USERNAME = 'abaMdeUser'
SET @USERNAME = @MACHINENAME + '\' + @DEFAULT_USERNAME
IF NOT EXISTS (SELECT * FROM sys.server_principals WHERE name = @USERNAME)
    EXEC ('CREATE LOGIN [' + @USERNAME + '] FROM WINDOWS')
IF NOT EXISTS (SELECT * FROM sys.database_principals WHERE name = @USERNAME)
    EXEC ('CREATE USER [' + @USERNAME + '] FOR LOGIN [' + @USERNAME + ']')
EXEC sp_addrolemember 'db_datareader', @USERNAME
EXEC sp_addrolemember 'db_datawriter', @USERNAME
EXEC ('GRANT EXECUTE TO [' + @USERNAME + ']')
GO
