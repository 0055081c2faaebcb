/*
 * Checks whether the article on one document position can be booked without cutting into stock
 * that other documents have reserved, first for the whole article and then per batch. InitBestand
 * must run first. It loads the reservations, article stock, batch stock and the quantities already
 * scanned for the position's article into DataTable fields, and every check method reads those
 * fields. The public checks branch on whether the current document is a sales document: if so,
 * reservations are matched to the position through VorPosID references, otherwise through a
 * document ID. Each check sums the net reserved quantities and compares them with stock plus
 * scanned quantity, reporting the outcome through out flags. The batch checks also return the
 * names of the failing batches, and a separate dialog lists the reservations that cause a
 * conflict.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;
using Ionic.Zip;
using belnetor.MDE.Shared;
using belnetor.MDE.Interface;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Wraps the reservation checks for a single BelegPosition. InitBestand fills the tables once
    /// and the check methods only read them, so changed reservations or stock become visible only
    /// after another InitBestand call or in a new instance.
    /// </summary>
    class Reservierung
    {
        // #####################################
        // CLASS INTERNAL VARIABLES START

        Session _session;
        /// <summary>
        /// Supplies Artikelnummer, AuspraegungID and Mandant, which filter every query and every
        /// row match. The check methods return with all flags true when it is null, but the queries
        /// started from InitBestand use it directly.
        /// </summary>
        BelegPosition _pos;
        bool _autoSync;
        /// <summary>
        /// First table of the article stock set. Each row's Bestand is rounded to the article's
        /// storage decimals and summed as available stock.
        /// </summary>
        DataTable _dtArtikelBestand;
        /// <summary>
        /// Stock rows with Charge and Menge columns. checkReservierteMengeChargeMitChargeBestand
        /// sums them per batch.
        /// </summary>
        DataTable _dtChargenBestand;
        /// <summary>
        /// First result of the reservation query: one row per article, variant and BelID or
        /// VorPosID, with net quantities (MengeBasis multiplied by ReservierungWirkung).
        /// </summary>
        DataTable _dtReservierungen;
        /// <summary>
        /// Second result of the reservation query: the same grouping plus Charge, with the net base
        /// quantity in a column named Menge.
        /// </summary>
        DataTable _dtReservierungenChargen;
        /// <summary>
        /// Rows already scanned on the current MDE document for this article. Their MengeBasis is
        /// added to stock unless the document type ignores scanned positions.
        /// </summary>
        DataTable _abaTmpMDEGescanntePositionen;       
   
        /// <summary>
        /// True only after InitBestand has loaded every table without an exception, so callers can
        /// test it before running checks.
        /// </summary>
        public bool IsInitialize;
        public bool PositionNichtPruefen;

        // CLASS INTERNAL VARIABLES END
        // #####################################

        // #####################################
        // CLASS CONSTRUCTOR START

        public Reservierung(Session session, BelegPosition pos, bool autoSync)
        {
            // Only stores the references and loads nothing; InitBestand has to be called before
            // any check.
            _session = session;
            _pos = pos;
            _autoSync = autoSync;
        }

        // CLASS CONSTRUCTOR END
        // #####################################

        // #####################################
        // FUNCTIONS START

        public void InitBestand()
        {
            DataSet dsArtikelBestand = null;
            DataSet dsChargenBestand = null;
            DataSet dsReservierungen = null;
            
            // Reset before loading so that any failure below leaves the flag false.
            IsInitialize = false;

            try
            {
                // ReservierungenAnfordern picks the BelID or VorPosID query by document kind, and
                // its two result tables fill both reservation fields.
                dsReservierungen = ReservierungenAnfordern();

                // Both stock loads pass 0 as storage place ID, and only the first table of each
                // returned set is kept.
                dsArtikelBestand = GetLagerBestand(0);
                dsChargenBestand = GetLagerBestandChargen(0);

                _dtReservierungen = dsReservierungen.Tables[0];
                _dtReservierungenChargen = dsReservierungen.Tables[1];
                _dtArtikelBestand = dsArtikelBestand.Tables[0];
                _dtChargenBestand = dsChargenBestand.Tables[0];
                
                _abaTmpMDEGescanntePositionen = GetTmpMDEGescanntePositionen();

                IsInitialize = true;
            }
            catch (Exception ex)
            {
                // On any failure the user sees the synchronisation message and the error is
                // logged. Setting _dtReservierungen to null makes the article-level checks return
                // with both flags true.
                Messages.ZeigeMeldung(Enumerations.MDEMeldungen.RESERVIERUNGEN_SYNCHRONISIEREN);

                string sStackTrace = ex.Message + "\n" + ex.StackTrace;
                Log.Save(sStackTrace); //Log Fehler
                _dtReservierungen = null;
                _dtArtikelBestand = null;
                _dtChargenBestand = null;
            }
        }

        /// <summary>
        /// Queries the reservations that cause a conflict for this article, optionally only for the
        /// given batches, shows them in a list view and returns the dialog's result. The two flags
        /// replace the normal OK/Cancel images with their long variants.
        /// </summary>
        public DialogResult OpenReservierungenVerursacherDialog(bool btnOKLangVisible, bool btnAbbrechenLangVisible, List<string> chargenList, string infoText)
        {
            string sProc = string.Empty;
            string sChargen = string.Empty;

            // Builds a batch filter in which the first non-empty batch opens the WHERE and each
            // further one adds an OR. For ["A", "", "B"] it becomes " WHERE Charge = a OR Charge =
            // b", each value passed through Tools.Str2Sql. A null or all-empty list adds no
            // filter.
            if (chargenList != null)
            {
                for (int i = 0; i < chargenList.Count; i++)
                {
                    string sCharge = chargenList[i];
                    if (string.IsNullOrEmpty(sCharge) == false)
                    {
                        if (sChargen == string.Empty)
                        {
                            sChargen = " WHERE Charge = " + Tools.Str2Sql(sCharge);
                        }
                        else
                        {
                            sChargen = sChargen + " OR Charge = " + Tools.Str2Sql(sCharge);
                        }
                    }
                }
            }
            // The function is called only if an object with that name exists in sysobjects;
            // otherwise the batch returns a single NULL column. The arguments are session ID,
            // Mandant, article, variant and NULL, and the batch filter is appended after the
            // function call.
            sProc = "IF EXISTS (SELECT dbo.sysobjects.name AS Name FROM dbo.sysobjects WHERE (dbo.sysobjects.name = 'abaGetReservierungenVerursacher'))";
            sProc = sProc + " BEGIN ";
            sProc = sProc + " SELECT * FROM abaGetReservierungenVerursacher (" + _session.SessionID.ToString() + "," + _pos.Mandant.ToString() + "," + Tools.Str2Sql(_pos.Artikelnummer) + "," + _pos.AuspraegungID.ToString() + ", NULL)" + sChargen;
            sProc = sProc + " END ";
            sProc = sProc + " ELSE SELECT NULL;";

            // The wait cursor covers the query and the list filling and is reset before the modal
            // dialog opens.
            Cursor.Current = Cursors.WaitCursor;
            DataTable dt = _session.DbManager.GetDataTableFromPublisher(sProc, "abaGetReservierungenVerursacher");

            frmReservierungenVerursacher frm = new frmReservierungenVerursacher();
            frm.Text = "Reservierungen-" + Tools.Str2Sql(_pos.Artikelnummer);
            frm.lstView.View = View.Details;
            frm.lstView.CheckBoxes = false;
            frm.lstView.FullRowSelect = true;
         
            // The five columns are added in the same order in which
            // loadFormReservierungenVerursacherDialog sets the item text and its four subitems;
            // changing one order requires changing the other.
            ColumnHeader chBelegnummer = new ColumnHeader();
            chBelegnummer.Text = "Belegnummer";
            chBelegnummer.TextAlign = HorizontalAlignment.Left;
            chBelegnummer.Width = -2; //automatish breite einstellen
            frm.lstView.Columns.Add(chBelegnummer);

            ColumnHeader chKunde = new ColumnHeader();
            chKunde.Text = "Kunde";
            chKunde.TextAlign = HorizontalAlignment.Left;
            chKunde.Width = -2; //automatish breite einstellen
            frm.lstView.Columns.Add(chKunde);

            ColumnHeader chMenge = new ColumnHeader();
            chMenge.Text = "Menge";
            chMenge.TextAlign = HorizontalAlignment.Left;
            chMenge.Width = -2; //automatish breite einstellen
            frm.lstView.Columns.Add(chMenge);

            ColumnHeader chCharge = new ColumnHeader();
            chCharge.Text = "Charge";
            chCharge.TextAlign = HorizontalAlignment.Left;
            chCharge.Width = -2; //automatish breite einstellen
            frm.lstView.Columns.Add(chCharge);

            ColumnHeader chBearbeiter = new ColumnHeader();
            chBearbeiter.Text = "Bearbeiter";
            chBearbeiter.TextAlign = HorizontalAlignment.Left;
            chBearbeiter.Width = -2; //automatish breite einstellen
            frm.lstView.Columns.Add(chBearbeiter);
            
            // A '|' in the info text marks a line break in the label, so "a|b" shows as two lines.
            infoText = infoText.Replace("|", "\n");
            frm.lblInfo.Text = infoText;
            
            loadFormReservierungenVerursacherDialog(frm, dt);

	        Cursor.Current = Cursors.Default;
       
            // The two flags are checked independently. With both set, both long images are shown
            // and both short images are hidden.
            if (btnOKLangVisible)
            {
                frm.imgOKLang.Visible = true;
                frm.imgOK.Visible = false;
                frm.imgAbbrechen.Visible = false;
            }

            if(btnAbbrechenLangVisible)
            {
                frm.imgAbbrechenLang.Visible = true;
                frm.imgOK.Visible = false;
                frm.imgAbbrechen.Visible = false;
            }
            return frm.ShowDialog();
        }

        /// <summary>
        /// Adds one list item per result row, with the Belegnummer as item text followed by Kunde,
        /// Menge, Charge and Bearbeiter. A null or empty table leaves the list empty, and NULL
        /// cells become empty text or 0.
        /// </summary>
        private void loadFormReservierungenVerursacherDialog(frmReservierungenVerursacher frm, DataTable dt)
        {
            if (dt == null) { return; }
            if (dt.Rows.Count == 0) { return; }

            for (int i = 0; i < dt.Rows.Count; i++)
            {
                DataRow row = dt.Rows[i];
                ListViewItem item = new ListViewItem();
                string sBelegnummer = row.IsNull("Belegnummer") ? "" : (string)row["Belegnummer"];
                string sKunde = row.IsNull("Kunde") ? "" : (string)row["Kunde"];
                Decimal fMenge = row.IsNull("Menge") ? 0 : (decimal)row["Menge"];
                // Charge is read through ToString().Trim(), so padded values display without
                // surrounding spaces.
                string sCharge = row.IsNull("Charge") ? "" : row["Charge"].ToString().Trim();
                string sBearbeiter = row.IsNull("Bearbeiter") ? "" : (string)row["Bearbeiter"];
                                   
                item.Text = sBelegnummer;
                item.SubItems.Add(sKunde);
                item.SubItems.Add(fMenge.ToString("G0"));
                item.SubItems.Add(sCharge);
                item.SubItems.Add(sBearbeiter);

                frm.lstView.Items.Add(item);
            }
        }

        /// <summary>
        /// Both flags start true and can only turn false. gesamteReservierteMenge turns false when
        /// the reservations alone exceed stock; reservierteMenge turns false when the scanned
        /// quantity plus the reservations of other documents exceed it. The IstVKBeleg branch
        /// matches the query chosen in ReservierungenAnfordern, so the table has the VorPosID or
        /// BelID column that the branch reads.
        /// </summary>
        public void CheckReservierungenMenge(out bool reservierteMenge ,out bool gesamteReservierteMenge )
        {
            reservierteMenge = true;
            gesamteReservierteMenge = true;
            if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
            {
                checkReservierungenMengeZuVorPosID(out reservierteMenge, out gesamteReservierteMenge);    
            }
            else
            {
                checkReservierungenMengeZuBelId(out reservierteMenge, out gesamteReservierteMenge);        
            }
        }

        private void checkReservierungenMengeZuBelId(out bool reservierteMenge, out bool gesamteReservierteMenge)
        {
            reservierteMenge = true;
            gesamteReservierteMenge = true;

            // Without reservations or a position there is nothing to compare, so both flags stay
            // true.
            if (_dtReservierungen == null) { return; }
            if (_dtReservierungen.Rows.Count == 0) {return;}
            if (_pos == null) { return; }

            decimal fMengeResZuBelId = 0;
            decimal fMengeRes = 0;           
            decimal fMengeScan = 0;            
            
            // belId is the document whose reservations count as this position's own. For a
            // non-target PPS document that reduces stock (Bestandswirkung -1) and has no
            // reference, the FaBelID is used instead.
            int belId = _pos.ParentBeleg.ReferenzBelID;
            if (belId == 0 && _pos.ParentBeleg.Belegart.IstSollBeleg == false && _pos.ParentBeleg.Belegart.IstPPS &&  _pos.ParentBeleg.Belegart.Bestandswirkung == -1)
            {
                belId = _pos.ParentBeleg.FaBelID;
            }

            // Sums all net reservations of this article and variant in fMengeRes, and those on
            // document belId in fMengeResZuBelId.
            for (int i = 0; i < _dtReservierungen.Rows.Count; i++)
            {
                DataRow row = _dtReservierungen.Rows[i];
                string sArtikelnummer = row.IsNull("Artikelnummer") ? "" : (string)row["Artikelnummer"];
                int iAuspraegungID = row.IsNull("AuspraegungID") ? 0 : (int)row["AuspraegungID"];
               
                if ( sArtikelnummer == _pos.Artikelnummer 
                  && iAuspraegungID == _pos.AuspraegungID ) //Reservierungen auf diesem Artikel
                {                                                          
                    //Menge auf Belegen addieren
                    fMengeRes += row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];

                    // With belId 0 no reservation counts as the position's own, so
                    // fMengeResZuBelId stays 0.
                    int iBelId = row.IsNull("BelID") ? 0 : (int)row["BelID"];
                    if (belId != 0)
                    {
                        if (belId == iBelId)
                        {
                            //Menge auf Aufträgen an diesem beleg. (auftrag) addieren
                            fMengeResZuBelId += row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];
                        }
                    }
                }
            }


            // A net reservation of zero cannot conflict with stock, so both flags stay true.
            if (fMengeRes == 0) { return; }

            decimal fBestand = 0;            
            decimal fBestSumme = 0;

            // Each stock row is rounded before summing; with 2 storage decimals the rows 3.456 and
            // 1.004 give 3.46 + 1.00 = 4.46. Rows with NULL Bestand are skipped.
            for (int i = 0; i < _dtArtikelBestand.Rows.Count; i++)
            {
                DataRow row = _dtArtikelBestand.Rows[i];

                if (row.IsNull("Bestand")) { continue; }
                else
                {
                    fBestand = (decimal)row["Bestand"];
                    fBestand = Decimal.Round(fBestand, (int)_pos.Artikel.DezimalstellenLager);
                    fBestSumme += fBestand;
                }
            }

            if (_session.aktuellerBeleg.Belegart.GescanntePositionenIgnorieren)
            {
                //Es wird geprüft, ob die Reservierungsmenge (alle Reservierungen + die Menge
                //auf der aktuellen Position) die Bestandsmenge überschreitet.
                fMengeScan = _pos.MengeBasis;
            }
            else
            { 
                // Otherwise the scanned quantity is the document's total base quantity for this
                // article and variant.
                fMengeScan = _session.aktuellerBeleg.GetMengeBasis2Artikel(_pos.Artikelnummer, _pos.AuspraegungID);
            }

            // Negative stock is clamped to 0 before GetBasisMenge converts it from the storage
            // unit to the base unit.
            if (fBestSumme < 0) { fBestSumme = 0; }
            fBestSumme = _pos.GetBasisMenge(fBestSumme, Enumerations.MDEMengeArten.MDEMengeArtLager);

            // Quantities already recorded in abaTmpMDEGescanntePositionen for this MDE document
            // are added to the available stock; the helper returns 0 when the document type
            // ignores scanned positions.
            fBestSumme += getGeskenteArtikelMengeBasis();

            if (fMengeRes > fBestSumme) { gesamteReservierteMenge = false; }

            // The position's own reservations are subtracted because the scan uses them. With
            // stock 10, reservations 8 (of which 5 are own) and scan 6: 6 + 8 - 5 = 9, which
            // passes; a scan of 8 gives 11 > 10 and fails. The reservations alone, 8, pass the
            // first test.
            if (fMengeScan + fMengeRes - fMengeResZuBelId > fBestSumme)
            {
                reservierteMenge = false;
            }
        }

        /// <summary>
        /// Sums MengeBasis over every row of the scanned-positions table, which the query already
        /// restricted to this Mandant, MDE document and article. Returns 0 when the table is null
        /// or empty, or when the document type ignores scanned positions.
        /// </summary>
        private decimal getGeskenteArtikelMengeBasis()
        {
            decimal gescanteMenge = 0;

            if (_session.aktuellerBeleg.Belegart.GescanntePositionenIgnorieren) { return gescanteMenge; }

            if (_abaTmpMDEGescanntePositionen == null) { return gescanteMenge; }
            if (_abaTmpMDEGescanntePositionen.Rows.Count == 0) { return gescanteMenge; }

            DataRow row = null;

            for (int i = 0; i < _abaTmpMDEGescanntePositionen.Rows.Count; i++)
            {
                row = _abaTmpMDEGescanntePositionen.Rows[i];
                gescanteMenge += row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];                
            }
            return gescanteMenge;
        }

        /// <summary>
        /// Same sum as getGeskenteArtikelMengeBasis, but only over rows whose trimmed Charge equals
        /// the argument by plain string comparison. A NULL Charge is read as empty and so matches
        /// an empty argument.
        /// </summary>
        private decimal getGeskenteChargeMengeBasis(string charge)
        {                      
            decimal gescanteMenge = 0;

            if (_session.aktuellerBeleg.Belegart.GescanntePositionenIgnorieren) { return gescanteMenge; }

            if (_abaTmpMDEGescanntePositionen == null) { return gescanteMenge; }
            if (_abaTmpMDEGescanntePositionen.Rows.Count == 0) { return gescanteMenge; }

            DataRow row = null;

            for (int i = 0; i < _abaTmpMDEGescanntePositionen.Rows.Count; i++)
            {
                row = _abaTmpMDEGescanntePositionen.Rows[i];

                string sCharge = row.IsNull("Charge") ? string.Empty : row["Charge"].ToString().Trim();

                if (sCharge != charge) { continue; }

                gescanteMenge += row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];
            }
            return gescanteMenge;
        }

        /// <summary>
        /// Sales-document variant of the article check. A reservation counts as the position's own
        /// when its VorPosID matches the VorPosID of a reference of the position, or of its target
        /// position when that one has references. The scan quantity is always the document total
        /// here.
        /// </summary>
        private void checkReservierungenMengeZuVorPosID(out bool reservierteMenge, out bool gesamteReservierteMenge)
        {
            reservierteMenge = true;
            gesamteReservierteMenge = true;

            if (_dtReservierungen == null) { return; }
            if (_dtReservierungen.Rows.Count == 0) {return;}
            if (_pos == null) { return; }

            decimal fMengeResZuBelId = 0;
            decimal fMengeRes = 0;
            decimal fMengeScan = 0;
            
            for (int i = 0; i < _dtReservierungen.Rows.Count; i++)
            {
                DataRow row = _dtReservierungen.Rows[i];
                string sArtikelnummer = row.IsNull("Artikelnummer") ? "" : (string)row["Artikelnummer"];
                int iAuspraegungID = row.IsNull("AuspraegungID") ? 0 : (int)row["AuspraegungID"];

                if (sArtikelnummer == _pos.Artikelnummer
                  && iAuspraegungID == _pos.AuspraegungID) //Reservierungen auf diesem Artikel
                {
                    //Menge auf Belegen addieren
                    fMengeRes += row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];

                    int iVorPosID = row.IsNull("VorPosID") ? 0 : (int)row["VorPosID"];
                    // When the target position has references, those are used instead of the
                    // position's own references.
                    BelegPosition vkPos = _pos;
                    if (_pos.ReferenzBelegPositionSoll != null && _pos.ReferenzBelegPositionSoll.BelPosReferenzListe.Count > 0)
                    {
                        vkPos = _pos.ReferenzBelegPositionSoll;
                    }
                    for (int b = 0; b < vkPos.BelPosReferenzListe.Count; b++)
                    {
                        BelegPositionReferenz belRef = vkPos.BelPosReferenzListe[b];
                        // Reservations with VorPosID 0 never count as the position's own.
                        if (iVorPosID != 0)
                        {
                            if (belRef.VorPosID == iVorPosID)
                            {
                                //Menge auf Aufträgen an diesem beleg. (auftrag) addieren
                                fMengeResZuBelId += row.IsNull("MengeBasis") ? 0 : (decimal)row["MengeBasis"];
                            }
                        }
                    }
                }
            }


            if (fMengeRes == 0) { return; }

            decimal fBestand = 0;
            decimal fBestSumme = 0;

            for (int i = 0; i < _dtArtikelBestand.Rows.Count; i++)
            {
                DataRow row = _dtArtikelBestand.Rows[i];

                if (row.IsNull("Bestand")) { continue; }
                else
                {
                    fBestand = (decimal)row["Bestand"];
                    fBestand = Decimal.Round(fBestand, (int)_pos.Artikel.DezimalstellenLager);
                    fBestSumme += fBestand;
                }
            }
            
            // There is no GescanntePositionenIgnorieren branch for the scan quantity here,
            // although getGeskenteArtikelMengeBasis below still checks that flag.
            fMengeScan = _session.aktuellerBeleg.GetMengeBasis2Artikel(_pos.Artikelnummer, _pos.AuspraegungID);
            
            if (fBestSumme < 0) { fBestSumme = 0; }
            fBestSumme = _pos.GetBasisMenge(fBestSumme, Enumerations.MDEMengeArten.MDEMengeArtLager);

            fBestSumme += getGeskenteArtikelMengeBasis();

            if (fMengeRes > fBestSumme) { gesamteReservierteMenge = false; }

            // Same formula as in the BelID variant: scan plus the reservations of other documents
            // against converted stock plus scanned rows.
            if (fMengeScan + fMengeRes - fMengeResZuBelId > fBestSumme) { reservierteMenge = false; }
        }

        /// <summary>
        /// Tests whether every given batch appears among the reserved batches of document fAId for
        /// this article. Returns true for an empty list or when no such reservation exists, and
        /// false when the query returns null. Example: with A and B reserved and A and C given, it
        /// returns false with falscheChargen = [C].
        /// </summary>
        public bool CheckReservierungenChargen(int fAId, List<Structurs.PositionCharge> chargen,  out List<string> falscheChargen)
        {
            bool chargenVorhanden = true;
            falscheChargen = new List<string>();

            if (chargen.Count == 0) { return chargenVorhanden; }
                        
            string sProc = "SELECT Charge FROM abaReservierungen WHERE abaReservierungen.[Type] = 70 AND abaReservierungen.BelID = " + fAId.ToString() + " AND abaReservierungen.Mandant = " + _pos.Mandant.ToString() + " AND Artikelnummer = " + Tools.Str2Sql(_pos.Artikelnummer);
            DataTable dt = _session.DbManager.GetDataTableFromPublisher(sProc, "abaReservierungen");
            // The assignment inside the return sets the flag and returns false in one step.
            if (dt == null) { return chargenVorhanden = false; }
            if (dt.Rows.Count == 0) { return chargenVorhanden; }
          
            // Database batches are trimmed before comparison, the given batches are not.
            for (int i = 0; i < chargen.Count; i++)
            {
                bool gefunden = false;
                string inpCharge = chargen[i].Charge;

                for (int b = 0; b < dt.Rows.Count; b++)
                {
                    DataRow row = dt.Rows[b];
                    string sCharge = row.IsNull("Charge") ? "" : row["Charge"].ToString().Trim();

                    if (sCharge == inpCharge)
                    {
                        gefunden = true;
                        break;
                    }
                }

                if (gefunden == false)
                {
                    falscheChargen.Add(inpCharge);
                }
            }

            if (falscheChargen.Count > 0) { chargenVorhanden = false; }

            return chargenVorhanden;
        }

        /// <summary>
        /// Dispatches like CheckReservierungenMenge. chargen collects each failing batch name once,
        /// regardless of how many tests it failed.
        /// </summary>
        public void CheckReservierungenMengeChargen( out bool reservierteMenge ,out bool gesamteReservierteMenge, out List<string> chargen)
        {
            reservierteMenge = true;
            gesamteReservierteMenge = true;

            if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
            {
                checkReservierungenMengeChargenZuVorPosID(out reservierteMenge, out gesamteReservierteMenge, out chargen);
            }
            else
            {
                checkReservierungenMengeChargenZuBelId(out  reservierteMenge, out gesamteReservierteMenge, out  chargen);
            }
        }

        /// <summary>
        /// Reads the batch list from the first reference of _pos, so the position needs at least
        /// one reference. Each listed batch with matching reservation rows is tested against batch
        /// stock.
        /// </summary>
        private void checkReservierungenMengeChargenZuVorPosID(out bool reservierteMenge, out bool gesamteReservierteMenge, out List<string> chargen)
        {
            reservierteMenge = true;
            gesamteReservierteMenge = true;
            chargen = new List<string>();

            if (_dtReservierungenChargen == null) { return; }
            if (_dtReservierungenChargen.Rows.Count == 0) { return; }
            if (_pos == null) { return; }

            // fMengeRes and fMengeResZuBelId are reset per batch in the loop, so each batch is
            // tested against its own reservations only.
            decimal fMengeResZuBelId = 0;
            decimal fMengeRes = 0;
            List<BelegPositionReferenzCh> chargenListe = _pos.BelPosReferenzListe[0].BelPosReferenzChListe;
            string inpCharge = string.Empty;
            decimal fScanMenge = 0;
            decimal fMengeChargeBasis = 0;
            bool artChargeGef = false;

            int belId = _pos.ParentBeleg.ReferenzBelID;

            // Per batch, fScanMenge is the quantity of that batch entry and fMengeChargeBasis is
            // the document's total base quantity on that batch.
            for (int i = 0; i < chargenListe.Count; i++)
            {
                inpCharge = chargenListe[i].Charge;
                fScanMenge = chargenListe[i].Menge;
                fMengeRes = 0;
                fMengeResZuBelId = 0;
                fMengeChargeBasis = _session.aktuellerBeleg.GetMengeBasis2Carge(_pos.Artikelnummer, _pos.AuspraegungID, inpCharge);
                artChargeGef = false;
                for (int b = 0; b < _dtReservierungenChargen.Rows.Count; b++)
                {
                    DataRow row = _dtReservierungenChargen.Rows[b];
                    string sArtikelnummer = row.IsNull("Artikelnummer") ? "" : (string)row["Artikelnummer"];
                    int iAuspraegungID = row.IsNull("AuspraegungID") ? 0 : (int)row["AuspraegungID"];
                    string sCharge = row.IsNull("Charge") ? "" : row["Charge"].ToString().Trim();

                    if (sArtikelnummer == _pos.Artikelnummer
                      && iAuspraegungID == _pos.AuspraegungID
                      && sCharge == inpCharge) //Reservierungen auf diesem Artikel
                    {
                        //Menge auf Belegen addieren
                        fMengeRes += row.IsNull("Menge") ? 0 : (decimal)row["Menge"];

                        // Own reservations are matched through VorPosID as in
                        // checkReservierungenMengeZuVorPosID, and VorPosID 0 never matches.
                        int iVorPosID = row.IsNull("VorPosID") ? 0 : (int)row["VorPosID"];
                        BelegPosition vkPos = _pos;
                        if (_pos.ReferenzBelegPositionSoll != null && _pos.ReferenzBelegPositionSoll.BelPosReferenzListe.Count > 0)
                        {
                            vkPos = _pos.ReferenzBelegPositionSoll;
                        }
                        for (int a = 0; a < vkPos.BelPosReferenzListe.Count; a++)
                        {
                            BelegPositionReferenz belRef = vkPos.BelPosReferenzListe[a];
                            if (iVorPosID != 0)
                            {
                                if (belRef.VorPosID == iVorPosID)
                                {
                                    //Menge auf Aufträgen an diesem beleg. (auftrag) addieren
                                    fMengeResZuBelId += row.IsNull("Menge") ? 0 : (decimal)row["Menge"];
                                }
                            }
                        }

                        artChargeGef = true;
                    }
                }

                // Batches without any matching reservation row are not tested and never land in
                // chargen.
                if (artChargeGef)
                {
                    //Bestandsbuchung
                    if (checkReservierteMengeChargeMitChargeBestand(inpCharge, fMengeRes) == false)
                    {
                        gesamteReservierteMenge = false;
                        if (chargen.Contains(inpCharge) == false)
                        {
                            chargen.Add(inpCharge);
                        }
                    }

                    // Scan plus the reservations of other documents must fit into the batch stock.
                    if (checkReservierteMengeChargeMitChargeBestand(inpCharge, fScanMenge + fMengeRes - fMengeResZuBelId) == false)
                    {
                        reservierteMenge = false;
                        if (chargen.Contains(inpCharge) == false)
                        {
                            chargen.Add(inpCharge);
                        }
                    }

                    // When the batch has own reservations, neither the document total on the batch
                    // nor the scanned quantity may exceed them. For example, own reservations of 4
                    // with a document total of 5 fail.
                    if (fMengeChargeBasis > fMengeResZuBelId && fMengeResZuBelId != 0)
                    {
                        reservierteMenge = false;
                        if (chargen.Contains(inpCharge) == false)
                        {
                            chargen.Add(inpCharge);
                        }
                    }

                    if (fScanMenge > fMengeResZuBelId && fMengeResZuBelId != 0)
                    {
                        reservierteMenge = false;
                        if (chargen.Contains(inpCharge) == false)
                        {
                            chargen.Add(inpCharge);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Non-sales batch check that distinguishes three cases by the own reservations on document
        /// belId. In this method every failed test sets istGesamteReservierteMenge, and
        /// istReservierteMenge keeps its initial true.
        /// </summary>
        private void checkReservierungenMengeChargenZuBelId(out bool istReservierteMenge, out bool istGesamteReservierteMenge, out List<string> chargen)
        {
            istReservierteMenge = true;
            istGesamteReservierteMenge = true;
            chargen = new List<string>();

            if (_dtReservierungenChargen == null) { return; }
            if (_dtReservierungenChargen.Rows.Count == 0) { return; }
            if (_pos == null) { return; }

            List<BelegPositionReferenzCh> chargenListe = _pos.BelPosReferenzListe[0].BelPosReferenzChListe;
            string inpCharge = string.Empty;
            decimal fMengeChargeBasis = 0;
            bool artChargeGef = false;

            // belId is derived as in checkReservierungenMengeZuBelId, including the FaBelID
            // fallback for PPS documents.
            int belId = _pos.ParentBeleg.ReferenzBelID;
            if (belId == 0 && _pos.ParentBeleg.Belegart.IstSollBeleg == false && _pos.ParentBeleg.Belegart.IstPPS && _pos.ParentBeleg.Belegart.Bestandswirkung == -1)
            {
                belId = _pos.ParentBeleg.FaBelID;
            }

            decimal fMengeResZuBelId = 0;
            decimal fMengeRes = 0;
            for (int i = 0; i < chargenListe.Count; i++)
            {
                inpCharge = chargenListe[i].Charge;
                decimal fScanMenge = chargenListe[i].Menge;
                fMengeResZuBelId = 0;
                fMengeRes = 0;
                fMengeChargeBasis = _session.aktuellerBeleg.GetMengeBasis2Carge(_pos.Artikelnummer, _pos.AuspraegungID, inpCharge);
                artChargeGef = false;
                for (int b = 0; b < _dtReservierungenChargen.Rows.Count; b++)
                {
                    DataRow row = _dtReservierungenChargen.Rows[b];
                    string sArtikelnummer = row.IsNull("Artikelnummer") ? "" : (string)row["Artikelnummer"];
                    int iAuspraegungID = row.IsNull("AuspraegungID") ? 0 : (int)row["AuspraegungID"];
                    string sCharge = row.IsNull("Charge") ? "" : row["Charge"].ToString().Trim();

                    if (sArtikelnummer == _pos.Artikelnummer
                      && iAuspraegungID == _pos.AuspraegungID
                      && sCharge == inpCharge) //Reservierungen auf diesem Artikel
                    {
                        //Menge auf Belegen addieren
                        fMengeRes += row.IsNull("Menge") ? 0 : (decimal)row["Menge"];

                        int iBelId = row.IsNull("BelID") ? 0 : (int)row["BelID"];
                        if (belId != 0)
                        {
                            if (belId == iBelId)
                            {
                                //Menge auf Aufträgen an diesem beleg. (auftrag) addieren
                                fMengeResZuBelId += row.IsNull("Menge") ? 0 : (decimal)row["Menge"];
                            }
                        }

                        artChargeGef = true;
                    }
                }

                if (artChargeGef)
                {
                    // The own reservations cover the document quantity, so only the document
                    // quantity is tested: with own 5 and document 3, the value 3 is checked
                    // against batch stock.
                    if (fMengeResZuBelId > 0 && fMengeChargeBasis <= fMengeResZuBelId)
                    {
                        //Bestandsbuchung
                        if (checkReservierteMengeChargeMitChargeBestand(inpCharge, fMengeChargeBasis) == false)
                        {
                            istGesamteReservierteMenge = false;
                            if (chargen.Contains(inpCharge) == false)
                            {
                                chargen.Add(inpCharge);
                            }
                        }
                    }
                    else if (fMengeResZuBelId > 0 && fMengeChargeBasis > fMengeResZuBelId)
                    {
                        // The document quantity exceeds the own reservations, so the other
                        // documents' reservations are added: with own 5, all 8 and document 7, the
                        // value 7 + 3 = 10 is checked.
                        if (checkReservierteMengeChargeMitChargeBestand(inpCharge, fMengeChargeBasis + (fMengeRes - fMengeResZuBelId)) == false)
                        {
                            istGesamteReservierteMenge = false;
                            if (chargen.Contains(inpCharge) == false)
                            {
                                chargen.Add(inpCharge);
                            }
                        }
                    }
                    else//fMengeResZuBelId == 0
                    {                        
                        // Without own reservations, first the reservations alone and then the
                        // document quantity plus all reservations must fit: with all 4 and
                        // document 3, the values 4 and 7 are checked.
                        if (checkReservierteMengeChargeMitChargeBestand(inpCharge, fMengeRes) == false)
                        {
                            istGesamteReservierteMenge = false;
                            if (chargen.Contains(inpCharge) == false)
                            {
                                chargen.Add(inpCharge);
                            }
                        }
                        if (checkReservierteMengeChargeMitChargeBestand(inpCharge, fMengeChargeBasis + fMengeRes) == false)
                        {
                            istGesamteReservierteMenge = false;
                            if (chargen.Contains(inpCharge) == false)
                            {
                                chargen.Add(inpCharge);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Sums the rounded Menge of the stock rows whose trimmed Charge equals the given batch,
        /// skipping rows with a NULL Charge or Menge. It converts the sum to the base unit, adds
        /// that batch's scanned quantity and returns false when the given quantity is larger.
        /// Example: rows 2.5 and 1.5 plus 1 scanned give 5, so 6 fails and 5 passes.
        /// </summary>
        private bool checkReservierteMengeChargeMitChargeBestand(string reservierungCharge, decimal reservierteMenge)
        {
            bool ok = true;            
            decimal fBestand = 0;
            decimal fBestSumme = 0;

            for (int i = 0; i < _dtChargenBestand.Rows.Count; i++)
            {
                DataRow row = _dtChargenBestand.Rows[i];

                if (row.IsNull("Charge") || row.IsNull("Menge")) { continue; }

                if (row["Charge"].ToString().Trim() != reservierungCharge) { continue; }

                fBestand = (decimal)row["Menge"];
                fBestand = Decimal.Round(fBestand, (int)_pos.Artikel.DezimalstellenLager);
                fBestSumme += fBestand;
            }

            decimal fMengeResBasis = _pos.GetBasisMenge(reservierteMenge, Enumerations.MDEMengeArten.MDEMengeArtLager); 
            fBestSumme = _pos.GetBasisMenge(fBestSumme, Enumerations.MDEMengeArten.MDEMengeArtLager);

            fBestSumme += getGeskenteChargeMengeBasis(reservierungCharge);

            if (reservierteMenge > fBestSumme)
            {
                ok = false;
            }

            return ok;
        }

        /// <summary>
        /// Chooses the query whose grouping column, VorPosID for sales documents and BelID
        /// otherwise, matches what the check methods read.
        /// </summary>
        public DataSet ReservierungenAnfordern()
        {
            if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
            {
                return reservierungenAnfordernZuVorPosID();                
            }
            else
            {
                return reservierungenAnfordernZuBelId();                                
            }
        }

        /// <summary>
        /// Sends two SELECTs in one batch, so the returned DataSet holds two tables. Both sum the
        /// quantities multiplied by ReservierungWirkung and leave out rows with IstGeloescht = -1.
        /// The first groups by article, variant and BelID; the second adds Charge and names its net
        /// base quantity Menge.
        /// </summary>
        private DataSet reservierungenAnfordernZuBelId()
        {
            DataSet ds = new DataSet();

            string sProc =    "SELECT " +
                  "  abaReservierungen.Artikelnummer," +
                  "  abaReservierungen.AuspraegungID," +
                  "  SUM(abaReservierungen.MengeBasis * abaReservierungen.ReservierungWirkung) AS MengeBasis," +
                  "  SUM(abaReservierungen.MengeLager * abaReservierungen.ReservierungWirkung) AS MengeLager," +       
                  "  abaReservierungen.BelID " +
                  "FROM abaReservierungen " +
                  "WHERE abaReservierungen.Artikelnummer = " + Tools.Str2Sql(_pos.Artikelnummer) +
                  " AND abaReservierungen.AuspraegungID = " + _pos.AuspraegungID.ToString() +
                  " AND abaReservierungen.Mandant = " + _pos.Mandant.ToString() +
                  "  AND abaReservierungen.IstGeloescht != -1 GROUP BY " +
                  "  abaReservierungen.Artikelnummer, " +
                  "  abaReservierungen.AuspraegungID, " +
                  "  abaReservierungen.BelID " +
                  " " +
                  "SELECT  " +
                  "  abaReservierungen.Artikelnummer," +
                  "  abaReservierungen.AuspraegungID," +
                  "  abaReservierungen.Charge, " +                 
                  "  abaReservierungen.BelID, " +
                  "  SUM(abaReservierungen.MengeBasis * abaReservierungen.ReservierungWirkung) AS Menge " +                 
                  "FROM abaReservierungen " +
                  "WHERE abaReservierungen.Artikelnummer = " + Tools.Str2Sql(_pos.Artikelnummer) +
                  " AND abaReservierungen.AuspraegungID = " + _pos.AuspraegungID.ToString() +
                  " AND abaReservierungen.Mandant = " + _pos.Mandant.ToString() +
                  "  AND abaReservierungen.IstGeloescht != -1 GROUP BY " +
                  "  abaReservierungen.Artikelnummer, " +
                  "  abaReservierungen.AuspraegungID, " +                 
                  "  abaReservierungen.BelID," +
                  "  abaReservierungen.Charge";

            // The set returned by the publisher replaces the empty DataSet created above.
            DataSet dt = _session.DbManager.GetDataSetFromPublisher(sProc, "abaReservierungen");

            ds = dt;
            return ds;
        }

        /// <summary>
        /// Same two queries as reservierungenAnfordernZuBelId, grouped by VorPosID instead of
        /// BelID.
        /// </summary>
        private DataSet reservierungenAnfordernZuVorPosID()
        {
            DataSet ds = new DataSet();

            string sProc = "SELECT  " +
                   "  abaReservierungen.Artikelnummer," +
                   "  abaReservierungen.AuspraegungID," +
                   "  SUM(abaReservierungen.MengeBasis * abaReservierungen.ReservierungWirkung) AS MengeBasis," +
                   "  SUM(abaReservierungen.MengeLager * abaReservierungen.ReservierungWirkung) AS MengeLager,"+
                   "  abaReservierungen.VorPosID "+            
                   "FROM abaReservierungen " +
                   "WHERE abaReservierungen.Artikelnummer = " + Tools.Str2Sql(_pos.Artikelnummer) +
                   " AND abaReservierungen.AuspraegungID = " + _pos.AuspraegungID.ToString() +
                   " AND abaReservierungen.Mandant = " + _pos.Mandant.ToString() +
                   "  AND abaReservierungen.IstGeloescht != -1 GROUP BY " +
                   "  abaReservierungen.Artikelnummer, " +
                   "  abaReservierungen.AuspraegungID, " +
                   "  abaReservierungen.VorPosID " +
                   " " +
                   "SELECT  " +
                   "  abaReservierungen.Artikelnummer," +
                   "  abaReservierungen.AuspraegungID," +
                   "  abaReservierungen.Charge, " +
                   "  abaReservierungen.VorPosID, " +
                   "  SUM(abaReservierungen.MengeBasis * abaReservierungen.ReservierungWirkung) AS Menge " +
                   "FROM abaReservierungen " +
                   "WHERE abaReservierungen.Artikelnummer = " + Tools.Str2Sql(_pos.Artikelnummer) +
                   " AND abaReservierungen.AuspraegungID = " + _pos.AuspraegungID.ToString() +
                   " AND abaReservierungen.Mandant = " + _pos.Mandant.ToString() +
                   "  AND abaReservierungen.IstGeloescht != -1 GROUP BY " +
                   "  abaReservierungen.Artikelnummer, " +
                   "  abaReservierungen.AuspraegungID, " +
                   "  abaReservierungen.VorPosID," +
                   "  abaReservierungen.Charge";

            DataSet dt = _session.DbManager.GetDataSetFromPublisher(sProc, "abaReservierungen");

            ds = dt;
            return ds;
        }

        /// <summary>
        /// Uses a fresh Artikel helper built with the session's Mandant while querying for the
        /// position's Mandant. The result must hold at least three tables because all three are
        /// renamed; InitBestand reads only the first.
        /// </summary>
        private DataSet GetLagerBestand(int LagerplatzID)
        {
            DataSet ds = new DataSet();
            Artikel l_cArtikel = new Artikel(_session.DbManager,_session.Tools, _session.Mandant.MandantID, false);
            ds = l_cArtikel.GetLagerBestand(LagerplatzID, _pos.Mandant, _pos.Artikelnummer, _pos.AuspraegungID);
            ds.Tables[0].TableName = "KHKLagerplatzbestaende";
            ds.Tables[1].TableName = "KHKArtikelLieferant";
            ds.Tables[2].TableName = "KHKVariantenAuspraegungen";
            return ds;
        }

        /// <summary>
        /// The result must hold at least two tables because both are renamed; InitBestand reads
        /// only the first.
        /// </summary>
        private DataSet GetLagerBestandChargen(int LagerPlatzID)
        {
            DataSet ds = new DataSet();
            Artikel l_cArtikel = new Artikel(_session.DbManager, _session.Tools, _session.Mandant.MandantID, false);
            ds = l_cArtikel.GetLagerBestandChargen(LagerPlatzID, _pos.Mandant, _pos.Artikelnummer, _pos.AuspraegungID);
            ds.Tables[0].TableName = "KHKLagerplatzbestaende";
            ds.Tables[1].TableName = "KHKArtikelLieferant";
            return ds;
        }

        private DataTable GetTmpMDEGescanntePositionen()
        {
            // READUNCOMMITTED also reads rows from transactions that have not committed yet. The
            // filter is Mandant, the current MdeBelID and the article.
            string sProc = "SELECT MengeBasis, Artikelnummer, Charge FROM abaTmpMDEGescanntePositionen WITH(READUNCOMMITTED) WHERE Mandant = " + _pos.Mandant.ToString() +
                           " AND MdeBelID = " + _session.aktuellerBeleg.MdeBelID +
                           " AND Artikelnummer = " + Tools.Str2Sql(_pos.Artikelnummer);
            DataTable dt = _session.DbManager.GetDataTableFromPublisher(sProc, "abaTmpMDEGescanntePositionen");
            return dt;
        }

        // FUNCTIONS END
        // #####################################


    }
}
