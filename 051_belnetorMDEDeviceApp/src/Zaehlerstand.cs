/*
 * Records start and end meter readings for a workplace. Init first lets the user choose a
 * workplace, then shows the reading form in a loop until a save succeeds or the user cancels. Each
 * pass checks that the end reading is positive and reads the workplace's last stored reading from
 * the publisher database. If the start reading is at least 10 above that, the user must confirm.
 * saveZaehlerstand writes both readings onto the production document _beleg.FaBelID and stores the
 * end reading as the workplace's new last reading.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    class Zaehlerstand
    {
        private DBManager _dbManager;
        private Mandant _mandant;
        private Tools _tools;
        private Beleg _beleg;
        public Zaehlerstand(DBManager dbManager, Mandant mandant, Tools tools, Beleg beleg)
        {
            this._dbManager = dbManager;
            this._mandant = mandant;
            this._tools = tools;
            this._beleg = beleg;            
        }

        /// <summary>
        /// Returns without saving if the workplace dialog is cancelled, the reading form is
        /// cancelled, or no workplace was initialized.
        /// </summary>
        public void Init()
        {
            DialogResult dlgResult;

            #region Arbeitsplatz lesen
            Arbeitsplatz arbeitsplatz = new Arbeitsplatz(_dbManager, _tools, _mandant.MandantID);
            dlgResult = arbeitsplatz.GetArbeitsplatzDialog(string.Empty);            

            if (dlgResult == DialogResult.Cancel || !arbeitsplatz.IsInitialize)
                return;
            #endregion
            
            #region Ermittle den letzten Zaehlerstand
            frmZaehlerstand frmZStand = new frmZaehlerstand();
            // These are declared outside the loop, so a field left empty on a retry keeps the
            // value parsed in the previous pass; on the first pass an empty field means 0.
            decimal zaehlerstandBeginn = 0;
            decimal zaehlerstandEnde = 0;
            DataTable dtArbeitsplatz = null;
            string sql = string.Empty;
            bool storniere = false;
            do
            {
                storniere = false;
                dlgResult = frmZStand.ShowDialog();
                if (dlgResult != DialogResult.OK)
                {
                    storniere = false;
                    return;
                }

                if (frmZStand.txtZaehlerstandBeginn.Text.Trim() != string.Empty)
                {
                    // decimal.Parse uses the current culture and throws FormatException for text
                    // it cannot parse; nothing here catches it.
                    zaehlerstandBeginn = decimal.Parse(frmZStand.txtZaehlerstandBeginn.Text.Trim());
                }
                if (frmZStand.txtZaehlerstandEnde.Text.Trim() != string.Empty)
                {
                    zaehlerstandEnde = decimal.Parse(frmZStand.txtZaehlerstandEnde.Text.Trim());
                }

                // An end reading of 0 or less shows message 5127 and redisplays the form.
                if (zaehlerstandEnde <= 0)
                {
                    // Zaehlerstand Ende muss größer 0 sein
                    Messages.ZeigeMeldung(5127);
                    storniere = true;
                    continue;
                }
                sql = "SELECT Arbeitsplatznummer,USER_LetzterZaehlerstand " +
                      "FROM KHKPpsArbeitsplaetze " +
                      "WHERE Arbeitsplatznummer = " + Tools.Str2Sql(arbeitsplatz.Arbeitsplatznummer) +
                      " AND Mandant = " + _mandant.MandantID.ToString();

                // A null table is treated as a failed connection to the publisher (message 5288,
                // retry).
                dtArbeitsplatz = _dbManager.GetDataTableFromPublisher(sql, "KHKPpsArbeitsplaetze");
                // Prüfung, ob die erfasste Verbindung funktioniert
                if (dtArbeitsplatz != null)
                {
                    decimal letzterZaehlerstand = dtArbeitsplatz.Rows[0].IsNull("USER_LetzterZaehlerstand") ? 0 : (decimal)dtArbeitsplatz.Rows[0]["USER_LetzterZaehlerstand"];
                    if (letzterZaehlerstand > 0)
                    {
                        // With a last reading of 1000, a start of 1012 gives 12 ≥ 10 and asks
                        // message 5269, where No redisplays the form; a start of 1009 or any value
                        // below 1000 goes straight to saving. A last reading of 0 skips the check.
                        if (zaehlerstandBeginn - letzterZaehlerstand >= 10)
                        {
                            dlgResult = Messages.ZeigeMeldung(5269);
                            if (dlgResult == DialogResult.No)
                            {
                                storniere = true;
                                continue;
                            }
                        }                        
                    }                    
                }
                else
                {
                    Messages.ZeigeMeldung(5288);
                    storniere = true;
                    continue;
                }
                // A negative result shows message 5293 and retries; otherwise storniere stays
                // false and the loop ends.
                int speicherResult = saveZaehlerstand(arbeitsplatz.Arbeitsplatznummer, zaehlerstandBeginn, zaehlerstandEnde);
                if (speicherResult < 0)
                {
                    Messages.ZeigeMeldung(5293);
                    storniere = true;
                    continue;
                }

            }while (storniere);
            #endregion
        }

        /// <summary>
        /// Sends two UPDATEs in one batch: both readings onto the production document for this
        /// client, then the end reading onto the workplace. Returns the value of
        /// ExecuteNonQueryPublisher, which Init treats as a failure when negative.
        /// </summary>
        public int saveZaehlerstand(string arbeitsplatznummer, decimal zaehlerstandBeginn, decimal zaehlerstandEnde)
        {
            string sql = "UPDATE KHKPpsFaBelege Set " +
                " USER_ZaehlerstandBeginn = " + Tools.Decimal2SqlString(zaehlerstandBeginn.ToString()) +
                ", USER_ZaehlerstandEnde = " + Tools.Decimal2SqlString(zaehlerstandEnde.ToString()) +
                 " WHERE Mandant = " + _mandant.MandantID.ToString() +
                " AND BelID = " + _beleg.FaBelID.ToString() +

                " ; UPDATE KHKPpsArbeitsplaetze SET " +
                " USER_LetzterZaehlerstand = " + Tools.Decimal2SqlString(zaehlerstandEnde.ToString()) +
                " WHERE Mandant = " + _mandant.MandantID.ToString() +
                " AND Arbeitsplatznummer = " + Tools.Str2Sql(arbeitsplatznummer);

            int speicherResult = _dbManager.ExecuteNonQueryPublisher(sql);
            return speicherResult;
        }        
    }
}
