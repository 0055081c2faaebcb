-- Sync templates: one row per app version, the tables it copies (join and offline filter) and their columns.
CREATE TABLE abaSyncVersionTemplate (
    AppId int NOT NULL PRIMARY KEY,
    AppName nvarchar(50) NOT NULL,
    AppVersion nvarchar(20) NOT NULL,
    CreateDbSqlite nvarchar(max) NULL
)
GO
CREATE TABLE abaSyncTablesTemplate (
    AppId int NOT NULL,
    TableName nvarchar(128) NOT NULL,
    TableJoin nvarchar(max) NULL,
    FilterOffline nvarchar(max) NULL,
    PRIMARY KEY (AppId, TableName)
)
GO
CREATE TABLE abaSyncTablesColumnsTemplate (
    AppId int NOT NULL,
    TableName nvarchar(128) NOT NULL,
    ColumnName nvarchar(128) NOT NULL,
    PRIMARY KEY (AppId, TableName, ColumnName)
)
GO
