-- Sync objects of each MDE database (run by 053 for every database in abaMdeSyncConfig):
-- the list of tables copied to the device database, the list browsers of the device,
-- and the procedures that script the device database (SQL Server Compact and SQLite).
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaSysSyncTables')
BEGIN
    CREATE TABLE abaSysSyncTables (
        id int IDENTITY(1,1) NOT NULL,
        app nvarchar(50) NOT NULL,
        article nvarchar(128) NOT NULL,
        join_filterclause nvarchar(max) NULL,
        filterclause nvarchar(max) NULL,
        filterclauseOffline nvarchar(max) NULL,
        is_optional_article int NOT NULL DEFAULT 0,
        CONSTRAINT PK_abaSysSyncTables PRIMARY KEY (id)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBrowser')
BEGIN
    CREATE TABLE abaMdeBrowser (
        ID int NOT NULL,
        [Table] nvarchar(128) NOT NULL,
        Clause nvarchar(max) NULL, -- condition on [Table] (after WHERE) the app server's lists start from
        CONSTRAINT PK_abaMdeBrowser PRIMARY KEY (ID)
    )
END
GO
IF NOT EXISTS (SELECT * FROM sys.tables WHERE name = 'abaMdeBrowserFields')
BEGIN
    CREATE TABLE abaMdeBrowserFields (
        ID int NOT NULL,
        [INDEX] int NOT NULL,
        FieldName nvarchar(128) NOT NULL,
        Caption nvarchar(128) NULL,
        Datatype smallint NULL,
        ColumnWidth int NULL,
        Alignment int NULL,
        CONSTRAINT PK_abaMdeBrowserFields PRIMARY KEY (ID, [INDEX])
    )
END
GO
IF OBJECT_ID('abaMDEfn_getColumnType') IS NOT NULL
    DROP FUNCTION abaMDEfn_getColumnType
GO
-- Column type in the device database for a SQL Server column type.
CREATE FUNCTION abaMDEfn_getColumnType (@typeName nvarchar(128), @maxLength int, @precision int, @scale int)
RETURNS nvarchar(128)
AS
BEGIN
    RETURN CASE
        WHEN @typeName IN ('nvarchar', 'nchar') AND @maxLength = -1 THEN 'ntext'
        WHEN @typeName IN ('varchar', 'char') AND @maxLength = -1 THEN 'ntext'
        WHEN @typeName IN ('nvarchar', 'nchar') THEN @typeName + '(' + CONVERT(nvarchar(10), @maxLength / 2) + ')'
        WHEN @typeName IN ('varchar', 'char') THEN 'n' + @typeName + '(' + CONVERT(nvarchar(10), @maxLength) + ')'
        WHEN @typeName = 'text' THEN 'ntext'
        WHEN @typeName IN ('decimal', 'numeric') THEN 'numeric(' + CONVERT(nvarchar(10), @precision) + ',' + CONVERT(nvarchar(10), @scale) + ')'
        WHEN @typeName IN ('date', 'datetime2', 'smalldatetime', 'time') THEN 'datetime'
        WHEN @typeName IN ('varbinary', 'binary') AND @maxLength = -1 THEN 'image'
        WHEN @typeName IN ('varbinary', 'binary') THEN @typeName + '(' + CONVERT(nvarchar(10), @maxLength) + ')'
        ELSE @typeName
    END
END
GO
IF OBJECT_ID('abaMDEsp_getScriptCreateTables') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getScriptCreateTables
GO
-- One row per synced table: CREATE TABLE (columns with their defaults) and the primary key for SQL Server Compact.
CREATE PROCEDURE abaMDEsp_getScriptCreateTables
AS
BEGIN
    SELECT 'CREATE TABLE [' + t.name + '] ('
            + (SELECT STRING_AGG('[' + c.name + '] ' + dbo.abaMDEfn_getColumnType(TYPE_NAME(c.user_type_id), c.max_length, c.precision, c.scale)
                    + ISNULL(' DEFAULT ' + d.definition, '')
                    + CASE WHEN c.is_nullable = 1 THEN ' NULL' ELSE ' NOT NULL' END, ', ') WITHIN GROUP (ORDER BY c.column_id)
               FROM sys.columns c LEFT JOIN sys.default_constraints d ON d.object_id = c.default_object_id WHERE c.object_id = t.object_id) + ')' AS create_table,
        (SELECT 'ALTER TABLE [' + t.name + '] ADD CONSTRAINT [' + MAX(i.name) + '] PRIMARY KEY ('
                + STRING_AGG('[' + c.name + ']', ', ') WITHIN GROUP (ORDER BY ic.key_ordinal) + ')'
           FROM sys.indexes i
           JOIN sys.index_columns ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id
           JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id
          WHERE i.object_id = t.object_id AND i.is_primary_key = 1) AS create_primary_key
    FROM abaSysSyncTables s
    JOIN sys.tables t ON t.name = s.article
    WHERE s.app = 'mde'
    ORDER BY s.id
END
GO
IF OBJECT_ID('abaMDEsp_getScriptCreateTablesSQLite') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getScriptCreateTablesSQLite
GO
-- One row per synced table: CREATE TABLE (columns with their defaults) with its primary key for SQLite.
CREATE PROCEDURE abaMDEsp_getScriptCreateTablesSQLite
AS
BEGIN
    SELECT 'CREATE TABLE [' + t.name + '] ('
            + (SELECT STRING_AGG('[' + c.name + '] ' + dbo.abaMDEfn_getColumnType(TYPE_NAME(c.user_type_id), c.max_length, c.precision, c.scale)
                    + ISNULL(' DEFAULT ' + d.definition, '')
                    + CASE WHEN c.is_nullable = 1 THEN ' NULL' ELSE ' NOT NULL' END, ', ') WITHIN GROUP (ORDER BY c.column_id)
               FROM sys.columns c LEFT JOIN sys.default_constraints d ON d.object_id = c.default_object_id WHERE c.object_id = t.object_id)
            + ISNULL((SELECT ', PRIMARY KEY (' + STRING_AGG('[' + c.name + ']', ', ') WITHIN GROUP (ORDER BY ic.key_ordinal) + ')'
                 FROM sys.indexes i
                 JOIN sys.index_columns ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id
                 JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id
                WHERE i.object_id = t.object_id AND i.is_primary_key = 1), '') + ')' AS create_table
    FROM abaSysSyncTables s
    JOIN sys.tables t ON t.name = s.article
    WHERE s.app = 'mde'
    ORDER BY s.id
END
GO
IF OBJECT_ID('abaMDEsp_getScriptCreateIndexes') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getScriptCreateIndexes
GO
-- One CREATE INDEX per index of the synced tables that is not the primary key.
CREATE PROCEDURE abaMDEsp_getScriptCreateIndexes
AS
BEGIN
    SELECT 'CREATE ' + CASE WHEN i.is_unique = 1 THEN 'UNIQUE ' ELSE '' END + 'INDEX [' + i.name + '] ON [' + t.name + '] ('
            + (SELECT STRING_AGG('[' + c.name + ']' + CASE WHEN ic.is_descending_key = 1 THEN ' DESC' ELSE '' END, ', ') WITHIN GROUP (ORDER BY ic.key_ordinal)
                 FROM sys.index_columns ic
                 JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id
                WHERE ic.object_id = i.object_id AND ic.index_id = i.index_id AND ic.is_included_column = 0) + ')' AS [index]
    FROM abaSysSyncTables s
    JOIN sys.tables t ON t.name = s.article
    JOIN sys.indexes i ON i.object_id = t.object_id
    WHERE s.app = 'mde' AND i.is_primary_key = 0 AND i.name IS NOT NULL
    ORDER BY s.id, i.index_id
END
GO
IF OBJECT_ID('abaMDEsp_getScriptCreateIndexesSQLite') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getScriptCreateIndexesSQLite
GO
-- The same index scripts serve SQLite.
CREATE PROCEDURE abaMDEsp_getScriptCreateIndexesSQLite
AS
BEGIN
    EXEC abaMDEsp_getScriptCreateIndexes
END
GO
IF OBJECT_ID('abaMDEsp_getInserts') IS NOT NULL
    DROP PROCEDURE abaMDEsp_getInserts
GO
-- One row per row of @tableName (filtered by @whereClause, which holds its own JOIN/WHERE):
-- the values as a literal tuple "(v1, v2, ...)", with "INSERT INTO [t] (columns) VALUES " in front when @withInsert = 1.
CREATE PROCEDURE abaMDEsp_getInserts @tableName nvarchar(128), @whereClause nvarchar(max), @withInsert bit
AS
BEGIN
    DECLARE @columns nvarchar(max), @values nvarchar(max), @sql nvarchar(max)

    SELECT @columns = STRING_AGG('[' + c.name + ']', ', ') WITHIN GROUP (ORDER BY c.column_id),
           @values = STRING_AGG(CONVERT(nvarchar(max), CASE
                WHEN TYPE_NAME(c.user_type_id) IN ('bit', 'tinyint', 'smallint', 'int', 'bigint', 'decimal', 'numeric', 'float', 'real', 'money', 'smallmoney')
                    THEN 'ISNULL(CONVERT(nvarchar(max), [' + @tableName + '].[' + c.name + ']), ''NULL'')'
                WHEN TYPE_NAME(c.user_type_id) IN ('date', 'datetime', 'datetime2', 'smalldatetime')
                    THEN 'ISNULL('''''''' + CONVERT(nvarchar(max), [' + @tableName + '].[' + c.name + '], 121) + '''''''', ''NULL'')'
                ELSE 'ISNULL('''''''' + REPLACE(CONVERT(nvarchar(max), [' + @tableName + '].[' + c.name + ']), '''''''', '''''''''''') + '''''''', ''NULL'')'
                END), ' + '', '' + ') WITHIN GROUP (ORDER BY c.column_id)
    FROM sys.columns c
    WHERE c.object_id = OBJECT_ID(@tableName)

    SET @sql = 'SELECT '''
        + CASE WHEN @withInsert = 1 THEN 'INSERT INTO [' + @tableName + '] (' + REPLACE(@columns, '''', '''''') + ') VALUES ' ELSE '' END
        + '('' + ' + @values + ' + '')'' FROM [' + @tableName + '] ' + ISNULL(@whereClause, '')
    EXEC (@sql)
END
GO
IF OBJECT_ID('abaGetInserts') IS NOT NULL
    DROP PROCEDURE abaGetInserts
GO
-- One full INSERT statement per row (SQL Server Compact).
CREATE PROCEDURE abaGetInserts @tableName nvarchar(128), @whereClause nvarchar(max)
AS
BEGIN
    EXEC abaMDEsp_getInserts @tableName, @whereClause, 1
END
GO
IF OBJECT_ID('abaGetInsertsSQLite') IS NOT NULL
    DROP PROCEDURE abaGetInsertsSQLite
GO
-- One value tuple per row (SQLite; the caller groups them into INSERT ... VALUES statements).
CREATE PROCEDURE abaGetInsertsSQLite @tableName nvarchar(128), @whereClause nvarchar(max)
AS
BEGIN
    EXEC abaMDEsp_getInserts @tableName, @whereClause, 0
END
GO
