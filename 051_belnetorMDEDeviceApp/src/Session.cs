/*
 * Holds the state of one data-entry session: operator, machine, document type, the current
 * captured document, an optional target document and the shared database and tool objects.
 * InitSession must run first, because NeuerBeleg refuses to build a document until it has.
 * NeuerBeleg resets the static position counters, creates and initializes the current document,
 * stamps it with a time-based ID and draws a new session number from the database. Save writes
 * that document inside a local SQL CE transaction and then removes orphaned temporary scan rows.
 * The other methods discard the document and unlock the target document, or compare and write
 * captured quantities against the target document's positions.
 */
#region Using Directives

using belnetor.MDE.Interface;
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Globalization;
using System.Windows.Forms;
using Cursor = System.Windows.Forms.Cursor;

#endregion

namespace belnetor.MDE.Device.App
{

    #region Session

    /*************************************************************************************************/

    /// <summary>
    ///     Die Klasse Session ermöglicht das Öffnen einer neuen Session des MDE-Programms.
    /// </summary>
    public class Session
    {
        #region Declarations

        /// <summary>
        /// Replaced by a fresh number from GetTan("abaMdeSessions") in both NeuerBeleg and Save, so
        /// the value passed to InitSession is only the starting value.
        /// </summary>
        public int SessionID;
        /// <summary>
        /// Passed into every new document as its operator by NeuerBeleg.
        /// </summary>
        public string MdeErfasser = string.Empty;
        /// <summary>
        /// Set to the time of InitSession, not to the time a document was created.
        /// </summary>
        internal DateTime Datum;
        public string MachineID;
        public Belegart Belegart;

        /// <summary>
        /// The document being captured. NeuerBeleg replaces it and EntferneAktuellerBeleg sets it
        /// to null. Save, CopyValues and GetOffenePositionsReferenz read it without a null check,
        /// so it must be set before they are called.
        /// </summary>
        public Beleg aktuellerBeleg;
        /// <summary>
        /// Optional target document. It is unlocked and cleared only by EntferneAktuellerBeleg, or
        /// cleared without unlocking by EntferneAktuellerSollBeleg.
        /// </summary>
        public SollBeleg Sollbeleg;

        /// <summary>
        ///     Direktproduktion für die Wareneinsatzbuchung
        /// </summary>
        public DirektProduktion Direktproduktion;

        public DBManager DbManager;
        public Mandant Mandant;
        public Belegarten BelegArten;
        public Tools Tools;

        /// <summary>
        /// Rebuilt for each new document at the end of NeuerBeleg.
        /// </summary>
        public Events SessionEvents;

        /// <summary>
        /// A fixed culture, so the digits of the timestamp-based document ID do not depend on the
        /// device's regional settings.
        /// </summary>
        private readonly IFormatProvider _dateFormat = new CultureInfo("en-US", true);
        /// <summary>
        /// Set only by InitSession and never cleared, so one call enables NeuerBeleg for the life
        /// of this object.
        /// </summary>
        private bool IsInitialize;

        public string mdeFehler = string.Empty;

        /// <summary>
        /// These counters are static and therefore shared by every Session instance. NeuerBeleg
        /// zeroes all six of them through ressetIndexes.
        /// </summary>
        public static int MdeBelPosIDIndex;
        public static int MdeBelPosChIDIndex;
        public static int AnalyseIDIndex;
        public static int MdeBelPosPalIDIndex;
        public static int MdeBelPosPalColliIDIndex;
        public static int MdeBelPosSnIDIndex;

        #endregion

        #region Constructor

        /// <summary>
        ///     Default Konstruktor wird IMMER aufgerufen
        /// </summary>
        /// <param name="dbManager">Datenbank Manager.</param>
        /// <param name="Mandant"></param>
        /// <param name="BelegArten"></param>
        /// <param name="Tools"></param>
        public Session(DBManager dbManager, Mandant Mandant, Belegarten BelegArten, Tools Tools)
        {
            // The constructor only stores the shared objects. Until InitSession is called,
            // NeuerBeleg returns false.
            DbManager = dbManager;
            this.Mandant = Mandant;
            this.BelegArten = BelegArten;
            this.Tools = Tools;
            Cash.Clear(); // wichtig, wenn wir das Programm mehrmal hinander

            // öffnen ohne die Datenbank Connection zu schließen!
        }

