/*
 * Reads configuration rows from abaMdeBrowser and abaMdeBrowserFields through the shared
 * DBManager. One method returns the table name stored for an ID, and the other turns that ID's
 * field rows into column headers. Both build the SQL from the integer ID and close the reader in a
 * finally block. Instead of throwing, they signal problems by returning an empty result.
 */
namespace belnetor.MDE.Device.App
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using belnetor.MDE.Shared;

    internal class BrauserFields
    {
        private DBManager _dbManager;

        public BrauserFields(DBManager dbManager)
        {

            _dbManager = dbManager;
        }

        /// <summary>
        /// Returns the [Table] value of the first matching row. It returns an empty string when no
        /// row matches, the column is NULL, or reading fails. An exception from ExecuteReader
        /// itself is outside the try and reaches the caller.
        /// </summary>
        public string GetBrauserTable(int id)
        {
            string sqlStmt = "SELECT [Table] FROM abaMdeBrowser WHERE ID = " + id.ToString();
            object result;
            using (var reader = _dbManager.ExecuteReader(sqlStmt))
            {
                try
                {
                    if (reader.Read())
                    {
                        // IsDBNull(0) checks the same column that is read by name, since [Table]
                        // is the only column selected.
                        result = reader.IsDBNull(0) ? String.Empty : (string)reader["Table"];
                    }
                    else
                    {
                        result = String.Empty;
                    }
                }
                catch (Exception)
                {
                    result = String.Empty;
                }
                finally
                {
                    if (!reader.IsClosed)
                        reader.Close();
                }
            }
            return (String)result;
        }

        public List<myColumnHeader> GetColumnHeaderList(int id)
        {
            List<myColumnHeader> list = new List<myColumnHeader>();
            // ORDER BY [INDEX] fixes the column order, and the list keeps the rows in that order.
            string sqlStmt = "SELECT Caption,FieldName,Datatype,ColumnWidth,Alignment FROM abaMdeBrowserFields WHERE ID=" + id.ToString() + " ORDER BY [INDEX]";
            try
            {
                using (var reader = _dbManager.ExecuteReader(sqlStmt))
                {
                    // An error while reading is swallowed by the empty catch, so the headers read
                    // before it are still returned.
                    try
                    {
                        while (reader.Read())
                        {
                            string caption = ((reader.IsDBNull(0) ? String.Empty : (string)reader["Caption"]) ?? "");
                            string fieldName = reader.IsDBNull(1) ? String.Empty : (string)reader["FieldName"];
                            // These casts unbox, so Datatype must arrive as a smallint and
                            // ColumnWidth and Alignment as int; any other type throws and ends the
                            // loop. A NULL Datatype becomes 8.
                            short dataType = reader.IsDBNull(2) ? (short)8 : (short)(reader["Datatype"]);
                            int? width = null;
                            if (!reader.IsDBNull(3))
                                width = (int)(reader["ColumnWidth"]);
                            int alignment = reader.IsDBNull(4) ? 0 : (int)(reader["Alignment"]);
                            // A NULL ColumnWidth gives Width -2. Alignment is cast straight to
                            // HorizontalAlignment, so 0, 1 and 2 become Left, Right and Center.
                            list.Add(new myColumnHeader
                            {
                                Text = caption,
                                TextAlign = (HorizontalAlignment)alignment,
                                Width = (width.HasValue) ? width.Value : -2,
                                FieldName = fieldName,
                                Datatype = dataType
                            });
                        }
                    }
                    catch { }
                    finally
                    {
                        if (!reader.IsClosed)
                            reader.Close();
                    }
                }
            }
            catch (Exception)
            {
                // Only errors from opening or disposing the reader reach this catch. The list is
                // emptied so the caller gets no headers at all.
                list.Clear();
            }

            return list;
        }
    }
}
