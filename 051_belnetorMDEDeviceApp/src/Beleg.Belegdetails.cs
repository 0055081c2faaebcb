/*
 * Drives the document-details dialog of a Beleg and several lookups around it. InitInfoFields
 * builds a one-row DataRow (DinamischFelder) whose two columns come from the document type's
 * info-field expressions. InitBelegdeteilsInfoFilds shows that row in the dialog and
 * SetBelegdeteilsInfoFilds writes edits back, so InitInfoFields has to run first. Other methods
 * fill the dialog's header labels and list view from BelPosList and its component sub-lists,
 * prompt for production-order numbers, query production orders and their positions, and copy
 * values from a matching open position of the session's target document (Sesion.Sollbeleg) onto a
 * scanned position. The remaining helpers count saveable positions, collect article numbers per
 * storage place and check for parked documents on this machine.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Windows.Forms;
using belnetor.MDE.Shared;
using belnetor.MDE.Device.App;

namespace belnetor.MDE.Device.App
{
    public partial class Beleg
    {
        /// <summary>
        /// Both info rows start hidden and empty, so a null DinamischFelder or a document type
        /// without info fields leaves nothing from an earlier call on screen.
        /// </summary>
        internal void InitBelegdeteilsInfoFilds(frmBelegdetails Belegdetails)
        {
            // set invisible
            Belegdetails.lbl1.Visible = false;
            Belegdetails.txt1.Visible = false;
            Belegdetails.txt1.Text = "";
            Belegdetails.lbl2.Visible = false;
            Belegdetails.txt2.Visible = false;
            Belegdetails.txt2.Text = "";

            if (DinamischFelder == null)
                return;
            // Any exception is swallowed, for instance one from a missing column index, and
            // controls already made visible stay visible.
            try
            {
                // InitInfoFields names a column NOTHING when its info field has no expression, so
                // that slot stays hidden; index 0 and 1 map to info field 1 and 2 in the order
                // InitInfoFields selects them.
                if (DinamischFelder.Table.Columns[0].ColumnName != "NOTHING")
                {
                    Belegdetails.lbl1.Visible = true;
                    Belegdetails.lbl1.Text = Belegart.InfoLabel1;
                    Belegdetails.txt1.Visible = true;
                    Belegdetails.txt1.Enabled = Belegart.IstInfoField1Aenderbar;
                    // A DBNull value, as in a row nobody has filled yet, is shown as empty text.
                    Belegdetails.txt1.Text = DinamischFelder.IsNull(0) ? "" : DinamischFelder[0].ToString();
                }

                if (DinamischFelder.Table.Columns[1].ColumnName != "NOTHING")
                {
                    Belegdetails.lbl2.Visible = true;
                    Belegdetails.lbl2.Text = Belegart.InfoLabel2;
                    Belegdetails.txt2.Visible = true;
                    Belegdetails.txt2.Enabled = Belegart.IstInfoField2Aenderbar;
                    Belegdetails.txt2.Text = DinamischFelder.IsNull(1) ? "" : DinamischFelder[1].ToString();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Copies the dialog's two text boxes into DinamischFelder. A slot is written only when its
        /// text is non-empty and the document type marks it editable, so clearing a box never
        /// clears a stored value.
        /// </summary>
        internal void SetBelegdeteilsInfoFilds(frmBelegdetails Belegdetails)
        {
            object o;
            bool Wiederholen = false;
            DialogResult Dialog;

            if ((Belegdetails.txt1.Text != "") && (Belegart.IstInfoField1Aenderbar == true))
            {
                // Assigning the string to a typed DataRow column can throw when the text does not
                // convert, e.g. "abc" into an integer column. The catch then reopens the dialog
                // with the text selected and repeats as long as the user confirms with OK; any
                // other dialog result ends the loop and leaves the slot as it was.
                do
                {
                    try
                    {
                        // Reset at the top of each pass so that a successful assignment after a
                        // retry ends the loop.
                        Wiederholen = false;
                        o = Belegdetails.txt1.Text;
                        DinamischFelder[0] = o;
                    }
                    catch (System.Exception ex)
                    {
                        string meldung = Messages.MeldungString(407);
                        MessageBox.Show(meldung + "\n" + ex.Message, "belnetor MDE");
                        Wiederholen = true;
                        Belegdetails.txt1.SelectAll();
                        Belegdetails.txt1.Focus();
                        // ShowDialog blocks until the dialog closes again; its result decides
                        // whether to retry, and the next pass reads the text fresh from txt1.
                        Belegdetails.ShowDialog();
                        Dialog = Belegdetails.DialogResult;
                        if (Dialog != DialogResult.OK)
                            Wiederholen = false;
                    }
                } while (Wiederholen == true);
            }

            if ((Belegdetails.txt2.Text != "") && (Belegart.IstInfoField2Aenderbar == true))
            {
                do
                {
                    try
                    {
                        Wiederholen = false;
                        o = Belegdetails.txt2.Text;
                        DinamischFelder[1] = o;
                    }
                    catch (System.Exception ex)
                    {
                        // The second slot reports only the exception text, without message 407,
                        // but follows the same retry rule as the first.
                        MessageBox.Show(ex.Message);
                        Wiederholen = true;
                        Belegdetails.txt2.SelectAll();
                        Belegdetails.txt2.Focus();
                        Belegdetails.ShowDialog();
                        Dialog = Belegdetails.DialogResult;
                        if (Dialog != DialogResult.OK)
                            Wiederholen = false;
                    }
                } while (Wiederholen == true);
            }
        }

        
        /// <summary>
        /// Sets up three detail columns in the order article number, quantity, description, which
        /// is the order in which BelegdetailsAddPositionInListView adds item text and sub-items.
        /// </summary>
        private void BelegdetailsInitializelstView(frmBelegdetails Belegdetails)
        {
            //Ueberschriften
            string strArtikel = Tools.Pad("", 8);
            string strKommentar = Tools.Pad("", 77);
            string strMenge = Tools.Pad("", 60);

            Belegdetails.lstView.View = View.Details;
            Belegdetails.lstView.CheckBoxes = false;
            Belegdetails.lstView.FullRowSelect = true;
            // A width of -2 makes WinForms size each column to its header text, so the header
            // strings from Tools.Pad set the starting widths; the quantity column is
            // right-aligned.
            Belegdetails.lstView.Columns.Add(strArtikel, -2, HorizontalAlignment.Left);
            Belegdetails.lstView.Columns.Add(strMenge, -2, HorizontalAlignment.Right);
            Belegdetails.lstView.Columns.Add(strKommentar, -2, HorizontalAlignment.Left);
        }

        /// <summary>
        /// Overwrites the account label for purchase or sales documents whose recipient is numeric,
        /// and for inventory documents; every other case keeps the label's current text.
        /// BelegdetailsFillBeleginfo also writes lblBelNum, so whichever of the two runs later
        /// decides what is shown.
        /// </summary>
        private void BelegdetailsChangeControls(frmBelegdetails frm)
        {
            if (!Belegart.IstInventur)
            {
                if ((Belegart.IstEKBeleg || Belegart.IstVKBeleg) && Tools.IsNumber(Empfaenger.Trim()))
                {
                    frm.lblBelNum.Text = Tools.Pad("", 19);
                }
            }
            else if (Belegart.IstInventur)
            {
                frm.lblBelNum.Text = Tools.Pad("", 46);
            }
        }

        /// <summary>
        /// Titles the form with the document type name and shows the recipient. A non-numeric
        /// recipient is treated as an account and its Matchcode is looked up in KHKKontokorrent for
        /// the current client; a numeric one is shown as it is and the matchcode label is left
        /// untouched.
        /// </summary>
        private void BelegdetailsFillBeleginfo(frmBelegdetails frm)
        {
            frm.Text = Belegart.Bezeichnung;
            if (!Empfaenger.Equals(""))
            {
                if (!Tools.IsNumber(Empfaenger.Trim()))
                {
                    string filter = " WHERE Mandant = " + _mandant.MandantID + " AND Kto = " + Tools.Str2Sql(Empfaenger);
                    frm.lblBelNum.Text = Empfaenger;
                    frm.lblBelMatchcode.Text = (string)_mandant.vntLookup("Matchcode", "KHKKontokorrent", filter, string.Empty);
                }
                else
                    frm.lblBelNum.Text = Empfaenger;
            }
            else
                frm.lblBelNum.Text = "";
        }

        /// <summary>
        /// Fills the list view with each saveable position followed by its saveable components, in
        /// list order. A component is added even when its parent is not saveable, so the row count
        /// equals GetAnzahlPositionen, which applies the same rules.
        /// </summary>
        private void BelegdetailsLoadBelegInList(frmBelegdetails Belegdetails)
        {
            BelegPosition Pos;
            // Schleife ueber alle Belegpositionen in der Liste
            Cursor.Current = Cursors.WaitCursor;
            for (int k = 0; k < BelPosList.Count; k++)
            {
                Pos = (BelegPosition)BelPosList[k];
                // Artikelposition ------------------------
                if (Pos.SaveZulassig)
                {
                    BelegdetailsAddPositionInListView(Belegdetails, Pos);
                }
                // Alle Komponenten des Artikels ----------
                for (int m = 0; m < Pos.BelPosSubPosListe.Count; m++)
                {
                    BelegPosition PosKomp;
                    PosKomp = (BelegPosition)Pos.BelPosSubPosListe[m];
                    if (PosKomp.SaveZulassig)
                    {
                        BelegdetailsAddPositionInListView(Belegdetails, PosKomp);
                    }
                }
            }
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Adds one row: the article number as item text, then Menge.ToString() and then
        /// Bezeichnung1, matching the column order set in BelegdetailsInitializelstView.
        /// </summary>
        private void BelegdetailsAddPositionInListView(frmBelegdetails Belegdetails, BelegPosition BelPos)
        {
            string artikelnummer;
            string bez1;
            string menge;

            System.Windows.Forms.ListViewItem ListItem = new System.Windows.Forms.ListViewItem();

            artikelnummer = BelPos.Artikelnummer;
            bez1 = BelPos.Bezeichnung1;
            menge = BelPos.Menge.ToString();
            ListItem.Text = artikelnummer;
            ListItem.SubItems.Add(menge);
            ListItem.SubItems.Add(bez1);
            Belegdetails.lstView.Items.Add(ListItem);
        }

        /// <summary>
        /// Lets the user pick a recipient account in frmEmpfaenger. The out values stay empty and
        /// zero unless the dialog closes with OK, so an empty konto tells the caller nothing was
        /// chosen; the form is disposed either way.
        /// </summary>
        private void GetEmpfaenger(string kontoart, out string konto, out string matchcode, out int faBelID)
        {
            konto = string.Empty;
            matchcode = string.Empty;
            faBelID = 0;
            frmEmpfaenger frm = new frmEmpfaenger(kontoart, Belegart, _dbManager, _mandant);
            frm.ShowDialog();
            if (frm.DialogResult == DialogResult.OK)
            {
                konto = frm.Konto;
                matchcode = frm.Matchcode;
                faBelID = frm.FaBelID;
            }
            frm.Dispose();
        }
        
        /// <summary>
        /// Asks for a production-order number in frmInput until the entry parses as an integer or
        /// the user cancels. A successful parse ends the loop, so Cancel can only happen before any
        /// success and then returns 0.
        /// </summary>
        public int GetFertigungsauftragID()
        {
            bool wiederholen = true;
            int faBelID = 0;
            string returnValue;

            // Dialogform
            frmInput frm = new frmInput();

            frm.Text = Belegart.Bezeichnung;
            frm.lblInfo.Text = Tools.Pad("", 34);

            while (wiederholen)
            {
                // nach dem durchlauf setze die wiederholen nach false
                wiederholen = false;
                // The input box is cleared before each showing, so a rejected entry is not shown
                // again.
                frm.txtEingabe.Text = "";
                frm.ShowDialog();

                // Only Cancel ends the prompt without a value; any other way of closing counts as
                // an entry and is validated.
                if (frm.DialogResult != DialogResult.Cancel)
                {
                    returnValue = frm.ReturnValue;
                    // ist eine zahl
                    if (Tools.IsNumber(returnValue))
                    {
                        try
                        {
                            // Text that Tools.IsNumber accepts can still fail here, e.g. a value
                            // above 2147483647, so the parse error is caught and the prompt
                            // repeats with message 407.
                            faBelID = System.Int32.Parse(returnValue);
                        }
                        catch
                        {
                            Messages.ZeigeMeldung(407); //Falsche Eingabe
                            wiederholen = true;
                        }
                    }
                    else
                    {
                        Messages.ZeigeMeldung(407); //Falsche Eingabe
                        wiederholen = true;
                    }
                }
            }
            frm.Dispose();
            return faBelID;
        }

        /// <summary>
        /// Same prompt loop as GetFertigungsauftragID, for a position number and with a fixed
        /// caption; Cancel returns 0.
        /// </summary>
        public int GetFertigungsauftragPositionID()
        {
            bool wiederholen = true;
            int PosID = 0;
            string returnValue;

            // Dialogform
            frmInput frm = new frmInput();

            frm.Text = "FA-Position";
            frm.lblInfo.Text = "FA-Position";

            while (wiederholen)
            {
                // nach dem durchlauf setze die wiederholen nach false
                wiederholen = false;
                frm.txtEingabe.Text = "";
                frm.ShowDialog();

                if (frm.DialogResult != DialogResult.Cancel)
                {
                    returnValue = frm.ReturnValue;
                    // ist eine zahl
                    if (Tools.IsNumber(returnValue))
                    {
                        try
                        {
                            PosID = System.Int32.Parse(returnValue);
                        }
                        catch
                        {
                            Messages.ZeigeMeldung(407); //Falsche Eingabe    
                            wiederholen = true;
                        }
                    }
                    else
                    {
                        Messages.ZeigeMeldung(407); //Falsche Eingabe
                        wiederholen = true;
                    }
                }
            }
            frm.Dispose();
            return PosID;
        }

        /// <summary>
        /// Loads an open, unlocked production order by BelID for the current client and hands its
        /// values back through the ref parameters. A non-empty artikelnummer also narrows the query
        /// to that article and auspraegungID. Rows are grouped by order, article, variant and place
        /// with Sollmenge and Istmenge summed, and only the first row is read back.
        /// </summary>
        public DataTable GetFertigungsauftrag(ref int faBelID, ref string matchcode, ref string artikelnummer, ref int auspraegungID, ref decimal sollmenge, ref decimal istmenge, ref int platzID)
        {
            // READUNCOMMITTED lets SQL Server read without waiting on write locks, so rows from
            // transactions not yet committed can be included.
            string sSql = "SELECT BelID, Matchcode, Artikelnummer, AuspraegungID, SUM(Sollmenge), SUM(Istmenge), PlatzID FROM KHKPpsFaBelege WITH(READUNCOMMITTED) " +
                "WHERE BelID = " + faBelID + " AND Mandant = " + MandantID +
                " AND IstBeendet = 0 AND IstGesperrt = 0";

            if (artikelnummer != string.Empty)
                sSql += " AND Artikelnummer = " + Tools.Str2Sql(artikelnummer) + " AND AuspraegungID = " + auspraegungID;

            sSql += " GROUP BY BelID, Matchcode, Artikelnummer, AuspraegungID, PlatzID";

            // These five are reset after the query text has been built from the incoming values; a
            // null or empty result returns them as 0 or empty, while matchcode and istmenge keep
            // the caller's values.
            faBelID = 0;
            artikelnummer = string.Empty;
            auspraegungID = 0;
            sollmenge = 0;
            platzID = 0;
            DataTable result = _dbManager.GetDataTableFromPublisher(sSql, "KHKPpsFaBelege");
            if (result == null)
                return result;

            if (result.Rows.Count == 0)
                return result;

            faBelID = (int)result.Rows[0][0];
            matchcode = result.Rows[0].IsNull(1) ? "" : (string)result.Rows[0][1];
            artikelnummer = (string)result.Rows[0][2];
            auspraegungID = (int)result.Rows[0][3];
            // Matchcode, the two sums and PlatzID may be DBNull and then fall back to empty or 0;
            // e.g. a group whose Istmenge values are all NULL sums to NULL and yields istmenge 0.
            sollmenge = result.Rows[0].IsNull(4) ? (decimal)0 : (decimal)result.Rows[0][4];
            istmenge = result.Rows[0].IsNull(5) ? (decimal)0 : (decimal)result.Rows[0][5];
            platzID = result.Rows[0].IsNull(6) ? 0 : (int)result.Rows[0][6];
            return result;
        }

        /// <summary>
        /// Sums Sollmenge and Istmenge over the positions of order faBelID that use resource
        /// ressourceNummer with variant auspraegungID, and returns the totals together with the
        /// matched keys through the ref parameters.
        /// </summary>
        public void FertigungsauftragPositionAnfordern(ref int faBelID, ref string ressourceNummer, ref int auspraegungID, ref decimal sollmenge, ref decimal istmenge)
        {
            string sSql2 = "SELECT BelID,RessourceNummer,AuspraegungID,SUM(Sollmenge),SUM(Istmenge) FROM KHKPpsFaBelegePositionen WITH(READUNCOMMITTED) " +
                "WHERE BelID = " + faBelID +
                " AND Mandant = " + MandantID +
                " AND RessourceNummer = " + Tools.Str2Sql(ressourceNummer) +
                " AND AuspraegungID = " + auspraegungID +
                " GROUP BY BelID,RessourceNummer,AuspraegungID";

            DataSet ds2 = _dbManager.GetDataSetFromPublisher(sSql2, "KHKPpsFaBelegePositionen");
            // When no position matches, the keys and sollmenge are reset so the caller can test
            // faBelID for 0; istmenge keeps its incoming value.
            if ((ds2 != null) && (ds2.Tables[0].Rows.Count > 0))
            {
                faBelID = (int)ds2.Tables[0].Rows[0][0];
                ressourceNummer = (string)ds2.Tables[0].Rows[0][1];
                auspraegungID = (int)ds2.Tables[0].Rows[0][2];
                sollmenge = (decimal)ds2.Tables[0].Rows[0][3];
                istmenge = (decimal)ds2.Tables[0].Rows[0][4];
            }
            else
            {
                faBelID = 0;
                ressourceNummer = string.Empty;
                auspraegungID = 0;
                sollmenge = 0;
            }
        }
        
        /// <summary>
        /// Returns the Menge of the first matching position ordered by BelPosID rather than a
        /// total; e.g. if positions 5 and 7 match, position 5's Menge is returned. When none match,
        /// the keys are reset and menge stays unchanged.
        /// </summary>
        public void FertigungsauftragPositionAnfordern(ref int faBelID, ref string ressourceNummer, ref int auspraegungID, ref decimal menge)
        {
            string sSql2 = "SELECT TOP(1) BelID,RessourceNummer,AuspraegungID, Menge FROM KHKPpsFaBelegePositionen WITH(READUNCOMMITTED) " +
                "WHERE BelID = " + faBelID +
                " AND Mandant = " + MandantID +
                " AND RessourceNummer = " + Tools.Str2Sql(ressourceNummer) +
                " AND AuspraegungID = " + auspraegungID +
                " ORDER BY BelPosID";

            DataSet ds2 = _dbManager.GetDataSetFromPublisher(sSql2, "KHKPpsFaBelegePositionen");
            if ((ds2 != null) && (ds2.Tables[0].Rows.Count > 0))
            {
                faBelID = (int)ds2.Tables[0].Rows[0][0];
                ressourceNummer = (string)ds2.Tables[0].Rows[0][1];
                auspraegungID = (int)ds2.Tables[0].Rows[0][2];
                menge = (decimal)ds2.Tables[0].Rows[0][3];
            }
            else
            {
                faBelID = 0;
                ressourceNummer = string.Empty;
                auspraegungID = 0;
            }
        }
              
        /// <summary>
        /// copy values
        /// </summary>
        /// <param name="belPos"></param>
        /// <param name="sollBelPos"></param>
        public void CopyValuesFromSollPosition(BelegPosition belPos, out BelegPosition sollBelPos)
        {
            // Links belPos to an open position of the session's target document and copies its
            // master, price and quantity-rule data onto it. Each guard returns early with
            // sollBelPos null: the document type is not target-based, the target is absent or not
            // loaded, or the article and variant do not occur in it.
            sollBelPos = null;
            if (this.Belegart.IstSollBeleg == false)
                return;
            if (Sesion.Sollbeleg == null)
                return;
            if (Sesion.Sollbeleg.IsInitialize == false)
                return;
            if (Sesion.Sollbeleg.IstArtikelInBelegExist(belPos.Artikelnummer, belPos.AuspraegungID) == false)
                return;

            // A nonzero ReferenzBelPosStID on belPos's first reference is passed to the lookup as
            // posStueckID; otherwise null is passed.
            int? posStueckID = null;
            if (belPos.BelPosReferenzListe.Count > 0 && belPos.BelPosReferenzListe[0].ReferenzBelPosStID != 0)
                posStueckID = belPos.BelPosReferenzListe[0].ReferenzBelPosStID;

            // The resource-aware overload is used as soon as this document or the target has a
            // ResourcePosition; the plain lookup by article, variant and posStueckID is used only
            // when both are null.
            if (this.ResourcePosition == null && Sesion.Sollbeleg.ResourcePosition == null)
                sollBelPos = Sesion.Sollbeleg.GetOffneneBelegposition(this, belPos.Artikelnummer, belPos.AuspraegungID, posStueckID);
            else
                sollBelPos = Sesion.Sollbeleg.GetOffneneBelegposition(this, this.ResourcePosition, Sesion.Sollbeleg.ResourcePosition, belPos.Artikelnummer, belPos.AuspraegungID, posStueckID);
            // With no open target position nothing is copied and belPos stays as it was.
            if (sollBelPos == null)
                return;

            // When the document type enables suggestions and the target holds a suggested position
            // for the same article and variant, that suggestion replaces the position just found.
            if (this.Belegart.VorschlagSollPosition != 0)
                if (Sesion.Sollbeleg.PositionSollVorschlag != null)
                    if (belPos.Artikelnummer == Sesion.Sollbeleg.PositionSollVorschlag.Artikelnummer && belPos.AuspraegungID == Sesion.Sollbeleg.PositionSollVorschlag.AuspraegungID)
                        sollBelPos = Sesion.Sollbeleg.PositionSollVorschlag;

            // From here on belPos takes its values from sollBelPos, AuspraegungID included; the
            // out parameter and ReferenzBelegPositionSoll point to the same target position
            // object.
            belPos.ReferenzBelegPositionSoll = sollBelPos;
            belPos.Matchcode = sollBelPos.Matchcode;
            belPos.AuspraegungID = sollBelPos.AuspraegungID;
            belPos.Bezeichnung1 = sollBelPos.Bezeichnung1;
            belPos.Bezeichnung2 = sollBelPos.Bezeichnung2;
            belPos.Mengeneinheit = sollBelPos.Mengeneinheit;
            belPos.Einzelpreis = sollBelPos.Einzelpreis;
            belPos.Rabatt = sollBelPos.Rabatt;
            belPos.RabattBetrag = sollBelPos.RabattBetrag;
            belPos.Gesamtpreis = sollBelPos.Gesamtpreis;
            belPos.Nachweispflicht = sollBelPos.Nachweispflicht;
            belPos.Chargenpflicht = sollBelPos.Chargenpflicht;
            belPos.SollbelegBelPosId = sollBelPos.MdeBelPosID;
            belPos.FarbeID = sollBelPos.FarbeID;
            belPos.MdeBelPosStID = sollBelPos.MdeBelPosStID;
            belPos.MengeFaktor = sollBelPos.MengeFaktor;
            belPos.IstErsatzartikel = sollBelPos.IstErsatzartikel;
            belPos.BelegPositionFeldAnzeigeUnterBezeichnung2 = sollBelPos.BelegPositionFeldAnzeigeUnterBezeichnung2;

            // Mengenoperation und Abweichung
            belPos.MengeArt = sollBelPos.MengeArt;
            belPos.MengeBasisMin = sollBelPos.MengeBasisMin;
            belPos.MengeBasisMax = sollBelPos.MengeBasisMax;
            belPos.StuecklistenTyp = sollBelPos.StuecklistenTyp;
            belPos.MengeUmrechnung = sollBelPos.MengeUmrechnung;
            belPos.MengeNKS = sollBelPos.MengeNKS;
            belPos.MengeBasiseinheit = sollBelPos.MengeBasiseinheit;
            belPos.MengeBasisNKS = sollBelPos.MengeBasisNKS;

            // beim kopieren der Position kommt die Userfelder der sollPosition automatisch in der PositionBlatt Position

            if ((sollBelPos.UserFeldes != null) && (sollBelPos.UserFeldes.FieldsList.Count > 0))
            {
                for (int i = 0; i < sollBelPos.UserFeldes.FieldsList.Count; i++)
                {
                    UserFeldes.UserField f = (UserFeldes.UserField)sollBelPos.UserFeldes.FieldsList[i];

                    if (f.Name != string.Empty)
                    {
                        if ((f.Value != null) && (f.Value.ToString() != string.Empty))
                        {
                            belPos.UserFeldes.SetValue(f.Name, f.Value);
                        }
                    }
                }
            }

            // Reference data is only copied when the target line's first reference has no
            // ReferenzBelPosID of its own. This writes into belPos.BelPosReferenzListe[0], so
            // it is skipped when belPos holds no reference entry.
            if (belPos.BelPosReferenzListe.Count > 0 && sollBelPos.BelPosReferenzListe.Count > 0 && sollBelPos.BelPosReferenzListe[0].ReferenzBelPosID == 0)
            {
                belPos.BelPosReferenzListe[0].VorPosID = sollBelPos.BelPosReferenzListe[0].VorPosID;
                belPos.BelPosReferenzListe[0].Kostenstelle = sollBelPos.BelPosReferenzListe[0].Kostenstelle;
                belPos.BelPosReferenzListe[0].Kostentraeger = sollBelPos.BelPosReferenzListe[0].Kostentraeger;
                belPos.BelPosReferenzListe[0].ReferenzBelID = sollBelPos.BelPosReferenzListe[0].ReferenzBelID;
                belPos.BelPosReferenzListe[0].Referenznummer = sollBelPos.BelPosReferenzListe[0].Referenznummer;
                belPos.BelPosReferenzListe[0].ReferenzTyp = sollBelPos.BelPosReferenzListe[0].ReferenzTyp;
                belPos.BelPosReferenzListe[0].ReferenzBelPosStID = sollBelPos.BelPosReferenzListe[0].ReferenzBelPosStID;
            }
        }

        /// <summary>
        /// copy values
        /// </summary>
        /// <param name="belPos"></param>
        /// <param name="vorPosIDSoll"></param>
        /// <param name="sollBelPos"></param>
        public void CopyValuesFromSollPosition(BelegPosition belPos, int vorPosIDSoll, out BelegPosition sollBelPos)
        {
            // Same guards and copying as the other overload, but the target position must also
            // contain vorPosIDSoll according to IstVorPosIDExist. Unlike the other overload it
            // does not apply the suggested position, does not copy RabattBetrag, StuecklistenTyp
            // or the display setting, and assigns the target's UserFeldes object itself instead of
            // copying values.
            sollBelPos = null;
            if (this.Belegart.IstSollBeleg == false)
                return;
            if (Sesion.Sollbeleg == null)
                return;
            if (Sesion.Sollbeleg.IsInitialize == false)
                return;
            if (Sesion.Sollbeleg.IstArtikelInBelegExist(belPos.Artikelnummer, belPos.AuspraegungID) == false)
                return;

            int? posStueckID = null;
            if (belPos.BelPosReferenzListe.Count > 0 && belPos.BelPosReferenzListe[0].ReferenzBelPosStID != 0)
                posStueckID = belPos.BelPosReferenzListe[0].ReferenzBelPosStID;

            // The current document's BlatternIndex is saved here and restored after the search, so
            // stepping through candidates leaves it as it was for later calls.
            int indexSave = Sesion.aktuellerBeleg.BlatternIndex;

            // beim temp laden bleibt der Index BlatternIndex, bei doppel scan muss er auf null gesetzt werden
            for (int j = 0; j < Sesion.Sollbeleg.dtBelegePositionen.Rows.Count * 2; j++)
            {
                if (this.ResourcePosition == null && Sesion.Sollbeleg.ResourcePosition == null)
                    sollBelPos = Sesion.Sollbeleg.GetOffneneBelegposition(this, belPos.Artikelnummer, belPos.AuspraegungID, posStueckID);
                else
                    sollBelPos = Sesion.Sollbeleg.GetOffneneBelegposition(this, this.ResourcePosition, Sesion.Sollbeleg.ResourcePosition, belPos.Artikelnummer, belPos.AuspraegungID, posStueckID);

                // setzte BlatternIndex auf 0, damit die aktuelle sollposition nochmal vergliechen wird. Siebeispielsweise (BelID = 12511)
                if (Sesion.Sollbeleg.BlatternIndex < 0)
                    Sesion.Sollbeleg.BlatternIndex = 0;

                if (sollBelPos != null)
                {
                    if (sollBelPos.IstVorPosIDExist(vorPosIDSoll) == true)
                        break;
                    else
                    {
                        sollBelPos = null;
                        Sesion.aktuellerBeleg.BlatternIndex++;
                    }
                }
                else
                    break;
            }

            Sesion.aktuellerBeleg.BlatternIndex = indexSave;

            if (sollBelPos == null)
                return;

            belPos.ReferenzBelegPositionSoll = sollBelPos;
            belPos.Matchcode = sollBelPos.Matchcode;
            belPos.AuspraegungID = sollBelPos.AuspraegungID;
            belPos.Bezeichnung1 = sollBelPos.Bezeichnung1;
            belPos.Bezeichnung2 = sollBelPos.Bezeichnung2;
            belPos.Mengeneinheit = sollBelPos.Mengeneinheit;
            belPos.Einzelpreis = sollBelPos.Einzelpreis;
            belPos.Rabatt = sollBelPos.Rabatt;
            belPos.Gesamtpreis = sollBelPos.Gesamtpreis;
            belPos.Nachweispflicht = sollBelPos.Nachweispflicht;
            belPos.Chargenpflicht = sollBelPos.Chargenpflicht;
            belPos.SollbelegBelPosId = sollBelPos.MdeBelPosID;
            belPos.FarbeID = sollBelPos.FarbeID;
            belPos.MdeBelPosStID = sollBelPos.MdeBelPosStID;
            belPos.MengeFaktor = sollBelPos.MengeFaktor;
            belPos.IstErsatzartikel = sollBelPos.IstErsatzartikel;

            // Mengenoperation und Abweichung
            belPos.MengeArt = sollBelPos.MengeArt;
            belPos.MengeBasisMin = sollBelPos.MengeBasisMin;
            belPos.MengeBasisMax = sollBelPos.MengeBasisMax;
            belPos.MengeUmrechnung = sollBelPos.MengeUmrechnung;
            belPos.MengeNKS = sollBelPos.MengeNKS;
            belPos.MengeBasiseinheit = sollBelPos.MengeBasiseinheit;
            belPos.MengeBasisNKS = sollBelPos.MengeBasisNKS;
            // belPos now shares the target's UserFeldes instance, so later changes made through
            // either position show up in both.
            belPos.UserFeldes = sollBelPos.UserFeldes;
        }

        /// <summary>
        /// Loads the inventory document with a null argument and returns the ZaehllisteID from
        /// _ivBeleg, or 0 when loading did not initialize it.
        /// </summary>
        private int GetKHKIVBelegeZaehllisteIDDialog()
        {
            int result = 0;
            this.KHKIVBeleg.LoadIVBelege(null);
            if (this.KHKIVBeleg.IsInitialize == true)
                result = _ivBeleg.ZaehllisteID;
            return result;
        }

        /// <summary>
        /// Builds DinamischFelder, the one-row holder for the two info fields. The SELECT lists
        /// InfoField1 and InfoField2 as given, or "0 as NOTHING" for an empty one; e.g. InfoField1
        /// "Feld1" with an empty InfoField2 gives "SELECT Feld1, 0 as NOTHING FROM abaMdeBelege
        /// KHKKontokorrent".
        /// </summary>
        private void InitInfoFields()
        {
            if (_dbManager == null)
                return;
            if (this.Belegart == null)
                return;
            bool Belegdetails = false;
            string sql = "SELECT ";
            if (this.Belegart.InfoField1 != "")
            {
                Belegdetails = true;
                sql += this.Belegart.InfoField1;
            }
            else               // Spalte1 die Datenquelle
                sql += " 0 as NOTHING";
            if (this.Belegart.InfoField2 != "")
            {
                Belegdetails = true;
                sql += ", " + this.Belegart.InfoField2;
            }
            else            // Spalte2 die Datenquelle
                sql += ", 0 as NOTHING";
            // The table is aliased KHKKontokorrent, so the info-field expressions can qualify
            // their columns with that name.
            sql += " FROM abaMdeBelege KHKKontokorrent";

            // With neither field set no query runs and DinamischFelder becomes null, which
            // InitBelegdeteilsInfoFilds treats as having no info fields.
            if (!Belegdetails)
            {
                DinamischFelder = null;
                return;
            }

            //daten aus DB holen/erzeugen
            DataTable result = _dbManager.GetDataTable(sql, "abaMdeBelege");

            // Only the result's schema is used: NewRow gives a detached row with those columns,
            // and its values stay at the column defaults until SetBelegdeteilsInfoFilds fills
            // them; the fetched rows are not copied in.
            if (result != null)
                DinamischFelder = result.NewRow();
            else
                DinamischFelder = null;

        }
        
        /// <summary>
        /// Reports whether this machine has a parked document of this type, meaning one that is
        /// unprocessed, not in work and scanned in Direkt mode. When offline it returns false
        /// without querying.
        /// </summary>
        public bool IstGeparkteBelegExistiert()
        {
            if (!_dbManager.Konfiguration.Settings.Online)
                return false;

            bool result = false;
            string sql = "SELECT COUNT(*) AS count FROM abaMdeBelege " +
                        " WHERE MachineID = " + Tools.Str2Sql(_dbManager.Konfiguration.MachineID) +
                        " AND MdeBelegkennzeichen = " + Tools.Str2Sql(this.Belegart.Kennzeichen) +
                        " AND IstBearbeitet = 0 AND InBearbeitung IS NULL AND ScanModus = " + (short)ScanModusEnum.Direkt;

            DataTable dt = _dbManager.GetDataTableFromPublisher(sql, "abaMdeBelege");
            if (dt == null)
                return false;
            // COUNT(*) returns one row even when nothing matches, so Rows[0] exists whenever the
            // table is not null.
            int anzahl = (int)dt.Rows[0]["count"];
            if (anzahl > 0)
                result = true;
            return result;
        }

        /// <summary>
        /// Counts saveable positions and saveable components with the same rules as
        /// BelegdetailsLoadBelegInList; e.g. a saveable position with two saveable components plus
        /// an unsaveable position with one saveable component gives 4.
        /// </summary>
        private int GetAnzahlPositionen()
        {
            BelegPosition Pos;
            BelegPosition PosKomp;
            int strichlisteCount = 0;
            for (int position = 0; position < this.BelPosList.Count; position++)
            {
                Pos = (BelegPosition)this.BelPosList[position];
                if (Pos.SaveZulassig)
                    strichlisteCount++;

                //Alle Komponenten des Artikels
                for (int komp = 0; komp < Pos.BelPosSubPosListe.Count; komp++)
                {
                    PosKomp = (BelegPosition)Pos.BelPosSubPosListe[komp];
                    if (PosKomp.SaveZulassig)
                        strichlisteCount++;
                }
            }

            return strichlisteCount;
        }

        /// <summary>
        /// Collects the distinct article numbers of saveable positions and components on storage
        /// place lager, storing each as both key and value; the ContainsKey check keeps a second
        /// position of the same article from throwing on Add.
        /// </summary>
        public Hashtable GetArtikelisteFuerLager(int lager)
        {
            BelegPosition Pos;
            BelegPosition PosKomp;
            Hashtable result = new Hashtable();

            for (int position = 0; position < this.BelPosList.Count; position++)
            {
                Pos = (BelegPosition)this.BelPosList[position];
                if (Pos.SaveZulassig && Pos.LagerplatzID == lager && !result.ContainsKey(Pos.Artikelnummer))
                    result.Add(Pos.Artikelnummer, Pos.Artikelnummer);

                //Alle Komponenten des Artikels
                for (int komp = 0; komp < Pos.BelPosSubPosListe.Count; komp++)
                {
                    PosKomp = (BelegPosition)Pos.BelPosSubPosListe[komp];
                    if (PosKomp.SaveZulassig && PosKomp.LagerplatzID == lager && !result.ContainsKey(PosKomp.Artikelnummer))
                        result.Add(PosKomp.Artikelnummer, PosKomp.Artikelnummer);
                }
            }
            return result;
        }
    }
}