        #endregion

        #region Session

        /// <summary>
        /// Only stores the values. No document is created here, and sessionID is later overwritten
        /// by the database-issued number.
        /// </summary>
        public void InitSession(int sessionID, Belegart belegart, string mdeErfasser, string machineID)
        {
            SessionID = sessionID;
            MdeErfasser = mdeErfasser;
            Datum = DateTime.Now;
            Belegart = belegart;
            MachineID = machineID;
            IsInitialize = true;
        }

        #endregion

        #region Beleg

        /// <summary>
        ///     Neue Beleg in der aktuellen Session erzeugen.
        /// </summary>
        /// <param name="nBelegID">wenn vorhanden die Belegid bei Lagerbewegungsbelegart (z.B. Warenentnahme)</param>
        /// <param name="empfaenger">Empfaenger im Text Feld ( bei GrosshandelsPackliste und Regalinventur falsch verwendet)</param>
        /// <param name="mdeGeraet"> Info über Mdegeraet </param>
        /// <returns>true wenn alles ok ist sonst false</returns>
        internal bool NeuerBeleg(int nBelegID, string empfaenger, MDEGeraet mdeGeraet)
        {
            // Before InitSession nothing changes: the current document and SessionEvents stay as
            // they were.
            if (!IsInitialize)
            {
                return false;
            }

            if (aktuellerBeleg != null)
            {
                // The old document is reset before it is replaced by a new instance.
                aktuellerBeleg.Reset();
            }

            // Zeroing the counters here means each new document's position indexes start from 0
            // again.
            ressetIndexes();

            // bei neuem Beleg immer neu erstellen (damit man auf "Aktuellen belegid" schauen kann

            aktuellerBeleg = new Beleg(this, DbManager, Mandant, BelegArten, mdeGeraet);

            // Beleg initialisieren

            // abaMdeBelege
            aktuellerBeleg.InitBeleg(
                SessionID, // int
                MachineID, // string
                nBelegID, // int
                Belegart, // Belegart
                Belegart.StandardBelegartKennzeichen, // string
                Belegart.StandardBelegartBezeichnung, // string
                empfaenger, // string
                0, // int
                MdeErfasser, // string
                false, // bool, in Bearbeitung
                false, // bool, istverarbeitet
                string.Empty, //datum
                string.Empty, //time
                0, // int
                string.Empty, // text1
                string.Empty, // text2
                string.Empty, // referenztyp
                new DateTime(), // liefertermin
                string.Empty, // bestellnummer
                string.Empty, // istSammelBeleg
                new DateTime(), // BelegEndDatum
                0, // BelegEndTime
                string.Empty, // projektnummer
                string.Empty, // projektmatchcode
                false, // barcodedruck
                string.Empty, // dynamisch
                0, // int
                string.Empty, // benutzerfeld
                0, // int
                string.Empty, // userfelder
                Belegart.ScanModus
                ); //  == Inventurart  in der alle Felder sind

            DateTime zeit = DateTime.Now;
            // "yyMMddHHmmssfff" yields 15 digits, from a two-digit year down to milliseconds. That
            // fits easily in a long, whose limit is 19 digits, and later creations within the same
            // century get larger IDs.
            aktuellerBeleg.MdeBelID = long.Parse(zeit.ToString("yyMMddHHmmssfff", _dateFormat));

            // abaMdeSessions
            SessionID = DbManager.GetTan("abaMdeSessions");
            // InitBeleg received the old SessionID, so the newly issued number must be copied into
            // the document as well.
            aktuellerBeleg.SessionID = SessionID;

            // InitBeleg was given false for both "in Bearbeitung" and "istverarbeitet". The three
            // checks below override those flags according to the document type.
            if (aktuellerBeleg.Belegart.IstAktiveCharge)
            {
                // Eine Charge zu einem Artikel mit einer bestimmten Anzahl bei Aktiven Chargen
                aktuellerBeleg.IstBearbeitet = true;
            }

            if (aktuellerBeleg.Belegart.IstChargenWareneinsatz)
            {
                // Wareneinsatzbuchung
                aktuellerBeleg.IstBearbeitet = true;
            }

            if (aktuellerBeleg.Belegart.StammdatenAendern != 0)
            {
                // Artikel können in der MDE verändert werden
                aktuellerBeleg.IstVerarbeitet = true;
            }

            // A new Events object bound to this session is created per document. It is only
            // reached when a document was actually created.
            SessionEvents = new Events(DbManager, this);
            return true;
        }

