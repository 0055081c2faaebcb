/*
 * Loads one account from KHKKontokorrent by account number and keeps its type, matchcode, address,
 * blocked flag, group and ILN. Read first clears all fields with Reset, runs a lookup joined with
 * KHKAdressen, and fills the fields through init only when exactly one row comes back.
 * IsInitialize therefore tells callers whether the last Read found a usable record.
 */
using System.Windows.Forms;
using System.Data;

namespace belnetor.MDE.Device.App
{
    public class Empfaenger
    {
        internal short Mandant;
        internal string Kto;
        internal string KtoArt;
        internal string Matchcode;
        internal int Adresse;
        internal bool IstGesperrt;
        internal string EmpfaengerILN;
        internal string Gruppe;
        /// <summary>
        /// True only after init has read a row without an exception; Reset and a failed Read set it
        /// back to false.
        /// </summary>
        internal bool IsInitialize = false;

        private DBManager _dbManager;
        private Tools _tools;

        public Empfaenger(DBManager dbManager, short mandant)
        {
            this._dbManager = dbManager;
            // The constructor calls Reset, so a new instance starts with empty strings, 0 and
            // false, not nulls.
            this._tools = new Tools(this._dbManager, mandant);
            Mandant = mandant;
            this.Reset();
        }

        public void Reset()
        {
            this.Kto = string.Empty;
            this.KtoArt = string.Empty;
            this.Matchcode = string.Empty;
            this.Adresse = 0;
            this.IstGesperrt = false;
            this.EmpfaengerILN = string.Empty;
            this.Gruppe = string.Empty;
            this.IsInitialize = false;
        }

        public void Read(string Kto)
        {
            this.Reset();
            DataTable dt = null;
            string sql = string.Empty;
            // In pallet mode the ILN comes from KHKAdressen.USER_ILN; otherwise the column is
            // selected as NULL, and init turns that into an empty string.
            if (_dbManager.Konfiguration.Settings.PalettenMode)
            {
                sql =
                        "SELECT KHKKontokorrent.Kto,KHKKontokorrent.KtoArt,KHKKontokorrent.Matchcode,KHKKontokorrent.Adresse,KHKKontokorrent.IstGesperrt, KHKAdressen.USER_ILN as EmpfaengerILN,KHKKontokorrent.Gruppe FROM KHKKontokorrent LEFT JOIN KHKAdressen ON  (KHKKontokorrent.Adresse = KHKAdressen.Adresse) WHERE KHKKontokorrent.Mandant = "
                        + this.Mandant.ToString() + " AND KHKKontokorrent.Kto = " + Tools.Str2Sql(Kto);
            }
            else
            {
                sql =
                        "SELECT KHKKontokorrent.Kto,KHKKontokorrent.KtoArt,KHKKontokorrent.Matchcode,KHKKontokorrent.Adresse,KHKKontokorrent.IstGesperrt, NULL AS EmpfaengerILN, KHKKontokorrent.Gruppe FROM KHKKontokorrent LEFT JOIN KHKAdressen ON  (KHKKontokorrent.Adresse = KHKAdressen.Adresse) WHERE KHKKontokorrent.Mandant = "
                        + Mandant.ToString() + " AND KHKKontokorrent.Kto = " + Tools.Str2Sql(Kto);
            }
            dt = _dbManager.GetDataTable(sql, "KHKKontokorrent");
            // No row, several rows or a null table leave the object in its reset state with
            // IsInitialize false.
            if (dt != null && dt.Rows.Count == 1)
            {
                this.init(dt.Rows[0]);
            }
        }

        #region initEmpfaenger

        private void init(DataRow dr)
        {
            try
            {
                Kto = (dr.IsNull("Kto") ? "" : (string)dr["Kto"]);
                KtoArt = (dr.IsNull("KtoArt") ? "" : (string)dr["KtoArt"]);
                Matchcode = (dr.IsNull("Matchcode") ? "" : (string)dr["Matchcode"]);
                Adresse = (dr.IsNull("Adresse") ? 0 : (int)dr["Adresse"]);
                // A NULL blocked flag is treated as 0 before KHKBooleanToBool converts the short
                // value.
                IstGesperrt = Tools.KHKBooleanToBool(dr.IsNull("IstGesperrt") ? (short)0 : (short)dr["IstGesperrt"]);
                EmpfaengerILN = (dr.IsNull("EmpfaengerILN") ? "" : (string)dr["EmpfaengerILN"]);
                Gruppe = (dr.IsNull("Gruppe") ? "" : (string)dr["Gruppe"]);
                this.IsInitialize = true;
            }
            catch (System.IndexOutOfRangeException e)
            {
                // A missing column shows its name in a message box and resets every field, so no
                // half-filled record remains.
                MessageBox.Show("Column not found " + e.Message, "Empfaenger.initEmpfaenger");
                this.Reset();
            }
            catch (System.Exception e)
            {
                // Any other failure, such as a column with an unexpected type failing its cast, is
                // also shown and leads to a full reset.
                MessageBox.Show(e.Message, "Empfaenger.initEmpfaenger");
                this.Reset();
            }
        }

        #endregion
    }
}
