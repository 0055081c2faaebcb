using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Globalization;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// The client (Mandant) the user signed in to: its id, the document year, the user, and its
    /// properties from KHKMandanten.
    /// </summary>
    public class Mandant
    {
        private readonly DBManager _dbManager;

        public short MandantID;
        public short BelegIahr;
        public string Erfasser = string.Empty;
        public IFormatProvider DateFormat = new CultureInfo("en-US", true);

        public Mandant(short mandantID, short belegJahr, DBManager dbManager)
        {
            MandantID = mandantID;
            BelegIahr = belegJahr;
            _dbManager = dbManager;
        }

        /// <summary>Property <paramref name="eigenschaft"/> of the client for year <paramref name="jahr"/> (0 = all years).</summary>
        public Structurs.MandantEigenschaft MandantEigenschaft(int eigenschaft, int jahr)
        {
            // read from the device database, as the login and the form colour read the client's properties
            DataTable dt = new DataTable("KHKMandanten");
            _dbManager.OpenConnectionCE();
            using (SqlCeCommand cmd = new SqlCeCommand("SELECT * FROM KHKMandanten WHERE Mandant = @Mandant AND Eigenschaft = @Eigenschaft AND Jahr = @Jahr", _dbManager.LokaleVerbindung))
            {
                cmd.Parameters.AddWithValue("@Mandant", MandantID);
                cmd.Parameters.AddWithValue("@Eigenschaft", eigenschaft);
                cmd.Parameters.AddWithValue("@Jahr", jahr);
                new SqlCeDataAdapter(cmd).Fill(dt);
            }
            if (dt.Rows.Count == 0)
                return new Structurs.MandantEigenschaft(eigenschaft, (short)jahr, MandantID, string.Empty, string.Empty, 0, 0, 0, false);
            DataRow r = dt.Rows[0];
            return new Structurs.MandantEigenschaft(eigenschaft, (short)jahr, MandantID, Text(r, "Bezeichnung"), Text(r, "Wert"),
                Convert.ToInt16(Value(r, "Typ", (short)0)), Convert.ToInt16(Value(r, "Cache", (short)0)), Convert.ToInt32(Value(r, "Attribs", 0)), true);
        }

        /// <summary>First value of <paramref name="field"/> in <paramref name="table"/> under <paramref name="where"/> (the callers' clause, WHERE included); else <paramref name="defaultValue"/>.</summary>
        public object vntLookup(string field, string table, string where, object defaultValue)
        {
            string sql = "SELECT " + field + " FROM " + table + " " + where;
            DataTable dt = _dbManager.GetDataTable(sql, table);
            if (dt == null || dt.Rows.Count == 0 || dt.Rows[0].IsNull(0)) return defaultValue;
            return dt.Rows[0][0];
        }

        public override string ToString()
        {
            return MandantID.ToString();
        }

        static string Text(DataRow r, string column)
        {
            return Convert.ToString(Value(r, column, string.Empty));
        }

        static object Value(DataRow r, string column, object defaultValue)
        {
            return r.Table.Columns.Contains(column) && !r.IsNull(column) ? r[column] : defaultValue;
        }
    }
}
