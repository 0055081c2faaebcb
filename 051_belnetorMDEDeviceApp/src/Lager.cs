/*
 * Resolves one KHKLagerplaetze row, joined to its KHKLagerorte row for the same Mandant, from
 * typed or scanned input and keeps that row's fields on the instance. A lookup either hits exactly
 * one row, which InitLager copies into the public fields while setting IsInitialize, or fills
 * Lagerplaetze with candidates that OpenLagerAuswahlDialog narrows to one. Every query that can
 * return a list goes through Getlagercollection, which caps the row count using the Grundlage(1)
 * setting. Most read paths call Clear first, so a failed lookup leaves PlatzID at 0 and
 * IsInitialize false. ReadLagerPlatzID checks Cash before the database and hands initialized
 * results back to Cash.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data;
using static belnetor.MDE.Device.App.Konfigurator;
using abaXml = System.Xml.Serialization;
using System.Text;
using System.Drawing;
    
namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Holds the currently selected row in the public fields and, after an ambiguous search, the
    /// candidate rows in Lagerplaetze. Callers read the fields only when IsInitialize is true.
    /// </summary>
    public class Lager
    {
        
        /// <summary>
        /// Set from the row's Lagerkennung column, or an empty string when that column is DBNull.
        /// </summary>
        public string Lagerkennung = string.Empty;
        public string Kurzbezeichnung = string.Empty;

        /// <summary>
        /// Filled only by OpenLagerEingabeDialog, when the input of 18 or more characters parses as
        /// a long; any other path leaves it unchanged, and Clear does not reset it.
        /// </summary>
        public long NVE = 0;
        /// <summary>
        /// Zero means no row is selected. Clear sets it to zero, and GetLagerSucheDialog returns it
        /// as its result.
        /// </summary>
        public int PlatzID = 0;
        /// <summary>
        /// Copied once from the constructor's mandantID. Queries use _mandantID, not this field.
        /// </summary>
        public int Mandant = 0;
        public bool IstSperrlager = false;
        public bool IstGesperrt = false;
        public bool IstGesperrtInventur = false;
        /// <summary>
        /// Clear does not reset this flag, so it keeps its old value until InitLager runs again.
        /// </summary>
        public bool IstPalettenlager = false;

        /// <summary>
        /// Null means no list search has run since the last Clear. An empty list means a search ran
        /// and found nothing. Several entries mean a choice is still open, and IsInitialize stays
        /// false until one entry is passed to InitLager.
        /// </summary>
        public List<Structurs.Lager> Lagerplaetze = null;

        /// <summary>
        /// Set to true only by InitLager and LagerplatzVorschlag. It is the flag callers check to
        /// know that PlatzID and the other fields describe a real row.
        /// </summary>
        public bool IsInitialize = false;

        
        private DBManager _dbManager = null;
        private Tools _tools = null;
        private short _mandantID = 0;
        /// <summary>
        /// Name of an extra KHKLagerplaetze column that is pasted into SQL text as a column name.
        /// When it is empty, searches fall back to Kurzbezeichnung or PlatzID only.
        /// </summary>
        private string _lagerplatzSucheSpalte = string.Empty;

        
        ///<summary>
        ///Constructor
        ///</summary>
        public Lager(DBManager dbManager, Tools Tools, short mandantID, string lagerplatzSucheSpalte)
        {
            // Every query in the class runs through this manager, and its Konfiguration also
            // supplies the Online flag and the form colour.
            this._dbManager = dbManager;
            this._tools = Tools;
            this._mandantID = mandantID;
            // Mandant widens the short mandantID to int, so the public value matches the ID used
            // in every WHERE clause.
            this.Mandant = this._mandantID;
            this._lagerplatzSucheSpalte = lagerplatzSucheSpalte;
        }

        ///<summary>
        ///Die Anzahl der Lagerplätze.
        ///</summary>
        public int Anzahl
        {
            get
            {
                // A null Lagerplaetze counts as zero, so callers can test Anzahl without checking
                // for null first.
                if (this.Lagerplaetze != null)
                    return this.Lagerplaetze.Count;
                else
                    return 0;
            }
        }

        /// <summary>
        /// Selects one row by its numeric ID, first from Cash and then from the database, and
        /// stores a successful result in Cash.
        /// </summary>
        public void ReadLagerPlatzID(string platzID)
        {
            // Non-numeric text makes int.Parse throw here, before any lookup. Both callers in this
            // class pass only text that has already parsed as an int.
            int id = int.Parse(platzID);

            Lager lagerInCache = Cash.GetLager(id);
            if (lagerInCache != null)
            {
                // On a cache hit the candidate list is dropped and the cached entry's fields are
                // copied in. NVE and Mandant keep their current values.
                this.Lagerplaetze = null;
                InitLager(lagerInCache.PlatzID, lagerInCache.Lagerkennung, lagerInCache.Kurzbezeichnung, lagerInCache.IstSperrlager, lagerInCache.IstGesperrt, lagerInCache.IstGesperrtInventur, lagerInCache.IstPalettenlager);
                return;
            }

            // With a search column set, the input is first matched against that column. Only when
            // that query yields neither a single row nor a list does the ID lookup run.
            if(this._lagerplatzSucheSpalte != string.Empty)
            {
                this.readLagerMitSucheSpalte(platzID);
                // The single & evaluates both operands. Because == binds tighter, the test reads
                // (!IsInitialize) & (Lagerplaetze == null), so a list of several matches
                // suppresses the ID fallback.
                if (!this.IsInitialize & this.Lagerplaetze == null)
                    this.readLager(id);
            }
            else
            {
                this.readLager(id);
            }

            // Only a fully selected row is stored. A multi-row result from the search column never
            // reaches Cash.
            if (this.IsInitialize)
                Cash.SetLager = this;
        }

        /// <summary>
        /// Exact ID lookup limited to the instance's Mandant and to rows whose KHKLagerorte entry
        /// has Aktiv = -1. It initializes the instance only when initLager finds at least one row.
        /// </summary>
        private void readLager(int LagerplatzID)
        {
            Clear();

            string cmdText = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager FROM KHKLagerplaetze INNER JOIN KHKLagerorte ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) WHERE KHKLagerplaetze.PlatzID = "
            + LagerplatzID.ToString() + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString()
            + " AND KHKLagerorte.Aktiv = -1";

            System.Data.DataTable dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");
            this.initLager(dt);
        }

        /// <summary>
        /// Matches the input against the configured search column. One row initializes the
        /// instance, several rows become the candidate list, and zero rows or a null table leave
        /// the state as Clear set it.
        /// </summary>
        private void readLagerMitSucheSpalte(string inputValue)
        {
            Clear();

            string cmdText = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager FROM KHKLagerplaetze " +
                                "INNER JOIN KHKLagerorte ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +
                                "WHERE KHKLagerplaetze." + this._lagerplatzSucheSpalte + " = " + Tools.Str2Sql(inputValue) + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() + " AND KHKLagerorte.Aktiv = -1";

            DataTable dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");

            // Exactly one row selects that row directly; the two tests are exclusive, so at most
            // one branch runs.
            if (dt != null && dt.Rows.Count == 1)
                this.initLager(dt);

            if (dt != null && dt.Rows.Count > 1)
                this.Lagerplaetze = this.Getlagercollection(dt);
        }
        ///////////////////////////////////////////////////////////
        ///////  Init Anfang
        ///////////////////////////////////////////////////////////

        /// <summary>
        /// Lager aus DataTable
        /// </summary>
        private void initLager(System.Data.DataTable dt)
        {
            // A null table and an empty table both return before any field is touched. The
            // instance then keeps the state set by the caller's Clear.
            if (dt == null)
                return;

            if (dt.Rows.Count == 0)
                return;

            int        platzID              =      0;
            string     lagerkennung         =      string.Empty;
            string     kurzbezeichnung      =      string.Empty;
            bool       istSperrlager        = false;
            bool       istGesperrt          = false;
            bool       istGesperrtInventur  = false;
            bool       istPalettenlager     = false;

            // Only the first row is read. PlatzID is unboxed straight to int, so a DBNull or a
            // non-int column type throws here.
            platzID             = (int)dt.Rows[0]["PlatzID"];
            lagerkennung        = dt.Rows[0].IsNull("Lagerkennung") ? string.Empty : (string)dt.Rows[0]["Lagerkennung"];
            kurzbezeichnung     = dt.Rows[0].IsNull("Kurzbezeichnung") ? string.Empty : (string)dt.Rows[0]["Kurzbezeichnung"];
            // IstSperrlager and IstGesperrt are unboxed directly as short, so these columns must
            // arrive as Int16. DBNull yields false.
            istSperrlager       = !dt.Rows[0].IsNull("IstSperrlager") && Tools.KHKBooleanToBool((short)dt.Rows[0]["IstSperrlager"]);
            istGesperrt         = !dt.Rows[0].IsNull("IstGesperrt") && Tools.KHKBooleanToBool((short)dt.Rows[0]["IstGesperrt"]);
            // These two flags go through ToString and short.Parse instead, which accepts any
            // numeric column type whose text fits in a short.
            istGesperrtInventur = !dt.Rows[0].IsNull("IstGesperrtInventur") && Tools.KHKBooleanToBool(short.Parse(dt.Rows[0]["IstGesperrtInventur"].ToString()));
            istPalettenlager    = !dt.Rows[0].IsNull("USER_IstPalettenlager") && Tools.KHKBooleanToBool(short.Parse(dt.Rows[0]["USER_IstPalettenlager"].ToString()));


            InitLager(platzID, lagerkennung, kurzbezeichnung, istSperrlager, istGesperrt, istGesperrtInventur, istPalettenlager);
            // The table is disposed after its values are copied, so callers must not use dt after
            // this call.
            dt.Dispose();
            dt = null;
        }
        ///////////////////////////////////////////////////////////
        ///////  Init Ende
        ///////////////////////////////////////////////////////////
        
        ///////////////////////////////////////////////////////////
        ///////  Read Anfang
        ///////////////////////////////////////////////////////////

        public void ReadLager(string kurzbezeichnung, string zusatzFilter)
        {
            Clear();

            DataTable dt = null;
   
            // Default row cap for the SQL TOP clause. Getlagercollection applies the same setting
            // again on the client side.
            string topClause = "TOP(500)";


            Structurs.Grundlage grundlage = this._tools.Grundlage(1);
            // The setting's Wert is inserted unparsed, so a Wert of "200" produces TOP(200). A
            // Wert that is not a number breaks the statement rather than falling back to 500.
            if (grundlage.Exist)
                topClause = "TOP(" + this._tools.Grundlage(1).Wert + ")";

            string cmdText = "SELECT " + topClause + " KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager" +
                             " FROM KHKLagerplaetze" +
                             " INNER JOIN KHKLagerorte" +
                             " ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung" +
                             " AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant)" +
                             " WHERE ";

            // Without an extra filter, the configured search column, if there is one, is ORed with
            // the Kurzbezeichnung prefix. For the input "A1" both columns are matched with the
            // pattern A1% after Tools.Str2Sql.
            if ((zusatzFilter == string.Empty) || (zusatzFilter == null))
            {
                if (this._lagerplatzSucheSpalte == string.Empty)
                {
                    cmdText += " KHKLagerplaetze.Kurzbezeichnung LIKE "+ Tools.Str2Sql(kurzbezeichnung+"%") + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString();
                    cmdText += " AND KHKLagerorte.Aktiv = -1";
                    cmdText += " ORDER BY KHKLagerplaetze.Kurzbezeichnung";
                }
                else
                {
                    cmdText += "(";
                    cmdText += " KHKLagerplaetze.Kurzbezeichnung LIKE " + Tools.Str2Sql(kurzbezeichnung + "%");
                    cmdText += " OR KHKLagerplaetze." + this._lagerplatzSucheSpalte + " LIKE " + Tools.Str2Sql(kurzbezeichnung + "%");
                    cmdText += ")";
                    cmdText += " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString();
                    cmdText += " AND KHKLagerorte.Aktiv = -1";
                    cmdText += " ORDER BY KHKLagerplaetze.Kurzbezeichnung";
                }
            }
            else
            {
                cmdText += " KHKLagerplaetze.Kurzbezeichnung LIKE " + Tools.Str2Sql(kurzbezeichnung + "%");
                cmdText += " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString();
                // The extra filter is inserted verbatim between AND clauses, so it must be a
                // complete SQL condition. In this branch the search column is ignored.
                cmdText += " AND " + zusatzFilter;
                cmdText += " AND KHKLagerorte.Aktiv = -1";
                cmdText += " ORDER BY KHKLagerplaetze.Kurzbezeichnung";
            }

            dt = this._dbManager.GetDataTable(cmdText.ToString(),  "KHKLagerplaetze");

            this.Lagerplaetze = new List<Structurs.Lager>();
            // Getlagercollection returns an empty list, never null, so the Count test below is
            // safe even when the query fails.
            this.Lagerplaetze = this.Getlagercollection(dt);


            // A single hit is selected at once. With several hits IsInitialize stays false and the
            // caller decides, for example through OpenAuswahlDialog.
            if (this.Lagerplaetze.Count == 1)
            {
                Structurs.Lager lager = (Structurs.Lager)this.Lagerplaetze[0];
                InitLager(lager.PlatzID, lager.Lagerkennung, lager.Kurzbezeichnung, lager.IstSperrlager, lager.IstGesperrt, lager.IstGesperrtInventur, lager.IstPalettenlager);
            }
        }

        /// <summary>
        /// Exact match on Kurzbezeichnung, with no TOP clause. When a search column is configured,
        /// that column is also matched as a prefix, so several rows can come back even for an exact
        /// Kurzbezeichnung.
        /// </summary>
        public void ReadLager(string kurzbezeichnung)
        {
            Clear();
            string cmdText;
            System.Data.DataTable dt = null;

            if (this._lagerplatzSucheSpalte != string.Empty)
            {
                cmdText = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager " +
                             " FROM KHKLagerplaetze INNER JOIN KHKLagerorte " +
                             " ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +
                             " WHERE (KHKLagerplaetze.Kurzbezeichnung = " + Tools.Str2Sql(kurzbezeichnung) + " OR KHKLagerplaetze." + this._lagerplatzSucheSpalte + " LIKE " + Tools.Str2Sql(kurzbezeichnung + "%") + ") AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() +
                             " AND KHKLagerorte.Aktiv = -1";
                dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");
            }
            else
            {
                cmdText = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager " +
                              " FROM KHKLagerplaetze INNER JOIN KHKLagerorte " +
                              " ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +
                              " WHERE KHKLagerplaetze.Kurzbezeichnung = " + Tools.Str2Sql(kurzbezeichnung) + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() +
                              " AND KHKLagerorte.Aktiv = -1";
                dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");
            }

            this.Lagerplaetze = new List<Structurs.Lager>();
            this.Lagerplaetze = this.Getlagercollection(dt);


            // Same rule as the two-argument overload: only a single hit initializes the instance.
            if (this.Lagerplaetze.Count == 1)
            {
                Structurs.Lager lager = (Structurs.Lager)this.Lagerplaetze[0];
                InitLager(lager.PlatzID, lager.Lagerkennung, lager.Kurzbezeichnung, lager.IstSperrlager, lager.IstGesperrt, lager.IstGesperrtInventur, lager.IstPalettenlager);
            }
        }

        /// <summary>
        /// Lets the user pick one entry of the current Lagerplaetze. The list itself is kept, and
        /// only the chosen entry's fields are copied in.
        /// </summary>
        public DialogResult OpenAuswahlDialog()
        {
            DialogResult dlgResult = DialogResult.Cancel;

            // Without a list, no dialog is shown and Cancel is returned, leaving the instance
            // unchanged.
            if (this.Lagerplaetze == null)
                return dlgResult;

            int selectedIndex = -1;


            dlgResult = OpenLagerAuswahlDialog(this.Lagerplaetze, out selectedIndex);

            // An OK with no selected row, or a Cancel, leaves selectedIndex at -1 and the current
            // fields untouched.
            if (selectedIndex != -1)
            {
                Structurs.Lager lager = (Structurs.Lager)this.Lagerplaetze[selectedIndex];
                InitLager(lager.PlatzID, lager.Lagerkennung, lager.Kurzbezeichnung, lager.IstSperrlager, lager.IstGesperrt, lager.IstGesperrtInventur, lager.IstPalettenlager);
            }

            return dlgResult;
        }

        ///<summary>
        ///Ruft einen Lagerplatz für das Lager auf.
        ///</summary>
        ///<returns>
        ///Die PlatzID.
        ///</returns>
        public int GetLagerSucheDialog(string Parametr, string Clause)
        {
            // Clear nulls Lagerplaetze, which is what lets the while loop below run at least once.
            Clear();
            string readLagerPlatzID = string.Empty;

            frmInput lgerSucheDialog = new frmInput();

            lgerSucheDialog.lblInfo.Text = Strings.String("*", 255).String;
            lgerSucheDialog.Text = Strings.String("*", 324).String;
            lgerSucheDialog.lblInfo2.Text = Strings.String("*", 254).String;
            lgerSucheDialog.lblInfo2.Visible = true;

            lgerSucheDialog.rbt1.Text = Strings.String("*", 326).String;
            lgerSucheDialog.rbt1.Visible = true;
            lgerSucheDialog.rbt1.Checked = true;

            lgerSucheDialog.rbt2.Text = Strings.String("*", 281).String;
            lgerSucheDialog.rbt2.Visible = true;

            lgerSucheDialog.rbt3.Text = Strings.String("*", 325).String;
            lgerSucheDialog.rbt3.Visible = true;

            // A null parameter is treated as an empty one, so the Length check below cannot throw.
            Parametr = Parametr ?? "";

            lgerSucheDialog.txtEingabe.Text = Parametr;

            // Prefilled input preselects the search mode: numeric text such as "4711" checks rbt1,
            // and any other text checks rbt2.
            if (Parametr.Length > 0)
            {
                if (Tools.IsNumber(Parametr))
                    lgerSucheDialog.rbt1.Checked = true;
                else
                    lgerSucheDialog.rbt2.Checked = true;
            }

            // The readLagerBy helpers always return a list, so the loop repeats only while the
            // search result is empty. Cancel, or an empty input, ends it.
            while ((this.Lagerplaetze == null) || (this.Lagerplaetze.Count == 0))
            {
                lgerSucheDialog.ShowDialog();

                if (lgerSucheDialog.DialogResult == DialogResult.Cancel)
                    break;

                readLagerPlatzID = lgerSucheDialog.ReturnValue;

                // Long scanned codes are reduced by ParseEan to the part the barcode parser
                // reports as Lager. Shorter input or input without that part is used as typed.
                string wandleEan = this.ParseEan(readLagerPlatzID);

                if (wandleEan != string.Empty)
                    readLagerPlatzID = wandleEan;

                // An empty input loads every active row for the Mandant via the pattern % and
                // leaves the loop whatever the result.
                if (readLagerPlatzID == "")
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                    this.Lagerplaetze = this.readLagerByKurzbezeichnung("%");
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    break;
                }
                else
                {
                    // Non-numeric text entered under rbt1 is switched to rbt2. Because the radio
                    // state stays on the dialog, later rounds also start in rbt2.
                    if (lgerSucheDialog.rbt1.Checked && !Tools.IsNumber(readLagerPlatzID))
                        lgerSucheDialog.rbt2.Checked = true;

                    if (lgerSucheDialog.rbt1.Checked)
                        this.Lagerplaetze = this.readLagerByPlatzID(readLagerPlatzID);
                    

                    else if (lgerSucheDialog.rbt2.Checked)
                    {
                        // A * typed by the user becomes the SQL wildcard and a trailing % makes it
                        // a prefix search, so "A*3" becomes "A%3%".
                        readLagerPlatzID = readLagerPlatzID.Replace("*", "%");
                        readLagerPlatzID += "%";
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                        this.Lagerplaetze = this.readLagerByKurzbezeichnung(readLagerPlatzID);
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    }
                    else if (lgerSucheDialog.rbt3.Checked)
                    {
                        readLagerPlatzID = readLagerPlatzID.Replace("*", "%");
                        readLagerPlatzID += "%";
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                        this.Lagerplaetze = this.readLagerByLagerkennung(readLagerPlatzID);
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                    }
                    // An empty result asks the user, showing the input with the % wildcards
                    // removed, whether to list all rows instead. Answering Yes reloads with %,
                    // which normally ends the loop.
                    if(this.Lagerplaetze != null && this.Lagerplaetze.Count == 0 && Messages.ZeigeMeldung(5002,readLagerPlatzID.Replace("%","")) == DialogResult.Yes )
                        this.Lagerplaetze = this.readLagerByKurzbezeichnung("%");
                        
                    // The text box is emptied so the next round of the loop starts with no input.
                    lgerSucheDialog.txtEingabe.Text = string.Empty;
                }
            }

            // Several hits open the selection dialog. Cancelling it leaves PlatzID at 0, so the
            // method returns 0.
            if (this.Lagerplaetze != null && this.Lagerplaetze.Count > 1)
            {
                int selectedIndex = -1;
                OpenLagerAuswahlDialog(this.Lagerplaetze, out selectedIndex);

                if (selectedIndex != -1)
                {
                    Structurs.Lager lager = (Structurs.Lager)this.Lagerplaetze[selectedIndex];
                    int platzID = lager.PlatzID;
                    string lagerkennung = lager.Lagerkennung;
                    string kurzbezeichnung = lager.Kurzbezeichnung;
                    bool istSperrlager = lager.IstSperrlager;


                    InitLager(platzID, lagerkennung, kurzbezeichnung, istSperrlager, lager.IstGesperrt, lager.IstGesperrtInventur, lager.IstPalettenlager);
                }
            }
            // This check runs after the multi-hit branch without an else. It only fires for a
            // genuine single hit, because a selection does not shrink the list.
            if (this.Lagerplaetze != null && this.Lagerplaetze.Count == 1)
            {
                Structurs.Lager lager = (Structurs.Lager)this.Lagerplaetze[0];
                int platzID = lager.PlatzID;
                string lagerkennung = lager.Lagerkennung;
                string kurzbezeichnung = lager.Kurzbezeichnung;
                bool istSperrlager = lager.IstSperrlager;

                InitLager(platzID, lagerkennung, kurzbezeichnung, istSperrlager, lager.IstGesperrt, lager.IstGesperrtInventur, lager.IstPalettenlager);
            }
            // GC.Collect forces a full garbage collection before returning, which costs time on
            // every call.
            System.GC.Collect();
            return this.PlatzID;
        }
        
        /// <summary>
        /// Shows a single-field input and interprets the text either as an NVE number, a numeric
        /// row ID, or a Kurzbezeichnung prefix. It returns the dialog's result; the outcome itself
        /// is left in NVE, PlatzID and IsInitialize.
        /// </summary>
        public DialogResult OpenLagerEingabeDialog(string info, string info2, string info3, string info4, string info5, string lagervorschlag)
        {
            frmInput2 lagerEingabeDialog = new frmInput2();
            lagerEingabeDialog.Text = "Lager Auswahl";

            lagerEingabeDialog.label5.Visible = true;
            lagerEingabeDialog.label5.Text = info;

            // label5 is always visible and falls back to the text "Lagerplatz" when info is null
            // or empty. label1 to label4 appear only when their text is given.
            if (info == null || info == string.Empty)
            {
                lagerEingabeDialog.label5.Text = "Lagerplatz";
            }
            if ((info2 != null) && (info2 != string.Empty))
            {
                lagerEingabeDialog.label4.Visible = true;
                lagerEingabeDialog.label4.Text = info2;
            }
            if ((info3 != null) && (info3 != string.Empty))
            {
                lagerEingabeDialog.label3.Visible = true;
                lagerEingabeDialog.label3.Text = info3;
            }
            if ((info4 != null) && (info4 != string.Empty))
            {
                lagerEingabeDialog.label2.Visible = true;
                lagerEingabeDialog.label2.Text = info4;
            }
            if ((info5 != null) && (info5 != string.Empty))
            {
                lagerEingabeDialog.label1.Visible = true;
                lagerEingabeDialog.label1.Text = info5;
            }


            int r, g, b;

            // A Form_Farbe of 0 keeps the designer colour. Any other value is split by
            // Tools.ParseRgb into red, green and blue, and panel2 gets the same colour.
            if (this._dbManager.Konfiguration.Settings.Form_Farbe != 0)
            {
                Tools.ParseRgb(this._dbManager.Konfiguration.Settings.Form_Farbe, out r, out g, out b);
                lagerEingabeDialog.BackColor = Color.FromArgb(r, g, b);
                lagerEingabeDialog.panel2.BackColor = lagerEingabeDialog.BackColor;
            }

            lagerEingabeDialog.ShowDialog();

            // Any result other than OK returns before the input is read, so NVE and the selected
            // row keep their previous values.
            if (lagerEingabeDialog.DialogResult != DialogResult.OK)
                return lagerEingabeDialog.DialogResult;

            string readInput = lagerEingabeDialog.txtEingabe.Text;
            bool isNumber = true;

            string wandleEan = this._tools.Lagerplatz.ParseEan(readInput);

            if (wandleEan != string.Empty)
                readInput = wandleEan;
 
            try
            {
                this.NVE = 0;
                // Input of 18 or more characters is tried as an NVE first. From 20 characters on
                // it is parsed as a barcode and replaced by the content of its "00" element when
                // that is present.
                if (readInput.Length >= 18)
                {
                    if (readInput.Length >= 20)
                    {
                        StringBuilder barCode = new StringBuilder(readInput);
                        BarCode.Parse(barCode);
                        AiSchemaDetails EANDeatil = null;


                        EANDeatil = BarCode.GetEan("00");

                        if (EANDeatil != null && EANDeatil.Inhalt != string.Empty)
                            readInput = EANDeatil.Inhalt;
                    }

                    // On success the method returns at once, without any row lookup. For example
                    // "123456789012345678" sets NVE to that value and leaves PlatzID as it was.
                    this.NVE = long.Parse(readInput);
                    return lagerEingabeDialog.DialogResult;

                }
            }
            catch
            {
                // Any failure while parsing the barcode or the long, such as letters in the text
                // or a value above long.MaxValue, resets NVE to 0. The input then continues as a
                // normal row search.
                this.NVE = 0;
            }

            // The exception only decides the branch: text that int.Parse accepts is treated as a
            // row ID, and everything else as a Kurzbezeichnung prefix.
            try { int.Parse(readInput); }
            catch { isNumber = false; }

            if (isNumber)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                this.ReadLagerPlatzID(readInput);

                // A list after ReadLagerPlatzID can only come from the search column matching
                // several rows. The user then picks one.
                if (this.Lagerplaetze != null && this.Lagerplaetze.Count > 1)
                    this.OpenAuswahlDialog();
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            else
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                // The empty filter string selects the unfiltered branch of ReadLager, so the
                // search column, when configured, is also matched.
                this.ReadLager(readInput, "");
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

                // A single prefix hit is re-read by its ID so that it goes through Cash and is
                // stored there. A choice made in the selection dialog is not stored.
                if (this.Lagerplaetze != null && this.Lagerplaetze.Count == 1)
                {
                    int id = this.Lagerplaetze[0].PlatzID;
                    this.ReadLagerPlatzID(id.ToString());
                }
                else
                {
                   if (this.Lagerplaetze != null && this.Lagerplaetze.Count > 1)
                    this.OpenAuswahlDialog();
                }
            }

            // When nothing ends up selected, the message is shown with the processed input, which
            // is the barcode-derived value when ParseEan found one.
            if (!this.IsInitialize)
                Messages.ZeigeMeldung(5001, readInput);

            return lagerEingabeDialog.DialogResult;
        }
        ///////////////////////////////////////////////////////////
        ///////  Read Ende
        ///////////////////////////////////////////////////////////

        public void LagerplatzVorschlag(Belegart belegart ,BelegPosition pos, bool isPalttenMode)
        {
            Artikel artikel = null;
            string cmdText = string.Empty;
            string whereClause = string.Empty;

            // The flag is reset first, so every early return leaves IsInitialize false. The other
            // fields are not cleared and still hold the previous row.
            this.IsInitialize = false;

            if (!belegart.VorschlagLagerplatz)
                return;

            if (pos == null)
                return;

            if (pos.Artikelnummer == "")
                return;

            if (!isPalttenMode)
                return;



            // An article already loaded on the position is reused. Otherwise it is read by
            // Artikelnummer, through GetKHKArtikel when the configuration is Online and through
            // ReadArtikelKHKByArtikelNummer otherwise.
            if (pos.Artikel.IsInitialize)
            {
                artikel = pos.Artikel;
            }
            else
            {
                artikel = new Artikel(this._dbManager, this._tools, this._mandantID,true);
                if (this._dbManager.Konfiguration.Settings.Online)
                {
                    Konfigurator.ArtikelSucheBereich SucheBereich = new Konfigurator.ArtikelSucheBereich();
                    SucheBereich.Artikelnummer = true;

                    DataSet ds = artikel.GetKHKArtikel(SucheBereich, pos.Artikelnummer);
                    if (ds != null)
                        artikel.InitArtikelKHK(ds.Tables[0], null);
                }
                else
                {
                    artikel.ReadArtikelKHKByArtikelNummer(pos.Artikelnummer);
                }
            }
            if (!artikel.IsInitialize)
                return;

            if (artikel.HauptlagerplatzID == 0)
                return;

            // A GrundlageID of 0 means no extra condition. Otherwise the Grundlage's Wert is
            // appended verbatim after the NOT IN clause, so it must begin with its own connector
            // such as AND.
            if (belegart.GrundlageID != 0)
            {
                Structurs.Grundlage grundlage = this._tools.Grundlage(belegart.GrundlageID);
                whereClause = grundlage.Wert;
            }
            DataTable dt = null;

            // The subquery supplies the Lagerkennung of the article's Hauptlagerplatz. Places with
            // an abaPaletten row marked IstInBestand = -1 are excluded. There is no ORDER BY, so
            // the database decides which of several free rows is returned.
            cmdText = "SELECT TOP(1) KHKLagerplaetze.PlatzID, KHKLagerplaetze.Lagerkennung, KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager FROM KHKLagerplaetze " +
                      " INNER JOIN KHKLagerorte ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +
                      " WHERE KHKLagerplaetze.Lagerkennung IN " +
                      " (SELECT KHKLagerplaetze.Lagerkennung FROM KHKLagerplaetze WHERE KHKLagerplaetze.PlatzID = " + artikel.HauptlagerplatzID + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() + ") " +
                      " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() +
                      " AND KHKLagerplaetze.PlatzID NOT IN (SELECT abaPaletten.LagerplatzID FROM abaPaletten WHERE abaPaletten.IstInBestand = -1) " + whereClause;

            dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");

            if (dt == null)
                return;

            if (dt.Rows.Count > 0)
            {
                // Only these four fields and IsInitialize are set here; IstGesperrt,
                // IstGesperrtInventur and IstPalettenlager keep their earlier values.
                this.PlatzID          = (int)dt.Rows[0]["PlatzID"];
                this.Lagerkennung     = dt.Rows[0].IsNull("Lagerkennung") ? string.Empty : (string)dt.Rows[0]["Lagerkennung"];
                this.Kurzbezeichnung  = dt.Rows[0].IsNull("Kurzbezeichnung") ? string.Empty : (string)dt.Rows[0]["Kurzbezeichnung"];
                this.IstSperrlager    = !dt.Rows[0].IsNull("IstSperrlager") && Tools.KHKBooleanToBool((short)dt.Rows[0]["IstSperrlager"]);
                this.IsInitialize     = true;
            }

            dt.Dispose();
            dt = null;
        }
        
        /// <summary>
        /// Returns the barcode parser's Lager value, or an empty string when the input is null,
        /// empty, or shorter than 17 characters. A 16-character scan, for example, is returned as
        /// "" without any parsing.
        /// </summary>
        public string ParseEan(string ean)
        {
            string resultValue = string.Empty;

            if (ean == null || ean == string.Empty)
                return resultValue;

            if(ean.Length < 17)
                return resultValue;

            BarCodeParser parser = new BarCodeParser(this._tools);
            parser.ParseBarCode(new StringBuilder(ean));

            // When the parser finds no Lager part, the empty result tells callers to keep their
            // original input.
            if (parser.Lager != string.Empty)
                resultValue = parser.Lager;

            return resultValue;
        }

        /// <summary>
        /// Shows the given rows in a two-column list, with Kurzbezeichnung and PlatzID, and reports
        /// the chosen position through SelectedIndex. The index stays -1 unless the dialog closes
        /// with OK and a row is selected.
        /// </summary>
        public DialogResult OpenLagerAuswahlDialog(List<Structurs.Lager> lagercollection, out int SelectedIndex)
        {
            SelectedIndex = -1;

            frmAuswahl dlgAuswaehlen = new frmAuswahl();
   
            dlgAuswaehlen.Text = Strings.String("*", 188).String;

            dlgAuswaehlen.lstView.View = System.Windows.Forms.View.Details;
            // On Win32NT the list uses the dialog's own font size; on other platforms it uses a
            // fixed 11.25 point size.
            if (PlatformDetector.GetPlatform() == Platform.Win32NT)
                dlgAuswaehlen.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", dlgAuswaehlen.Font.Size, System.Drawing.FontStyle.Bold);
            else
                dlgAuswaehlen.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold);
            dlgAuswaehlen.lstView.CheckBoxes = false;
            dlgAuswaehlen.lstView.FullRowSelect = true;


            System.Windows.Forms.ColumnHeader col1 = new System.Windows.Forms.ColumnHeader();
            col1.Text = Strings.String("*", 188).String;
            col1.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // In WinForms a width of -2 sizes the column to its header text.
            col1.Width = -2;
            dlgAuswaehlen.lstView.Columns.Add(col1);

            System.Windows.Forms.ColumnHeader col2 = new System.Windows.Forms.ColumnHeader();
            col2.Text = "ID";
            col2.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            col2.Width = -2;
            dlgAuswaehlen.lstView.Columns.Add(col2);

            fillAuswahlForm(dlgAuswaehlen, lagercollection);

            // Preselecting the first row means that confirming at once picks the first entry.
            if (dlgAuswaehlen.lstView.Items.Count > 0)
                dlgAuswaehlen.lstView.Items[0].Selected = true;

            dlgAuswaehlen.ShowDialog();

            if (dlgAuswaehlen.DialogResult == DialogResult.OK)
            {
                if (dlgAuswaehlen.lstView.SelectedIndices.Count != 0)
                {

                    // The ListView index equals the list index because fillAuswahlForm adds the
                    // rows in list order and no sorting is set here.
                    SelectedIndex = dlgAuswaehlen.lstView.SelectedIndices[0];
                }
            }

            return dlgAuswaehlen.DialogResult;

        }

        /// <summary>
        /// Adds one ListView row per entry, in list order, with Kurzbezeichnung as the text and
        /// PlatzID as the sub-item. Callers rely on that order when they map the selected index
        /// back to the list.
        /// </summary>
        private void fillAuswahlForm(frmAuswahl frmAuswahl, List<Structurs.Lager> lagercollection)
        {

            for (int i = 0; i < lagercollection.Count; i++)
            {
                System.Windows.Forms.ListViewItem listViewItem = new System.Windows.Forms.ListViewItem();
                Structurs.Lager lager = (Structurs.Lager)lagercollection[i];

                listViewItem.Text = lager.Kurzbezeichnung;
                listViewItem.SubItems.Add(lager.PlatzID.ToString());

                frmAuswahl.lstView.Items.Add(listViewItem);
            }

        }
      
        /// <summary>
        /// Checks that the PlatzID exists with the given Lagerkennung for this Mandant. Unlike the
        /// lookups, it does not join KHKLagerorte, so the Aktiv state plays no part.
        /// </summary>
        public bool IsLagerExist(int PlatzID, string Lagerkennung)
        {
            bool retVal = false;
            string cmdText;
            DataTable dt = null;

            cmdText = "SELECT PlatzID FROM KHKLagerplaetze WHERE PlatzID = "
                      + PlatzID.ToString()
                      + " AND Mandant = " + this._mandantID.ToString()
                      + " AND Lagerkennung = " + Tools.Str2Sql(Lagerkennung);

            dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");

            // A null table from the manager is reported as false, the same as no matching row.
            if (dt == null)
                return retVal;

            if (dt.Rows.Count > 0)
                retVal = true;

            dt.Dispose();
            dt = null;

            return retVal;
        }
        
        
        ///<summary>
        ///Der Lagerplatz wird zurückgesetzt.
        ///</summary>
        public void Clear()
        {
            this.PlatzID = 0;
            this.Lagerkennung = string.Empty;
            this.Kurzbezeichnung = string.Empty;
            this.Lagerplaetze = null;
            this.IstSperrlager = false;
            this.IstGesperrt = false;
            this.IstGesperrtInventur = false;
            this.IsInitialize = false;
        }

        /// <summary>
        /// Single place that copies a chosen row into the public fields, except in
        /// LagerplatzVorschlag. It marks the instance as initialized without checking the values,
        /// so a PlatzID of 0 still counts as initialized.
        /// </summary>
        private void InitLager(int  platzID, string lagerkennung, string  kurzbezeichnung, bool  istSperrlager, bool  istGesperrt, bool  istGesperrtInventur, bool istPalettenlager)
        {
            this.PlatzID             = platzID;
            this.Lagerkennung        = lagerkennung;
            this.Kurzbezeichnung     = kurzbezeichnung;
            this.IstSperrlager       = istSperrlager;
            this.IstGesperrt         = istGesperrt;
            this.IstGesperrtInventur = istGesperrtInventur;
            this.IstPalettenlager    = istPalettenlager;
            this.IsInitialize        = true;
        }

       /// <summary>
       /// Exact ID search that returns a list for the dialog loop. Text that long.Parse rejects
       /// yields an empty list instead of an exception.
       /// </summary>
       private List<Structurs.Lager> readLagerByPlatzID(string platzID)
        {
            string cmdText = string.Empty;
            DataTable dt = null;
            long id;

            try
            {
                id = long.Parse(platzID);
            }
            catch
            {
                return this.Getlagercollection(null);
            }

            cmdText = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager " +
                      " FROM KHKLagerplaetze " +
                      " INNER JOIN KHKLagerorte ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) AND KHKLagerorte.Aktiv = -1 " +
                      " WHERE KHKLagerplaetze.PlatzID = " + id.ToString(System.Globalization.CultureInfo.InvariantCulture) + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString();

            dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");

            return this.Getlagercollection(dt);
        }

        /// <summary>
        /// The pattern is used as given, so callers add their own wildcards; "%" returns every
        /// active row for the Mandant. Results are ordered by PlatzID, then Lagerkennung.
        /// </summary>
        private List<Structurs.Lager> readLagerByKurzbezeichnung(string kurzbezeichnung)
        {
            string cmdText;
            DataTable dt = null;

            cmdText = "SELECT KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung,KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager " +
                      " FROM KHKLagerplaetze INNER JOIN KHKLagerorte " +
                      " ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +
                      " WHERE KHKLagerplaetze.Kurzbezeichnung LIKE " + Tools.Str2Sql(kurzbezeichnung) + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() +
                      " AND KHKLagerorte.Aktiv = -1"+
                      " ORDER BY KHKLagerplaetze.PlatzID, KHKLagerplaetze.Lagerkennung";

            dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");

            return this.Getlagercollection(dt);
        }

        /// <summary>
        /// Same as readLagerByKurzbezeichnung but matches the pattern against Lagerkennung. The
        /// third radio button in GetLagerSucheDialog calls it with a trailing %.
        /// </summary>
        private List<Structurs.Lager> readLagerByLagerkennung(string lagerkennung)
        {
            string cmdText = string.Empty;
            DataTable dt = null;

            cmdText = "SELECT KHKLagerplaetze.PlatzID, KHKLagerplaetze.Lagerkennung, KHKLagerplaetze.Kurzbezeichnung, KHKLagerorte.IstSperrlager, KHKLagerplaetze.IstGesperrt, KHKLagerplaetze.IstGesperrtInventur, KHKLagerorte.USER_IstPalettenlager " +
                      " FROM KHKLagerplaetze INNER JOIN KHKLagerorte " +
                      " ON(KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +
                      " WHERE KHKLagerplaetze.Lagerkennung LIKE " + Tools.Str2Sql(lagerkennung) + " AND KHKLagerplaetze.Mandant = " + this._mandantID.ToString() +
                      " AND KHKLagerorte.Aktiv = -1 "+
                      "ORDER BY KHKLagerplaetze.PlatzID,KHKLagerplaetze.Lagerkennung";

            dt = this._dbManager.GetDataTable(cmdText, "KHKLagerplaetze");

            return this.Getlagercollection(dt);
        }

        /// <summary>
        /// Turns each row into a Structurs.Lager with the same null and type rules as initLager. It
        /// always returns a list, empty for a null or empty table, and disposes the table it was
        /// given.
        /// </summary>
        public List<Structurs.Lager> Getlagercollection(DataTable dt)
        {
            List<Structurs.Lager> result = new List<Structurs.Lager>();

            if (dt == null)
                return result;

            if (dt.Rows.Count == 0)
                return result;
            int maxRow = 500;

            // The cap uses the same setting as the TOP clause in ReadLager. A Wert that is not an
            // integer, such as "abc", falls back to 500.
            Structurs.Grundlage grundlage = this._tools.Grundlage(1);
            if (grundlage.Exist)
            {
                try
                {
                    maxRow = int.Parse(this._tools.Grundlage(1).Wert);
                }
                catch
                {
                    maxRow = 500;
                }
            }

            // Stops at the cap: with a Wert of 50 and 120 rows, only the first 50 are kept. A cap
            // of 0 or below returns an empty list.
            for (int i = 0; (i < dt.Rows.Count) && (maxRow > i); i++)
            {
                DataRow dr = dt.Rows[i];
                Structurs.Lager lager = new Structurs.Lager();

                lager.PlatzID              = (int)dr["PlatzID"];
                lager.Lagerkennung         = dr.IsNull("Lagerkennung") ? "" : (string)dr["Lagerkennung"];
                lager.Kurzbezeichnung      = dr.IsNull("Kurzbezeichnung") ? "" : (string)dr["Kurzbezeichnung"];
                lager.IstSperrlager        = !dr.IsNull("IstSperrlager") && Tools.KHKBooleanToBool((short)dr["IstSperrlager"]);
                lager.IstGesperrt          = !dr.IsNull("IstGesperrt") && Tools.KHKBooleanToBool((short)dr["IstGesperrt"]);
                lager.IstGesperrtInventur  = !dr.IsNull("IstGesperrtInventur") && Tools.KHKBooleanToBool(short.Parse(dr["IstGesperrtInventur"].ToString()));
                lager.IstPalettenlager     = !dr.IsNull("USER_IstPalettenlager") && Tools.KHKBooleanToBool(short.Parse(dr["USER_IstPalettenlager"].ToString()));

                result.Add(lager);
            }

            // The caller's table is disposed here, so it must not be used after this call.
            dt.Dispose();
            dt = null;

            return result;
        }

        
    }
}
