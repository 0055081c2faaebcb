-- Client apps and their accounts (belnetor.Auth), in the global connection's database.
IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'abaClientApps')
BEGIN
    CREATE TABLE abaClientApps (
        Id NVARCHAR(32) NOT NULL PRIMARY KEY,
        Secret NVARCHAR(100) NOT NULL,
        Name NVARCHAR(255) NULL
    )
END
IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'abaAccounts')
BEGIN
    CREATE TABLE abaAccounts (
        ClientAppId NVARCHAR(32) NOT NULL,
        UniqName NVARCHAR(255) NOT NULL,
        Name NVARCHAR(255) NULL,
        PasswordHash NVARCHAR(255) NOT NULL,
        PRIMARY KEY (ClientAppId, UniqName)
    )
END
