using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class ListDefinitionData
    {
        /// <summary>
        /// The list definition with its columns in their order; throws when there is none.
        /// </summary>
        public static ListDefinitionItem Get(IDbConnection db, int listId)
        {
            var item = db.QueryFirstOrDefault<ListDefinitionItem>("SELECT ID AS Id, [Table], Clause FROM abaMdeBrowser WHERE ID = @listId", new { listId });
            if (item == null) throw new KeyNotFoundException("List definition " + listId + " not found.");
            item.Fields = db.Query<ListDefinitionField>("SELECT [INDEX] AS [Index], FieldName, Caption, Datatype, ColumnWidth, Alignment"
                + " FROM abaMdeBrowserFields WHERE ID = @listId ORDER BY [INDEX]", new { listId }).ToList();
            return item;
        }

        public static IEnumerable<dynamic> GetData(IDbConnection db, ListDefinitionItem item)
        {
            return GetData(db, item, null);
        }

        /// <summary>
        /// The definition's columns (all when it names none) of its table, filtered by its Clause
        /// with the given parameters.
        /// </summary>
        public static IEnumerable<dynamic> GetData(IDbConnection db, ListDefinitionItem item, object parameters)
        {
            var columns = item.Fields.Count == 0 ? "*" : string.Join(", ", item.Fields.Select(f => "[" + f.FieldName + "]"));
            var sql = "SELECT " + columns + " FROM " + item.Table;
            if (!string.IsNullOrWhiteSpace(item.Clause)) sql += " WHERE " + item.Clause;
            return db.Query(sql, parameters).ToList();
        }

        /// <summary>
        /// The list of target documents of the MDE document type (its SollBelegBrowserID); 0 when
        /// the type is unknown or has none.
        /// </summary>
        public static int GetListIdForMdeBeleg(IDbConnection db, string mdeBelegkennzeichen)
        {
            return db.ExecuteScalar<int?>("SELECT SollBelegBrowserID FROM abaMDEBelegarten WHERE Kennzeichen = @mdeBelegkennzeichen",
                new { mdeBelegkennzeichen }) ?? 0;
        }
    }
}
