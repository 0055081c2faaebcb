/*
 * Dialog built on frmInput3 that takes an FA position ID in txt1 and a Lagerplatz value in txt2,
 * then adds one position to the given Beleg that refers to that FA. Each box's Validating handler
 * looks the value up, stores the IDs it finds in fields and shows a description in a label. A
 * failed lookup shows a message, clears the box and cancels, so focus stays in the box. OK, from
 * the image or the menu, runs ok(), which refuses unless all three IDs are non-zero. It then fills
 * the Beleg and sets DialogResult, which closes the modal dialog opened by Init().
 */
using System.Data;
using System.Windows.Forms;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    internal class PPSHerkunftMaterial : frmInput3
    {
        Beleg _beleg;
        DBManager _dbManager;
        Mandant _mandant;
        Tools _tools;

        /// <summary>
        /// IDs found by the lookups; 0 means nothing valid is selected, which is what
        /// eingabePruefen tests.
        /// </summary>
        int _faBelId;
        int _faPositionID;
        int _lagerplatzID;

        /// <summary>
        /// frmInput3's constructor runs first and builds the controls that are relabelled and wired
        /// here. The window title becomes the Belegart's Bezeichnung.
        /// </summary>
        public PPSHerkunftMaterial(DBManager dbManager,Mandant mandant, Tools tools,Beleg beleg)

        {
            this.Text = beleg.Belegart.Bezeichnung;
            label2.Text= "Fertigungsauftragsposition";
            label4.Text= "Lagerplatz";
            label1.Visible = true;

            txt1.Validating += new System.ComponentModel.CancelEventHandler(txt1_Validating);
            txt2.Validating += new System.ComponentModel.CancelEventHandler(txt2_Validating);

            imgOK.Click += new System.EventHandler(this.btnOK_Click);
            imgAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
            this.menu_OK.Click += new System.EventHandler(this.menu_OK_Click);
            this.menu_Abbrechen.Click += new System.EventHandler(this.menu_Abbrechen_Click);

            _beleg = beleg;
            _dbManager = dbManager;
            _mandant = mandant;
            _tools = tools;
        }

        /// <summary>
        /// Shows the form modally; the call returns once a handler sets DialogResult.
        /// </summary>
        public void Init()
        {
            base.ShowDialog();
        }

        /// <summary>
        /// The stored IDs are reset first so that a failed lookup leaves nothing from an earlier
        /// entry. The query joins the position to its header and keeps only the current Mandant and
        /// headers with IstBeendet = 0, so a finished FA yields no row. A null table shows message
        /// 5242, and an empty one shows 5292 with the entered ID.
        /// </summary>
        private bool initFAPosition(int faPositionID)
        {
            _faBelId = 0;
            _faPositionID = 0;
            label1.Text = "";


            string sql = "select KHKPpsFaBelegePositionen.BelPosID,KHKPpsFaBelegePositionen.BelID, KHKPpsFaBelege.Matchcode ";
                   sql = sql + "from KHKPpsFaBelegePositionen ";
                   sql = sql + "inner join KHKPpsFaBelege on(KHKPpsFaBelegePositionen.BelID = KHKPpsFaBelege.BelID and KHKPpsFaBelegePositionen.Mandant = KHKPpsFaBelege.Mandant) ";
                   sql = sql + "where ";
                   sql = sql + "KHKPpsFaBelegePositionen.BelPosID = "+faPositionID.ToString()+" ";
                   sql = sql + "and KHKPpsFaBelegePositionen.Mandant = "+_mandant.MandantID.ToString()+" ";
                   sql = sql + "and KHKPpsFaBelege.IstBeendet = 0";

            DataTable t = _dbManager.GetDataTableFromPublisher(sql, "KHKPpsFaBelegePositionen");
            if (t == null) {
                    Messages.ZeigeMeldung(5242); //Fertigungsauftrag nicht gefunden.
                    return false;
            }
            if (t.Rows.Count == 0) {
                Messages.ZeigeMeldung(5292,faPositionID.ToString());
                    return false;
            }

            // For entered position 123 whose header has BelID 45, _faBelId becomes 45 and
            // _faPositionID becomes 123.
            _faBelId = (int)t.Rows[0]["BelID"];
            _faPositionID = (int)t.Rows[0]["BelPosID"];
            string matchcode = (t.Rows[0].IsNull("Matchcode")) ? string.Empty : (string)t.Rows[0]["Matchcode"];
            label1.Text = "Fertigungsauftrag - " + _faBelId.ToString() + " " + Tools.Str2Sql(matchcode);

            return true;
        }

        private bool initlager(string input)
        {
            _lagerplatzID = 0;
            label4.Text =  "Lagerplatz";
            // The Lagerplatz is searched in the column named by the Belegart's
            // LagerplatzSucheSpalte, so what the typed value must match depends on the Belegart.
            Lager l = new Lager(_dbManager, _tools, _mandant.MandantID,_beleg.Belegart.LagerplatzSucheSpalte);
            l.ReadLagerPlatzID(input);
            if(!l.IsInitialize) {
                Messages.ZeigeMeldung(5001, input.ToString()); // 5001: Der Lagerplatz ist im System nicht vorhanden.
                    return false;
            }
            _lagerplatzID = l.PlatzID;
            label4.Text = "Lagerplatz - " + Tools.Str2Sql(l.Kurzbezeichnung);
            return true;
        }

        /// <summary>
        /// An empty box is accepted with no check. ok() then rejects it because the stored IDs are
        /// reset to 0.
        /// </summary>
        public void txt1_Validating(object sender, System.EventArgs e)
        {
            if (txt1.Text.Trim()==string.Empty) { _faBelId = 0; _faPositionID = 0; label1.Text = ""; return ; }

            int i=0;

            // Text that is not an int shows message 407 and cancels without touching the stored
            // IDs. The cast works because the handler is subscribed as a CancelEventHandler.
            try {i=int.Parse(txt1.Text.Trim());} catch {Messages.ZeigeMeldung(407); ((System.ComponentModel.CancelEventArgs)e).Cancel = true; return;  }
            bool ok = initFAPosition(i);
            // The IDs were already reset inside initFAPosition, so clearing the box here keeps the
            // fields and the box consistent.
            if (!ok) {    txt1.Text = ""; ((System.ComponentModel.CancelEventArgs)e).Cancel = true; }
        }

        public void txt2_Validating(object sender, System.EventArgs e)
        {
            if (txt2.Text.Trim()==string.Empty) { _lagerplatzID = 0; label4.Text = "Lagerplatz"; return ; }
            string l=txt2.Text.Trim();
            #region teste String int
            // The value must parse as an int, but the trimmed text, not the number, is passed to
            // initlager, so "007" is searched as "007".
            try {int.Parse(l);} catch {Messages.ZeigeMeldung(407); ((System.ComponentModel.CancelEventArgs)e).Cancel = true; return;  }
            #endregion
            bool ok = initlager(l);
            if(!ok) { txt2.Text=""; ((System.ComponentModel.CancelEventArgs)e).Cancel = true; return;}
        }

        /// <summary>
        /// Does nothing after a failed check. Otherwise it sets the FA header as FaBelID and as the
        /// reference with type "FA", and creates a position through the Beleg. It then sets that
        /// position's Lagerplatz, references the FA position on it, and closes the dialog with OK.
        /// </summary>
        public void ok()
        {
            if (!eingabePruefen()) return;
            _beleg.FaBelID = _faBelId;
            _beleg.ReferenzBelID = _faBelId;
            _beleg.ReferenzTyp = "FA";
            BelegPosition bp = _beleg.InitBelegPosition();

            bp.LagerplatzID = _lagerplatzID;
            bp.InitBelegPositionReferenz(_faPositionID,0,0,0,0,"","",_faBelId,"","FA",0,true);
            base.DialogResult = DialogResult.OK;
        }

        private bool eingabePruefen()
        {
            bool r = true;

            if (_faBelId==0) {r=false;}
            if (_faPositionID==0) {r=false;}
            if (_lagerplatzID==0) {r=false;}

            // A single message covers any missing value.
            if (!r) Messages.ZeigeMeldung(5127);

            return r ;
        }

        public void btnOK_Click(object sender, System.EventArgs e) { ok(); }
        public void btnAbbrechen_Click(object sender, System.EventArgs e) { base.DialogResult = DialogResult.Cancel;}

        public void menu_OK_Click(object sender, System.EventArgs e) { ok(); }
        public void menu_Abbrechen_Click(object sender, System.EventArgs e){ base.DialogResult = DialogResult.Cancel;}
    }
}
