/*
 * Loads production-order header and position data through _dbManager and shows it on the Begin,
 * Ende or Stillstand tab of the time-recording form, whichever _arbeitsgangMode selects.
 * getFaBelegPosition and getFaBelegeAGPositionen run the queries and pass the first result row to
 * fillTabFaBelegePositionen. That method clears every tab through resetLabel and stores the order
 * and position ids in _faBelID and _belPosId. In Begin mode it then calls initKapazitatsgruppe,
 * which reads those ids; in Ende mode it prefills the duration fields. The remaining methods query
 * unfinished feedback rows in abaMdeRueckMeldungen for a chosen employee, from the publisher when
 * online or from the local CE store otherwise, and fill the order list and the pause list.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Newtonsoft.Json;
using Microsoft.VisualBasic.CompilerServices;
using Conversions = Microsoft.VisualBasic.CompilerServices.Conversions;

namespace belnetor.MDE.Device.App
{
    public partial class frmPPSZeitErfassung2 : Form
    {

        #region "Einlesen Fertigungsauftrag"

        /// <summary>
        /// ReferenzBelPosID is first looked up as a BelAGPosID. If a match exists, its BelPosId
        /// becomes the position id and the AG row's Matchcode is joined in. Example: 12 matches an
        /// AG row with BelPosId 3, so the position query uses BelposID = 3 and BelAGPosID = 12. If
        /// there is no match, the value is used directly as a BelPosID, and the AG positions and
        /// the employee's open feedback are loaded as well. In Ende mode, fillTabFaBelegePositionen
        /// uses that feedback to override the workplace.
        /// </summary>
        private void getFaBelegPosition(int mandantID, int ReferenzBelID, int ReferenzBelPosID, bool IstRusten)
        {
            // This text goes into the status label of the active tab while the queries run, and
            // all three labels are cleared at the end. StillstandEnde matches no branch here, so
            // no label is set in that mode.
            string str = Conversions.ToString(Strings.String("*", 6).String);
            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                lblBeginStatusText.Text = str;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                lblEndeStatusInfo.Text = str;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.StillstandBegin)
            {
                lblStillstandStatusInfo.Text = str;
            }
            // DoEvents lets the status label repaint before the blocking database calls start.
            System.Windows.Forms.Application.DoEvents();
            Cursor.Current = Cursors.WaitCursor;
            string Statement;
            DataTable dtKHKPpsFaBelegePositionen = null;

            // The incoming value is kept here because ReferenzBelPosID may be replaced below, and
            // the join condition still needs the original AG position id.
            int ReferenzID= ReferenzBelPosID;

            Statement = "select top(1) BelPosId " +
" from KHKPpsFaBelegeAGPositionen " +
" WHERE  BelAGPosID = " + ReferenzID + " AND BeliD = " + ReferenzBelID +
" AND Mandant = " + mandantID;
            dtKHKPpsFaBelegePositionen = _dbManager.GetDataTableFromPublisher(Statement, "KHKPpsFaBelegeAGPositionen");

            DataTable dtUser_abaMdeEingabeFendAGAPArt = null;
            DataTable abaMdeRueckMeldungen = null;

            // A row means the passed id was an AG position id. In this branch the AG table and the
            // feedback table stay null, so the Ende workplace override in
            // fillTabFaBelegePositionen does not apply.
            if (dtKHKPpsFaBelegePositionen != null && dtKHKPpsFaBelegePositionen.Rows.Count > 0)
            {
                DataRow dr = dtKHKPpsFaBelegePositionen.Rows[0];
                // A null BelPosId leaves the incoming id unchanged.
                ReferenzBelPosID = ((dr.IsNull("BelPosid")) ? ReferenzBelPosID : (int)dr["BelPosId"]);
                // The LEFT JOIN still returns the position row when no AG row matches; Matchcode
                // is then null and shows as empty. Only positions whose RessourceTyp is AP or AG
                // are returned.
                Statement = "SELECT " +
                            "t1.BeliD, " +
                            "t1.BelPosid, " +
                            "t1.RessourceNummer, " +
                            "t1.Dimensionstext, " +
                            "t1.RessourcenummerAg, " +
                            "t1.RessourcenummerAp, " +
                            "t1.USER_MDEStandardZeit, " +
                            "t2.Matchcode " +
                            "FROM KHKPpsFaBelegePositionen t1 " +
                            "LEFT JOIN KHKPpsFaBelegeAGPositionen t2 ON " +
                            "( t2.BelAGPosID = " + ReferenzID + " AND t2.BelID = t1.BelID AND t2.BelPosid = t1.BelPosid AND t2.Mandant = t1.Mandant ) " +
                            "WHERE t1.BelposID = " + ReferenzBelPosID +" AND t1.BeliD = " + ReferenzBelID + " AND t1.Mandant = " + mandantID + " AND (t1.RessourceTyp = " + Tools.Str2Sql("AP") + " OR  t1.RessourceTyp = " + Tools.Str2Sql("AG") + ")";

            }
            else
            {
                // Here Matchcode comes from the position table itself, not from an AG position.
                Statement = "SELECT BeliD, BelPosid, RessourceNummer, Matchcode, Dimensionstext, RessourcenummerAg, RessourcenummerAp, USER_MDEStandardZeit " +
                                  "FROM KHKPpsFaBelegePositionen  " +
                                  "WHERE  BelposID = " + ReferenzBelPosID + " AND BeliD = " + ReferenzBelID + " AND Mandant = " + mandantID + " AND (RessourceTyp = " + Tools.Str2Sql("AP") + " OR  RessourceTyp = " + Tools.Str2Sql("AG") + ")";

                string Statement2 = "SELECT BelAGPosID, Mandant, BelID, BelPosID, Position, RessourceNummerAg, Matchcode " +
                                    "FROM KHKPpsFaBelegeAGPositionen " +
                                    "WHERE BelID = " + ReferenzBelID + " AND BelPosID = " + ReferenzBelPosID + " AND Mandant = " + mandantID + " order by Position";
                dtUser_abaMdeEingabeFendAGAPArt = _dbManager.GetDataTableFromPublisher(Statement2, "KHKPpsFaBelegeAGPositionen");

                // Only feedback that has no DatumZeitEnde yet and belongs to the employee selected
                // in cboAuftraegeMitarbeiter is loaded.
                string Statement3 = "select * from abaMdeRueckMeldungen WHERE  Mandant = " + mandantID + " AND ReferenzBelID = " + ReferenzBelID + " AND ReferenzBelPosID = " + ReferenzBelPosID + " AND Mitarbeiternummer = " + Tools.Str2Sql(getMitarbeiterNummer(cboAuftraegeMitarbeiter.Text)) + " AND DatumZeitEnde IS NULL ";
                abaMdeRueckMeldungen = _dbManager.GetDataTableFromPublisher(Statement3, "abaMdeRueckMeldungen");
            }
            dtKHKPpsFaBelegePositionen = null;
            // The lookup result is discarded, and the variable is reused for the position query
            // chosen by the branch above.
            dtKHKPpsFaBelegePositionen = _dbManager.GetDataTableFromPublisher(Statement, "KHKPpsFaBelegePositionen");
            Cursor.Current = Cursors.Default;
            fillTabFaBelegePositionen(dtKHKPpsFaBelegePositionen, dtUser_abaMdeEingabeFendAGAPArt, abaMdeRueckMeldungen, IstRusten);
            // All three status labels are cleared whatever the mode, after the fill has finished.
            lblBeginStatusText.Text = "";
            lblEndeStatusInfo.Text = "";
            lblStillstandStatusInfo.Text = "";
        }

        /// <summary>
        /// Here ReferenzBelPosID is taken only as a BelAGPosID. The query renames RessourceNummerAg
        /// to RessourceNummer and returns a null USER_MDEStandardZeit, so no standard time is
        /// applied. Passing null for the AG and feedback tables means the Ende mode keeps the
        /// workplace taken from this row.
        /// </summary>
        private void getFaBelegeAGPositionen(int mandantID, int ReferenzBelID, int ReferenzBelPosID, bool IstRusten)
        {
            // This text is shown in the active tab's status label while the query runs and cleared
            // afterwards.
            string str = Conversions.ToString(Strings.String("*", 6).String);
            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                lblBeginStatusText.Text = str;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                lblEndeStatusInfo.Text = str;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.StillstandBegin)
            {
                lblStillstandStatusInfo.Text = str;
            }
            System.Windows.Forms.Application.DoEvents();
            Cursor.Current = Cursors.WaitCursor;
            string Statement;

            Statement = "select top(1) BeliD, BelPosid, RessourceNummerAg as RessourceNummer, Matchcode, Dimensionstext, NULL as USER_MDEStandardZeit " +
                                      "from KHKPpsFaBelegeAGPositionen  " +
                                      "WHERE  BelAGPosID = " + ReferenzBelPosID + " AND BeliD = " + ReferenzBelID + " AND Mandant = " + mandantID;

            DataTable dtKHKPpsFaBelegePositionen = null;
            dtKHKPpsFaBelegePositionen = _dbManager.GetDataTableFromPublisher(Statement, "KHKPpsFaBelegePositionen");
            
            Cursor.Current = Cursors.Default;
            fillTabFaBelegePositionen(dtKHKPpsFaBelegePositionen, null, null, IstRusten);
            lblBeginStatusText.Text = "";
            lblEndeStatusInfo.Text = "";
            lblStillstandStatusInfo.Text = "";
        }

        /// <summary>
        /// Shows only the order number and matchcode from the first row, and returns without
        /// changes when the table is null or empty. If a cast fails, the message is shown and the
        /// labels are still written with whatever was read so far, with BelID defaulting to 0. In
        /// Ende mode it also enables the hour and minute boxes and stamps the current time as the
        /// end time.
        /// </summary>
        private void fillTabFaBelege(DataTable dtKHKPpsFaBelege)
        {

            if (dtKHKPpsFaBelege == null)
            {
                return;
            }

            if (dtKHKPpsFaBelege.Rows.Count == 0)
            {
                return;
            }

            DataRow dr = dtKHKPpsFaBelege.Rows[0];
            int BelID = 0;
            string Matchcode = "";

            try
            {
                BelID = (int)dr["BeliD"];
                Matchcode = (dr.IsNull("Matchcode")) ? "" : (string)dr["Matchcode"];
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
            // resetLabel clears all three tabs first, so only the tab of the active mode shows
            // data afterwards.
            resetLabel();

            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                lblBeginFertigungsauftragNr.Text = BelID.ToString();
                lblBeginMatchcode.Text = Matchcode;
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                lblEndeFertigungsauftragNr.Text = BelID.ToString();
                lblEndeMatchcode.Text = Matchcode;
                txtEndeStd.Enabled = true;
                txtEndeMin.Enabled = true;
                txtEndeZeitEnd.Text = DateTime.Now.ToLongTimeString();
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.StillstandBegin || _arbeitsgangMode == Enumerations.Arbeitsgang.StillstandEnde)
            {
                lblStillstandFertigungsauftragNr.Text = BelID.ToString();
                lblStillstandMatchcode.Text = Matchcode;
            }
        }

        /// <summary>
        /// Fills the active tab from the first position row. It sets _faBelID and _belPosId, which
        /// initKapazitatsgruppe reads. It returns without touching the labels when the table is
        /// null or empty. A failing cast shows a message box, and the fields not yet read keep
        /// their empty defaults.
        /// </summary>
        private void fillTabFaBelegePositionen(DataTable dtKHKPpsFaBelegePositionen, DataTable dtKHKPpsFaBelegeAGPositionen, DataTable abaMdeRueckMeldungen, bool IstRusten)
        {
            if (dtKHKPpsFaBelegePositionen == null)
            {
                return;
            }

            if (dtKHKPpsFaBelegePositionen.Rows.Count == 0)
            {
                return;
            }

            DataRow dr = dtKHKPpsFaBelegePositionen.Rows[0];
            int BelID = 0;
            string Matchcode = "";
            string Ressourcenummer = "";
            string Dimensionstext = "";
            string MDEStandardZeit = "";
            string RessourcenummerAg = "";
            string RessourcenummerAp = "";
            string RessourcenummerGesamt = string.Empty;

            try
            {
                BelID = (int)dr["BeliD"];
                // _faBelID is stored as soon as BelID is read, so an exception on a later column
                // still leaves it set for initKapazitatsgruppe.
                _faBelID = BelID;

                // A null BelPosId becomes 0, which makes initKapazitatsgruppe return with an empty
                // combo box.
                _belPosId = (dr.IsNull("BelPosId")) ? 0 : (int)dr["BelPosId"];
                Matchcode = (dr.IsNull("Matchcode")) ? "" : (string)dr["Matchcode"];
                Ressourcenummer = (dr.IsNull("RessourceNummer")) ? "" : (string)dr["RessourceNummer"];
                Dimensionstext = (dr.IsNull("Dimensionstext")) ? "" : (string)dr["Dimensionstext"];
                MDEStandardZeit = (dr.IsNull("USER_MDEStandardZeit")) ? "" : (string)dr["USER_MDEStandardZeit"];
                RessourcenummerAg = (dr.IsNull("RessourcenummerAg")) ? "" : (string)dr["RessourcenummerAg"];
                RessourcenummerAp = (dr.IsNull("RessourcenummerAp")) ? "" : (string)dr["RessourcenummerAp"];
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
            // Precedence is AG number, then AP number, then RessourceNummer. Example:
            // RessourceNummer "R1", AG empty, AP "P5" gives a combined value of "P5" and a display
            // of "R1/P5". With only "R1" set, the display is "R1/R1".
            if (RessourcenummerAg != string.Empty)
                RessourcenummerGesamt = RessourcenummerAg;
            else if (RessourcenummerAp != string.Empty)
                RessourcenummerGesamt = RessourcenummerAp;
            else if(Ressourcenummer != string.Empty)
                RessourcenummerGesamt = Ressourcenummer;

            if (!String.IsNullOrEmpty(RessourcenummerGesamt))
                Ressourcenummer += "/" + RessourcenummerGesamt;

            resetLabel();

            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Begin)
            {
                lblBeginFertigungsauftragNr.Text = BelID.ToString();
                lblBeginMatchcode.Text = Matchcode;
                lblBeginArbeitsplatz.Text = Ressourcenummer;
                // The Tag keeps the plain combined number without the "/" prefix, and
                // initKapazitatsgruppe compares it with each row to preselect an entry.
                lblBeginArbeitsplatz.Tag = RessourcenummerGesamt;
                lblBeginDimensionstext.Text = Dimensionstext;
                if (IstRusten)
                {
                    lblBeginRusten.Visible = true;
                }
                else
                {
                    lblBeginRusten.Visible = false;
                }
                // This must run after the Tag assignment above, because it filters on
                // lblBeginArbeitsplatz.Tag.
                initKapazitatsgruppe();
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.Ende)
            {
                string ressourceFromRueckmeldung = string.Empty;

                // Both tables are only filled by the non-AG branch of getFaBelegPosition. There, a
                // non-empty Arbeitsplatznummer from the first open feedback row replaces both the
                // displayed workplace and the Tag, without the "/" composition.
                if (dtKHKPpsFaBelegeAGPositionen != null &&  dtKHKPpsFaBelegeAGPositionen.Rows.Count > 0
                    && abaMdeRueckMeldungen != null && abaMdeRueckMeldungen.Rows.Count > 0)
                {
                    ressourceFromRueckmeldung = abaMdeRueckMeldungen.Rows[0].IsNull("Arbeitsplatznummer") ? string.Empty : (string)abaMdeRueckMeldungen.Rows[0]["Arbeitsplatznummer"];

                    if (!string.IsNullOrEmpty(ressourceFromRueckmeldung))
                    {
                        Ressourcenummer = ressourceFromRueckmeldung;

                        RessourcenummerGesamt = ressourceFromRueckmeldung;
                    }

                }


                lblEndeFertigungsauftragNr.Text = BelID.ToString();
                lblEndeMatchcode.Text = Matchcode;
                lblEndeArbeitsplatz.Text = Ressourcenummer;
                lblEndeArbeitsplatz.Tag = RessourcenummerGesamt;
                lblEndeDimensionstext.Text = Dimensionstext;

                // There is no else branch because resetLabel has already hidden lblEndeRusten.
                if (IstRusten)
                {
                    lblEndeRusten.Visible = true;
                }
                // The standard time is read by fixed positions as "HH:MM:SS". For example,
                // "01:30:00" gives 1, 30 and 0, and the boxes are disabled. A shorter or
                // non-numeric value lands in the catch, which clears the boxes. "00:00:00" is
                // skipped, so the boxes stay as they were.
                if (MDEStandardZeit != string.Empty)
                {
                    if (MDEStandardZeit != "00:00:00")
                    {
                        try
                        {
                            string Std;
                            string Min;
                            string Sec;
                            Std = MDEStandardZeit.Substring(0, 2);
                            Min = MDEStandardZeit.Substring(3, 2);
                            Sec = MDEStandardZeit.Substring(6, 2);
                            txtEndeStd.Text = int.Parse(Std).ToString();
                            txtEndeMin.Text = int.Parse(Min).ToString();
                            txtEndeSec.Text = int.Parse(Sec).ToString();

                            txtEndeStd.Enabled = false;
                            txtEndeMin.Enabled = false;
                            txtEndeSec.Enabled = false;
                        }
                        catch
                        {
                            txtEndeStd.Tag = "";
                            txtEndeStd.Text = "";
                            txtEndeMin.Text = "";
                            txtEndeSec.Text = "";
                        }
                    }
                }

                // The employee number comes from cboMitarbeiter here. A default DateTime from the
                // start-time lookup is treated below as "no start found".
                var matchCode = getMitarbeiterNummer(cboMitarbeiter.Text);
                DateTime datumZeitStart = _ppsZeitErfassung.GetPositionDatumZeitStart(BelID, _belPosId, matchCode);
                DateTime datumZeitEnd;

                datumZeitEnd = new DateTime();

                // A non-empty end-time box (for example one filled by fillTabFaBelege) is parsed,
                // and a time-only string resolves to today's date. Otherwise the current time is
                // used and written back in long time format.
                if (!String.IsNullOrEmpty(txtEndeZeitEnd.Text.Trim()))
                {
                    datumZeitEnd = DateTime.Parse(txtEndeZeitEnd.Text);
                }                    
                else
                {
                    datumZeitEnd = DateTime.Now;
                    txtEndeZeitEnd.Text = datumZeitEnd.ToString("T");
                }
                    

                // When a start time exists, the measured span overwrites any standard time entered
                // above, even in disabled boxes. Only the Hours, Minutes and Seconds components
                // are shown, so 1 day 2 h 5 min appears as 2 h 5 min.
                if (datumZeitStart != new DateTime() && datumZeitEnd != new DateTime()){
                    var timeSpan = datumZeitEnd - datumZeitStart;

                    txtEndeStd.Text = timeSpan.Hours.ToString();
                    txtEndeMin.Text = timeSpan.Minutes.ToString();
                    txtEndeSec.Text = timeSpan.Seconds.ToString();
                }
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.StillstandBegin || _arbeitsgangMode == Enumerations.Arbeitsgang.StillstandEnde)
            {
                lblStillstandFertigungsauftragNr.Text = BelID.ToString();
                lblStillstandMatchcode.Text = Matchcode;
                lblStillstandArbeitsplatz.Text = Ressourcenummer;
                lblStillstandArbeitsplatz.Tag = RessourcenummerGesamt;
                lblStillstandDimensionstext.Text = Dimensionstext;
                if (IstRusten)
                {
                    lblStillstandRusten.Visible = true;
                }
                else
                {
                    lblStillstandRusten.Visible = false;
                }
            }
        }

        /// <summary>
        /// Fills cboBeginKapazitatsgruppe with the AG-type position row plus all AG positions of
        /// _faBelID/_belPosId. UNION removes identical rows, and the column takes the name
        /// RessourceNummer from the first select. It returns with an empty list when either id is
        /// 0, and enables the combo box when nothing is found. Otherwise the combo box replaces the
        /// workplace label on the Begin tab.
        /// </summary>
        private void initKapazitatsgruppe()
        {
            bool WerteVorhanden = true;

            cboBeginKapazitatsgruppe.Items.Clear();

            if (_faBelID == 0 || _belPosId == 0)
            {
                return;
            }

            DataTable dtKHKPpsFaBelegeAGPositionen = null;
            string Statement;
            Statement = "select BelPosID,RessourceNummer, Matchcode " +
                                     "from KHKPpsFaBelegePositionen  " +
                                     "WHERE BelID = " + _faBelID + " AND BelPosID = " + _belPosId + " AND RessourceTyp = 'AG' " +
                                     "union  " +
                                     "select BelPosID,RessourceNummerAg, Matchcode " +
                                     "from KHKPpsFaBelegeAGPositionen  " +
                                     "WHERE BelID = " + _faBelID + " AND BelPosID = " + _belPosId;
            dtKHKPpsFaBelegeAGPositionen = _dbManager.GetDataTableFromPublisher(Statement, "KHKPpsFaBelegeAGPositionen");

            if (dtKHKPpsFaBelegeAGPositionen == null)
            {
                WerteVorhanden = false;
            }

            else if (dtKHKPpsFaBelegeAGPositionen.Rows.Count == 0)
            {
                WerteVorhanden = false;
            }

            // On this path the combo box keeps the visibility resetLabel gave it; only Enabled
            // changes.
            if (WerteVorhanden == false)
            {
                cboBeginKapazitatsgruppe.Enabled = true;
                return;
            }
            cboBeginKapazitatsgruppe.Visible = true;
            lblBeginArbeitsplatz.Visible = false;

            string currentArbeitsplatzForFilter = string.Empty;

            // resetLabel and fillTabFaBelegePositionen both set the Tag to a string, so ToString
            // gives either an empty string or the combined workplace number.
            if (!string.IsNullOrEmpty(lblBeginArbeitsplatz.Tag.ToString()))
                currentArbeitsplatzForFilter = lblBeginArbeitsplatz.Tag.ToString();

            int startIndex = 0;
            for (Int32 i = 0; i <= dtKHKPpsFaBelegeAGPositionen.Rows.Count - 1; i++)
            {
                DataRow dr = dtKHKPpsFaBelegeAGPositionen.Rows[i];

                string ressourcenummer = (dr.IsNull("RessourceNummer")) ? "" : (string)dr["RessourceNummer"];
                string matchcode = (dr.IsNull("Matchcode")) ? "" : (string)dr["Matchcode"];

                // The loop does not break, so the last row whose number equals the Tag is
                // preselected. Without a match, index 0 is selected.
                if (currentArbeitsplatzForFilter != string.Empty && ressourcenummer == currentArbeitsplatzForFilter)
                {
                    startIndex = i;
                }
                // Each entry is the resource number, three spaces, then the matchcode.
                cboBeginKapazitatsgruppe.Items.Add(ressourcenummer + "   " + matchcode);
            }
            cboBeginKapazitatsgruppe.SelectedIndex = startIndex;
        }

        /// <summary>
        /// Clears the scan fields, labels and Tags of the Begin, Ende and Stillstand tabs, and the
        /// Ende duration boxes. It also empties and hides the capacity combo box and shows
        /// lblBeginArbeitsplatz again, which undoes what initKapazitatsgruppe changes. Both fill
        /// methods call it before writing new values.
        /// </summary>
        private void resetLabel()
        {
            // Arbeitsgang Begin
            txtBeginScanFeld.Text = "";
            lblBeginFertigungsauftragNr.Text = "";
            lblBeginMatchcode.Text = "";
            lblBeginArbeitsplatz.Text = "";
            lblBeginArbeitsplatz.Tag = string.Empty;
            lblBeginDimensionstext.Text = "";
            lblBeginRusten.Visible = false;

            // Arbeitsgang Ende
            txtEndeScanFeld.Text = "";
            lblEndeFertigungsauftragNr.Text = "";
            lblEndeMatchcode.Text = "";
            lblEndeArbeitsplatz.Text = "";
            lblEndeArbeitsplatz.Tag = string.Empty;
            lblEndeDimensionstext.Text = "";
            lblEndeRusten.Visible = false;

            // Stillstandmeldung
            txtStillstandScanFeld.Text = "";
            lblStillstandFertigungsauftragNr.Text = "";
            lblStillstandMatchcode.Text = "";
            lblStillstandArbeitsplatz.Text = "";
            lblStillstandArbeitsplatz.Tag = string.Empty;
            lblStillstandDimensionstext.Text = "";
            lblStillstandRusten.Visible = false;

            // Relevant bei Ende
            txtEndeStd.Tag = "";
            txtEndeStd.Text = "";
            txtEndeMin.Text = "";
            txtEndeSec.Text = "";

            // Relvant bei Begin
            cboBeginKapazitatsgruppe.Items.Clear();
            cboBeginKapazitatsgruppe.Refresh();
            cboBeginKapazitatsgruppe.Visible = false;
            lblBeginArbeitsplatz.Visible = true;


        }
        #endregion

        /// <summary>
        /// Lists the pause-list employee's work-step feedback rows that have DatumZeitEnde and
        /// PauseStart set but no PauseEnde. When exactly one row is listed, it is preselected and
        /// focus moves to the OK button.
        /// </summary>
        private void initTab2PauseEnde()
        {
            string SqlCmd = "";

            // The text from this call becomes the pause tab's heading; initTab2PauseBegin uses a
            // different numeric argument.
            lblPause.Text = Conversions.ToString(Strings.String("*", 72).String);
            string matchCode = getMitarbeiterNummer(cboPauseMitarbeiter.Text);
            SqlCmd = " SELECT MachineID,MdeRueckmeldungID  ,ReferenzBelID,ReferenzBelPosID,DatumZeitStart,PauseStart " +
                     " FROM abaMdeRueckMeldungen " +
                     " WHERE Mandant = " + _manantID + " AND Mitarbeiternummer = " + Tools.Str2Sql(matchCode) +
                    " AND Typ = " + (short)Enumerations.MdeTyp.Arbeitsgang + " AND DatumZeitEnde IS NOT NULL AND PauseStart IS NOT NULL AND PauseEnde IS NULL";

            DataTable dtRueckMeldungen;
            // The publisher is queried only when the configuration enables online mode and the
            // live check also succeeds. In every other case, the local CE database answers the
            // same SQL.
            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                dtRueckMeldungen = _dbManager.GetDataTableFromPublisher(SqlCmd, "abaMdeRueckMeldungen");
            }
            else
            {
                dtRueckMeldungen = _dbManager.getDataTableFromCE(SqlCmd, "abaMdeRueckMeldungen");
            }

            initLstPause(dtRueckMeldungen);

            if (lstPauseView.Items.Count == 1)
            {
                lstPauseView.Items[0].Selected = true;
                btnPauseOK.Focus();
            }
        }

        /// <summary>
        /// Lists running work-step feedback of the employee, with no DatumZeitEnde and no pause
        /// started. It uses the same online/offline choice and single-row preselection as
        /// initTab2PauseEnde.
        /// </summary>
        private void initTab2PauseBegin()
        {
            string SqlCmd = "";

            lblPause.Text = Conversions.ToString(Strings.String("*", 71).String);

            string matchCode = getMitarbeiterNummer(cboPauseMitarbeiter.Text);
            SqlCmd = " SELECT MachineID,MdeRueckmeldungID  ,ReferenzBelID,ReferenzBelPosID,DatumZeitStart,PauseStart " +
                     " FROM abaMdeRueckMeldungen " +
                     " WHERE Mandant = " + _manantID + " AND Mitarbeiternummer = " + Tools.Str2Sql(matchCode) +
                     " AND Typ = " + (short)Enumerations.MdeTyp.Arbeitsgang + " AND DatumZeitEnde IS NULL AND PauseStart IS NULL AND PauseEnde IS NULL";

            DataTable dtRueckMeldungen;
            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                dtRueckMeldungen = _dbManager.GetDataTableFromPublisher(SqlCmd, "abaMdeRueckMeldungen");
            }
            else
            {
                dtRueckMeldungen = _dbManager.getDataTableFromCE(SqlCmd, "abaMdeRueckMeldungen");
            }

            initLstPause(dtRueckMeldungen);

            if (lstPauseView.Items.Count == 1)
            {
                lstPauseView.Items[0].Selected = true;
                btnPauseOK.Focus();
            }

        }
        #region "Tab2"

        /// <summary>
        /// Counts the open work-step feedback rows of the employee in cboAuftraegeMitarbeiter. With
        /// several rows, the list on tab index 1 is shown for a choice. With exactly one, that row
        /// is selected and auftragBeendenClik runs, then tab 0 opens with the quantity preset to 0.
        /// With none, nothing changes.
        /// </summary>
        private void intTab2EinzeleneAuftrag()
        {
            string SqlCmd = "";
            DataTable dtRueckMeldungen;
            Enumerations.MdeTyp mdeTyp = Enumerations.MdeTyp.Arbeitsgang;

            string matchCode = getMitarbeiterNummer(cboAuftraegeMitarbeiter.Text);
            SqlCmd = " SELECT ReferenzBelID FROM abaMdeRueckMeldungen" +
                                   " WHERE Mandant = " + _manantID + " AND Mitarbeiternummer = " + Tools.Str2Sql(matchCode) +
                                   " AND Typ = " + (short)mdeTyp + " AND DatumZeitEnde IS NULL AND PauseStart IS NULL AND PauseEnde IS NULL";

            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                dtRueckMeldungen = _dbManager.GetDataTableFromPublisher(SqlCmd, "abaMdeRueckMeldungen");
            }
            else
            {
                dtRueckMeldungen = _dbManager.getDataTableFromCE(SqlCmd, "abaMdeRueckMeldungen");
            }

            if (dtRueckMeldungen.Rows.Count > 1)
            {
                initTab2Auftraege();
                tabEnde.SelectedIndex = 1;
            }
            else if (dtRueckMeldungen.Rows.Count == 1)
            {
                tabEnde.SelectedIndex = 1;
                initTab2Auftraege();
                if (lstAuftraege.Items.Count > 0)
                {
                    lstAuftraege.Items[0].Selected = true;
                    lstAuftraege.Items[0].Focused = true;
                    auftragBeendenClik();
                    // After finishing, the view returns to tab 0 and "0" is selected in the
                    // quantity box, so a typed value replaces it.
                    tabEnde.SelectedIndex = 0;
                    txtEndeMenge.Text = "0";
                    txtEndeMenge.SelectAll();
                    txtEndeMenge.Focus();
                }

            }
        }

        /// <summary>
        /// Uses the same open-feedback filter as intTab2EinzeleneAuftrag but also fetches the
        /// position and start time. DataColumn lookup by name is case-insensitive, so the alias
        /// datumZeitStart is found under "DatumZeitStart" later on.
        /// </summary>
        private void initTab2Auftraege()
        {

            Enumerations.MdeTyp mdeTyp = Enumerations.MdeTyp.Arbeitsgang;
            string SqlCmd = "";
            DataTable dtRueckMeldungen;

            string matchCode = getMitarbeiterNummer(cboAuftraegeMitarbeiter.Text);
            SqlCmd = " SELECT ReferenzBelID,ReferenzBelPosID,datumZeitStart  " +
                    " FROM abaMdeRueckMeldungen " +
                    " WHERE Mandant = " + _manantID + " AND Mitarbeiternummer = " + Tools.Str2Sql(matchCode) +
                   " AND Typ = " + (short)mdeTyp + " AND DatumZeitEnde IS NULL AND PauseStart IS NULL AND PauseEnde IS NULL";

            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                dtRueckMeldungen = _dbManager.GetDataTableFromPublisher(SqlCmd, "abaMdeRueckMeldungen");
            }
            else
            {
                dtRueckMeldungen = _dbManager.getDataTableFromCE(SqlCmd, "abaMdeRueckMeldungen");
            }

            initLstAuftraege(dtRueckMeldungen);
        }
        #endregion

        #region "Aufträge"


        /// <summary>
        /// Rebuilds the columns on every call, so repeated calls do not stack headers. The first
        /// two widths are scaled through Tools.ScaleWidth; the date column keeps its default width.
        /// </summary>
        private void initLstAuftraege(DataTable dtRueckMeldungen)
        {

            // Löscht die Spalten- und Zeilenüberschriften 
            lstAuftraege.Columns.Clear();
            lstAuftraege.Items.Clear();

            lstAuftraege.CheckBoxes = false;
            lstAuftraege.FullRowSelect = true;


            //Erstellt die Spaltenüberschriften und fügt sie der Kontrollelement-Auflistung hinzu. 

            // Erstellt die erste Spalte und fügt sie hinzu. 
            // Die Spalte muss zuerst  
            //  konfiguriert werden, bevor sie hinzugefügt wird. 

            ColumnHeader chBelID = new ColumnHeader();
            chBelID.Text = "BelID";
            chBelID.TextAlign = HorizontalAlignment.Left;
            chBelID.Width = Tools.ScaleWidth(this, 55);
            lstAuftraege.Columns.Add(chBelID);


            ColumnHeader chBelPosID = new ColumnHeader();
            chBelPosID.Text = "BelPosID";
            chBelPosID.TextAlign = HorizontalAlignment.Left;
            chBelPosID.Width = Tools.ScaleWidth(this, 60);
            lstAuftraege.Columns.Add(chBelPosID);

            ColumnHeader chDatumBeginn = new ColumnHeader();
            chDatumBeginn.Text = "Datum Beginn";
            chDatumBeginn.TextAlign = HorizontalAlignment.Left;
            lstAuftraege.Columns.Add(chDatumBeginn);

            Cursor.Current = Cursors.WaitCursor;
            loadListAuftraege(dtRueckMeldungen);
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// A null table leaves the list empty, because initLstAuftraege has already cleared it.
        /// </summary>
        private void loadListAuftraege(DataTable dtRueckMeldungen)
        {
            if (dtRueckMeldungen == null)
            {
                return;
            }
            DataRow dr;
            ListViewItem item;

            for (Int32 i = 0; i <= dtRueckMeldungen.Rows.Count - 1; i++)
            {
                dr = dtRueckMeldungen.Rows[i];
                item = getItem2ListAuftraege(dr);
                lstAuftraege.Items.Add(item);
            }

        }

        /// <summary>
        /// The three columns are cast directly, so a DBNull in any of them throws
        /// InvalidCastException. The start time is shown with the "g" pattern (short date and short
        /// time of the current culture).
        /// </summary>
        private ListViewItem getItem2ListAuftraege(DataRow drRueckmeldung)
        {
            Int32 BelID;
            Int32 BelPosID;
            DateTime datumZeit = new DateTime();
            ListViewItem item = new ListViewItem();

            BelID = (Int32)drRueckmeldung["ReferenzBelID"];
            BelPosID = (Int32)drRueckmeldung["ReferenzBelPosID"];
            datumZeit = (DateTime)drRueckmeldung["DatumZeitStart"];
            item.Text = BelID.ToString();
            item.SubItems.Add(BelPosID.ToString());
            item.SubItems.Add(datumZeit.ToString("g"));

            return item;
        }
        #endregion

        /// <summary>
        /// Rebuilds the pause list. MachineID and MdeRueckMeldungID columns have zero width and are
        /// therefore not visible, followed by the FA and Position columns. A fifth date column is
        /// added only in Pausebegin or PauseEnde mode, labelled by mode; any other mode gets four
        /// columns.
        /// </summary>
        private void initLstPause(DataTable dtRueckMeldungen)

        {


            lstPauseView.View = View.Details;

            // Löscht die Spalten- und Zeilenüberschriften 
            lstPauseView.Columns.Clear();
            lstPauseView.Items.Clear();
            lstPauseView.Refresh();



            lstPauseView.View = View.Details;


            //Erstellt die Spaltenüberschriften und fügt sie der Kontrollelement-Auflistung hinzu. 
            // Erstellt die erste Spalte und fügt sie hinzu. 
            ColumnHeader chMachineID = new ColumnHeader();
            chMachineID.Text = "MachineID";
            chMachineID.TextAlign = HorizontalAlignment.Left;
            chMachineID.Width = 0;
            lstPauseView.Columns.Add(chMachineID);

            ColumnHeader chMdeRueckMeldungID = new ColumnHeader();
            chMdeRueckMeldungID.Text = "MdeRueckMeldungID";
            chMdeRueckMeldungID.TextAlign = HorizontalAlignment.Left;
            chMdeRueckMeldungID.Width = 0;
            lstPauseView.Columns.Add(chMdeRueckMeldungID);


            ColumnHeader chFA = new ColumnHeader();
            chFA.Text = "FA";
            chFA.Width = Tools.ScaleWidth(this, 75);
            chFA.TextAlign = HorizontalAlignment.Left;
            lstPauseView.Columns.Add(chFA);

            ColumnHeader chPosition = new ColumnHeader();
            chPosition.Text = "Position";
            chPosition.Width = Tools.ScaleWidth(this, 75);
            chPosition.TextAlign = HorizontalAlignment.Left;
            lstPauseView.Columns.Add(chPosition);

            if (_arbeitsgangMode == Enumerations.Arbeitsgang.Pausebegin)
            {
                ColumnHeader chDatumBeginn = new ColumnHeader();
                chDatumBeginn.Text = "Datum Beginn";
                chDatumBeginn.Width = Tools.ScaleWidth(this, 140);
                chDatumBeginn.TextAlign = HorizontalAlignment.Left;
                lstPauseView.Columns.Add(chDatumBeginn);
            }
            else if (_arbeitsgangMode == Enumerations.Arbeitsgang.PauseEnde)
            {
                ColumnHeader chPauseBeginn = new ColumnHeader();
                chPauseBeginn.Text = "Pause Beginn";
                chPauseBeginn.Width = Tools.ScaleWidth(this, 140);
                chPauseBeginn.TextAlign = HorizontalAlignment.Left;
                lstPauseView.Columns.Add(chPauseBeginn);
            }


            Cursor.Current = Cursors.WaitCursor;
            lstPauseView.Refresh();
            loadListPause(dtRueckMeldungen);
            lstPauseView.Refresh();

            Cursor.Current = Cursors.Default;
        }


        /// <summary>
        /// A null table returns early and leaves the list empty, since initLstPause cleared it
        /// before this call. Each row becomes one item built by getItem2ListPause.
        /// </summary>
        private void loadListPause(DataTable dtRueckMeldungen)
        {
            if (dtRueckMeldungen == null)
            {
                return;
            }
            DataRow dr;
            ListViewItem item;

            for (Int32 i = 0; i <= dtRueckMeldungen.Rows.Count - 1; i++)
            {
                dr = dtRueckMeldungen.Rows[i];
                item = getItem2ListPause(dr);
                lstPauseView.Items.Add(item);
            }

        }

    }
}
