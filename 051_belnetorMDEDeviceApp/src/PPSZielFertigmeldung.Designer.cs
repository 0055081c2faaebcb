using belnetor.MDE.Shared;
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Linq;

namespace belnetor.MDE.Device.App
{
    internal class PPSZielFertigmeldung : frmInput3
    {
        private Beleg _beleg;
        private DBManager _dbManager;
        private Mandant _mandant;
        private Tools _tools;

        private int _belID;
        private int _lagerplatzID;

        public PPSZielFertigmeldung(DBManager dbManager, Mandant mandant, Tools tools, Beleg beleg)
            : base()
        {
            this.Text = beleg.Belegart.Bezeichnung;

            label2.Text = "Fertigungsauftrag"; ;
            label4.Text = "Lagerplatz";

            txt1.Validating += new System.ComponentModel.CancelEventHandler(txt1_Validating);
            txt2.Validating += new System.ComponentModel.CancelEventHandler(txt2_Validating);

            imgOK.Click += new System.EventHandler(btnOK_Click);
            imgAbbrechen.Click += new System.EventHandler(btnAbbrechen_Click);

            menu_OK.Click += new System.EventHandler(menu_OK_Click);
            menu_Abbrechen.Click += new System.EventHandler(menu_Abbrechen_Click);

            this._beleg = beleg;
            this._dbManager = dbManager;
            this._mandant = mandant;
            this._tools = tools;
        }

        #region Interface Methoden

        public void Init()
        {
            this.ShowDialog();
        }

        #endregion

        #region Positionen

        /// <summary>
        /// Beim Wecheseln des Textfeldes den FA Beleg initialisieren
        /// </summary>
        private bool initFABeleg(int belID)
        {
            _belID = 0;
            label2.Text = "";

            string sqlStr = "select BelID,Mandant,Matchcode from KHKPpsFaBelege where KHKPpsFaBelege.BelID = " + belID.ToString() + " and KHKPpsFaBelege.Mandant = " + _mandant.MandantID.ToString() +
                    " and KHKPpsFaBelege.IstBeendet = 0";
            DataTable dt;
            dt = _dbManager.GetDataTableFromPublisher(sqlStr, "KHKPpsFaBelege");
            if (dt == null)
            {
                Messages.ZeigeMeldung(5288);
                return false;
            }

            if (dt.Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5227, belID.ToString());
                return false;
            }

            _belID = (int)dt.Rows[0]["BelID"];
            string matchcode = (dt.Rows[0].IsNull("Matchcode")) ? string.Empty : (string)dt.Rows[0]["Matchcode"]; ;

            label2.Text = "Fertigungsauftrag - " + belID.ToString() + " " + Tools.Str2Sql(matchcode);

            return true;
        }

        /// <summary>
        /// Lagerplatz anhand der Eingabe finden
        /// Lagerplatz wird in this._lagerplatzID gespeichert
        /// Lagerplatzbeschriftung wird angezeigt
        /// </summary>
        private bool initlager(string input)
        {
            _lagerplatzID = 0;
            label4.Text = "Lagerplatz";

            Lager la = new Lager(_dbManager, _tools, _mandant.MandantID, _beleg.Belegart.LagerplatzSucheSpalte);
            la.ReadLagerPlatzID(input);

            if (!la.IsInitialize)
            {
                Messages.ZeigeMeldung(5001, input.ToString());
                return false;
            }
            _lagerplatzID = la.PlatzID;

            label4.Text = "Lagerplatz - " + Tools.Str2Sql(la.Kurzbezeichnung);
            return true;
        }

        #endregion

        #region Events

        public void txt1_Validating(object sender, System.EventArgs e)
        {
            if (txt1.Text.Trim() == string.Empty)
            {
                _belID = 0;
                label2.Text = "";
                return;
            }

            int intInput = 0;
            try
            {
                intInput = int.Parse(txt1.Text.Trim());
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                ((System.ComponentModel.CancelEventArgs)e).Cancel = true;
                return;
            }

            bool result = initFABeleg(intInput);
            if (result == false)
            {
                txt1.Text = "";
                ((System.ComponentModel.CancelEventArgs)e).Cancel = true;
                return;
            }
        }

        public void txt2_Validating(object sender, System.EventArgs e)
        {
            if (txt2.Text.Trim() == string.Empty)
            {
                _lagerplatzID = 0;
                label4.Text = "Lagerplatz";
                return;
            }

            string input = txt2.Text.Trim();
            try
            {
                int test = int.Parse(input);
            }
            catch
            {
                Messages.ZeigeMeldung(407);
                ((System.ComponentModel.CancelEventArgs)e).Cancel = true;
                return;
            }

            bool result = initlager(input);

            if (result == false)
            {
                txt2.Text = "";
                ((System.ComponentModel.CancelEventArgs)e).Cancel = true;
                return;
            }
        }

        public void ok()
        {
            if (!eingabePruefen())
            {
                return; // Fehlermeldung erfolgt in der Prüfmethode
            }

            _beleg.FaBelID = _belID;
            _beleg.ReferenzBelID = _belID;
            _beleg.LagerPlatzID = _lagerplatzID;
            _beleg.ReferenzTyp = "FA";

            this.DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        private bool eingabePruefen()
        {
            bool OK = true;

            if (_belID == 0) { OK = false; }
            if (_lagerplatzID == 0) { OK = false; }

            if (!OK)
            {
                Messages.ZeigeMeldung(5127);
            }

            return OK;
        }

        public void btnOK_Click(object sender, System.EventArgs e)
        {
            ok();
        }

        public void btnAbbrechen_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        public void menu_OK_Click(object sender, System.EventArgs e)
        {
            ok();
        }

        public void menu_Abbrechen_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        #endregion
    }
}
