-- SQLite CREATE INDEX statements (column indexText) for the secondary indexes of a template table.
CREATE FUNCTION dbo.abafSyncCreateIndexSqlight(@AppId int, @TableName nvarchar(128))
RETURNS TABLE
AS
RETURN (
    SELECT 'create index [' + i.name + '] on ' + @TableName + ' (' + STRING_AGG('[' + c.name + ']', ', ') + ')' AS indexText
    FROM sys.indexes i
    INNER JOIN sys.index_columns ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id
    INNER JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id
    WHERE i.object_id = OBJECT_ID(@TableName) AND i.index_id > 1
    GROUP BY i.name
)
GO
