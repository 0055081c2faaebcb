/*
 * Looks up user messages by numeric ID and language in a cached table, formats them, and either
 * shows them in a message box or answers them silently. The cache is filled in one of two ways:
 * Init loads it from a local SQL Server CE file the first time getMessageRow finds it empty, or
 * SetSysMessages hands it in. A second table, set from outside along with the current document
 * type, decides per message whether the dialog is suppressed (showMessage) and which stored answer
 * is returned instead (getDialogResult). That table can also override the box's buttons, icon and
 * default button. All state is static and shared, including the row filters left on both tables'
 * default views, so calls are not independent of each other.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Windows.Forms;
using System.IO;
using System.Collections.Generic;
using System.Text;
using belnetor.MDE.Device.App;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Summary description for Messages.
    /// </summary>
    public partial class Messages
    {
        #region Members -------------------------------------------

        /// <summary>
        /// Message cache with ID, Language, Message, Type, Icon and Default columns; null means not
        /// loaded or load failed, and getMessageRow retries Init for as long as it stays null.
        /// </summary>
        private static DataTable _abaSysMessages = null;
        /// <summary>
        /// Per-document-type overrides: rows with Property &gt; 0 suppress the dialog, and matching
        /// rows can replace the display settings. Null or empty means every message is shown.
        /// </summary>
        private static DataTable _dtAbaMdeBelegartenMessages = null;
        /// <summary>
        /// Used only by ReplaceSubProperty2Messages; while null, no placeholder replacement takes
        /// place.
        /// </summary>
        private static Mandant _Mandant = null;
        /// <summary>
        /// An empty language is treated as "Deutsch" by getMessageRow.
        /// </summary>
        private static string _language = "";
        /// <summary>
        /// Current document type key. The default "*" makes the filters match only wildcard rows,
        /// while an empty string drops the document type condition entirely.
        /// </summary>
        private static string _aktuelleBelegartKennzeichen = "*";

        /// <summary>
        /// Shared by Init and GetLanguages and opened and closed around each load;
        /// closeConnectionCE drops the reference, so the next open builds a new connection object.
        /// </summary>
        private static SqlCeConnection _localConnection = null;

        #endregion


        #region Methods -------------------------------------------

        /// <summary>
        /// Loads every row of abaSysMessages from Resources35.sdf in the current directory into the
        /// cache. If the connection cannot be opened it returns and leaves the cache unchanged; if
        /// the query fails the cache becomes null, so a later getMessageRow tries again.
        /// </summary>
        public static void Init()
        {
            string sCurrentLib = Konfigurator.GetCurrentDirectory();
            string connectionString = "Data source = " + sCurrentLib + @"\Resources35.sdf";
            
            // openConnectionCE reports its own errors, so a failure shows up here only as a null
            // or unopened connection.
            openConnectionCE(connectionString);
            if (_localConnection == null)
            {
                return;
            }
            if (_localConnection.State != System.Data.ConnectionState.Open)
            {
                return;
            }

            _abaSysMessages = new DataTable("abaSysMessages");	
            string sqlText = "SELECT [ID],[Language],[Message],[Type],[Icon],[Default] FROM abaSysMessages";
            SqlCeCommand cmd = new SqlCeCommand(sqlText);		
            cmd.Connection = _localConnection;
            SqlCeDataAdapter da = new SqlCeDataAdapter(cmd);
            try					
            {
                da.Fill(_abaSysMessages);
            }
            catch
            {
                _abaSysMessages = null;
            }
            cmd.Dispose();			
            cmd = null;
            da.Dispose();						
            da = null;

            closeConnectionCE();
        }

        /// <summary>
        /// Wird vom TabageSage Konverter genutzt.
        /// </summary>
        public static void SetSysMessages(DataTable abaSysMessages)
        {
            // Passing null disposes the current cache, and the next lookup then reloads it from
            // the local database through Init.
            if (abaSysMessages == null && _abaSysMessages != null)
            {
                _abaSysMessages.Dispose();
                _abaSysMessages = null;
            }
            _abaSysMessages = abaSysMessages;
        }
        
        /// <summary>
        /// Always returns true; the value is not checked against the languages GetLanguages would
        /// report.
        /// </summary>
        public static bool SetLanguage(string Language)
		{
			_language = Language;						
			return true;
		}

		public static void SetBelegartenMessages(DataTable dtAbaMdeBelegartenMessages)
		{
			_dtAbaMdeBelegartenMessages = dtAbaMdeBelegartenMessages;			
		}
		
		/// <summary>
		/// An empty string makes showMessage, getDialogResult and OpenMessageBox ignore the
		/// document type.
		/// </summary>
		public static void SetAktuelleBelegart(string belegartKennzeichen)
		{
			_aktuelleBelegartKennzeichen = belegartKennzeichen;
		}

		/// <summary>
		/// Formats the stored text with the given values before separator conversion, so unlike the
		/// single-string overload the values themselves are not converted. Unknown IDs fall back to
		/// text 5123 with the ID filled in, shown in a plain OK box that returns DialogResult.None.
		/// </summary>
		public static DialogResult ZeigeMeldung(int MessageID,string [] asReplace)
		{
            Cursor.Current = Cursors.Default;
			Log.Save("Messages.ZeigeMeldung(" + MessageID.ToString() + ", " + string.Join(":",asReplace) + ")");
			string Meldung = string.Empty;
			
			DataRow drSysMessage = getMessageRow(MessageID, _language);
            if (drSysMessage == null)
            {
                Meldung = MeldungString(5123);
                Meldung = Meldung.Replace("{0}", MessageID.ToString());
            }
            else
			{
				Meldung = drSysMessage.IsNull("Message") ? "" : (string)drSysMessage["Message"];				
				Meldung = String.Format(Meldung,asReplace);
                Meldung = Tools.ChangeKHKSeparotorSymbol(Meldung);

                DialogResult res = DialogResult.None;
                
                // The activity log carries the text only while the dialog is open and is cleared
                // again afterwards.
                ActivityLog.Message(Meldung);
				
				// A suppressed message opens no dialog; the stored answer from the document-type
				// table is returned as if the user had chosen it.
				if (showMessage(MessageID))
				{
					res = OpenMessageBox(drSysMessage, Meldung, MessageID);
				}
				else
				{
					res = getDialogResult(MessageID);
				}
                
                ActivityLog.Message(string.Empty);

                return res;
			}

            MessageBox.Show(Meldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

            return DialogResult.None;

        }

		/// <summary>
		/// Same flow as the other overloads but without String.Format, so any {0} placeholders in
		/// the stored text stay literal.
		/// </summary>
		public static DialogResult ZeigeMeldung(int MessageID)
		{
            Cursor.Current = Cursors.Default;
			Log.Save("Messages.ZeigeMeldung(" + MessageID.ToString() + ")");
			string Meldung = string.Empty;
			
            DataRow drSysMessage = getMessageRow(MessageID, _language);
			if (drSysMessage == null)
			{
                Meldung = MeldungString(5123);
                Meldung = Meldung.Replace("{0}", MessageID.ToString());
			}
			else
			{
				Meldung = drSysMessage.IsNull("Message") ? "" : (string)drSysMessage["Message"];
                Meldung = Tools.ChangeKHKSeparotorSymbol(Meldung);
                
                DialogResult res = DialogResult.None;
                
                ActivityLog.Message(Meldung);

                if (showMessage(MessageID))
				{
					res = OpenMessageBox(drSysMessage, Meldung, MessageID);
				}
				else
				{
					res = getDialogResult(MessageID);
				}

                ActivityLog.Message(string.Empty);
                
                return res;
			}

            MessageBox.Show(Meldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

            return DialogResult.None;
        }
		
		/// <summary>
		/// Converts both the template and the replacement with ChangeKHKSeparotorSymbol before
		/// formatting, so the inserted value gets the same separator treatment as the text.
		/// </summary>
		public static DialogResult ZeigeMeldung(int MessageID,string Replace)
		{
            Cursor.Current = Cursors.Default;
			Log.Save("Messages.ZeigeMeldung(" + MessageID.ToString() + ", " + Replace + ")");
			string Meldung = string.Empty;
			
			DataRow drSysMessage = getMessageRow(MessageID, _language);
			if (drSysMessage == null)
			{
				Meldung = MeldungString(5123);
				Meldung = Meldung.Replace("{0}", MessageID.ToString());				
			}
            else
			{
				Meldung = drSysMessage.IsNull("Message") ? "" : (string)drSysMessage["Message"];
                Meldung = Tools.ChangeKHKSeparotorSymbol(Meldung);
                Replace = Tools.ChangeKHKSeparotorSymbol(Replace);

                Meldung = String.Format(Meldung, Replace);

                DialogResult res = DialogResult.None;
                
                ActivityLog.Message(Meldung);

                if (showMessage(MessageID))
				{
					res = OpenMessageBox(drSysMessage, Meldung, MessageID);
				}
				else
				{
					res = getDialogResult(MessageID);
				}

                ActivityLog.Message(string.Empty);

                return res;
			}

            MessageBox.Show(Meldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);

            return DialogResult.None;
        }

		/// <summary>
		/// Returns the text without showing it or formatting arguments. A missing ID falls back to
		/// message 5123, and if 5123 itself is missing the built-in "Meldung Nr: {0}" is used, so
		/// the recursion ends after one level. Example: ID 42 with neither row loaded turns
		/// "Meldung Nr: {0}" into "Meldung Nr: 42".
		/// </summary>
		public static string MeldungString(int MessageID)
		{
			Log.Save("Messages.MeldungString(" + MessageID.ToString()+")");
			string Meldung = string.Empty;

			DataRow drSysMessage = getMessageRow(MessageID, _language);
			if (drSysMessage == null)
			{
				if (MessageID == 5123)
				{
					Meldung = "Meldung Nr: {0}";
				}
				else
				{
					Meldung = MeldungString(5123);
					Meldung = Meldung.Replace("{0}", MessageID.ToString());
				}
			}
			else
			{
				Meldung = drSysMessage.IsNull("Message") ? "" : (string)drSysMessage["Message"];				
			}
            Meldung = Tools.ChangeKHKSeparotorSymbol(Meldung);

            return ReplaceSubProperty2Messages(Meldung);            
		}

		public static void SetMandant(Mandant mandant)
		{
			_Mandant = mandant;			
		}
		
		/// <summary>
		/// Reads the distinct languages from the local database on each call, independent of the
		/// cache. Returns an empty list if the connection or query fails or the table has no rows.
		/// </summary>
		public static List<string> GetLanguages()
		{
			List<string> result = new System.Collections.Generic.List<string>();
			
			string sCurrentLib = Konfigurator.GetCurrentDirectory();
			string connectionString = "Data source = " + sCurrentLib + @"\Resources35.sdf";
			
			openConnectionCE(connectionString);
			if (_localConnection == null)
			{
				return result;
			}
			if (_localConnection.State != System.Data.ConnectionState.Open)
			{
				return result;
			}

			DataTable dt = new DataTable("abaSysMessages");	
			string sqlText = "SELECT DISTINCT Language FROM abaSysMessages ORDER BY Language";
			SqlCeCommand cmd = new SqlCeCommand(sqlText);		
			cmd.Connection = _localConnection;
			SqlCeDataAdapter da = new SqlCeDataAdapter(cmd);
			try					
			{
				da.Fill(dt);
			}
			catch
			{
				dt = null;
			}
			cmd.Dispose();			
			cmd = null;
			da.Dispose();						
			da = null;

			closeConnectionCE();
			if (dt == null)
			{
				return result;
			}
			if (dt.Rows.Count == 0)
			{
				return result;
			}

			for (int i = 0;i < dt.Rows.Count;i++)
			{
				result.Add((string)dt.Rows[i][0]);
			}			

			dt.Dispose();
			dt = null;
			
			return result;
		}

        /// <summary>
        /// Replaces $Versandeinheit$, $Versandeinheiten$, $Mischpalette$ and $Mischpaletten$ with
        /// Mandant property values. This happens only when a Mandant is set and the language is
        /// exactly "Deutsch"; an empty language does not count here, although lookups treat it as
        /// Deutsch.
        /// </summary>
        public static string ReplaceSubProperty2Messages(string Message)
        {
            if (_Mandant == null)
            {
                return Message;
            }

            if (_language != "Deutsch")
            {
                return Message;


            }
            string sNewValue = "";

            try
            {
                Structurs.MandantEigenschaft eigenschaft = _Mandant.MandantEigenschaft(250203712, 0);
                sNewValue = eigenschaft.Wert;
            }
            catch
            {
                sNewValue = string.Empty;
            }
            // If the first property is missing or empty nothing is replaced at all, not even the
            // placeholders that have defaults below.
            if (sNewValue == string.Empty)
            {
                return Message;
            }

            StringBuilder sb = new StringBuilder(Message);
            sb.Replace("$Versandeinheit$", sNewValue);

            sNewValue = _Mandant.MandantEigenschaft(250203713, 0).Wert;
            // Empty values fall back to the German default word, so these placeholders are always
            // replaced once the first property is present.
            if (sNewValue == "")
            {
                sNewValue = "Versandeinheiten";
            }
            sb.Replace("$Versandeinheiten$", sNewValue);
            

            sNewValue = _Mandant.MandantEigenschaft(250203716, 0).Wert;
            if (sNewValue == "")
            {
                sNewValue = "Mischpalette";
            }
            sb.Replace("$Mischpalette$", sNewValue);

             sNewValue = _Mandant.MandantEigenschaft(250203717, 0).Wert;
             if (sNewValue == "")
             {
                 sNewValue = "Mischpaletten";
             }
            sb.Replace("$Mischpaletten$", sNewValue);
            
            return sb.ToString();
        }

		/// <summary>
		/// Reuses the existing connection object if there is one, so a connection string only takes
		/// effect after closeConnectionCE has cleared it. Errors are shown to the user and logged
		/// but not rethrown; callers check the connection state instead.
		/// </summary>
		private static void openConnectionCE(string connectionString)
		{
			try
			{
				if (_localConnection == null)
				{
					_localConnection = new SqlCeConnection();
					_localConnection.ConnectionString = connectionString;
				}
				
				if (_localConnection.State != ConnectionState.Open)
				{
					_localConnection.Open();
				}
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
				Log.Save("Messages.OpenConnectionCE(string connectionString) - \n" + e.Message + "\n" + e.StackTrace);
				GC.Collect();
			}
            
		}

		/// <summary>
		/// Ends with _localConnection null whether or not Close throws.
		/// </summary>
		private static void closeConnectionCE()
		{
			try
			{
				if (_localConnection != null)
				{
					if (_localConnection.State != ConnectionState.Closed)
					{
						_localConnection.Close();
					}
					_localConnection = null;
					GC.Collect();
				}
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
				Log.Save("Messages.closeConnectionCE() - \n" + e.Message + "\n" + e.StackTrace);
				_localConnection = null;
				GC.Collect();
			}
		}
	
		/// <summary>
		/// Finds the first row for the ID and language and loads the cache on demand. The RowFilter
		/// set on the shared default view stays in place after the call.
		/// </summary>
		private static System.Data.DataRow getMessageRow(int id, string language)
		{
			if (_abaSysMessages == null) 			
			{
				Init();
			}
			if (_abaSysMessages == null)
			{
				return null;
			}
						
			if (language == null || language == "")
			{
				language = "Deutsch";
			}

			string filter = "ID = " + id.ToString() + " AND Language = " + Tools.Str2Sql(language);						
			_abaSysMessages.DefaultView.RowFilter = filter;
			System.Data.DataRow drRet = null;
			if (_abaSysMessages.DefaultView.Count > 0)
			{
				drRet = _abaSysMessages.DefaultView[0].Row;
            }

            return drRet;
		}

		/// <summary>
		/// Returns false (suppress) only when an override row for the ID has Property &gt; 0 and
		/// matches the current document type or '*'. The sort set here does not affect the result,
		/// which depends only on the count.
		/// </summary>
		private static bool showMessage(int messageID)
		{
			//Kann eigentlich nie passieren, deckt aber alle seltenen case asb
			if (_dtAbaMdeBelegartenMessages == null)
			{
				return true;
			}
		
			//Kann eigentlich nie passieren, deckt aber alle seltenen case asb
			if (_dtAbaMdeBelegartenMessages.Rows.Count == 0)
			{
				return true;
			}

			string sqlText = "";

			if (_aktuelleBelegartKennzeichen == string.Empty)
			{
				sqlText = "ID = " + messageID.ToString() + " AND Property > 0";
			}
			else
			{
				sqlText = "ID = " + messageID.ToString() + " AND Property > 0" +
					" AND (Belegkennzeichen = '" + _aktuelleBelegartKennzeichen + "' OR Belegkennzeichen = '*')";
			}

			
			_dtAbaMdeBelegartenMessages.DefaultView.RowFilter = sqlText;
			_dtAbaMdeBelegartenMessages.DefaultView.Sort = " Belegkennzeichen DESC";
			if (_dtAbaMdeBelegartenMessages.DefaultView.Count > 0)
			{
				return false;
			}
			else
			{
				return true;
			}
		}

		/// <summary>
		/// Only called after showMessage returned false, which guarantees the table is non-null and
		/// has a matching row. Property 1 gives OK, 2 gives Yes and 3 gives No; any other value, or
		/// no match, gives OK. Example: a type-specific row with Property 3 sorted ahead of a '*'
		/// row with Property 1 yields No.
		/// </summary>
		private static DialogResult getDialogResult(int messageID)
		{
			DialogResult dlgResult;
			int iMessageProperty = 0;
			string sqlText = string.Empty;
			
			// Die folgende Sortierung wichtig (DESC), damit die belegartenspezifischen
			// Einträge vorrangig sind und die '*'-Einträge erst danach kommen.

			if (_aktuelleBelegartKennzeichen != string.Empty)
			{
				sqlText = "ID = " + messageID.ToString() + " AND Property > 0" +
					" AND (Belegkennzeichen = '" + _aktuelleBelegartKennzeichen + "' OR Belegkennzeichen = '*')";
			}
			else
			{
				// Without a document type the filter matches entries of any type.
				sqlText = "ID = " + messageID.ToString() + " AND Property > 0";
			}

			_dtAbaMdeBelegartenMessages.DefaultView.RowFilter = sqlText;
			_dtAbaMdeBelegartenMessages.DefaultView.Sort = " Belegkennzeichen DESC";
			if (_dtAbaMdeBelegartenMessages.DefaultView.Count > 0)
			{
				iMessageProperty = (int)_dtAbaMdeBelegartenMessages.DefaultView[0]["Property"];
			}

			switch (iMessageProperty)
			{
				case 1:
					dlgResult = DialogResult.OK;
					break;
				case 2:
					dlgResult = DialogResult.Yes;
					break;
				case 3:
					dlgResult = DialogResult.No;
					break;
				default:
					dlgResult = DialogResult.OK;
					break;
			}

			return dlgResult;
		}

		/// <summary>
		/// Plays the message's sound, then shows the box using Type, Icon and Default from the
		/// message row, or from the first matching override row if one exists; the override lookup
		/// has no Property condition. A missing or unparsable value shows an error box and returns
		/// DialogResult.None.
		/// </summary>
		private static DialogResult OpenMessageBox(System.Data.DataRow drMessage, string Meldung, int MessageID)
		{
			PlaySoundMessage(MessageID);
			// With an empty document type no override row is used for display, even though
			// showMessage considered entries of every type.
			if (_dtAbaMdeBelegartenMessages != null && _aktuelleBelegartKennzeichen != string.Empty)
			{
				// Die folgende Sortierung ist wichtig (DESC), damit die belegartenspezifischen
				// Einträge vorrangig sind und die '*'-Einträge erst danach kommen.

				string sqlText = "ID = " + MessageID.ToString() +
					" AND (Belegkennzeichen = '" + _aktuelleBelegartKennzeichen + "' OR Belegkennzeichen = '*')";

				_dtAbaMdeBelegartenMessages.DefaultView.RowFilter = sqlText;
				_dtAbaMdeBelegartenMessages.DefaultView.Sort = " Belegkennzeichen DESC";
				if (_dtAbaMdeBelegartenMessages.DefaultView.Count > 0)
				{
					DataRow dr = (DataRow) _dtAbaMdeBelegartenMessages.DefaultView[0].Row;
					if (dr != null)
					{
						drMessage = dr;
					}
				}
			}

            try
            {
                byte type = drMessage.IsNull("Type") ? (byte)0 : byte.Parse(drMessage["Type"].ToString());
                byte icon = drMessage.IsNull("Icon") ? (byte)0 : byte.Parse(drMessage["Icon"].ToString());
                int defbtn = drMessage.IsNull("Default") ? 0 : int.Parse(drMessage["Default"].ToString());


                // The stored numbers are cast straight to the enums, so they must hold the raw
                // enum values, e.g. 0 for OK-only buttons and 0 for the first default button.
                MessageBoxButtons btns = (MessageBoxButtons)type;
                MessageBoxIcon icn = (MessageBoxIcon)icon;
                MessageBoxDefaultButton defBtn = (MessageBoxDefaultButton)defbtn;

                // Messages with a Hand, Exclamation or no icon get a title carrying the message
                // number; other icons keep the fixed application title.
                string title = "belnetor MDE";
                if (icn == MessageBoxIcon.Hand)
                {
                    title = "Meldung Nr: " + MessageID.ToString();
                }
                else if (icn == MessageBoxIcon.Exclamation)
                {
                    title = "Meldung Nr: " + MessageID.ToString();
                }
                else if (icn == MessageBoxIcon.None)
                {
                    title = "Meldung Nr: " + MessageID.ToString();
                }
                
                // Placeholder replacement for the displayed text happens here; ZeigeMeldung itself
                // does not apply it.
                Meldung = ReplaceSubProperty2Messages(Meldung);
                DialogResult res = MessageBox.Show(Meldung, title, btns, icn, defBtn);
                return res;
            }
            catch
            {
                Meldung = "Fehler bei Initialisierung der Meldung Nr: '" + MessageID.ToString() + "'";
                MessageBox.Show(Meldung, "MDE Belege", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                Application.DoEvents();

                return DialogResult.None;
            }
		}

        /// <summary>
        /// Plays InstallDir\&lt;ID&gt;.wav if it exists, e.g. 5024.wav for message 5024; a missing
        /// file or any playback error is ignored.
        /// </summary>
        private static void PlaySoundMessage(int MessageID)
        {
            try
            {
                string path = Constanten.InstallDir + "\\" + MessageID.ToString() + ".wav";
                if (!File.Exists(path))
                {
                    return;
                }
                Tools.Sound.Play(path);
            }
            catch
            {
            }
        }

        #endregion
    }
}
