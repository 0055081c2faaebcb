/*
 * Builds a SELECT statement for one browser definition by reading its source table and field list
 * from abaMdeBrowser and abaMdeBrowserFields through DBManager. The lookup runs on its own
 * connection, which is closed when the reader is disposed.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;

namespace belnetor.MDE.BelegeTools
{
    public class BrowserHelper
    {
        private const int MDEBrowsersListId = 7;

        /// <summary>
        /// Joins field names in reader order and takes the table from the last row read. Rows
        /// (Orders, Nr) and (Orders, Datum) give " SELECT Nr, Datum FROM Orders", with the names
        /// inserted unquoted.
        /// </summary>
        public static string GetQuery(int browserId)
        {
            StringBuilder queryBuilder = new StringBuilder();

            queryBuilder.Append("SELECT b.[Table], bf.FieldName FROM abaMdeBrowser b");
            queryBuilder.Append(" INNER JOIN abaMdeBrowserFields bf");
            queryBuilder.Append(" ON b.ID = bf.id ");
            queryBuilder.AppendFormat(" WHERE b.id = @Id ", browserId);

            IDbCommand myCommand = DBManager.CreateCommand();
            myCommand.CommandType = CommandType.Text;
            myCommand.CommandText = queryBuilder.ToString();
            DBManager.AddCommandParameter(myCommand, "@Id", DbType.Int32, browserId);

            // Emptied so the same builder can collect the field list.
            queryBuilder.Clear();

            using (IDataReader reader = DBManager.ExecuteDataReader(myCommand))
            {
                string fromTable = "";
                bool isFirst = false;

                while (reader.Read())
                {
                    isFirst = true;
                    fromTable = reader.GetString(reader.GetOrdinal("Table"));

                    if (queryBuilder.Length != 0)
                    {
                        queryBuilder.Append(", ");
                    }

                    queryBuilder.Append(reader.GetString(reader.GetOrdinal("FieldName")));
                }

                // No row read means nothing is configured for this id, which is reported as an
                // exception rather than an empty SELECT.
                if (!isFirst)
                {
                    throw new InvalidConfigurationException(string.Format("No declarations found for listID {0}", browserId));
                }

                queryBuilder.Insert(0, " SELECT ");
                queryBuilder.AppendFormat(" FROM {0}", fromTable);

                return queryBuilder.ToString();
            }
        }

        #region Public Methods and Operators

        public static string MDEBrowsersId { get; set; }

        #endregion
    }
}
