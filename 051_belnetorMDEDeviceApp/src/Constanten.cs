/*
 * Small data and helper types for the device app. Event and Eigenschaft each copy the current row
 * of an open SqlCeDataReader into fields and set IsInitialize. PpsArtikelSplit loads the split
 * articles for a source article and lets the user pick one in a list dialog; Init must run before
 * OpenArtikeSplitForm. Constanten holds fixed strings and numbers and finds the messages
 * directory. BrowserFields reads the column definitions for a browser ID and turns them into list
 * view ColumnHeaders.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlServerCe;
using System.Windows.Forms;
namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Field names follow the reader's columns, except EventName, which is read from the column
    /// "Event".
    /// </summary>
    internal  class Event
    {

        internal int EventID;
        internal string Matchcode;
        internal string EventName;
        internal string Kennzeichen;
        internal string SqlAbfrage;
        internal string SqlAbfrageTyp;
        internal string SqlParameter;
        internal string Meldung;
        internal short MeldungTyp;
        internal short MeldungIcon;
        internal short MeldungDefaultButton;
        internal short MeldungProperty;
        internal string MessageAudioDateiName;
        public bool IsInitialize;

        public Event()
        {
            
        }
        /// <summary>
        /// A null or closed reader leaves every field at its default and IsInitialize false.
        /// Otherwise the reader must already sit on a row. Each DBNull becomes an empty string or
        /// 0, so only IsInitialize tells a read row from a blank one.
        /// </summary>
        public Event(System.Data.SqlServerCe.SqlCeDataReader dr)
        {
            // Bei Fehler die Variablen nicht Initialisieren
            if (dr == null) { return; }
            if (dr.IsClosed) { return; }
            EventID = dr["EventID"] == DBNull.Value ? 0 : (int)dr["EventID"];
            Matchcode = dr["Matchcode"] == DBNull.Value ? string.Empty : (string)dr["Matchcode"];
            EventName = dr["Event"] == DBNull.Value ? string.Empty : (string)dr["Event"];
            Kennzeichen = dr["Kennzeichen"] == DBNull.Value ? string.Empty : (string)dr["Kennzeichen"];
            SqlAbfrage = dr["SqlAbfrage"] == DBNull.Value ? string.Empty : (string)dr["SqlAbfrage"];
            SqlAbfrageTyp = dr["SqlAbfrageTyp"] == DBNull.Value ? string.Empty : (string)dr["SqlAbfrageTyp"];
            SqlParameter = dr["SqlParameter"] == DBNull.Value ? string.Empty : (string)dr["SqlParameter"];
            Meldung = dr["Meldung"] == DBNull.Value ? string.Empty : (string)dr["Meldung"];
            MeldungTyp = dr["MeldungTyp"] == DBNull.Value ? (short)0 : (short)dr["MeldungTyp"];
            MeldungIcon = dr["MeldungIcon"] == DBNull.Value ? (short)0 : (short)dr["MeldungIcon"];
            MeldungDefaultButton = dr["MeldungDefaultButton"] == DBNull.Value ? (short)0 : (short)dr["MeldungDefaultButton"];
            MeldungProperty = dr["MeldungProperty"] == DBNull.Value ? (short)0 : (short)dr["MeldungProperty"];
            MessageAudioDateiName = dr["MessageAudioDateiName"] == DBNull.Value ? string.Empty : (string)dr["MessageAudioDateiName"];
            IsInitialize = true;
        }
    }
    internal  class PpsArtikelSplit
    {
        public DBManager _dbManager;
        /// <summary>
        /// These two values change only when the split dialog ends with OK and a selection;
        /// otherwise they keep their previous values.
        /// </summary>
        public string ArtikelnummerSplit = string.Empty;
        public int AuspraegungIDSplit = 0;
         /// <summary>
         /// Stays null until Init runs, and OpenArtikeSplitForm returns None while it is null.
         /// </summary>
         System.Data.DataTable _KHKPpsArtikelSplit;
        
        public PpsArtikelSplit(DBManager dbManager)
        { 
            _dbManager = dbManager;
        }
         /// <summary>
         /// A null or uninitialized article returns without querying, which leaves any earlier
         /// table in place.
         /// </summary>
         public void Init (Artikel artikel)
         {
             if (artikel == null) { return; }
             if (!artikel.IsInitialize) { return; }
             Init (artikel.Artikelnummer ,artikel.AuspraegungID );

         }
        /// <summary>
        /// Rows come back ordered by SplitIndex, and that order becomes the list order. The INNER
        /// JOIN on KHKartikel drops split entries whose article row is missing.
        /// </summary>
        public void Init(string artikelnummer  , int auspraegungID)
        {
            
            string sql = "SELECT KHKPpsArtikelSplit.ArtikelnummerSplit, KHKPpsArtikelSplit.AuspraegungIDSplit, KHKartikel.Matchcode FROM KHKPpsArtikelSplit " +
            " INNER JOIN KHKartikel ON (KHKartikel.Artikelnummer = KHKPpsArtikelSplit.ArtikelnummerSplit AND KHKartikel.Mandant = KHKPpsArtikelSplit.Mandant) WHERE ArtikelnummerQuelle = " + Tools.Str2Sql(artikelnummer) + " AND AuspraegungIDQuelle = " + auspraegungID.ToString() + " ORDER BY SplitIndex";
            _KHKPpsArtikelSplit = _dbManager.GetDataTable(sql, "KHKPpsArtikelSplit");
          

        }
        /// <summary>
        /// Returns DialogResult.None without showing anything when Init has not run or found no
        /// rows; otherwise it returns the dialog's own result.
        /// </summary>
        public DialogResult OpenArtikeSplitForm()
        {
            if (_KHKPpsArtikelSplit == null) { return DialogResult.None; }
            if (_KHKPpsArtikelSplit != null )
                if( _KHKPpsArtikelSplit.Rows.Count == 0) { return DialogResult.None; }
            frmAuswahl frmArtikelSplit = new frmAuswahl();
            frmArtikelSplit.Text = "Artikel Split";
            
            frmArtikelSplit.lstView.View = View.Details;
            frmArtikelSplit.lstView.CheckBoxes = false;
            frmArtikelSplit.lstView.FullRowSelect = true;
            // On Win32NT the bold list font takes the form's font size; on other platforms it uses
            // a fixed 11.25 point size.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                frmArtikelSplit.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", frmArtikelSplit.Font.Size, System.Drawing.FontStyle.Bold);
            }
            else
            {
                frmArtikelSplit.lstView.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold);
            }
            ColumnHeader colArtikelnummer = new ColumnHeader();
            colArtikelnummer.Text = Strings.String("*", 8).String;
            colArtikelnummer.TextAlign = HorizontalAlignment.Left;
            colArtikelnummer.Width = -2;
            frmArtikelSplit.lstView.Columns.Add(colArtikelnummer);
            ColumnHeader colMatchcode = new ColumnHeader();
            colMatchcode.Text = Strings.String("*", 247).String;
            colMatchcode.TextAlign = HorizontalAlignment.Left;
            colMatchcode.Width = 50;
            frmArtikelSplit.lstView.Columns.Add(colMatchcode);
            ColumnHeader colBEZ = new ColumnHeader();
            colBEZ.Text = Strings.String("*", 253).String;
            colBEZ.TextAlign = HorizontalAlignment.Left;
            colBEZ.Width = -2;
            frmArtikelSplit.lstView.Columns.Add(colBEZ);

              loadArtikelSplit(frmArtikelSplit);
              Cursor.Current = Cursors.Default;
              DialogResult dlgResult = frmArtikelSplit.ShowDialog();
            if (dlgResult == DialogResult.OK && frmArtikelSplit.lstView.SelectedIndices.Count != 0)
            {
                int selectedIndices = frmArtikelSplit.lstView.SelectedIndices[0];
                // Sub-item 0 is the item text, and sub-item 1 holds the AuspraegungID string
                // written by loadArtikelSplit. For example, "12" parses to 12, while empty or
                // non-numeric text keeps the previous AuspraegungIDSplit.
                ArtikelnummerSplit = frmArtikelSplit.lstView.Items[selectedIndices].SubItems[0].Text;
                string auspraegungIDSplit = frmArtikelSplit.lstView.Items[selectedIndices].SubItems[1].Text;
                if (!string.IsNullOrEmpty(auspraegungIDSplit))
                {
                    if (Tools.IsNumber(auspraegungIDSplit) == true)
                    {
                        AuspraegungIDSplit = int.Parse(auspraegungIDSplit);
                    }
                }
            }
            return dlgResult;
        }
        /// <summary>
        /// Writes one item per table row: the article number, the AuspraegungID as text, and the
        /// Matchcode. A null article number or Matchcode becomes empty text and a null
        /// AuspraegungID becomes 0; OpenArtikeSplitForm later reads the article number and
        /// AuspraegungID back from these sub-items.
        /// </summary>
        private void loadArtikelSplit(frmAuswahl frmArtikelSplit)
        {
            if (_KHKPpsArtikelSplit == null) { return; }
            for (int i = 0; i < _KHKPpsArtikelSplit.Rows.Count; i++)
            {
                DataRow row = _KHKPpsArtikelSplit.Rows[i];
                string artikel = row.IsNull("ArtikelnummerSplit") ? string.Empty : (string)row["ArtikelnummerSplit"];
                int auspraegungID = row.IsNull("AuspraegungIDSplit") ? 0 : (int)row["AuspraegungIDSplit"];
                string matchcode = row.IsNull("Matchcode") ? string.Empty : (string)row["Matchcode"];
                ListViewItem lvitem = new ListViewItem();

                lvitem.Text = artikel;
                lvitem.SubItems.Add(auspraegungID.ToString());
                lvitem.SubItems.Add(matchcode);

                frmArtikelSplit.lstView.Items.Add(lvitem);
            }
        }
    }
    public class Constanten
    {
        public const string MessageMdeTitel = "belnetor MDE";
        public const string EXE_NAME = "MDE Belege.exe";
        public const string DefaultSprache = "Deutsch";
        public const string MessageXMLfileMitStringsResourcesNichtVorchanden = "Achtung Fehler bei Laden Resources 'Strings' aus XML File\nWenden Sie sich an Ihren Administrator.";
        public const string MessageXMLfileMitMessagesResourcesNichtVorchanden = "Achtung Fehler bei Laden Resources 'Messages' aus XML File\nWenden Sie sich an Ihren Administrator.";
        public const string PPS_RESS_TYP_AG = "AG";
        public const string PPS_RESS_TYP_AP = "AP";
        public const string PPS_RESS_TYP_AR = "AR";
        public const string PPS_RESS_TYP_VS = "VS";
        public const string PPS_RESS_TYP_FF = "FF";
        public const string MengeneinheitKG = "kg";
        public const string Stern = "*";
        public const string Prozent = "%";
        public const string SuchString = "{0}";
        public const string AchtungBetaVersion = "Achtung Beta-Version!";
        public const string AudioDateiWav = ".wav";

        public const string Alias = "abaMdeBelegerfassungCe35";
        public const string PublicationName = "abaMdeBelegerfassungCe35";
        public const string WebServiceAliasReplication = "abaMdeBelegerfassungCe35";
        public const string WebServiceAliasWcf = "abaMdeWebservice";

        /// <summary>
        /// Relative fallback paths for the messages directory, tried in this order by InstallDir.
        /// </summary>
        private const string installDir1 = @"Program Files\MDE Messages";
        private const string installDir2 = @"Programme\MDE Messages";

        public const string FilenameMessages = "Messages.xml";
        public const string FilenameStrings = "Strings.xml";
        public const int LagerTemp = -1000;
        public const int MaxAnzahlSperrgundeFurMessagebox = 3;
        public const int MengeNksDefault = 4;
        public const string MhdDatetimeFormat = "dd/MM/yy";
        public const int Pruefung_LagerPlatzBelegt = 1041;
        public const int SperrgruendeType = 250203802;
        public const int MaxMemory2Program = 27;
        public const int MinMemory2Program = 1;
        // Eigenschaftsfelder
        public const int MandantFarbe = 250200488;
        public const int MandantKuerzel = 250200489;

        /// <summary>
        /// On Win32NT, "MDE Messages" below the current directory wins when it exists. After that,
        /// installDir1 is returned if it exists; otherwise installDir2 is returned without checking
        /// whether it exists.
        /// </summary>
        public static string InstallDir
        {
            get
            {
                // XP Default Installationsverzeichnis
                if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
                {
                  string installPath =   Konfigurator.GetCurrentDirectory() + @"\MDE Messages";
                    if (System.IO.Directory.Exists(installPath)) { return installPath; } 
                }
                if (System.IO.Directory.Exists(installDir1)) { return installDir1; }
                return installDir2;
            }
        }
    
    }
    /// <summary>
    /// Reads through the DBManager held by the Engine passed to the constructor.
    /// </summary>
    internal class BrowserFields
	{
        private Engine _engine;
		public BrowserFields(Engine engine)
		{
			this._engine = engine;
		}
		public struct BrowserColumn
		{
			public string Caption;
			public string FieldName;
			public int ColumnWidth;
		}
		/// <summary>
		/// Columns come back in [INDEX] order, with DBNull mapped to "" or 0. On any exception,
		/// rows already read are discarded and an empty list is returned after a message box that
		/// names the browserID and the exception text.
		/// </summary>
		public List<BrowserColumn> GetColumnList(int browserID)
		{
            List<BrowserColumn> columnList = new List<BrowserColumn>();
			string sql = "SELECT " + AbaStrings.AbaMdeBrowserFields.Caption + "," + AbaStrings.AbaMdeBrowserFields.FieldName + "," + AbaStrings.AbaMdeBrowserFields.ColumnWidth + " FROM " + AbaStrings.AbaMdeBrowserFields.TableName + " where ID = " + browserID + " ORDER BY [INDEX]";             
			try
			{
				using (System.Data.SqlServerCe.SqlCeDataReader dr = _engine._dbManager.ExecuteReader(sql))
				{
					while(dr.Read())
					{
                        BrowserColumn column = new BrowserColumn();
                        column.Caption = (dr[AbaStrings.AbaMdeBrowserFields.Caption] == DBNull.Value ? "" : (string)dr[AbaStrings.AbaMdeBrowserFields.Caption]);
						column.FieldName = (dr[AbaStrings.AbaMdeBrowserFields.FieldName]  == DBNull.Value ? "" : (string)dr[AbaStrings.AbaMdeBrowserFields.FieldName]);
						column.ColumnWidth = (dr[AbaStrings.AbaMdeBrowserFields.ColumnWidth]  == DBNull.Value ? 0 : (int)dr[AbaStrings.AbaMdeBrowserFields.ColumnWidth]);
                        columnList.Add(column);
					}
				}
			}
            catch (Exception ex)
			{
                columnList = new List<BrowserColumn>(); 
				System.Windows.Forms.MessageBox.Show("BrowserFields.GetColumnList(" + browserID + ")" + "\n" + ex.Message, Constanten.MessageMdeTitel);
			}
            return columnList;

		}
        /// <summary>
        /// Each header takes its Caption and ColumnWidth in GetColumnList order; FieldName is not
        /// used here, and an empty column list gives an empty header list.
        /// </summary>
        public List<System.Windows.Forms.ColumnHeader> GetColumnHeaderList(int browserID)
        {
            List<BrowserColumn> columnList = GetColumnList(browserID); 
            List<System.Windows.Forms.ColumnHeader> browserColumnHeaderList = new List<System.Windows.Forms.ColumnHeader>();
            
            for (int i = 0; i < columnList.Count ; i++)
            {
                System.Windows.Forms.ColumnHeader columnHeader = new System.Windows.Forms.ColumnHeader();
                columnHeader.Text = columnList[i].Caption;
                columnHeader.Width = columnList[i].ColumnWidth;
                browserColumnHeaderList.Add(columnHeader);
            }
            return browserColumnHeaderList;
        }
	}
    public class Eigenschaft
    {
        public short Mandant;
        public short Typ;
        public int EigenschaftID;
        public string Bereich = string.Empty;
        public string Bezeichnung = string.Empty;
        public string Wert = string.Empty;
        public short Datentyp;
        public short Cache;
        public bool IsInitialize;
        public Eigenschaft()
        {
        }
        /// <summary>
        /// Follows the same null and closed reader rule as Event. The "Eigenschaft" column is
        /// stored in EigenschaftID, and Bereich is upper-cased as it is read.
        /// </summary>
        public Eigenschaft(SqlCeDataReader dr)
        {
            // Bei Fehler die Variablen nicht Initialisieren
            if (dr == null) { return; }
            if (dr.IsClosed) { return; }
            this.Mandant = dr ["Mandant"] == DBNull.Value ? (short) 0 : (short)dr["Mandant"];
            this.Typ = dr["Typ"] == DBNull.Value ? (short) 0 : (short) dr["Typ"];
            this.EigenschaftID = dr["Eigenschaft"] == DBNull.Value ? 0 :(int) dr["Eigenschaft"];
            this.Bereich = dr["Bereich"] == DBNull.Value ? string.Empty : ((string)dr["Bereich"]).ToUpper ();
            this.Bezeichnung = dr ["Bezeichnung"] == DBNull.Value ? string.Empty : (string) dr["Bezeichnung"];
            this.Wert = dr ["Wert"] == DBNull.Value ? string.Empty: (string) dr ["Wert"];
            this.Datentyp = dr ["Datentyp"] == DBNull.Value ? (short) 0 : (short) dr["Datentyp"];
            this.Cache = dr ["Cache"] == DBNull.Value ? (short) 0:(short) dr["Cache"];
            IsInitialize =  true;
        }
    }
}
