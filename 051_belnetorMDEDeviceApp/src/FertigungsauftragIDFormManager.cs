/*
 * Turns the generic input dialog into a prompt for a production order ID. The constructor hides
 * two labels, sets the texts and wires the image buttons and text box events. Pressing Enter
 * parses the number, looks up the order header through the session's current document, and shows
 * the ID and matchcode in label4 and label5. BelID holds the chosen ID for the caller once the
 * dialog closes with OK. A second Enter on an empty field with a loaded order confirms it, and the
 * Validating handler rejects text that is not an integer.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using belnetor.MDE.Shared;
namespace belnetor.MDE.Device.App
{
    internal class FertigungsauftragIDFormManager : frmInput2
    {
        /// <summary>
        /// Used here only to read the online setting before a lookup.
        /// </summary>
        private DBManager _dbManager;
        private Session _session;
        /// <summary>
        /// Read by the caller after the dialog closes; 0 means no order has been chosen.
        /// </summary>
        public int BelID;

        public FertigungsauftragIDFormManager(DBManager dbManager, Session session)
            : base()
        {
            _dbManager = dbManager;
            _session = session;
            AutoEnter = false;
            this.label1.Visible = false;
            this.label2.Visible = false;
            this.Text = Strings.String("*", 34).String;
            this.label3.Text = Strings.String("*", 76).String;

            this.imgOK.Click += new System.EventHandler(this.btnOK_Click);
            this.imgAbbrechen.Click += new System.EventHandler(this.btnAbbrechen_Click);
            this.txtEingabe.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtEingabe_KeyPress);
            this.txtEingabe.Validating += new System.ComponentModel.CancelEventHandler(this.txtEingabe_Validating);
        }

        /// <summary>
        /// On failure it shows a message and leaves BelID and the labels as they were. On success
        /// it stores the ID, possibly rewritten by the lookup through ref, in BelID and label4, and
        /// the matchcode in label5. The other values filled by the lookup are not used.
        /// </summary>
        private bool initFA(int faBelID)
        {
            string matchcode = "";
            string artikelnummer = "";
            int auspraegungid = 0;
            decimal sollmenge = 0;
            decimal istmenge = 0;
            int platzID = 0;

            bool istOkay = getPPSFaBelegKopf(ref faBelID, ref matchcode, ref artikelnummer, ref auspraegungid, ref sollmenge, ref istmenge, ref platzID);
            if (!istOkay)
            {
                Messages.ZeigeMeldung(5242);
                return istOkay;
            }

            BelID = faBelID;
            label4.Text = faBelID.ToString();
            label5.Text = matchcode;

            return istOkay;
        }

        /// <summary>
        /// Returns false without a message when the configuration is offline. Otherwise it shows
        /// the wait cursor around the lookup, and a null table gives a message and false, so initFA
        /// then shows its own message as well.
        /// </summary>
        private bool getPPSFaBelegKopf(ref int faBelID, ref string matchcode, ref string artikelnummer, ref int auspraegungID, ref decimal sollmenge, ref decimal istmenge, ref int platzId)
        {
            bool istOkay = true;
            if (!_dbManager.Konfiguration.Settings.Online)
            {
                return false;
            }

            Cursor.Current = Cursors.WaitCursor;

            DataTable dt = _session.aktuellerBeleg.GetFertigungsauftrag(ref faBelID, ref matchcode, ref artikelnummer, ref auspraegungID, ref sollmenge, ref istmenge, ref platzId);
            Cursor.Current = Cursors.Default;
            if (dt == null)
            {
                istOkay = false;
                Messages.ZeigeMeldung(5208);
            }
            return istOkay;
        }

        /// <summary>
        /// Ruft initFA auf, wenn Feld <c>Eingabe</c> Enter-Taste gedrückt wird.
        /// Ist das Eingabefeld leer, dann wird der Dialog mit OK geschlossen, wenn
        /// das Lablefeld <c>Matchcode</c> gefüllt ist.
        /// </summary>
        public void txtEingabe_KeyPress(Object sender, EventArgs e)
        {
            // The handler is attached as a KeyPressEventHandler, so the cast always succeeds.
            KeyPressEventArgs evt = (KeyPressEventArgs)e;

            if (evt.KeyChar != 13) return;

            // Confirms only when the field is empty and a previous Enter has already loaded an
            // order.
            if (txtEingabe.Text.Trim() == string.Empty &&
                label5.Text != "" && BelID != 0)
            {
                btnOK_Click(this.imgOK, null);
                return;
            }

            // Cleared first so values from an earlier lookup cannot be confirmed if this one
            // fails.
            BelID = 0;
            label4.Text = "";
            label5.Text = "";

            try
            {
                // int.Parse throws on letters, empty text or a value beyond Int32, which lands in
                // the catch below. For example, "  42 " gives 42, while "12a" clears the field and
                // shows a message.
                int iBelID = int.Parse(txtEingabe.Text.Trim());
                this.initFA(iBelID);

                // The lookup failed, but a nonzero number was typed: the typed ID is accepted and
                // the dialog closes with OK anyway.
                if (label5.Text == "" && BelID == 0 && iBelID != 0)
                {
                    BelID = iBelID;
                    btnOK_Click(this.imgOK, null);
                }
                else
                {
                    // Overwrites any ID returned by the lookup with the typed number and clears
                    // the field for the confirming Enter.
                    BelID = iBelID;
                    txtEingabe.Text = "";
                }
            }
            catch
            {
                txtEingabe.Text = "";
                Messages.ZeigeMeldung(407);
            }
        }

        /// <summary>
        /// Prüfen, ob es ein ganzzahliger Format ist. 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void txtEingabe_Validating(Object sender, CancelEventArgs e)
        {
            // Empty text passes, so the user can leave the field without a value.
            if (txtEingabe.Text == string.Empty)
            {
                return;
            }

            try
            {
                // Parsed only to test the format; the result is discarded.
                int iBelID = int.Parse(txtEingabe.Text.Trim());
            }
            catch
            {
                // Cancel keeps the focus in the text box until valid input is given.
                e.Cancel = true;
                txtEingabe.Text = "";
                Messages.ZeigeMeldung(407);
            }
        }

        /// <summary>
        /// Schließe Dialog. Zurück zum Hauptmenü
        /// </summary>
        private void btnAbbrechen_Click(Object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Schließe Dialog. Zeige die eingelesenen Positionen.
        /// </summary>
        private void btnOK_Click(Object sender, EventArgs e)
        {
            // DialogResult is set before Close, so the caller's ShowDialog returns OK.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