        /// <summary>
        ///     Bei der vorlaueufige Sicherung im Tmp Tabelle dürfen die noch nicht gespeicherten Positionen,
        ///     wenn sie in die vorlaueufige Sicherung kommen auch in der DB nicht bleiben
        /// </summary>
        private void entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege()
        {
            // Removes temporary scan rows for this client and machine whose MdeBelID has no
            // matching row in abaMdeBelege for the same machine and client. Save calls this only
            // after SaveBeleg, so the rows of the document just saved are kept.
            string sql = "delete from abaTmpMDEGescanntePositionen " +
                         " where abaTmpMDEGescanntePositionen.Mandant = {0} and " +
                         "abaTmpMDEGescanntePositionen.MachineID = '{1}' and " +
                         "abaTmpMDEGescanntePositionen.MdeBelID not in" +
                         "(select abaMdeBelege.MdeBelID from abaMdeBelege where abaMdeBelege.MachineID = '{1}' and abaMdeBelege.Mandant = {0})";

            // A null MachineID becomes an empty string, and single quotes are doubled so the value
            // stays inside its SQL literal; for example O'X becomes 'O''X'. The same value fills
            // both {1} placeholders.
            sql = string.Format(sql, Mandant.MandantID, (MachineID ?? string.Empty).Replace("'", "''"));
            DbManager.DmlSave(sql);
        }

        /// <summary>
        ///     Beim Schliessen des Beleg, Indexes für DbCommands löschen
        /// </summary>
        private void ressetIndexes()
        {
            // In the shown code this is called only from NeuerBeleg, at the start of a new
            // document.
            MdeBelPosIDIndex = 0;
            MdeBelPosChIDIndex = 0;
            AnalyseIDIndex = 0;
            MdeBelPosPalIDIndex = 0;
            MdeBelPosPalColliIDIndex = 0;
            MdeBelPosSnIDIndex = 0;
        }

