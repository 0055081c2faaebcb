-- The rows of a template table as SQLite value lists: the first row is the column list, every
-- further row one record's values ('text', NULL), read with the table's join and offline filter.
CREATE PROCEDURE abaProcSyncGetInsertsValues
    @appId int,
    @appVersion nvarchar(20),
    @tableName nvarchar(128),
    @join nvarchar(max),
    @filter nvarchar(max)
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @cols nvarchar(max)
    DECLARE @values nvarchar(max)
    DECLARE @sql nvarchar(max)

    SELECT @cols = STRING_AGG('[' + c.COLUMN_NAME + ']', ',') WITHIN GROUP (ORDER BY c.ORDINAL_POSITION),
           @values = STRING_AGG('CASE WHEN ' + @tableName + '.[' + c.COLUMN_NAME + '] IS NULL THEN ''NULL'' ELSE '''''''' + REPLACE(' +
               CASE WHEN c.DATA_TYPE IN ('datetime', 'date', 'datetime2', 'smalldatetime')
                    THEN 'CONVERT(nvarchar(30), ' + @tableName + '.[' + c.COLUMN_NAME + '], 121)'
                    ELSE 'CONVERT(nvarchar(max), ' + @tableName + '.[' + c.COLUMN_NAME + '])' END +
               ', '''''''', '''''''''''') + '''''''' END', ' + '','' + ') WITHIN GROUP (ORDER BY c.ORDINAL_POSITION)
    FROM abaSyncTablesColumnsTemplate t
    INNER JOIN INFORMATION_SCHEMA.COLUMNS c ON c.TABLE_NAME = t.TableName AND c.COLUMN_NAME = t.ColumnName
    WHERE t.AppId = @appId AND t.TableName = @tableName

    SET @sql = 'SELECT ''' + @cols + ''' AS v UNION ALL SELECT ' + @values + ' FROM ' + @tableName + ' ' + ISNULL(@join, '') + ' ' + ISNULL(@filter, '')
    EXEC(@sql)
END
GO
