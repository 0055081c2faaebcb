/*
 * Serves a REST query for open document headers. The string query values are converted to numbers.
 * A SQL text chosen by browser ID gets a client and in-progress filter. Each result row becomes a
 * SollBelegkopf: its MachineId and MdeBelId columns fill properties, and every other column is
 * kept as a string in column order.
 */
using belnetor.MDE.BelegeTools;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.ServiceModel;
using System.ServiceModel.Web;

namespace belnetor.MDE.BelegeServices
{
    public class BelegService : IBelegService
    {
        public List<SollBelegkopf> ListOpenSollBelegkoepfe(string mandantId, string machineID, string browserId)
        {
            // Convert.ToInt16 and Convert.ToInt32 turn a null string into 0 and throw
            // FormatException on non-numeric text such as mandant=abc.
            var sollbelegkoepfe = getAndMapSollBelegkoepfe(Convert.ToInt16(mandantId), machineID, Convert.ToInt32(browserId));

            return sollbelegkoepfe;
        }
        private static List<SollBelegkopf> getAndMapSollBelegkoepfe(short mandantId, string machineID, int browserId)
        {
            var cmd = getSollBelegKoepfeCommand(mandantId, machineID, browserId);
            var sollBelegkoepfe = new List<SollBelegkopf>();

            using (var reader = DBManager.ExecuteDataReader(cmd))
            {
                while (reader.Read())
                {
                    var sollBelegkopf = new SollBelegkopf();
                    sollBelegkopf.MachineID = reader.GetString(reader.GetOrdinal("MachineId"));
                    sollBelegkopf.MdeBelID = reader.GetInt32(reader.GetOrdinal("MdeBelId"));
                    sollBelegkopf.Data = new List<string>();

                    // Example: a row with columns MachineId, MdeBelId, Nr, Datum yields Data =
                    // [Nr, Datum], and a DBNull value becomes an empty string. The name test below
                    // is exact and case-sensitive, unlike GetOrdinal.
                    for (int i = 0; i < reader.FieldCount; i++)
                    {
                        if (reader.GetName(i) == "MachineId" || reader.GetName(i) == "MdeBelId")
                            continue;

                        sollBelegkopf.Data.Add(reader.GetValue(i).ToString());
                    }

                    sollBelegkoepfe.Add(sollBelegkopf);
                }
            }

            return sollBelegkoepfe;
        }
        private static IDbCommand getSollBelegKoepfeCommand(short mandantId, string machineID, int browserId)
        {
            // The WHERE clause is appended as plain text, so the query for browserId must end
            // where a WHERE may follow. It keeps rows of the given client whose InBearbeitung is
            // NULL, empty, or contains the machine ID.
            var sql = BrowserHelper.GetQuery(browserId);

            //***  Mandant anpassen    ***
            var sqlWhere = " WHERE Mandant =  @Mandant AND (ISNULL(InBearbeitung, '') = '' OR InBearbeitung LIKE '%' + @MachineId + '%')";

            var cmd = DBManager.CreateCommand();
            cmd.CommandType = CommandType.Text;
            cmd.CommandText = sql + sqlWhere;
            DBManager.AddCommandParameter(cmd, "@Mandant", DbType.Int16, mandantId);
            DBManager.AddCommandParameter(cmd, "@MachineId", DbType.String, machineID);

            return cmd;
        }
    }
    public class SollBelegkopf
    {
        public string MachineID { get; set; }

        public int MdeBelID { get; set; }

        public List<String> Data { get; set; }
    }
}
