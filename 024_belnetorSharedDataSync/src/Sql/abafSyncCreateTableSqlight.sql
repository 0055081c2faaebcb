-- SQLite CREATE TABLE of a template table: its template columns with SQLite types, and the columns
-- of the server table's primary key that are among them.
CREATE FUNCTION dbo.abafSyncCreateTableSqlight(@AppId int, @TableName nvarchar(128))
RETURNS nvarchar(max)
AS
BEGIN
    DECLARE @cols nvarchar(max)
    DECLARE @pk nvarchar(max)
    SELECT @cols = STRING_AGG('[' + c.COLUMN_NAME + '] ' +
        CASE WHEN c.DATA_TYPE IN ('int', 'bigint', 'smallint', 'tinyint', 'bit') THEN 'integer'
             WHEN c.DATA_TYPE LIKE 'decimal%' OR c.DATA_TYPE LIKE 'numeric%' OR c.DATA_TYPE IN ('money', 'float', 'real') THEN 'real'
             WHEN c.DATA_TYPE LIKE '%binary%' OR c.DATA_TYPE IN ('image', 'timestamp', 'rowversion') THEN 'blob'
             ELSE 'text' END, ', ') WITHIN GROUP (ORDER BY c.ORDINAL_POSITION)
    FROM abaSyncTablesColumnsTemplate t
    INNER JOIN INFORMATION_SCHEMA.COLUMNS c ON c.TABLE_NAME = t.TableName AND c.COLUMN_NAME = t.ColumnName
    WHERE t.AppId = @AppId AND t.TableName = @TableName

    SELECT @pk = STRING_AGG('[' + c.name + ']', ', ') WITHIN GROUP (ORDER BY ic.key_ordinal)
    FROM sys.index_columns ic
    INNER JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id
    INNER JOIN abaSyncTablesColumnsTemplate t ON t.AppId = @AppId AND t.TableName = @TableName AND t.ColumnName = c.name
    WHERE ic.object_id = OBJECT_ID(@TableName) AND ic.index_id = 1

    RETURN 'create table ' + @TableName + ' (' + @cols + ISNULL(', primary key (' + @pk + ')', '') + ')'
END
GO
