/*
 * Runs the per-position steps of the main form once a position is captured: choosing an article
 * variant, writing active-charge records, building Wareneinsatz records for charges and serial
 * numbers, storing label data and remembering the last Inventur storage place. It also runs a set
 * of checks. Most of the checks read the Belegart settings of _session.aktuellerBeleg to decide
 * whether they apply and how strictly. A failed check shows a numbered message and either returns
 * false to block the caller, or removes the position through DeleteBelegPosition and sets
 * _aktuelleBelegPosition to null. Some steps save their records at once only when
 * IstMDEBelegNichtSpeichern is set; otherwise they only keep the records on the position.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;


namespace belnetor.MDE.Device.App
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Tries to set the variant (AuspraegungID) of an initialized article from the variants
        /// read by its Artikelnummer. It returns true only when a variant was set, either through
        /// the dialog's OK or because there is a single row. An uninitialized article, no rows, a
        /// confirmed abort or any other dialog result gives false.
        /// </summary>
        private bool initArtikelVarianten2Position(Artikel artikel)
        {
            bool bRet = false;
            string msg = string.Empty;

            if (artikel.IsInitialize == false)
            {
                return bRet;
            }

            ArtikelVarianten artikelVarianten = new ArtikelVarianten(_dbManager, _tools, _mandant.MandantID);

            artikelVarianten.ReadArtikelVariantenByArtikelnummer(artikel.Artikelnummer);

            // With more than one variant the user must pick one; the dialog writes the chosen id
            // straight into artikel.AuspraegungID through the out argument.
            if (artikelVarianten.dtMdeArtikelVarianten.Rows.Count > 1)
            {
                bool doLoop = false;

                do
                {
                    doLoop = false;
                    DialogResult dr = artikelVarianten.OpenVariantenAuswahlForm(out msg, out artikel.AuspraegungID);

                    // Abort asks message 5086: No reopens the dialog, and any other answer leaves
                    // the loop with bRet still false. A result that is neither OK nor Abort also
                    // ends the loop with false.
                    if (dr == DialogResult.Abort)
                    {
                        DialogResult dr2 = Messages.ZeigeMeldung(5086);

                        if (dr2 == DialogResult.No)
                        {
                            doLoop = true;
                        }
                    }

                    else if (dr == DialogResult.OK)
                    {
                        doLoop = false;
                        bRet = true;
                    }

                } while (doLoop);
            }

            else if (artikelVarianten.dtMdeArtikelVarianten.Rows.Count == 1)
            {
                // Exactly one variant is taken without asking: its AuspraegungID is copied and the
                // row initializes the article's variant object. Zero rows skip both branches and
                // return false.
                DataRow dr2 = artikelVarianten.dtMdeArtikelVarianten.Rows[0];

                artikel.AuspraegungID = (int)dr2["AuspraegungID"];

                artikel.ArtikelVarianten.ArtikelVariant.InitArtikelVariant(dr2);

                bRet = true;
            }

            return bRet;
        }

        #region Actives Charge
        /// <summary>
        /// Only for Belegart.IstAktiveCharge. It first closes the open records for this Mandant,
        /// Arbeitsplatz and Artikelnummer, then lets the user pick one charge per reference of the
        /// position and saves a new record for each pick.
        /// </summary>
        private void bearbeitenAktiveCharge(BelegPosition belPos)
        {
            if (belPos == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstAktiveCharge == false)
            {
                return;
            }

            AktiveCharge aktiveCharge = new AktiveCharge(_dbManager, _tools, _mandant.MandantID, _mandant.BelegIahr);

            long versandeinheit = 0;
            // In pallet mode the pallet's Versandeinheit is stored with each record, and a mixed
            // pallet stops with message 5017 before anything is closed. Outside pallet mode, or
            // without an initialized pallet, the value stays 0.
            if (IsPalettenMode() == true)
            {
                if (belPos.Palette != null)
                {
                    if (belPos.Palette.IsInitialize)
                    {
                        if (belPos.Palette.IstMischpalette())
                        {
                            Messages.ZeigeMeldung(5017);
                            return;
                        }

                        versandeinheit = belPos.Palette.Versandeinheit;
                    }
                }
            }

            // Only rows with EndeDatum IS NULL are matched, and this update runs once, before any
            // new record is saved in the loop below.
            string whereKlausel = "WHERE Mandant = " + _mandant.MandantID.ToString()
                + " AND Arbeitsplatz = " + Tools.Str2Sql(belPos.ParentBeleg.Arbeitsplatz)
                + " AND Artikelnummer = " + Tools.Str2Sql(belPos.Artikelnummer)
                + " AND EndeDatum IS NULL";

            Cursor.Current = Cursors.WaitCursor;
            aktiveCharge.UpdateEndeDatum2ActiveCharge(whereKlausel);
            Cursor.Current = Cursors.Default;

            // Each reference is handled on its own. Only charges flagged SaveZulassig are offered,
            // and a reference with none of them is skipped without a dialog.
            for (int i = 0; i < belPos.BelPosReferenzListe.Count; i++)
            {
                BelegPositionReferenz belPosRef = belPos.BelPosReferenzListe[i];
                ArrayList aktiveChargenListe = new ArrayList();

                BelegPositionReferenzCh belPosRefCh = null;
                for (int j = 0; j < belPosRef.BelPosReferenzChListe.Count; j++)
                {
                    belPosRefCh = belPosRef.BelPosReferenzChListe[j];

                    if (belPosRefCh.SaveZulassig)
                    {
                        aktiveChargenListe.Add(belPosRefCh.Charge);
                    }
                }

                if (aktiveChargenListe.Count == 0)
                {
                    continue;
                }
                else
                {
                    bool wiederholen = false;
                    string aktiveCharge1 = string.Empty;
                    DialogResult dr;

                    do
                    {
                        wiederholen = false;
                        dr = aktiveCharge.GetAktiveChargenDialog(out aktiveCharge1, aktiveChargenListe);

                        // Abort asks message 56: Yes leaves this reference without saving, while
                        // No reopens the selection.
                        if (dr == DialogResult.Abort)
                        {
                            if (Messages.ZeigeMeldung(56) == DialogResult.Yes)
                            {
                                //bei Ja-Antwort raus!
                                wiederholen = false;
                            }
                            else
                            {
                                //bei Nein-Antwort bleiben wir in Abfrage
                                wiederholen = true;
                            }
                        }
                    } while (wiederholen);

                    if (dr != DialogResult.Abort)
                    {
                        // The one aktiveCharge instance is initialized again for each reference,
                        // with the charge chosen for it, before every Save; new DateTime() passes
                        // DateTime.MinValue.
                        aktiveCharge.InitAktiveCharge(belPos.ParentBeleg.Arbeitsplatz, belPos.Artikelnummer, DateTime.Now,
                            _konfigurator.Settings.Erfasser, new DateTime(), "",
                            aktiveCharge1, versandeinheit, _mandant.BelegIahr);

                        Cursor.Current = Cursors.WaitCursor;
                        aktiveCharge.Save();
                        Cursor.Current = Cursors.Default;
                    }
                }
            }
        }
        #endregion

        #region Chargen Wareneinsatz
        /// <summary>
        /// Only when Belegart.IstChargenWareneinsatz is set, and only for the first reference of
        /// the position: it creates one ChargenWareneinsatz per charge entry that has none yet.
        /// Each one joins the header data of the current document's ChargeWareneinsatz with this
        /// position's article and the entry's charge.
        /// </summary>
        private void bearbeitenChargenWareneinsatz(BelegPosition belPos)
        {
            if (_session.aktuellerBeleg.Belegart.IstChargenWareneinsatz == false)
            {
                return;
            }

            if (belPos == null)
            {
                return;
            }

            if (belPos.BelPosReferenzListe == null)
            {
                return;
            }

            if (belPos.BelPosReferenzListe.Count == 0)
            {
                return;
            }

            // Only BelPosReferenzListe[0] is read here; any further references are not processed.
            BelegPositionReferenz belPosRef = belPos.BelPosReferenzListe[0];

            if (belPosRef.BelPosReferenzChListe == null)
            {
                return;
            }

            if (belPosRef.BelPosReferenzChListe.Count == 0)
            {
                return;
            }

            for (int i = 0; i < belPosRef.BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh belPosRefCh = belPosRef.BelPosReferenzChListe[i];

                // Entries that already carry a ChargeWareneinsatz are skipped, so a second call
                // for the same position creates records only for charges added since.
                if (belPosRefCh.ChargeWareneinsatz == null)
                {
                    ChargenWareneinsatz chargenWareneinsatz = new ChargenWareneinsatz(_dbManager, _mandant.MandantID);

                    Structurs.ChargenWareneinsatzStructur s = new Structurs.ChargenWareneinsatzStructur();

                    // Artikelnummer, Charge, FABelID and Arbeitsplatznummer come from the
                    // session's header record; WEArtikelnummer, WECharge and MachineID come from
                    // this position and entry.
                    s.Artikelnummer = _session.aktuellerBeleg.ChargeWareneinsatz.Artikelnummer;
                    s.Charge = _session.aktuellerBeleg.ChargeWareneinsatz.Charge;
                    s.Bemerkungen = "";
                    s.Datum = System.DateTime.Now;
                    s.WEArtikelnummer = belPos.Artikelnummer;
                    s.WECharge = belPosRefCh.Charge;
                    s.MachineID = belPos.MachineID;
                    s.FABelID = _session.aktuellerBeleg.ChargeWareneinsatz.FABelID;
                    s.Arbeitsplatznummer = _session.aktuellerBeleg.ChargeWareneinsatz.Arbeitsplatznummer;

                    chargenWareneinsatz.InitChargenWareneinsatz(s);

                    // Pallet data is added only for an initialized pallet; otherwise the record
                    // carries no Versandeinheit or BelegJahr.
                    if (belPos.Palette != null && belPos.Palette.IsInitialize)
                    {
                        chargenWareneinsatz.InitChargenWareneinsatzPal(belPos.Palette.Versandeinheit, belPos.Palette.BelegJahr);
                    }

                    // The record is saved at once only when IstMDEBelegNichtSpeichern is set;
                    // otherwise it is just attached to the entry below.
                    if (_session.aktuellerBeleg.Belegart.IstMDEBelegNichtSpeichern)
                    {
                        Cursor.Current = Cursors.WaitCursor;
                        chargenWareneinsatz.Save(null);
                        Cursor.Current = Cursors.Default;
                    }

                    // Attaching the object is what marks the entry as handled for the null check
                    // above.
                    belPosRefCh.ChargeWareneinsatz = chargenWareneinsatz;
                }
            }
        }
        #endregion

        #region Seriennummern Wareneinsatz
        /// <summary>
        /// Rebuilds belPos.SeriennummernWareneinsatzList from the first reference, with records
        /// made by initSeriennummernWareneinsatz and filled with serial numbers, then with charges.
        /// SeriennummernWareneinsatzModus 0 switches the step off.
        /// </summary>
        private void bearbeitenSeriennummernWareneinsatz(BelegPosition belPos)
        {
            if (_session.aktuellerBeleg.Belegart.SeriennummernWareneinsatzModus == 0)
            {
                return;
            }

            if (belPos == null)
            {
                return;
            }

            if (belPos.BelPosReferenzListe == null)
            {
                return;
            }

            if (belPos.BelPosReferenzListe.Count == 0)
            {
                return;
            }

            // Clearing first makes repeated calls rebuild the list instead of appending to it.
            belPos.SeriennummernWareneinsatzList.Clear();

            BelegPositionReferenz belPosRef = belPos.BelPosReferenzListe[0];

            // This first record is added to the list in every case, even when the reference has no
            // serials and no charges.
            SeriennummernWareneinsatz sernnummerWareneinsatz = initSeriennummernWareneinsatz(belPos);

            if (belPos.Palette != null && belPos.Palette.IsInitialize)
            {
                sernnummerWareneinsatz.InitSeriennummernWareneinsatzPal(belPos.Palette.Versandeinheit, belPos.Palette.BelegJahr);
            }

            // damit Wareneinsatz erzeugt wird, auch ohne Seriennummern/Chargen
            if (belPosRef.BelPosReferenzSnListe.Count == 0 &&
                belPosRef.BelPosReferenzChListe.Count == 0 &&
                _session.aktuellerBeleg.Belegart.IstMDEBelegNichtSpeichern)
            {
                sernnummerWareneinsatz.Save(null);
            }

            belPos.SeriennummernWareneinsatzList.Add(sernnummerWareneinsatz);

            // Index 0 reuses the record made above, and each later index creates and adds a new
            // one. Example with serials S1 and S2: the first record gets S1, a second record gets
            // S2, and the list holds two records.
            for (int i = 0; i < belPosRef.BelPosReferenzSnListe.Count; i++)
            {
                BelegPositionReferenzSN belPosRefSN = belPosRef.BelPosReferenzSnListe[i];

                if (i > 0)
                {
                    sernnummerWareneinsatz = initSeriennummernWareneinsatz(belPos);
                    belPos.SeriennummernWareneinsatzList.Add(sernnummerWareneinsatz);

                    if (belPos.Palette != null && belPos.Palette.IsInitialize)
                    {
                        sernnummerWareneinsatz.InitSeriennummernWareneinsatzPal(belPos.Palette.Versandeinheit, belPos.Palette.BelegJahr);
                    }
                }

                sernnummerWareneinsatz.WESeriennummer = belPosRefSN.Seriennummer;

                // Each record is saved right after it is filled only when
                // IstMDEBelegNichtSpeichern is set; otherwise it stays in the list unsaved.
                if (_session.aktuellerBeleg.Belegart.IstMDEBelegNichtSpeichern)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    sernnummerWareneinsatz.Save(null);
                    Cursor.Current = Cursors.Default;
                }
            }

            // The charge loop starts from whichever record the serial loop left in
            // sernnummerWareneinsatz. Trace with serials S1, S2 and charge C1: C1 and its Menge go
            // onto the record that already holds S2, and no third record is made. With
            // IstMDEBelegNichtSpeichern set, that record is saved a second time. Without serials,
            // charge 0 goes onto the first record.
            for (int i = 0; i < belPosRef.BelPosReferenzChListe.Count; i++)
            {
                BelegPositionReferenzCh belPosRefCh = belPosRef.BelPosReferenzChListe[i];

                if (i > 0)
                {
                    sernnummerWareneinsatz = initSeriennummernWareneinsatz(belPos);
                    belPos.SeriennummernWareneinsatzList.Add(sernnummerWareneinsatz);

                    if (belPos.Palette != null && belPos.Palette.IsInitialize)
                    {
                        sernnummerWareneinsatz.InitSeriennummernWareneinsatzPal(belPos.Palette.Versandeinheit, belPos.Palette.BelegJahr);
                    }
                }

                sernnummerWareneinsatz.WECharge = belPosRefCh.Charge;
                sernnummerWareneinsatz.WEChargeMenge = belPosRefCh.Menge;

                if (_session.aktuellerBeleg.Belegart.IstMDEBelegNichtSpeichern)
                {
                    Cursor.Current = Cursors.WaitCursor;
                    sernnummerWareneinsatz.Save(null);
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Builds one record from the current document's SeriennummerWareneinsatz header data plus
        /// the position's Artikelnummer and MachineID. WESeriennummer and WECharge are left empty
        /// and WEChargeMenge is 0 for the caller to fill. Datum is read at each call, so records of
        /// one run can differ slightly in time.
        /// </summary>
        private SeriennummernWareneinsatz initSeriennummernWareneinsatz(BelegPosition belPos)
        {
            SeriennummernWareneinsatz sernnummerWareneinsatz = new SeriennummernWareneinsatz(_dbManager, _mandant.MandantID);

            Structurs.SeriennummernWareneinsatz struc = new Structurs.SeriennummernWareneinsatz();

            struc.Artikelnummer = _session.aktuellerBeleg.SeriennummerWareneinsatz.Artikelnummer;
            struc.Seriennummer = _session.aktuellerBeleg.SeriennummerWareneinsatz.Seriennummer;
            struc.Bemerkungen = "";
            struc.Datum = System.DateTime.Now;
            struc.WEArtikelnummer = belPos.Artikelnummer;
            struc.WESeriennummer = string.Empty;
            struc.MachineID = belPos.MachineID;
            struc.FABelID = _session.aktuellerBeleg.SeriennummerWareneinsatz.FABelID;
            struc.Arbeitsplatznummer = _session.aktuellerBeleg.SeriennummerWareneinsatz.Arbeitsplatznummer;
            struc.WECharge = string.Empty;
            struc.WEChargeMenge = 0;

            sernnummerWareneinsatz.InitSeriennummernWareneinsatz(struc);

            return sernnummerWareneinsatz;
        }
        #endregion

        /// <summary>
        /// Stores label data for the current position, preferring _aktuelleBelegPosition over
        /// _aktuelleBelegPositionSoll. Nothing happens without a session or when both positions are
        /// null.
        /// </summary>
        private void initArtikelEtikettenAusMDEPosition()
        {
            if (_session == null)
            {
                return;
            }

            if (_aktuelleBelegPosition == null && _aktuelleBelegPositionSoll == null)
            {
                return;
            }

            ArtikelEtikettenAusMDEPosition etiAusMDEPos = new ArtikelEtikettenAusMDEPosition(_dbManager, _mdeGeraet);

            BelegPosition pos = null;

            if (_aktuelleBelegPosition != null)
            {
                pos = _aktuelleBelegPosition;
            }
            else if (_aktuelleBelegPositionSoll != null)
            {
                pos = _aktuelleBelegPositionSoll;
            }

            // Init reports whether there is anything to store. Only then is Save called, and in
            // online mode _dbManager.SendSql runs straight after it.
            bool isSave = etiAusMDEPos.Init(_session, pos);

            if (isSave)
            {
                etiAusMDEPos.Save();
            }

            if (isSave && _dbManager.Konfiguration.Settings.Online)
            {
                Cursor.Current = Cursors.WaitCursor;
                _dbManager.SendSql();
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// For Inventur documents, copies the current storage place into the document's Letzte*
        /// fields so later positions can refer to it. This happens only when _aktuelleLagerplatzId
        /// is positive.
        /// </summary>
        private void lagerplatzFuerInventurMerken()
        {
            if (_aktuelleLagerplatzId > 0 && _session.aktuellerBeleg.Belegart.IstInventur)
            {
                _session.aktuellerBeleg.LetzteLagerPlatzID = _aktuelleLagerplatzId;
                // Reading the place into the shared _tools.Lagerplatz supplies Lagerkennung on the
                // next line, and that shared object keeps holding this place afterwards.
                _tools.Lagerplatz.ReadLagerPlatzID(_aktuelleLagerplatzId.ToString());
                _session.aktuellerBeleg.LetzteLagerKennung = _tools.Lagerplatz.Lagerkennung;
                // The stored description is the text box content as shown, not a value from the
                // record just read.
                _session.aktuellerBeleg.LetzteLagerPlatzBezeichnung = txtPosLagerplatz.Text;
            }
        }
        #region Prüfungen
        #region zulässige Anzahl Position je Beleg
        /// <summary>
        /// MaxAnzahlPositionen 0 means no limit. The test is &gt;=, so with a limit of 10 and 10
        /// positions already present it shows message 5048 and returns false; the limit is reached
        /// but never exceeded.
        /// </summary>
        private bool checkMaxAnzahlpositionen()
        {
            bool bRet = true;

            if (_session.aktuellerBeleg.Belegart.MaxAnzahlPositionen == 0)
            {
                return bRet;
            }

            if (_session.aktuellerBeleg.BelPosList.Count >= _session.aktuellerBeleg.Belegart.MaxAnzahlPositionen)
            {
                Messages.ZeigeMeldung(5048);
                bRet = false;
            }

            return bRet;
        }
        #endregion

        /// <summary>
        /// Minimum counterpart of checkMaxAnzahlpositionen. A missing session or document, or
        /// MinAnzahlPositionen 0, counts as passed. Example: a minimum of 3 with 2 positions shows
        /// message 5240 with "3" and returns false.
        /// </summary>
        private bool checkMinAnzahlpositionen()
        {
            bool bRet = true;

            if (_session == null)
            {
                return bRet;
            }

            if (_session.aktuellerBeleg == null)
            {
                return bRet;
            }

            if (_session.aktuellerBeleg.Belegart.MinAnzahlPositionen == 0)
            {
                return bRet;
            }


            if (_session.aktuellerBeleg.BelPosList.Count < _session.aktuellerBeleg.Belegart.MinAnzahlPositionen)
            {
                Messages.ZeigeMeldung(5240, _session.aktuellerBeleg.Belegart.MinAnzahlPositionen.ToString());
                bRet = false;
            }

            return bRet;
        }

        #region Speicher prüfen
        /// <summary>
        /// true: genügend Speicher
        ///  false: Speicher wird benötigt
        /// </summary>
        /// <returns></returns>
        private bool checkMemoryStatus()
        {
            // The integer division at the next step truncates (1,500,000 / 1024 = 1464), and a
            // further division by 1024 follows. The start value from
            // Konfigurator.GlobalMemoryStatusProgramStart is divided only once, so both sides are
            // compared on that scale.
            int aktuellerFreierRam = 0;
            Tools.MemoryStatus._MEMORYSTATUS memorystatus;
            memorystatus = Tools.MemoryStatus.GetGlobalMemoryStatus();
            aktuellerFreierRam = memorystatus.dwAvailPhys / 1024;

            decimal startFreierRam = decimal.Divide(Konfigurator.GlobalMemoryStatusProgramStart, 1024);
            decimal jetztFreierRam = decimal.Divide(aktuellerFreierRam, 1024);

            bool isFreierRamOK = true;

            // Memory counts as short when the value dropped by 27 or more since start, or when 1
            // or less is left. Examples: start 40 and now 12 gives 28, which is short; start 20
            // and now 0.8 is short by the second rule.
            if (startFreierRam - jetztFreierRam >= 27) isFreierRamOK = false;
            if (jetztFreierRam <= 1) isFreierRamOK = false;

            if (isFreierRamOK)
                return isFreierRamOK;

            // When memory is short, the result depends on the settings: false if
            // WarnungBeiNichtGenuegendSpeicher or
            // AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher is set, true when neither is
            // set, and in that case nothing is shown.
            if (_konfigurator.Settings.WarnungBeiNichtGenuegendSpeicher)
                Messages.ZeigeMeldung(5241);

            if (_konfigurator.Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher)
            {
                Messages.ZeigeMeldung(5241);
                isFreierRamOK = false;
            }

            if (!_konfigurator.Settings.WarnungBeiNichtGenuegendSpeicher &&
               !_konfigurator.Settings.AutomatescheBelegSpeichernBeiNichtGenuegendSpeicher)
            {
                isFreierRamOK = true;
            }

            return isFreierRamOK;
            
        }
        #endregion
        /// <summary>
        /// Decides whether a scan result may become a position. Outside pallet mode, an initialized
        /// article passes with istArtikelVorhanden set, and an unknown article passes only if
        /// NichtVorhandeneArtikelZulaessig is set. In pallet mode, a found pallet or applikator
        /// passes, and so does an NVE scan without a pallet when the Belegart allows it; otherwise
        /// the result is false.
        /// </summary>
        private bool checkResultToPosition(Artikel artikel, Palette palette, PaletteApplikator paletteApp, NVEParser parser
            , out bool istArtikelVorhanden, ref bool Cancel2Replication)
        {
            bool retVal = true;
            istArtikelVorhanden = false;

            if (!IsPalettenMode())
            {
                if (artikel.IsInitialize)
                {
                    istArtikelVorhanden = true;
                    return true;
                }

                if (artikel.IsInitialize == false && _konfigurator.ArtikelSucheEinstellungen.NichtVorhandeneArtikelZulaessig == true)
                {
                    return true;
                }

                return false;
            }

            if (palette.IsInitialize || paletteApp.IsInitialize)
            {
                // Cancel2Replication is a ref flag that is only ever set to true here, so the
                // caller's value is kept in every other case.
                Cancel2Replication = true;

                istArtikelVorhanden = true;
                retVal = true;
            }
            // Palette nicht gefunden kann bedeuten das es 
            // 1 Artikel (der interne Bereich wird auf NVE gesetzt) ist
            // 2 Eine nicht vorhandene Palette ist                
            else if (_session.aktuellerBeleg.Belegart.NichtVorhandenePalettenZulaessig && parser.IsNVE)
            {
                // In this case the NVE is accepted, but istArtikelVorhanden stays false because no
                // pallet was found.
                retVal = true;
            }
            else
            {
                return false;
            }

            #region prüfen ob die NVE zur Inventur gehört

            // For Inventur documents with mitEmpfaenger(), a pallet already tied to a count list
            // (AktuelleInventurBelegID not 0) is looked up in KHKIVBelege. The user must then
            // confirm message 5059, which names the Versandeinheit and the list with its ID.
            if (retVal == true && _session.aktuellerBeleg.Belegart.IstInventur && mitEmpfaenger())
            {
                if (palette.AktuelleInventurBelegID != 0)
                {
                    string sqlString = "SELECT ZaehllisteID, Zaehlliste FROM KHKIVBelege " +
                            "WHERE Mandant = " + _konfigurator.Settings.Mandant +
                            " AND ZaehllisteID = " + palette.AktuelleInventurBelegID.ToString();

                    DataTable dt = _dbManager.GetDataTable(sqlString, "KHKIVBelege");

                    // If the query gives null or no rows, retVal stays true and no question is
                    // asked.
                    if (dt != null && dt.Rows.Count > 0)
                    {
                        int zaehllisteId = dt.Rows[0].IsNull("ZaehllisteID") ? 0 : (int)dt.Rows[0]["ZaehllisteID"];
                        string zaehliste = dt.Rows[0].IsNull("Zaehlliste") ? "" : (string)dt.Rows[0]["Zaehlliste"];

                        DialogResult dr = Messages.ZeigeMeldung(5059, new string[] { palette.Versandeinheit.ToString(), zaehliste + " (ID: " + zaehllisteId.ToString() + ")" });
                        if (dr == DialogResult.Yes)
                        {
                            retVal = true;
                        }
                        else
                        {
                            retVal = false;
                            // Declining clears the article text box, and Application.DoEvents lets
                            // the cleared box repaint before false is returned.
                            txtPosArtikel.Text = "";
                            Application.DoEvents();
                        }
                    }
                }
                else
                {
                    retVal = true;
                }
            }

            #endregion
            return retVal;
        }

        /// <summary>
        /// Only with _autoSync, a PPS document, IstFertigungsauftragPositionArtikelPruefen, a
        /// non-zero FaBelID and a position article. It checks the position's article against the
        /// FaBelID document through getPPSFaBelegKopf.
        /// </summary>
        private void chekArtikel2FABeleg(BelegPosition pos)
        {
            if (_autoSync == false)
            {
                return;
            }

            if (pos == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstPPS == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstFertigungsauftragPositionArtikelPruefen == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.FaBelID == 0)
            {
                return;
            }

            if (string.IsNullOrEmpty(pos.Artikelnummer))
            {
                return;
            }

            int faBelId = _session.aktuellerBeleg.FaBelID;
            string istEingelastet = string.Empty;

            string artikelnummer = pos.Artikelnummer;
            int auspraegungId = pos.AuspraegungID;
            decimal essMenge = 0;
            decimal gutMenge = 0;
            int maMandantId = 0;

            bool dsGetroffen = false;
            // The ref arguments are seeded with the position's values, and only the artikelnummer
            // that comes back is used below. If the call returns false, message 5242 is shown and
            // the position stays.
            dsGetroffen = getPPSFaBelegKopf(ref faBelId, ref istEingelastet, ref artikelnummer,
                ref auspraegungId, ref essMenge, ref gutMenge, ref maMandantId);

            if (dsGetroffen == false)
            {
                Messages.ZeigeMeldung(5242);
                return;
            }

            // An empty artikelnummer after the call is handled as a mismatch. With
            // IstFalscheArtikelZulaessig, message 5053 is shown and the position is kept unless
            // the answer is No. Without it, message 5038 is shown and the position is removed. A
            // non-empty value keeps the position silently.
            if (artikelnummer == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig)
            {
                DialogResult dr = Messages.ZeigeMeldung(5053, pos.Artikelnummer);

                if (dr == DialogResult.No)
                {
                    // Removing by Index and clearing _aktuelleBelegPosition keep later steps from
                    // using the removed position.
                    _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                    _aktuelleBelegPosition = null;
                }
            }

            else if (artikelnummer == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == false)
            {
                Messages.ZeigeMeldung(5038, pos.Artikelnummer);
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Same flow as chekArtikel2FABeleg, but gated by
        /// IstFertigungsauftragPositionenRessourcePruefen and fed by getPPSFaBelegPosition; removal
        /// is collected in loeschePosition and done once at the end.
        /// </summary>
        private void chekArtikel2FABelegPosition(BelegPosition pos)
        {
            if (_autoSync == false)
            {
                return;
            }

            if (pos == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstPPS == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstFertigungsauftragPositionenRessourcePruefen == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.FaBelID == 0)
            {
                return;
            }

            if (string.IsNullOrEmpty(pos.Artikelnummer))
            {
                return;
            }

            int faBelId = _session.aktuellerBeleg.FaBelID;

            string artikelnummer = pos.Artikelnummer;
            int auspraegungId = pos.AuspraegungID;
            decimal istMenge = 0;
            decimal sollMenge = 0;


            bool dsGetroffen = false;
            dsGetroffen = getPPSFaBelegPosition(ref faBelId, ref artikelnummer,
                ref auspraegungId, ref istMenge, ref sollMenge);

            if (dsGetroffen == false)
            {
                Messages.ZeigeMeldung(5242);
                return;
            }

            bool loeschePosition = false;

            if (artikelnummer == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig)
            {
                DialogResult dr = Messages.ZeigeMeldung(5053, pos.Artikelnummer);

                if (dr == DialogResult.No)
                {
                    loeschePosition = true;
                }
            }

            else if (artikelnummer == string.Empty && _session.aktuellerBeleg.Belegart.IstFalscheArtikelZulaessig == false)
            {
                Messages.ZeigeMeldung(5038, pos.Artikelnummer);
                loeschePosition = true;
            }

            if (loeschePosition)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Applies only to initialized articles with Lagerfuehrung false on positions with PosType
        /// 1. ArtikelLagerfuehrungPruefenModus 1 asks message 5346 and removes the position unless
        /// the answer is Yes; 2 shows 5234 and always removes; 0 or any other value does nothing.
        /// </summary>
        private void chekArtikelLagerfuehrung(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }

            if (pos.Artikel == null)
            {
                return;
            }

            if (pos.Artikel.IsInitialize == false)
            {
                return;
            }

            if (pos.Artikel.Lagerfuehrung)
            {
                return;
            }

            if (pos.PosType != 1)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.ArtikelLagerfuehrungPruefenModus == 0)
            {
                return;
            }

            bool loeschePosition = false;

            if (_session.aktuellerBeleg.Belegart.ArtikelLagerfuehrungPruefenModus == 1)
            {
                DialogResult dr = Messages.ZeigeMeldung(5346, pos.Artikelnummer);

                if (dr != DialogResult.Yes)
                {
                    loeschePosition = true;
                }
            }

            else if (_session.aktuellerBeleg.Belegart.ArtikelLagerfuehrungPruefenModus == 2)
            {
                Messages.ZeigeMeldung(5234, pos.Artikelnummer);
                loeschePosition = true;
            }

            if (loeschePosition)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Checks the position's charges against the charges of PPS documents with IstEingelastet
        /// -1 and IstBeendet 0 whose position has RessourceNummer equal to the article and PlatzID
        /// equal to the storage place. Sammelbeleg documents, MitPPSSollChargePruefung 0, no
        /// _autoSync, no place or no charges skip the check.
        /// </summary>
        private void chekPpsSollCharge(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstSammelbeleg)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.MitPPSSollChargePruefung == 0)
            {
                return;
            }

            if (_autoSync == false)
            {
                return;
            }

            if (pos.LagerplatzID == 0 && pos.ZielLPKennung == 0)
            {
                return;
            }

            if (pos.ChargenListe.Count == 0)
            {
                return;
            }

            int lagerplatzId = 0;
            // ZielLPKennung takes precedence over LagerplatzID when both are set.
            if (pos.ZielLPKennung != 0)
            {
                lagerplatzId = pos.ZielLPKennung;
            }
            else if (pos.LagerplatzID != 0)
            {
                lagerplatzId = pos.LagerplatzID;
            }

            if (lagerplatzId == 0)
            {
                return;
            }

            string sqlString = string.Empty;
            sqlString = "SELECT KHKPpsFaBelege.IstEingelastet, " +
                                "KHKPpsFaBelege.IstBeendet, " +
                                "KHKPpsFaBelegePositionen.RessourceNummer," +
                                "abaPpsFaBelegePositionenChargen.Charge, " +
                                "KHKPpsFaBelegePositionen.PlatzID " +
                        "FROM KHKPpsFaBelege WITH(READUNCOMMITTED) INNER JOIN KHKPpsFaBelegePositionen WITH(READUNCOMMITTED) ON " +
                            "(KHKPpsFaBelege.BelID = KHKPpsFaBelegePositionen.BelID AND KHKPpsFaBelege.Mandant = KHKPpsFaBelegePositionen.Mandant) " +
                        "INNER JOIN abaPpsFaBelegePositionenChargen WITH(READUNCOMMITTED) ON " +
                            "(KHKPpsFaBelegePositionen.BelPosID = abaPpsFaBelegePositionenChargen.BelPosID AND " +
                            "KHKPpsFaBelegePositionen.BelID = abaPpsFaBelegePositionenChargen.BelID AND " +
                            "KHKPpsFaBelegePositionen.Mandant = abaPpsFaBelegePositionenChargen.Mandant) "
                        + "WHERE KHKPpsFaBelege.IstEingelastet = -1 AND KHKPpsFaBelege.IstBeendet = 0 "
                        + "AND KHKPpsFaBelegePositionen.RessourceNummer = " + Tools.Str2Sql(pos.Artikelnummer)
                        + " AND KHKPpsFaBelegePositionen.PlatzID = " + lagerplatzId.ToString();

            Cursor.Current = Cursors.WaitCursor;
            DataTable dt = _dbManager.GetDataTableFromPublisher(sqlString, "KHKPpsFaBelege");
            Cursor.Current = Cursors.Default;

            // A null table from GetDataTableFromPublisher shows message 5243 and removes the
            // position, so a failed query never lets the position through.
            if (dt == null)
            {
                Messages.ZeigeMeldung(5243);

                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;

                return;
            }

            string strIstChargen = string.Empty;
            List<Structurs.PositionCharge> posChargen = pos.ChargenListe;
            // Collects, comma separated, the position charges that match no row; chargeNeu set to
            // true means a match was found. Example: position charges A, B, C and rows with A give
            // "B,C". An empty table lists every position charge.
            for (int i = 0; i < posChargen.Count; i++)
            {
                Structurs.PositionCharge posCharge = posChargen[i];

                bool chargeNeu = false;
                for (int j = 0; j < dt.Rows.Count; j++)
                {
                    string dtCharge = dt.Rows[j].IsNull("Charge") ? string.Empty : dt.Rows[j]["Charge"].ToString().Trim();

                    if (posCharge.Charge == dtCharge)
                    {
                        chargeNeu = true;
                    }
                }

                if (chargeNeu == false)
                {
                    if (strIstChargen == string.Empty)
                    {
                        strIstChargen = posCharge.Charge;
                    }
                    else
                    {
                        strIstChargen = strIstChargen + "," + posCharge.Charge;
                    }
                }
            }

            // When every charge matched, the position stays and no message is shown.
            if (strIstChargen == string.Empty)
            {
                return;
            }

            bool loeschePosition = false;

            DialogResult dr;
            // MitPPSSollChargePruefung 1 shows 5244 and always removes the position; any other
            // non-zero value asks 5245 and removes it only on No.
            if (_session.aktuellerBeleg.Belegart.MitPPSSollChargePruefung == 1)
            {
                Messages.ZeigeMeldung(5244, new string[] { strIstChargen, lagerplatzId.ToString() });
                loeschePosition = true;
            }
            else
            {
                dr = Messages.ZeigeMeldung(5245, new string[] { strIstChargen, lagerplatzId.ToString() });

                if (dr == DialogResult.No)
                {
                    loeschePosition = true;
                }
            }

            if (loeschePosition)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// For positions of Typ Artikelnummer when IstArtikelZuNVEPruefen is set, the user must
        /// type the article number again to confirm it. The check is skipped when
        /// NichtVorhandenePalettenZulaessig is set and the pallet is not initialized.
        /// </summary>
        private void chekArtikel2VE(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }

            if (pos.Typ != BelegPosition.Sollposition.Artikelnummer)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstArtikelZuNVEPruefen == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.NichtVorhandenePalettenZulaessig && pos.Palette.IsInitialize == false)
            {
                return;
            }


            bool noResult = false;
            do
            {
                frmInput tmpForm = new frmInput();
                tmpForm.Text = "Artikelnummer";
                tmpForm.lblInfo.Text = "Artikelnummer";

                DialogResult dr = tmpForm.ShowDialog();

                // Abort asks message 5086: No reopens the input, while any other answer removes
                // the position and ends the loop.
                if (dr == DialogResult.Abort)
                {
                    DialogResult dr2 = Messages.ZeigeMeldung(5086);

                    if (dr2 == DialogResult.No)
                    {
                        noResult = true;
                    }
                    else
                    {
                        noResult = false;
                        _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                        _aktuelleBelegPosition = null;
                    }
                }
                else
                {
                    string nveArtikelnummer = tmpForm.ReturnValue;
                    tmpForm.Dispose();

                    // The comparison ignores case through ToLower; a mismatch shows 5194 and
                    // reopens the input until the numbers match or the user aborts.
                    if (pos.Artikelnummer.ToLower() == nveArtikelnummer.ToLower())
                    {
                        noResult = false;
                    }
                    else
                    {
                        noResult = true;
                        Messages.ZeigeMeldung(5194, pos.Artikelnummer);
                    }
                }

            } while (noResult);
        }

        /// <summary>
        /// Acts only when the position's MengeBasis exceeds the pallet's GetMengeBasis; an equal
        /// quantity passes. MitPalettenbestandPruefen 1 shows 5246 and removes the position; 2
        /// shows the pallet's Handelseinheit quantity and the position Menge and removes on No; 3
        /// only shows 5248 and keeps it; other values do nothing.
        /// </summary>
        private void chekPaletteMenge(BelegPosition pos)
        {
            if (_session.aktuellerBeleg.Belegart.MitPalettenbestandPruefen == 0)
            {
                return;
            }

            if (pos == null)
            {
                return;
            }

            if (pos.Typ != BelegPosition.Sollposition.Artikelnummer)
            {
                return;
            }

            if (pos.Palette == null)
            {
                return;
            }

            if (pos.Palette.IsInitialize == false)
            {
                return;
            }

            if (pos.MengeBasis <= pos.Palette.GetMengeBasis())
            {
                return;
            }

            bool loeschePosition = false;
            if (_session.aktuellerBeleg.Belegart.MitPalettenbestandPruefen == 1)
            {
                Messages.ZeigeMeldung(5246);
                loeschePosition = true;
            }
            else if (_session.aktuellerBeleg.Belegart.MitPalettenbestandPruefen == 2)
            {
                decimal mengeHandEinheit = pos.Palette.GetMengeHandelseinheit();
                DialogResult dr = Messages.ZeigeMeldung(5247, new string[] { mengeHandEinheit.ToString("G0"), pos.Menge.ToString("G0") });
                if (dr == DialogResult.No)
                {
                    loeschePosition = true;
                }
            }
            else if (_session.aktuellerBeleg.Belegart.MitPalettenbestandPruefen == 3)
            {
                Messages.ZeigeMeldung(5248);
            }

            if (loeschePosition)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Only for stock movements with Bestandswirkung -1 and a known HerkunftsLPKennung. The
        /// place is read into a new Lager, and if it IstSperrlager, BuchungAusSperrlager 1 shows
        /// 5196 and removes the position, while 2 asks 5197 and removes it unless the answer is
        /// Yes. Other values keep the position without a message.
        /// </summary>
        private void chekSperrlager(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstLagerbewegung == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.Bestandswirkung != -1)
            {
                return;
            }

            if (pos.HerkunftsLPKennung == 0)
            {
                return;
            }

            Lager lager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            lager.ReadLagerPlatzID(pos.HerkunftsLPKennung.ToString());

            if (lager.IstSperrlager == false)
            {
                return;
            }

            bool loeschePosition = false;

            DialogResult dr;
            if (_session.aktuellerBeleg.Belegart.BuchungAusSperrlager == 1)
            {
                Messages.ZeigeMeldung(5196, lager.Kurzbezeichnung);
                loeschePosition = true;
            }
            else if (_session.aktuellerBeleg.Belegart.BuchungAusSperrlager == 2)
            {
                dr = Messages.ZeigeMeldung(5197, lager.Kurzbezeichnung);

                if (dr != DialogResult.Yes)
                {
                    loeschePosition = true;
                }
            }

            if (loeschePosition)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }
        #endregion

    }
}
