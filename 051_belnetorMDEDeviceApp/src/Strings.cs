/*
 * Supplies localized UI texts from the abaSysStrings table. Init loads that table in full from a
 * local SQL Server Compact file and then closes the connection. String filters the table by ID,
 * the language set through SetLanguage and a resource name, and caches texts by ID only for the
 * resource "*". SetLanguage and SetSysStrings both reset that cache. SetSysStrings can also
 * replace the table, and String reloads it through Init whenever it is null.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using System.Data;
using System.Collections;

namespace belnetor.MDE.Device.App
{
   public class Strings
   {
      /// <summary>
      /// Holds a connection only during Init: closeConnectionCE sets it back to null.
      /// </summary>
      static SqlCeConnection _localConnection = null;
      static string _language = string.Empty;

      static DataTable _abaSysStrings = null;
      static Hashtable _htStrings = null;

      // Static constructor:
      static Strings()
      {
      }

      public static void Init()
      {
         string MDE_root = Konfigurator.GetCurrentDirectory();

         string connectionString = "Data source = " + MDE_root + "\\Resources35.sdf";

         openConnectionCE(connectionString);

         // Either early return leaves _localConnection as it is, so the next Init reuses that
         // object and retries Open.
         if (_localConnection == null)
            return;

         if (_localConnection.State != ConnectionState.Open)
            return;

         _abaSysStrings = new DataTable("abaSysStrings");

         string sqlStr = "SELECT ID,Resource,Language,String FROM abaSysStrings";
         SqlCeCommand localCommand = new SqlCeCommand(sqlStr);
         localCommand.Connection = _localConnection;

         SqlCeDataAdapter localAdapter = new SqlCeDataAdapter(localCommand);
         try
         {
            localAdapter.Fill(_abaSysStrings);
         }
         catch
         {
            // A failed Fill leaves the table null, so the next String call runs Init again.
            _abaSysStrings = null;
         }
         localCommand.Dispose();
         localCommand = null;

         localAdapter.Dispose();
         localAdapter = null;

         closeConnectionCE();
      }
      
      public static void SetLanguage(string Language)
      {
         _language = Language;
         _htStrings = new Hashtable();

      }

      public static void SetSysStrings(DataTable abaSysStrings)
      {
         // Passing null disposes the current table, and the next String call then reloads it from
         // the database.
         if ((abaSysStrings == null) && (_abaSysStrings != null))
         {
            _abaSysStrings.Dispose();
            _abaSysStrings = null;
         }

         _abaSysStrings = abaSysStrings;
         // The cache is keyed by ID alone, so it has to be cleared whenever the table or the
         // language changes.
         _htStrings = new Hashtable();
      }

      public static Structurs.MdeString String(string Resource, int ID)
      {
         Structurs.MdeString status;
         string resource = "";
         string str = "";

         // A failed load keeps _abaSysStrings null, and the lookup then returns the missing-text message.
         if (_abaSysStrings == null)
            Init();

         if (_abaSysStrings == null)
            return mdeStringInit(ID, "", "");

         // Only the "*" resource can hit the cache; every other resource goes through the row
         // filter.
         if ((_htStrings != null) && (Resource == "*") && _htStrings.ContainsKey(ID))
         {
            status = mdeStringInit(ID, "*", _htStrings[ID].ToString());
            return status;
         }

         string filterStr = "ID = " + ID.ToString() + " AND Language = " + Tools.Str2Sql(_language) + " AND Resource = " + Tools.Str2Sql(Resource) ;
         // RowFilter is set on the table's shared DefaultView, so the view always shows the result
         // of the most recent lookup.
         _abaSysStrings.DefaultView.RowFilter = filterStr;


         if (_abaSysStrings.DefaultView.Count > 0)
         {
            DataRow dr = _abaSysStrings.DefaultView[0].Row;
            resource = dr.IsNull("Resource") ? "" : (string)dr["Resource"];
            str = dr.IsNull("String") ? "" : (string)dr["String"]; 

            if ((_htStrings == null) && (_language != string.Empty))
               _htStrings = new Hashtable();

            // An empty or null String column is cached as an empty string, and later cache hits
            // still turn it into the missing-text message.
            if ((_htStrings != null) && (Resource == "*") && (!_htStrings.ContainsKey(ID)))
                _htStrings.Add(ID, str);
         }


         status = mdeStringInit(ID, resource, str);
         return status;
      }

      /// <summary>
      /// Any empty text, from a missing row or an empty column, becomes message 5122 with {0}
      /// replaced by the requested ID and with ID 0; a lookup of ID 42 puts 42 in place of {0}.
      /// </summary>
      static Structurs.MdeString mdeStringInit(int id, string resource, string str)
      {
         Structurs.MdeString status;

         if (str != "")
         {
            str = Tools.ChangeKHKSeparotorSymbol(str);

            status = new Structurs.MdeString();
            status.Resource = resource;
            status.ID = id;
            status.String = str;
         }
         else
         {

            string meldString = Messages.MeldungString(5122);
            meldString = meldString.Replace("{0}", id.ToString());
            status = new Structurs.MdeString();
            status.Resource = "";
            status.ID = 0;
            status.String = meldString; 
         }

         return status;

      }

      #region openConnectionCE
      /// <summary>
      /// Reuses an existing connection object and opens it only if it is not already open. A
      /// failure is shown and logged, and Init then finds the connection null or not open.
      /// </summary>
      private static void openConnectionCE(string connectionString)
      {
         try
         {
            if (_localConnection == null)
            {
               _localConnection = new SqlCeConnection();
               _localConnection.ConnectionString = connectionString;
            }
            if (_localConnection.State != ConnectionState.Open)
               _localConnection.Open();

         }
         catch (Exception ex)
         {
            MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            Log.Save("Messages.OpenConnectionCE(string connectionString) - \n" + ex.Message + "\n" + ex.StackTrace);

            GC.Collect();

         }
      }
      #endregion

      #region closeConnectionCE
      /// <summary>
      /// Leaves _localConnection null in every path, after a normal close and after an error.
      /// </summary>
      private static void closeConnectionCE()
      {
         try
         {
            if (_localConnection != null)
            {
               if (_localConnection.State != ConnectionState.Closed)
                  _localConnection.Close();

               _localConnection = null;

               GC.Collect();
            }
         }
         catch (Exception ex)
         {
            MessageBox.Show(ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            Log.Save("Strings.CloseConnectionCE() - \n" + ex.Message + "\n" + ex.StackTrace);

            _localConnection = null;

            GC.Collect();
         }
      }
      #endregion
   }
}