        /// <summary>
        ///     Daten löschen und den gerade erfassten Beleg wegschmeißen
        /// </summary>
        internal bool EntferneAktuellerBeleg()
        {
            // The current document must be non-null here. Temporary scan rows are deleted only in
            // online mode, but DeleteLiveBeleg runs in either mode.
            if (DbManager.Konfiguration.Settings.Online)
            {
                aktuellerBeleg.DeleteTmpMDEGescanntePositionen();
            }

            aktuellerBeleg.DeleteLiveBeleg();

            // Only documents in the "always" scan mode, and only online, push the pending SQL
            // immediately. A wait cursor is shown meanwhile.
            if (aktuellerBeleg.Belegart.ScanModus == (int)eScanModus.Immer && DbManager.Konfiguration.Settings.Online)
            {
                Cursor.Current = Cursors.WaitCursor;
                DbManager.SendSql(); // löschen variablen bei abbrechen
                Cursor.Current = Cursors.Default;
            }

            // The current document is dropped before the target document is unlocked, so it is
            // gone even if the method later returns false.
            aktuellerBeleg = null;
            bool result = true;

            // If there is no target document, or it is not initialized, the method returns true
            // and leaves Sollbeleg as it is.
            if (Sollbeleg != null)
            {
                if (Sollbeleg.IsInitialize)
                {
                    bool retry = false;

                    // Logged once before the loop, not once per retry.
                    ActivityLog.SollBelegDelete(Sollbeleg);

                    // Repeats the whole unlock sequence for as long as the user answers a dialog
                    // with Retry.
                    do
                    {
                        retry = false;
                        int returnValue = 0;

                        try
                        {
                            // Offline, returnValue stays 0, so the header unlock is skipped and no
                            // message 5199 appears. Position unlocking below still runs.
                            if (DbManager.Konfiguration.Settings.Online)
                            {
                                returnValue = Sollbeleg.BelegEntsperren();
                            }

                            // A return of -1 from BelegEntsperren shows and logs message 5199.
                            // Retry repeats the loop; any other answer marks the result as failed.
                            // Either way, the position unlock below still runs in this pass.
                            if (returnValue == -1)
                            {
                                DialogResult dRes = Messages.ZeigeMeldung(5199, "");
                                Log.Save("Session.EntferneAktuellerBeleg()\n " + Messages.MeldungString(5199));
                                if (dRes == DialogResult.Retry)
                                {
                                    retry = true;
                                }
                                else
                                {
                                    result = false;
                                }
                            }

                            Cursor oldCursor = Cursor.Current;
                            Cursor.Current = Cursors.WaitCursor;

                            // The value returned by PositionenEntschperren is stored but not
                            // checked. Only an exception from it leads to the error dialog.
                            returnValue = Sollbeleg.PositionenEntschperren();

                            Cursor.Current = oldCursor;
                        }
                        catch (Exception ex)
                        {
                            // Exceptions from either unlock call show message 5084's text plus the
                            // exception message inside the 5199 retry dialog.
                            String meldung = Messages.MeldungString(5084);
                            meldung = meldung + "\n" + ex.Message;
                            DialogResult dRes = Messages.ZeigeMeldung(5199, meldung);
                            if (dRes == DialogResult.Retry)
                            {
                                retry = true;
                            }
                            else
                            {
                                result = false;
                            }
                        }
                    } while (retry == true);
                    // On failure Sollbeleg and Direktproduktion stay set, so the target document
                    // remains available to the caller.
                    if (!result)
                    {
                        return result;
                    }
                    // Direktproduktion is cleared only here, together with the target document,
                    // after a successful unlock.
                    Sollbeleg.Reset();
                    Sollbeleg = null;
                    Direktproduktion = null;
                }
            }
            return result;
        }

        /// <summary>
        ///     SollBeleg löschen der aktuellerSollBeleg ist nich aktuell, einfach löschen oder
        ///     sperre aufgeben wurde bereits gemacht bei "if (aktuellerBeleg.Referenznummer == Sollbeleg.Referenznummer)"
        /// </summary>
        internal void EntferneAktuellerSollBeleg()
        {
            // Unlike EntferneAktuellerBeleg, this drops the target document without unlocking it.
            // No dialogs or database calls are made.
            if (Sollbeleg != null)
            {
                Sollbeleg.Reset();
                Sollbeleg = null;
            }
        }

        /// <summary>
        ///     Bei Barcode mit TASTER bleiben oft die Belege ohne positionen offen
        /// </summary>
        /// <returns></returns>
        internal bool EntferneLeerBeleg()
        {
            // A missing document or a missing position list counts as "not removed".
            if (aktuellerBeleg == null)
            {
                return false;
            }

            if (aktuellerBeleg.BelPosList == null)
            {
                return false;
            }

            // Only a document with zero positions is discarded. The method reports true even if
            // unlocking the target document failed inside EntferneAktuellerBeleg.
            if (aktuellerBeleg.BelPosList.Count == 0)
            {
                EntferneAktuellerBeleg();
                return true;
            }

            return false;
        }

        #endregion

        #region Save

        /// <summary>
        ///     SessionID und Mde Belegid holen.
        /// </summary>
        public void Save(SqlCeTransaction t)
        {
            // b records that this method opened the transaction itself. A transaction passed in by
            // the caller is neither committed nor rolled back here.
            bool b = false;
            if (t == null)
            {
                b = true;
                t = DbManager.LokaleVerbindung.BeginTransaction();
            }

            // MdeTanLoad comes before GetTan and MdeTanClear comes after SaveBeleg. The new
            // session number is drawn between them and copied into the document before it is
            // saved.
            DbManager.MdeTanLoad();
            SessionID = DbManager.GetTan("abaMdeSessions");
            aktuellerBeleg.SessionID = SessionID;

            aktuellerBeleg.SaveBeleg(t);

            DbManager.MdeTanClear();
            // The cleanup runs after SaveBeleg so that the saved document's MdeBelID already
            // exists in abaMdeBelege and its scan rows survive.
            entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege();

            if (b)
            {
                // An owned transaction is committed unless its TrackingContext equals the value
                // returned by GetTransactionErrorNummer, in which case it is rolled back.
                if (t.TrackingContext != DbManager.GetTransactionErrorNummer())
                {
                    t.Commit();
                }
                else
                {
                    t.Rollback();
                }
            }
        }

