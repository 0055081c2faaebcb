-- Configuration items (belnetor.Shared.Configuration.ConfigDataDb), in the global connection's database.
IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'abaConfig')
BEGIN
    CREATE TABLE abaConfig (
        Tree NVARCHAR(100) NOT NULL,
        Token NVARCHAR(100) NOT NULL,
        Property NVARCHAR(100) NOT NULL DEFAULT '',
        Value NVARCHAR(MAX) NULL,
        PRIMARY KEY (Tree, Token, Property)
    )
END
