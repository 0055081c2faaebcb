/*
 * Map the rows of the template tables: one app version, its tables and each table's columns.
 * SyncTableTemplateItem also builds the select statement used to read a table's rows.
 */
using System.Collections.Generic;
using System.Linq;

namespace belnetor.Shared.Data.Sync
{
    public class SyncVersionTemplate
    {
        public int AppId { get; set; }
        public string AppName { get; set; }
        public string AppVersion { get; set; }
        public string CreateDbSqlite { get; set; }
        public List<SyncTableTemplateItem> Tables { get; set; }
    }

    public class SyncTableTemplateItem
    {
        public int AppId { get; set; }
        public string TableName { get; set; }
        public string TableJoin { get; set; }
        public string FilterOffline { get; set; }
        public List<SyncTableColumnTemplateItem> Columns { get; set; }

        public string SelectStatement
        {
            get
            {
                // Columns must be set before this is read, as GetSyncTemplate does. An empty list
                // falls back to select *.
                if (!Columns.Any())
                    return "select * from " + TableName + " " + TableJoin + " " + FilterOffline;


                // With a join, each column is prefixed with the table name so it cannot clash with
                // joined tables. Example: Orders with Id and Name gives "select
                // Orders.[Id],Orders.[Name] from Orders <join> <filter>".
                return string.IsNullOrWhiteSpace(TableJoin)
                    ? "select " + string.Join(",", Columns.Select(c => "[" + c.ColumnName + "]")) + " from " +
                      TableName + " " + TableJoin + " " + FilterOffline
                    : "select " + string.Join(",", Columns.Select(c => TableName + ".[" + c.ColumnName + "]")) +
                      " from " + TableName + " " + TableJoin + " " + FilterOffline;
            }
        }
    }

    public class SyncTableColumnTemplateItem
    {
        public int AppId { get; set; }
        public string TableName { get; set; }
        public string ColumnName { get; set; }
    }
}