        #endregion

        #region SollBeleg

        /// <summary>
        ///     Offene Position speichern
        /// </summary>
        internal void GetOffenePositionsReferenz(int PosMdeBelPosID, string PosArtikelnummer, int PosAuspraegungID, int PosMengeArt, string PosMengeneinheit, decimal PosUmrechnung, int PosFarbeID, decimal PosEinzelpreis, int PosStuecklistenTyp, int PosMdeBelPosStID,
            out int MdeBelPosID,
            out int ReferenzBelPosID,
            out decimal MengeOffnen,
            out decimal MengeBasisOffnen,
            out short MengeArt,
            out int ReferenzBelID,
            out string Referenznummer,
            out string ReferenzTyp)

        {
            // Out parameters must be assigned on every path. These defaults are what the caller
            // receives when no target position matches.
            MengeOffnen = 0;
            MengeBasisOffnen = 0;
            MengeArt = 0;
            MdeBelPosID = 0;
            ReferenzBelPosID = 0;
            ReferenzBelID = 0;
            Referenznummer = "";
            ReferenzTyp = "";

            Cursor.Current = Cursors.WaitCursor;

            // The target and captured quantities are refreshed from the current document's
            // positions, with the given position's key, before the search reads them.
            Sollbeleg.FillSollMenge();
            Sollbeleg.FillIstMenge(aktuellerBeleg.BelPosList, PosArtikelnummer, PosAuspraegungID, PosMengeArt, PosMengeneinheit, PosUmrechnung, PosFarbeID, PosEinzelpreis, PosStuecklistenTyp, PosMdeBelPosStID);

            MdeBelPosID = 0;
            ReferenzBelPosID = 0;
            MengeOffnen = 0;
            MengeBasisOffnen = 0;
            MengeArt = 0;

            // Scans the target positions in list order.
            for (int k = 0; k < Sollbeleg.PositionVectorList.Count; k++)
            {
                PositionVector P = Sollbeleg.PositionVectorList[k];

                // A position matches only if all key fields equal the inputs, its base quantity is
                // not yet fully captured, it has a reference position, and some quantity remains
                // after subtracting captured and processed amounts.
                if (
                    P.MdeBelPosID == PosMdeBelPosID &&
                    P.Artikelnummer == PosArtikelnummer &&
                    P.AuspraegungID == PosAuspraegungID &&
                    P.Mengeart == PosMengeArt &&
                    P.Mengeneinheit == PosMengeneinheit &&
                    P.FarbeID == PosFarbeID &&
                    P.SollMengeBasis > P.IstMengeBasis &&
                    P.ReferenzBelPosID > 0 &&
                    P.MdeBelPosStID == PosMdeBelPosStID &&
                    P.Einzelpreis == PosEinzelpreis &&
                    (P.SollMenge - P.IstMenge - P.MengeVerarbeitet) > 0)
                {
                    // Example: SollMenge 10 and SollMengeBasis 120 give a factor of 12. With
                    // MengeVerarbeitet 2, 24 base units are reserved. With IstMenge 3 and
                    // IstMengeBasis 36, the results are MengeOffnen 10-3-2=5 and MengeBasisOffnen
                    // 120-36-24=60.
                    decimal fMehrfachRef = P.SollMengeBasis / P.SollMenge;
                    decimal MengeRestReserviert = P.MengeVerarbeitet * fMehrfachRef;

                    MdeBelPosID = P.MdeBelPosID;
                    ReferenzBelPosID = P.ReferenzBelPosID;
                    MengeOffnen = P.SollMenge - P.IstMenge - P.MengeVerarbeitet;
                    MengeBasisOffnen = P.SollMengeBasis - P.IstMengeBasis - MengeRestReserviert;
                    MengeArt = P.Mengeart;
                    ReferenzBelID = P.ReferenzBelID;
                    Referenznummer = P.Referenznummer;
                    ReferenzTyp = P.ReferenzTyp;

                    // The search stops at the first match with a nonzero open base quantity. A
                    // match with zero open base quantity still fills the outputs but the search
                    // continues, so later matches overwrite them. If none breaks the loop, the
                    // last match's values are returned.
                    if (MengeBasisOffnen != 0)
                    {
                        break;
                    }
                }
            }
            // The cursor is set to Default rather than restored to whatever it was before.
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        ///     Werte vom Sollbeleg auf angelegten Beleg umkopieren
        /// </summary>
        internal void CopyValues()
        {
            // Without an initialized target document nothing is copied. Otherwise the current
            // document must be non-null.
            if (Sollbeleg == null)
            {
                return;
            }

            if (!Sollbeleg.IsInitialize)
            {
                return;
            }

            aktuellerBeleg.StandardBelegartKennzeichen = Sollbeleg.StandardBelegartKennzeichen;
            aktuellerBeleg.StandardBelegartBezeichnung = Sollbeleg.StandardBelegartBezeichnung;
            aktuellerBeleg.Referenznummer = Sollbeleg.Referenznummer;
            aktuellerBeleg.Empfaenger = Sollbeleg.Empfaenger;
            aktuellerBeleg.InBearbeitung = Sollbeleg.InBearbeitung;
            aktuellerBeleg.Liefertermin = Sollbeleg.Liefertermin;
            aktuellerBeleg.Empfaenger = Sollbeleg.Empfaenger;
            aktuellerBeleg.VorgangID = Sollbeleg.VorgangID;
            aktuellerBeleg.ReferenzBelID = Sollbeleg.ReferenzBelID;
            aktuellerBeleg.Projektnummer = Sollbeleg.Projektnummer;
            aktuellerBeleg.ProjektMatchcode = Sollbeleg.ProjektMatchcode;
            aktuellerBeleg.Endtermin = Sollbeleg.Endtermin;
            aktuellerBeleg.FaBelID = Sollbeleg.FaBelID;
            aktuellerBeleg.Bestellnummer = Sollbeleg.Bestellnummer;
            aktuellerBeleg.IstSammelbeleg = Sollbeleg.IstSammelbeleg;
            aktuellerBeleg.DinamischFelder = Sollbeleg.DinamischFelder;
            aktuellerBeleg.UserFeldes = Sollbeleg.UserFeldes;
            aktuellerBeleg.ReferenzTyp = Sollbeleg.ReferenzTyp;
            aktuellerBeleg.FarbeID = Sollbeleg.FarbeID;
            aktuellerBeleg.Matchcode = Sollbeleg.Matchcode;
            aktuellerBeleg.DefaultZiellagerplatzID = Sollbeleg.DefaultZiellagerplatzID;
            aktuellerBeleg.Memo = Sollbeleg.Memo;
            // The three reference fields point at the target document's own machine, session and
            // document IDs, linking the captured document to its source.
            aktuellerBeleg.ReferenzMachineId = Sollbeleg.MachineID;
            aktuellerBeleg.ReferenzSessionId = Sollbeleg.SessionID;
            aktuellerBeleg.ReferenzMdeBelId = Sollbeleg.MdeBelID;
        }

        /// <summary>
        /// Copies header fields between any two documents. Unlike the overload above, the reference
        /// IDs are copied as they are, so the target inherits the source's references rather than
        /// pointing at the source itself.
        /// </summary>
        internal void CopyValues(Beleg belegZiel, Beleg belegHerkunft)
        {
            belegZiel.StandardBelegartKennzeichen = belegHerkunft.StandardBelegartKennzeichen;
            belegZiel.StandardBelegartBezeichnung = belegHerkunft.StandardBelegartBezeichnung;
            belegZiel.Referenznummer = belegHerkunft.Referenznummer;
            belegZiel.Empfaenger = belegHerkunft.Empfaenger;
            belegZiel.InBearbeitung = belegHerkunft.InBearbeitung;
            belegZiel.Liefertermin = belegHerkunft.Liefertermin;
            belegZiel.Empfaenger = belegHerkunft.Empfaenger;
            belegZiel.VorgangID = belegHerkunft.VorgangID;
            belegZiel.ReferenzBelID = belegHerkunft.ReferenzBelID;
            belegZiel.Projektnummer = belegHerkunft.Projektnummer;
            belegZiel.ProjektMatchcode = belegHerkunft.ProjektMatchcode;
            belegZiel.Endtermin = belegHerkunft.Endtermin;
            belegZiel.FaBelID = belegHerkunft.FaBelID;
            belegZiel.Bestellnummer = belegHerkunft.Bestellnummer;
            belegZiel.IstSammelbeleg = belegHerkunft.IstSammelbeleg;
            belegZiel.DinamischFelder = belegHerkunft.DinamischFelder;
            belegZiel.UserFeldes = belegHerkunft.UserFeldes;
            belegZiel.ReferenzTyp = belegHerkunft.ReferenzTyp;
            belegZiel.FarbeID = belegHerkunft.FarbeID;
            belegZiel.Matchcode = belegHerkunft.Matchcode;
            belegZiel.DefaultZiellagerplatzID = belegHerkunft.DefaultZiellagerplatzID;
            belegZiel.Memo = belegHerkunft.Memo;
            belegZiel.ReferenzMachineId = belegHerkunft.ReferenzMachineId;
            belegZiel.ReferenzSessionId = belegHerkunft.ReferenzSessionId;
            belegZiel.ReferenzMdeBelId = belegHerkunft.ReferenzMdeBelId;
        }

        /// <summary>
        ///     Erfasste Mengen einmalig auf den Soll-Beleg zurückschreiben, damit keine doppelten Mengen
        ///     auf den Soll-Beleg zurück geschrieben werden
        /// </summary>
        internal void SetMengeErfasst2SollBeleg()
        {
            // The four checks return silently unless both the current and the target document
            // exist and are initialized.
            if (aktuellerBeleg == null)
            {
                return;
            }

            if (!aktuellerBeleg.IsInitialize)
            {
                return;
            }

            if (Sollbeleg == null)
            {
                return;
            }

            if (!Sollbeleg.IsInitialize)
            {
                return;
            }

            Sollbeleg.RessetCash();
            // Writes the quantities of all positions, including nested sub-positions, to the
            // target document in one pass.
            setMengeErfasst2SollBeleg(aktuellerBeleg.BelPosList);
        }

        /// <summary>
        /// Walks the list depth-first, handling each position before its sub-positions.
        /// </summary>
        private void setMengeErfasst2SollBeleg(List<BelegPosition> positionen)
        {
            BelegPosition aktuellePosition = null;
            for (int i = 0; i <= positionen.Count - 1; i++)
            {
                aktuellePosition = positionen[i];
                // Only positions with SaveZulassig set contribute quantities. A missing unit price
                // is passed as 0.
                if (aktuellePosition.SaveZulassig)
                {
                    Sollbeleg.SetMengeErfasst2Artikel(aktuellePosition.Artikelnummer, aktuellePosition.AuspraegungID,
                        aktuellePosition.Menge, aktuellePosition.MengeArt, aktuellePosition.Mengeneinheit,
                        aktuellePosition.MengeUmrechnung, aktuellePosition.FarbeID,
                        aktuellePosition.Einzelpreis.GetValueOrDefault());
                }

                // Sub-positions are visited even when their parent position was not allowed to
                // contribute.
                if (aktuellePosition.BelPosSubPosListe.Count > 0)
                {
                    setMengeErfasst2SollBeleg(aktuellePosition.BelPosSubPosListe);
                }
            }
        }

        #endregion SollBeleg

        #region TempTabelle

        /// <summary>
        ///     Inhalt der Temp Table holen und addieren
        /// </summary>
        private void LoadTempTabelle4SollBeleg()
        {
        }

        #endregion
    }
    #endregion Methoden
}
