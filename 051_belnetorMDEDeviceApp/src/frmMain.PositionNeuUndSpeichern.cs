/*
 * Drives the capture and saving of document positions on the device's main form, along with the
 * timers that send data periodically. btnPosNeu_Click closes the current position in a fixed
 * order: it checks the quantity and storage location, runs the article, stock and reservation
 * checks in a retry loop, stores a live copy of the position, and may then save the document or
 * start a new one. btnBelegSpeichern_Click and mischpaletteErstellen save through speichere_Beleg,
 * directly or via speichernBeleg, and then push queued SQL and signatures when the device is
 * configured online. All methods share _session (with aktuellerBeleg and Sollbeleg) and
 * _aktuelleBelegPosition, and several of them replace or clear these.
 */
#pragma warning disable 1591,0168,0219,0414,0657,1587
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Diagnostics;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.IO;
using System.IO.Compression;
using System.Reflection.Emit;
using System.Drawing.Text;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Linq;
using System.Net.Sockets;
using System.CodeDom;
using System.CodeDom.Compiler;
using Microsoft.CSharp;
using belnetor.MDE.Shared;
using belnetor.Waage.Core;
using belnetor.MDE.Device;
using Ionic.Zip;
using Newtonsoft.Json;
namespace belnetor.MDE.Device.App
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Stamps the pause end on the position being edited, or on the last position in the list
        /// when none is selected. Only an open pause is closed. A position with no pause start, or
        /// whose pause already has an end, is left unchanged, because DateTime.MinValue marks both
        /// fields as unset. Any exception is shown in a message box rather than thrown to the
        /// caller.
        /// </summary>
        private void setPositionPauseEnd()
        {
            if (_session == null)
            {
                return;
            }
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            if (_session.aktuellerBeleg.BelPosList.Count == 0)
            {
                return;
            }
            try
            {
                BelegPosition bp = null;
                if (_aktuelleBelegPosition != null)
                {
                    bp = _aktuelleBelegPosition;
                }
                else
                {
                    // The empty list was rejected above, so idx is never negative. For example,
                    // with three positions idx is 2, the last one entered.
                    int idx = _session.aktuellerBeleg.BelPosList.Count - 1;
                    bp = _session.aktuellerBeleg.BelPosList[idx];
                }
                if (bp.MdeErfassungPauseBeginn == DateTime.MinValue)
                {
                    return;
                }
                if (bp.MdeErfassungPauseEnde != DateTime.MinValue)
                {
                    return;
                }
                bp.MdeErfassungPauseEnde = DateTime.Now;
            }
            catch (Exception ex)
            {
                MessageBox.Show("setPositionPauseEnd\n" + ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Timer callback. When neither the login panel nor the main panel is showing, the timer
        /// disposes itself and clears the field, so it stops firing. Otherwise, if the settings say
        /// online and the database reports online, it triggers the same send as the visible panel's
        /// menu item or button, passing null sender and args.
        /// </summary>
        private void timer_Tick(object sender, EventArgs e)
        {
            if (!panelMain.Visible && !panelAnmeldung.Visible)
            {
                _timer.Dispose();
                _timer = null;
                return;
            }
            if (!_konfigurator.Settings.Online)
            {
                return;
            }
            if (!_dbManager.IstOnline())
            {
                return;
            }
            // The login panel is tested first and returns, so at most one send runs per tick.
            if (panelAnmeldung.Visible)
            {
                anmeldungsMenuDatenSenden_Click(null, null);
                return;
            }
            if (panelMain.Visible)
            {
                btnMainDatenSenden_Click(null, null);
            }
        }

        /// <summary>
        /// Keeps the device from going idle while the position panel is visible. Once that panel is
        /// hidden, the timer disposes itself and the field is set to null, so it does not fire
        /// again.
        /// </summary>
        private void timerPosition_Tick(object sender, EventArgs e)
        {
            if (!panelBelegPosition.Visible)
            {
                _timerPosition.Dispose();
                _timerPosition = null;
                return;
            }
            Tools.SystemIdleTimerReset();
        }

        /// <summary>
        /// Switches the current document to the document type named by the Grundlage 1011 setting,
        /// saves it, and adds a note with the mixed pallet's storage location to the target
        /// document's memo. Nothing happens when that setting does not exist. The current position
        /// is refreshed and checked first, and a failed pruefenBelegPos or a No to message 5236
        /// stops before the document is changed.
        /// </summary>
        private void mischpaletteErstellen()
        {
            if (_tools == null) return;
            Structurs.Grundlage gl = _tools.Grundlage(1011);
            if (!gl.Exist) return;
            aktualisierenPositionLP();
            chekArtikel2FABelegPosition(_aktuelleBelegPosition);
            chekPpsSollCharge(_aktuelleBelegPosition);
            if (_aktuelleBelegPosition != null)
            {
                string strError = string.Empty;
                if (!pruefenBelegPos(ref strError, _aktuelleBelegPosition.Index))
                {
                    MessageBox.Show(strError, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    return;
                }
            }
            DialogResult dlr = Messages.ZeigeMeldung(5236);
            if (dlr == DialogResult.No) return;
            // The setting's value is used as a Belegart ID. A lookup that throws is treated the
            // same as one that finds nothing and is reported with message 5286.
            string btID = _tools.Grundlage(1011).Wert;
            Belegart btAktuell = null;
            Belegart btNeu = _session.aktuellerBeleg.Belegart;
            try
            {
                btAktuell = _session.BelegArten.GetBelegart(btID);
            }
            catch { btAktuell = null; }
            if (btAktuell == null)
            {
                Messages.ZeigeMeldung(5286, btID);
                return;
            }
            // For a document with no positions, the user may confirm saving it anyway. No returns
            // to an empty position tab.
            if (_session.aktuellerBeleg.BelPosList.Count == 0)
            {
                if (Messages.ZeigeMeldung(5184) == DialogResult.No)
                {
                    showTab2BelegPos(null);
                    Application.DoEvents();
                    return;
                }
            }
            // btNeu keeps the original type so the else branch can restore it, together with its
            // name and mark, if speichere_Beleg fails.
            _session.aktuellerBeleg.BelegartAlt = _session.aktuellerBeleg.Belegart;
            _session.aktuellerBeleg.Belegart = btAktuell;
            _session.aktuellerBeleg.StandardBelegartBezeichnung = btAktuell.StandardBelegartBezeichnung;
            _session.aktuellerBeleg.StandardBelegartKennzeichen = btAktuell.StandardBelegartKennzeichen;
            // Before saving, each position copies its storage location ID into its origin
            // location.
            for (int i = 0; i < _session.aktuellerBeleg.BelPosList.Count; i++)
            {
                _session.aktuellerBeleg.BelPosList[i].CopyLagerplatzIDInHerkunftsLPKennung();
            }
            if (speichere_Beleg(null, null))
            {
                bool fehler = false;
                // BelegEntsperren runs only when autoSyncRepl returns true. A -1 result shows
                // message 5200, logs it and repeats the attempt, so the loop ends only when the
                // unlock no longer returns -1.
                do
                {
                    fehler = false;
                    int iRet = 0;
                    if (autoSyncRepl())
                    {
                        iRet = _session.Sollbeleg.BelegEntsperren();
                    }
                    if (iRet == -1)
                    {
                        Messages.ZeigeMeldung(5200, "");
                        Log.Save("frmMain.mischpaletteErstellen()\n " + Messages.MeldungString(5200));
                        fehler = true;
                    }
                } while (fehler);
                string strMemo = _session.Sollbeleg.Memo;
                int lpKennung = 0;
                string lpBezeichnung = string.Empty;
                // The loop breaks on its first pass, so only the first position's ZielLPKennung is
                // used. With no positions lpKennung stays 0 and the memo is not touched.
                for (int i = 0; i < _session.aktuellerBeleg.BelPosList.Count; i++)
                {
                    lpKennung = _session.aktuellerBeleg.BelPosList[i].ZielLPKennung;
                    break;
                }
                if (lpKennung != 0)
                {
                    // If the location cannot be read, lpBezeichnung stays empty and the memo line
                    // ends right after the colon.
                    _tools.Lagerplatz.ReadLagerPlatzID(lpKennung.ToString());
                    if (_tools.Lagerplatz.IsInitialize)
                    {
                        lpBezeichnung = _tools.Lagerplatz.Kurzbezeichnung;
                    }
                    // The note is added on a new line after any existing memo text rather than
                    // replacing it.
                    if (strMemo == string.Empty)
                    {
                        strMemo = "Es existiert eine Mischpalette für diesen Beleg auf dem Lagerplatz: " + lpBezeichnung;
                    }
                    else
                    {
                        strMemo = strMemo + "\nEs existiert eine Mischpalette für diesen Beleg auf dem Lagerplatz: " + lpBezeichnung;
                    }
                    // Both the memo and the RowGuid pass through Tools.Str2Sql before being joined
                    // into the statement text.
                    string sql = "UPDATE abaMdeBelege SET Memo = " + Tools.Str2Sql(strMemo) + " WHERE RowGuid = " + Tools.Str2Sql(_session.Sollbeleg.RowGuid.ToString());
                    // When the device is online and reachable, the update goes to the publisher;
                    // otherwise it runs on the local database.
                    if (_konfigurator.Settings.Online && _dbManager.IstOnline())
                    {
                        _dbManager.ExecuteNonQueryPublisher(sql);
                    }
                    else
                    {
                        _dbManager.ExecuteNonQuery(sql);
                    }
                }
                zeige_Hauptbildschirm();
                Application.DoEvents();
                // The send after returning to the main screen depends only on the online setting;
                // reachability is not checked again at this point.
                if (_dbManager.Konfiguration.Settings.Online)
                {
                    //Forcing a cursor update
                    Cursor.Current = Cursors.WaitCursor;
                    _dbManager.SendSql();
                    sendUnterschriften();
                    Cursor.Current = Cursors.Default;
                }
            }
            else
            {
                // Saving failed, so the original type, name and mark are put back. BelegartAlt was
                // set from this same original type above.
                _session.aktuellerBeleg.Belegart = btNeu;
                _session.aktuellerBeleg.StandardBelegartBezeichnung = btNeu.StandardBelegartBezeichnung;
                _session.aktuellerBeleg.StandardBelegartKennzeichen = btNeu.StandardBelegartKennzeichen;
            }
        }

        /// <summary>
        /// Opens the options form, then copies the database path, client and user from the login
        /// fields into the configuration. It saves the configuration and writes it to the database
        /// with SaveConfigInDB, under a wait cursor.
        /// </summary>
        private void anmeldungsMenuEnstellungen_Click(object sender, EventArgs e)
        {
            loadOptionForm();
            _konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
            _konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
            _konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
            Cursor.Current = Cursors.WaitCursor;
            _konfigurator.Save();
            _dbManager.SaveConfigInDB();
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Runs only when a database path has been entered, so timer calls with an empty path do
        /// nothing. It reloads the configuration from the database, sends data, refreshes users,
        /// clients and fiscal year, and then starts the update check through UpdateMDE.Init. The
        /// wait cursor is reset before the update step begins.
        /// </summary>
        private void anmeldungsMenuDatenSenden_Click(object sender, EventArgs e)
        {
            if (txtAnmeldungDBPath.Text == null || txtAnmeldungDBPath.Text == string.Empty)
            {
                return;
            }
            Cursor.Current = Cursors.WaitCursor;
            //Übertrage Konfigurationsdaten
            _dbManager.LoadConfigFromDB();
            datenSenden();
            loadErfasserAndMandanten();
            aktualisierenGescheftsjahr();
            Cursor.Current = Cursors.Default;
            UpdateMDE mdeUpdate = new UpdateMDE(_dbManager);
            mdeUpdate.Init();
        }

        /// <summary>
        /// The send entry is enabled only when a path is entered and a file exists at that path.
        /// Otherwise it is disabled before the menu opens.
        /// </summary>
        private void anmeldungsMenuAnmelden_Popup(object sender, EventArgs e)
        {
            if (txtAnmeldungDBPath.Text == null || txtAnmeldungDBPath.Text == string.Empty)
            {
                anmeldungsMenuDatenSenden.Enabled = false;
                return;
            }
            string dbPath = txtAnmeldungDBPath.Text;
            if (!File.Exists(dbPath))
            {
                anmeldungsMenuDatenSenden.Enabled = false;
                return;
            }
            anmeldungsMenuDatenSenden.Enabled = true;
        }

        /// <summary>
        /// Quits only after message 5144 is confirmed. An answer of No cancels.
        /// </summary>
        private void anmeldungsMenuBeenden_Click(object sender, EventArgs e)
        {
            DialogResult dlr = Messages.ZeigeMeldung(5144);
            if (dlr == DialogResult.No)
            {
                return;
            }
            beenden();
        }

        /// <summary>
        /// Returns false only when a quantity is required and is missing, unparsable or not
        /// positive. It returns true when there is no session, document or position, when the
        /// quantity box is disabled, or when the document type allows zero quantities. As a side
        /// effect, the trimmed text is written back to the box.
        /// </summary>
        private bool istMengeZuPositionEingegeben()
        {
            bool bRetVal = true;
            if (_session == null)
            {
                return bRetVal;
            }
            if (_session.aktuellerBeleg == null)
            {
                return bRetVal;
            }
            if (_aktuelleBelegPosition == null)
            {
                return bRetVal;
            }
            if (!txtPosMenge.Enabled)
            {
                return bRetVal;
            }
            if (_session.aktuellerBeleg.Belegart.IstNullMengenErlaubt)
            {
                return bRetVal;
            }
            string menge = txtPosMenge.Text.TrimStart(' ');
            string menge2 = menge.TrimEnd(' ');
            txtPosMenge.Text = menge2;
            if (string.IsNullOrEmpty(menge2))
            {
                bRetVal = false;
                return bRetVal;
            }
            // The normalised text must parse both as SqlMoney and as decimal. For example, "abc"
            // throws and gives false, "-1" and "0" give false, and "3" gives true.
            try
            {
                SqlMoney.Parse(Tools.ChangeDecimalSeparator(menge2));
                decimal nMenge = Convert.ToDecimal(Tools.ChangeDecimalSeparator(menge2));
                if (nMenge <= 0)
                {
                    bRetVal = false;
                }
            }
            catch { bRetVal = false; }
            return bRetVal;
        }

        /// <summary>
        /// Returns true, after showing message 5335 with the article number, when the document type
        /// forbids zero quantities and some position has a zero quantity according to
        /// IstNullMengeInPositionenExist. A missing session or document gives false.
        /// </summary>
        private bool istNullMengeInBelegExist()
        {
            if (_session == null)
            {
                return false;
            }
            if (_session.aktuellerBeleg == null)
            {
                return false;
            }
            if (_session.aktuellerBeleg.Belegart.IstNullMengenErlaubt)
            {
                return false;
            }
            string strArtikelnummer;
            bool bNullMengeInBelegExist = _session.aktuellerBeleg.IstNullMengeInPositionenExist(out strArtikelnummer);
            if (!bNullMengeInBelegExist)
            {
                return false;
            }
            Messages.ZeigeMeldung(5335, strArtikelnummer);
            return true;
        }

        /// <summary>
        /// Decides whether an empty storage location blocks the position. A filled box, position
        /// types 1001 and 1002, or a missing session, document or position all give true. An empty
        /// location is rejected for inventory types, for stock transfers, and for stock movements
        /// whose Bestandswirkung is -1, whether or not the document is collective. Every other case
        /// passes.
        /// </summary>
        private bool istLagerplatzZuPositionEingegeben()
        {
            bool bRetVal = true;
            if (_session == null)
            {
                return bRetVal;
            }
            if (_session.aktuellerBeleg == null)
            {
                return bRetVal;
            }
            if (_aktuelleBelegPosition == null)
            {
                return bRetVal;
            }
            // A non-blank entry is accepted here without checking that it names a known location.
            if (!txtPosLagerplatz.Text.Trim().Equals(""))
            {
                return true;
            }
            if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.PosType == 1001)
            {
                return true;
            }
            if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.PosType == 1002)
            {
                return true;
            }
            if (_session.aktuellerBeleg.Belegart.IstInventur)
            {
                bRetVal = false;
                return bRetVal;
            }
            if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)
            {
                if (_session.aktuellerBeleg.Belegart.IstLagerUmbuchung)
                {
                    bRetVal = false;
                    return bRetVal;
                }
                if (IsSammelBeleg())
                {
                    if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                    {
                        bRetVal = false;
                        return bRetVal;
                    }
                    if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
                    {
                        return bRetVal;
                    }
                }
                else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                {
                    bRetVal = false;
                    return bRetVal;
                }
            }
            return bRetVal;
        }

        /// <summary>
        /// Handler for a new position: it finishes the current position and prepares the next one.
        /// Quantity and storage location are checked before anything else, so none of the later
        /// checks run on incomplete input.
        /// </summary>
        private void btnPosNeu_Click(object sender, EventArgs e)
        {
            int anzInitHide = 0;
            _istPositionAutoInitCancel = false;
            if (_session == null)
            {
                return;
            }
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            loadPositionCount();
            string strError = "";
            if (!istMengeZuPositionEingegeben())
            {
                Messages.ZeigeMeldung(5230);
                txtPosMenge.Text = "";
                txtPosMenge.Focus();
                return;
            }
            if (!istLagerplatzZuPositionEingegeben())
            {
                Messages.ZeigeMeldung(5012);
                txtPosLagerplatz.Text = "";
                txtPosLagerplatz.Focus();
                return;
            }
            // Only a position not yet marked IsValiddate is checked. The block stamps the capture
            // end, closes an open pause, and runs the target quantity, production order, expiry
            // date and reservation checks. A failed check sets IsValiddate, so this block is
            // skipped the next time the button is pressed for the same position.
            if (_aktuelleBelegPosition != null)
            {
                if (!_aktuelleBelegPosition.IsValiddate)
                {
                    // Position noch nicht erfolgreich beendet.
                    bool bValiddate = true;
                    _aktuelleBelegPosition.MdeErfassungEnde = DateTime.Now;
                    setPositionPauseEnd();
                    bValiddate = checkSollMenge2Artikel(_aktuelleBelegPosition);
                    if (bValiddate)
                    {
                        bValiddate = checkDirektproduktionMenge2Artikel(_aktuelleBelegPosition);
                    }
                    if (_aktuelleBelegPosition != null && !bValiddate)
                    {
                        _aktuelleBelegPosition.IsValiddate = true;
                    }
                    // Each check overwrites bValiddate, so only the failing check itself sets the
                    // flag. Results from earlier checks are not combined.
                    bValiddate = checkSollMenge2FaBelegArtikel(_aktuelleBelegPosition);
                    if (_aktuelleBelegPosition != null && !bValiddate)
                    {
                        _aktuelleBelegPosition.IsValiddate = true;
                    }
                    bValiddate = checkSollMenge2FaBelegPositionArtikel(_aktuelleBelegPosition);
                    if (_aktuelleBelegPosition != null && !bValiddate)
                    {
                        _aktuelleBelegPosition.IsValiddate = true;
                    }
                    bValiddate = true;
                    bValiddate = checkAltersteVerfalsdatum(_aktuelleBelegPosition);
                    if (_aktuelleBelegPosition != null && !bValiddate)
                    {
                        _aktuelleBelegPosition.IsValiddate = true;
                    }
                    // The reservation checks run only when the type's setting is above 0 and the
                    // quantity box is disabled.
                    if (_session.aktuellerBeleg.Belegart.ReservierungPruefen > 0 && !txtPosMenge.Enabled)
                    {
                        checkReservierungMenge(_aktuelleBelegPosition);
                    }
                    if (_session.aktuellerBeleg.Belegart.MitFAChargenReservierungPruefen > 0 && !txtPosMenge.Enabled)
                    {
                        checkReservierungChargen(_aktuelleBelegPosition);
                    }
                }
            }
            // When the detail form returns true, the position's Menge is passed by ref through
            // SetMenge2Position.
            if (_aktuelleBelegPosition != null && txtPosMenge.Enabled)
            {
                if (_aktuelleBelegPosition.ShowDetailsForm())
                {
                    decimal nMenge = _aktuelleBelegPosition.Menge;
                    SetMenge2Position(ref nMenge, _aktuelleBelegPosition);
                }
            }
            if (_aktuelleBelegPosition != null)
            {
                bool bValid = false;
                bool bValiddate = false;
                bool bRetVal = false;
                // Validation loop. The location, production order, permanent inventory (skipped
                // for collective documents), PPS charge, article limit, serial number and stock
                // checks run in order, each only if the previous one passed. Bestandswirkung -1
                // checks stock as Entnahme, 0 checks it as Keine, and any other value skips the
                // stock check. Other failures ask message 5237: Yes deletes the position and
                // leaves the loop, No runs the loop again.
                do
                {
                    bValiddate = false;
                    if (_aktuelleBelegPosition == null)
                    {
                        break;
                    }
                    bValid = aktualisierenPositionLP();
                    if (bValid)
                    {
                        chekArtikel2FertigungAuftragPosition(_aktuelleBelegPosition);
                    }

                    if (bValid && !IsSammelBeleg())
                    {
                        bValid = chekPermanenteInventur(_aktuelleBelegPosition.ZielLPKennung);
                    }
                    if (bValid)
                    {
                        chekPpsSollCharge(_aktuelleBelegPosition);
                    }
                    if (bValid)
                    {
                        chekMaximalAnzahlVerschiedenenArtikel(_aktuelleBelegPosition);
                    }
                    if (bValid)
                    {
                        bValid = setBelegPositionZielSeriennummer(_aktuelleBelegPosition);
                    }
                    if (bValid)
                    {
                        bRetVal = true;
                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                        {
                            bRetVal = chekBestandAufZielLagerFuerPosition(_aktuelleBelegPosition, Enumerations.Bestandswirkung.Entnahme);
                        }
                        else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 0)
                        {
                            bRetVal = chekBestandAufZielLagerFuerPosition(_aktuelleBelegPosition, Enumerations.Bestandswirkung.Keine);
                        }
                        if (!bRetVal)
                        {
                            bValid = false;
                            bValiddate = true;
                            // continue in a do-while jumps to the condition, which bValiddate true
                            // keeps satisfied, so the whole chain runs again immediately without
                            // asking the user.
                            continue;
                        }
                    }
                    if (!bValid && _aktuelleBelegPosition != null)
                    {
                        if (Messages.ZeigeMeldung(5237) == DialogResult.Yes)
                        {
                            bValiddate = false;
                            _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                            _aktuelleBelegPosition = null;
                            break;
                        }
                        else
                        {
                            bValiddate = true;
                        }
                    }
                }
                while (bValiddate);
            }
            chekUnverarbeiteteBelegeMitEinemFehler();
            // When the position was removed, a target-driven document steps back to the previous
            // position and any other document shows an empty position tab.
            if (_aktuelleBelegPosition == null)
            {
                if (_session.aktuellerBeleg.IstSollBeleg)
                {
                    positionMovePrevious();
                }
                else
                {
                    showTab2BelegPos(null);
                }
            }
            else
            {
                // User fields and the live copy are written before pruefenBelegPos. The document
                // is then re-checked, and if it is gone the main screen is shown and nothing
                // further runs.
                setUserfelder2AktuellePosition();
                saveLiveBelegPosition(_aktuelleBelegPosition);
                if (_session.aktuellerBeleg == null)
                {
                    zeige_Hauptbildschirm();
                    return;
                }
                if (pruefenBelegPos(ref strError, _aktuelleBelegPosition.Index))
                {
                    lagerplatzFuerInventurMerken();
                    if (_session.aktuellerBeleg != null)
                    {
                        showTab2BelegPos(null);
                    }
                    else
                    {
                        zeige_Hauptbildschirm();
                    }
                }
                else
                {
                    MessageBox.Show(strError, _tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    // After the error is shown, focus moves to the location box only when the
                    // location check also fails. anzInitHide is always 0 here.
                    if (!_aktuelleBelegPosition.PruefenLagerPlatzInPos(ref strError, anzInitHide))
                    {
                        txtPosLagerplatz.Focus();
                    }
                }
            }
            // With no current position and ScanModus 2, any existing position triggers saving the
            // document and starting a new one.
            if (_aktuelleBelegPosition == null && _session.aktuellerBeleg != null)
            {
                if (_session.aktuellerBeleg.Belegart.ScanModus == 2 && _session.aktuellerBeleg.BelPosList.Count >= 1)
                {
                    speichernBelegUndNeueBelegErzeugen();
                }
            }
            // Auto-save once the position count reaches MaxAnzahlPositionen, when that limit is
            // above 0 and the flag is set. For example, a limit of 10 with 10 positions saves. An
            // open pallet is closed first through btnPosPaletteEnde when online picking is active
            // and the button is visible.
            if (_aktuelleBelegPosition == null && _session.aktuellerBeleg != null)
            {
                if (_session.aktuellerBeleg.Belegart.IstBelegAutoSpeichernBeiMaxAnzahlPositioen && _session.aktuellerBeleg.Belegart.MaxAnzahlPositionen > 0 && _session.aktuellerBeleg.BelPosList.Count >= _session.aktuellerBeleg.Belegart.MaxAnzahlPositionen)
                {
                    if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus > 0 && btnPosPaletteEnde.Visible)
                    {
                        btnPosPaletteEnde_Click(btnPosPaletteEnde, null);
                    }
                    speichernBeleg(false, false);
                }
            }
            // When checkMemoryStatus reports a problem, the document is saved regardless of how
            // many positions it has.
            bool memOk = checkMemoryStatus();
            if (!memOk)
            {
                speichernBeleg(false, false);
            }
            positionBeibehaltenBeiPositionErfassen();
            positionBeibehaltenUndBelegSpeichern();
        }

        /// <summary>
        /// Applies only to ScanModus 1 and to documents without a ResourcePosition; null inputs do
        /// nothing. It replaces the position's live copy by deleting, saving and updating its
        /// index, then sends queued SQL.
        /// </summary>
        private void saveLiveBelegPosition(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }
            if (_session == null)
            {
                return;
            }
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.ScanModus != 1)
            {
                return;
            }
            if (_session.aktuellerBeleg.ResourcePosition != null)
            {
                return;
            }
            // DoEvents and Cursor.Show around the cursor change let the wait cursor paint before
            // the blocking database calls begin.
            Application.DoEvents();
            Cursor.Show();
            Cursor.Current = Cursors.WaitCursor;
            Cursor.Show();
            Application.DoEvents();
            pos.DeleteLiveBelegPosition();
            pos.SaveLiveBelegPosition();
            pos.UpdateLiveBelegPositionIndex();
            _dbManager.SendSql();
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Handler for the save button and menu item. Any other sender is ignored, so a call with a
        /// null sender does nothing. Unless ScanModus is 1, a document that is already saved is not
        /// saved again.
        /// </summary>
        private void btnBelegSpeichern_Click(object sender, EventArgs e)
        {
            if (sender != btnPosBelegSpeichern && sender != BelPosMenuSpeichern)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.ScanModus != 1)
            {
                if (_session.aktuellerBeleg.IstGeschpeichert)
                {
                    return;
                }
            }
            // Positions with an unconfirmed quantity are removed first. If any positions remain,
            // the last one becomes current and is shown; if none remain, the current position is
            // cleared.
            bool deleted = _session.aktuellerBeleg.DeletePositionMitNichtBestatigteMenge();
            if (deleted && _session.aktuellerBeleg.BelPosList.Count > 0)
            {
                _aktuelleBelegPosition = _session.aktuellerBeleg.BelPosList[_session.aktuellerBeleg.BelPosList.Count - 1];
                showTab2BelegPos(_aktuelleBelegPosition);
            }
            else if (deleted && _session.aktuellerBeleg.BelPosList.Count == 0)
            {
                _aktuelleBelegPosition = null;
            }
            if (!istMengeZuPositionEingegeben())
            {
                Messages.ZeigeMeldung(5230);
                txtPosMenge.Text = "";
                txtPosMenge.Focus();
                return;
            }
            if (istNullMengeInBelegExist())
            {
                return;
            }
            // The storage location check runs only when the document type forbids zero quantities.
            if (!_session.aktuellerBeleg.Belegart.IstNullMengenErlaubt)
            {
                if (!istLagerplatzZuPositionEingegeben())
                {
                    Messages.ZeigeMeldung(5012);
                    txtPosLagerplatz.Text = "";
                    txtPosLagerplatz.Focus();
                    return;
                }
            }
            // After confirmation 5079, handlers registered for this event may veto the save by
            // making executeEvents return false.
            DialogResult diares = Messages.ZeigeMeldung(5079);
            if (diares != DialogResult.Yes)
            {
                return;
            }
            bool bRetval = executeEvents(null, "btnBelegSpeichern_Click", null);
            if (!bRetval)
            {
                return;
            }
            if (_session.aktuellerBeleg.BelPosList.Count == 0)
            {
                if (Messages.ZeigeMeldung(5184) == DialogResult.No)
                {
                    showTab2BelegPos(null);
                    Application.DoEvents();
                    return;
                }
            }
            // Lock status and scan mode are reset to 0 just before saving.
            _session.aktuellerBeleg.SperrStatus = 0;
            _session.aktuellerBeleg.ScanModus = 0;
            speichernBeleg(null, null);
        }

        /// <summary>
        /// Saves through speichere_Beleg and stops if that fails. It then stores the signature, and
        /// when the device is configured online it either sends queued SQL and signatures or, if
        /// the database is unreachable, warns with message 5208. Finally it chooses the next
        /// screen.
        /// </summary>
        private void speichernBeleg(bool? istBearbeitet = null, bool? mitSollRestMengePruefung = null)
        {
            if (!speichere_Beleg(istBearbeitet, mitSollRestMengePruefung))
            {
                return;
            }
            Application.DoEvents();
            disablePanelBelegPosition();
            Application.DoEvents();
            _session.aktuellerBeleg.SaveUnterschrift();
            // istOnline stays false when the device is configured offline, so no send happens in
            // either block.
            bool istOnline = false;
            if (_dbManager.Konfiguration.Settings.Online)
            {
                istOnline = _dbManager.IstOnline();
                if (!istOnline)
                {
                    Messages.ZeigeMeldung(5208);
                }
            }
            if (_dbManager.Konfiguration.Settings.Online)
            {
                if (istOnline)
                {
                    //Forcing a cursor update
                    Cursor.Current = Cursors.WaitCursor;
                    _dbManager.SendSql();
                    sendUnterschriften();
                    Cursor.Current = Cursors.Default;
                }
            }
            enablePanelBelegPosition();
            Application.DoEvents();
            // PositionBeibehaltenModus 1 on a type that is not target-driven carries the last
            // position into a new document and then sends what that created. It returns before the
            // next-document logic below.
            if (_session.aktuellerBeleg.Belegart.PositionBeibehaltenModus == 1 && (!_session.aktuellerBeleg.Belegart.IstSollBeleg))
            {
                positionBeibehaltenBeiBelegSpeichern();
                if (_dbManager.Konfiguration.Settings.Online)
                {
                    if (istOnline)
                    {
                        //Forcing a cursor update
                        Cursor.Current = Cursors.WaitCursor;
                        _dbManager.SendSql();
                        sendUnterschriften();
                        Cursor.Current = Cursors.Default;
                    }
                }
                return;
            }
            // Every target-driven type starts a new document here. The Sollbeleg is kept only when
            // it is not finished and ScanModus is 4, and is cleared in all other cases. A type
            // that is not target-driven starts a new document only when MultiBelegModus is not 0;
            // otherwise the main screen is shown.
            if (_session.aktuellerBeleg != null)
            {
                bool isSollbelegErledigt = false;
                if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    isSollbelegErledigt = _session.Sollbeleg.IstMenge2SollbelegErledigt(_session.aktuellerBeleg);
                    Cursor.Current = Cursors.Default;
                }
                if (!_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.MultiBelegModus != 0)
                {
                    erzeuge_Beleg();
                }
                else if (_session.aktuellerBeleg.Belegart.IstSollBeleg && !isSollbelegErledigt && _session.aktuellerBeleg.Belegart.ScanModus == 4)
                {
                    erzeuge_Beleg();
                }
                else if (_session.aktuellerBeleg.Belegart.IstSollBeleg && isSollbelegErledigt == true)
                {
                    _session.Sollbeleg = null;
                    erzeuge_Beleg();
                }
                else if (_session.aktuellerBeleg.Belegart.IstSollBeleg && !isSollbelegErledigt && _session.aktuellerBeleg.Belegart.ScanModus != 4)
                {
                    _session.Sollbeleg = null;
                    erzeuge_Beleg();
                }
                else
                {
                    zeige_Hauptbildschirm();
                }
            }
            else
            {
                zeige_Hauptbildschirm();
            }
            Application.DoEvents();
        }
        /// <summary>
        /// When the document type uses pallet release, toggles the release status of the current
        /// position's pallet. With PalInPalWirkung 0 only that pallet changes. Otherwise, every
        /// position whose pallet's VaterVersandeinheit equals the current pallet's Versandeinheit
        /// is toggled with the current pallet's Sperrgrund. The first failure stops the loop and
        /// skips changeControlsFurPalettenFreigabe.
        /// </summary>
        private void setPalettenFreigabeStatus()
        {
            if (!_session.aktuellerBeleg.Belegart.IstPalettenFreigabe)
            {
                return;
            }
            if (_aktuelleBelegPosition == null)
            {
                return;
            }
            bool bValid = true;
            BelegPosition pos = _aktuelleBelegPosition;
            if (_session.aktuellerBeleg.Belegart.PalInPalWirkung == 0)
            {
                bValid = setPaletteFreigabeStatus(pos);
            }
            else
            {
                bValid = setPaletteFreigabeStatus(pos);
                for (int i = 0; i < _session.aktuellerBeleg.BelPosList.Count; i++)
                {
                    if (!bValid)
                    {
                        break;
                    }
                    pos = _session.aktuellerBeleg.BelPosList[i];
                    // Positions without a pallet, or whose pallet is not initialised, are skipped.
                    if (pos.Palette != null)
                    {
                        if (pos.Palette.IsInitialize)
                        {
                            if (pos.Palette.VaterVersandeinheit == _aktuelleBelegPosition.Palette.Versandeinheit)
                            {
                                bValid = setPaletteFreigabeStatus(pos, _aktuelleBelegPosition.Palette.Sperrgrund);
                            }
                        }
                    }
                }
            }
            if (!bValid)
            {
                return;
            }
            changeControlsFurPalettenFreigabe();
        }
        /// <summary>
        /// Toggles one pallet. A pallet that is not Gesperrt is blocked with Location as the
        /// reason, and a blocked pallet is released. With _autoSync the block goes through the
        /// publisher and its result is returned. Otherwise the local call is used and the result
        /// stays true, as it also does for a null position.
        /// </summary>
        private bool setPaletteFreigabeStatus(BelegPosition pos)
        {
            bool bValid = true;
            if (pos == null)
            {
                return bValid;
            }
            if (pos.Palette.FreigabeStatus != Enumerations.FreigabeStatus.Gesperrt)
            {
                if (_autoSync)
                {
                    bValid = pos.Palette.SperrgrungSetzenOnPublisher(Location);
                }
                else
                {
                    pos.Palette.SperrgrungSetzen(Location);
                }
            }
            else
            {
                pos.Palette.Freigeben();
            }
            return bValid;
        }
        /// <summary>
        /// Same toggle with an explicit Sperrgrund, used for the nested pallets in
        /// setPalettenFreigabeStatus.
        /// </summary>
        private bool setPaletteFreigabeStatus(BelegPosition pos, int Sperrgrund)
        {
            bool bValid = true;
            if (pos == null)
            {
                return bValid;
            }
            if (pos.Palette.FreigabeStatus != Enumerations.FreigabeStatus.Gesperrt)
            {
                if (_autoSync)
                {
                    bValid = pos.Palette.SperrgrundSetzenOnPublisher(Sperrgrund);
                }
                else
                {
                    pos.Palette.SperrgrungSetzen(Sperrgrund);
                }
            }
            else
            {
                pos.Palette.Freigeben();
            }
            return bValid;
        }
        /// <summary>
        /// For target-driven types with online picking and ZielbelegFortsetzenModus set, saves the
        /// session and opens a new document for the same recipient. It carries values over and
        /// resets the Sollbeleg's finished positions and captured quantities. Errors are shown and
        /// logged, not thrown.
        /// </summary>
        private void zielBelegFortsetzen()
        {
            if (_session == null)
            {
                return;
            }
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            if (_session.Sollbeleg == null)
            {
                return;
            }
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus == 0)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus == 0)
            {
                return;
            }
            try
            {
                string empfaenger = _session.aktuellerBeleg.Empfaenger;
                // Order matters here. The recipient is read and the session saved first, and
                // processed quantities are transferred from aktuellerBeleg before NeuerBeleg
                // replaces it.
                _session.Save(null);
                _aktuelleBelegPosition = null;
                _session.Sollbeleg.SetMengeVerarbeitet2SollPositionen(_session.aktuellerBeleg);
                _session.NeuerBeleg(0, empfaenger, _mdeGeraet);
                _session.CopyValues();
                _session.Sollbeleg.ResetFertigeSollPositionen();
                _session.Sollbeleg.ResetMengeErfast();
            }
            catch (Exception ex)
            {
                MessageBox.Show("zielBelegFortsetzen\n" + ex.Message);
                Log.Save("zielBelegFortsetzen\n" + ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Same sequence as zielBelegFortsetzen, but for types without online picking. The
        /// Sollbeleg steps run only for target-driven types, so other types work without a
        /// Sollbeleg.
        /// </summary>
        private void speichernBelegUndNeueBelegErzeugen()
        {
            if (_session == null)
            {
                return;
            }
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            if (_session.Sollbeleg == null && _session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus > 0)
            {
                return;
            }
            try
            {
                bool bIstSollBeleg = _session.aktuellerBeleg.Belegart.IstSollBeleg;
                string empfaenger = _session.aktuellerBeleg.Empfaenger;
                _session.Save(null);
                _aktuelleBelegPosition = null;
                if (bIstSollBeleg)
                {
                    _session.Sollbeleg.SetMengeVerarbeitet2SollPositionen(_session.aktuellerBeleg);
                }
                _session.NeuerBeleg(0, empfaenger, _mdeGeraet);
                _session.CopyValues();
                if (bIstSollBeleg)
                {
                    _session.Sollbeleg.ResetFertigeSollPositionen();
                    _session.Sollbeleg.ResetMengeErfast();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("speichernBelegUndNeueBelegErzeugen\n" + ex.Message);
                Log.Save("speichernBelegUndNeueBelegErzeugen\n" + ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Starts a new document that keeps the current one's values and reuses its last position
        /// with quantities zeroed. This applies only to types that are not target-driven, with
        /// PositionBeibehaltenModus 1 and at least one position.
        /// </summary>
        private void positionBeibehaltenBeiBelegSpeichern()
        {
            if (_session == null)
            {
                return;
            }
            if (_session.aktuellerBeleg == null)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.PositionBeibehaltenModus != 1)
            {
                return;
            }
            if (_session.aktuellerBeleg.BelPosList.Count == 0)
            {
                return;
            }
            try
            {
                string empfaenger = _session.aktuellerBeleg.Empfaenger;
                int cnt = _session.aktuellerBeleg.BelPosList.Count;
                BelegPosition newPos = _session.aktuellerBeleg.BelPosList[cnt - 1];
                // The temporary Beleg is paired with the current document in CopyValues before
                // NeuerBeleg replaces it, and with the new current document afterwards, so values
                // bridge the switch.
                Beleg neuerBeleg = new Beleg(_session, _dbManager, _session.Mandant, _session.BelegArten, _mdeGeraet);
                _session.CopyValues(neuerBeleg, _session.aktuellerBeleg);
                _session.NeuerBeleg(0, empfaenger, _mdeGeraet);
                _session.CopyValues(_session.aktuellerBeleg, neuerBeleg);
                //neue Position an akt. Beleg anhängen
                newPos.MdeBelID = _session.aktuellerBeleg.MdeBelID;
                newPos.MdeBelPosID = 0;
                _session.aktuellerBeleg.BelPosList.Add(newPos);
                _aktuelleBelegPosition = newPos;
                _aktuelleBelegPosition.ParentBeleg = _session.aktuellerBeleg;
                _aktuelleBelegPosition.Menge = 0;
                _aktuelleBelegPosition.MengeBasis = 0;
                showTab2BelegPos(_aktuelleBelegPosition);
                txtPosMenge.Focus();
            }
            catch (Exception ex)
            {
                MessageBox.Show("positionBeibehalten\n" + ex.Message);
                Log.Save("positionBeibehalten\n" + ex.Message + "\n" + ex.StackTrace);
            }
        }
    }
}
