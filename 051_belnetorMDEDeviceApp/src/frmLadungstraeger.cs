/*
 * Shows a document's load-carrier counts in two tabs, Lieferung and Ruecknahme, lets the user
 * change them, and writes them back into the document's LadungstraegerList. The constructor runs
 * the same query three times, giving the Auto, Lieferung and Ruecknahme tables with Anzahl 0, then
 * adds each document entry's count to the matching table by its Verursacher. Clicking a grid row
 * copies its name, key and count into a label and text box, and pressing Enter writes the typed
 * count back into that row. Either OK button rebuilds the document list from the three tables and
 * closes the form. The tables' DefaultView.RowFilter is used as a key lookup throughout, so code
 * that relies on seeing every row resets it to "1=1" first.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data.Common;

namespace belnetor.MDE.Device.App
{
	/// <summary>
	/// Zusammenfassung für frmLadungstraeger.
	/// </summary>
	public class frmLadungstraeger : System.Windows.Forms.Form
	{
		private DBManager			_dbManager;
        private Mandant				_mandant;
		private Beleg				_beleg;
		/// <summary>
		/// Holds only the counts from entries with Verursacher Auto and is never shown; saving
		/// subtracts it from the Lieferung counts.
		/// </summary>
		private DataTable           _dtLadungstraegerAuto;
		/// <summary>
		/// Grid source for the Lieferung tab; its counts include the Auto counts, so this tab shows
		/// one total per carrier.
		/// </summary>
		private DataTable           _dtLadungstraegerLieferung;
		private DataTable           _dtLadungstraegerRuecknahme;

		private Tools				_tools;
		/// <summary>
		/// Set by the grid click handler and reused by the Enter handler to select the same row
		/// again after the grid is rebound.
		/// </summary>
		private int					_currentRowIndexLieferung;
		private int					_currentRowIndexRuecknamhme;

		private System.ComponentModel.IContainer components;
		public System.Windows.Forms.Panel PanelLieferung;
		private System.Windows.Forms.Label lblLieferung;
		private System.Windows.Forms.DataGrid dgVerursacherManuellLief;
		public System.Windows.Forms.DataGridTableStyle dataGridTableStyle1;
		public System.Windows.Forms.TextBox txtLieferungAnzahl;
        private System.Windows.Forms.Label lblLadungstRaegerLief;
		public System.Windows.Forms.Panel PanelRucknahme;
		private System.Windows.Forms.Label lblRuecknahme;
		private System.Windows.Forms.DataGrid dgVerursacherManuellRueck;
		public System.Windows.Forms.DataGridTableStyle dataGridTableStyle2;
		private System.Windows.Forms.Label lblLadungstraegerRueck;
		public System.Windows.Forms.TextBox txtRueckAnzahl;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnOK2;
        public System.Windows.Forms.TabPage tabLieferung;
        public System.Windows.Forms.TabPage tabRucknahme;
        public System.Windows.Forms.TabControl tab;



		/// <summary>
		/// The order matters: initGrid reads the table style that InitializeComponent adds, the
		/// tables must exist before entries are added to them, and the filters left by that step
		/// are cleared before the grids are bound.
		/// </summary>
		public frmLadungstraeger(Beleg beleg, DBManager dbManager, Mandant mandant, Tools tools)
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();
            CaptionsInit();

			// Puts each panel at the top-left corner of its tab page.
			PanelLieferung.Location = new Point(0, 0);
			PanelRucknahme.Location = new Point(0, 0);
			
			tabLieferung.BringToFront();
			initGrid();

			this._dbManager           = dbManager;
			this._mandant             = mandant;
			this._tools               = tools;
			this._beleg               = beleg;
			
			// An empty label means no row is picked; both Enter handlers check for this and do
			// nothing.
			lblLadungstRaegerLief.Text = "";
			lblLadungstraegerRueck.Text = "";

			Cursor.Current = Cursors.WaitCursor;
			// The constant 0 AS Anzahl starts every row at zero, and only rows with Aktiv = -1 and
			// Typ = 0 are loaded, so document entries for any other carrier find no row.
			string sqlSELECT = "SELECT Mandant, Ladungstraeger, Bezeichnung, Matchcode, 0 as Anzahl FROM jallaRex WHERE Mandant = " + mandant.MandantID.ToString() + " AND Aktiv = -1 AND Typ = 0 ORDER BY Bezeichnung";
			
			// The same query and table name fill all three tables; they differ only in which
			// document entries are added to them next.
			_dtLadungstraegerRuecknahme  = this._dbManager.GetDataTable(sqlSELECT, "jallaRex");
			_dtLadungstraegerLieferung   = this._dbManager.GetDataTable(sqlSELECT, "jallaRex");
			_dtLadungstraegerAuto        = this._dbManager.GetDataTable(sqlSELECT, "jallaRex");
            
			
			// LadenAnzahlLadungstraegers leaves each table filtered to the last key it looked up.
			LadenDataTableMitErfassteLadungstraeger();

			// Clears that leftover key filter so both grids list every carrier.
			_dtLadungstraegerLieferung.DefaultView.RowFilter = "1=1";
			_dtLadungstraegerRuecknahme.DefaultView.RowFilter = "1=1";
		
			// The grids pick up the column styles from initGrid because those styles use the
			// MappingName jallaRex, the same name passed to GetDataTable.
			dgVerursacherManuellLief.DataSource    = _dtLadungstraegerLieferung;
			dgVerursacherManuellRueck.DataSource   = _dtLadungstraegerRuecknahme;

			Cursor.Current = Cursors.Default;
			
			FormScaler.Instance.ResizeForm(this, 10);
			FormScaler.Instance.ScaleForm(this);
			// The height is 24 more than the configured form size.
			this.Size = new System.Drawing.Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
			this.WindowState = Konfigurator.WindowState;

			// A Form_Farbe of 0 keeps the designer colours; any other value is split into red,
			// green and blue and applied to the form and both panels.
			if (this._dbManager.Konfiguration.Settings.Form_Farbe != 0)
			{
				int r,g,b;

				Tools.ParseRgb(this._dbManager.Konfiguration.Settings.Form_Farbe, out r,out g,out b);
			
				this.BackColor = Color.FromArgb(r,g,b);
				this.PanelLieferung.BackColor = this.BackColor;
				this.PanelRucknahme.BackColor = this.BackColor;
			}
		}
		


		/// <summary>
		/// Adds three columns to each grid's designer table style. The key column is kept but has
		/// width 0, so only name and count are visible. The click handlers read the key from the
		/// data row, not from the grid.
		/// </summary>
		private void initGrid()
		{

			#region initGrid Lieferung
			
			// Index 0 is the style added in InitializeComponent, so this method must run after it.
			dataGridTableStyle1 = dgVerursacherManuellLief.TableStyles[0];
			
			DataGridTextBoxColumn Ladungstaeger = new DataGridTextBoxColumn();
			DataGridTextBoxColumn Bezeichnung = new DataGridTextBoxColumn();
			DataGridTextBoxColumn Anzahl = new DataGridTextBoxColumn();

			Ladungstaeger.HeaderText = "Ladungstraeger";
			Ladungstaeger.MappingName = "Ladungstraeger";
			// Width 0 hides the key column but keeps it in the style.
			Ladungstaeger.Width = 0;

			Bezeichnung.HeaderText = "Bezeichnung";
			Bezeichnung.MappingName = "Bezeichnung";
			Bezeichnung.NullText = "";
			// Widths go through Tools.ScaleWidth so the columns follow the form's scaling.
			Bezeichnung.Width = Tools.ScaleWidth(this, 140);

			Anzahl.HeaderText = "Anzahl";
			Anzahl.MappingName = "Anzahl";
			Anzahl.NullText = "";
			Anzahl.Width = Tools.ScaleWidth(this, 60);

			dataGridTableStyle1.GridColumnStyles.Add(Ladungstaeger);
			dataGridTableStyle1.GridColumnStyles.Add(Bezeichnung);
			dataGridTableStyle1.GridColumnStyles.Add(Anzahl);

            // Das Datenmemeber der DataTable beim Einbinden der DataSource
			dataGridTableStyle1.MappingName = "jallaRex";
			
			dgVerursacherManuellLief.Refresh();

			#endregion

			#region initGrid Rufknahme

			// Same layout as the Lieferung grid, applied to the Ruecknahme grid's style.
			dataGridTableStyle2 = dgVerursacherManuellRueck.TableStyles[0];
			
			DataGridTextBoxColumn Ladungstaeger2 = new DataGridTextBoxColumn();
			DataGridTextBoxColumn Bezeichnung2 = new DataGridTextBoxColumn();
			DataGridTextBoxColumn Anzahl2 = new DataGridTextBoxColumn();

			Ladungstaeger2.HeaderText = "Ladungstraeger";
			Ladungstaeger2.MappingName = "Ladungstraeger";
			Ladungstaeger2.NullText = "";
			Ladungstaeger2.Width = 0;

			Bezeichnung2.HeaderText = "Bezeichnung";
			Bezeichnung2.MappingName = "Bezeichnung";
			Bezeichnung2.NullText = "";
			Bezeichnung2.Width = Tools.ScaleWidth(this, 140);

			Anzahl2.HeaderText = "Anzahl";
			Anzahl2.MappingName = "Anzahl";
			Anzahl2.NullText = "";
			Anzahl2.Width = Tools.ScaleWidth(this, 60);

			dataGridTableStyle2.GridColumnStyles.Add(Ladungstaeger2);
			dataGridTableStyle2.GridColumnStyles.Add(Bezeichnung2);
			dataGridTableStyle2.GridColumnStyles.Add(Anzahl2);

			dataGridTableStyle2.MappingName = "jallaRex";
			
			dgVerursacherManuellRueck.Refresh();

			#endregion
		}
		


		#region LadenDataTableMitErfassteLadungstraeger
		/// <summary>
		/// Sorts each document entry into the tables by Verursacher. An Auto entry is added to both
		/// the Auto and Lieferung tables. Example: Auto 5 and Lieferung 2 for one carrier give Auto
		/// 5 and Lieferung 7, and saving turns that back into Auto 5 and Lieferung 7 - 5 = 2.
		/// Entries with any other Verursacher are ignored.
		/// </summary>
		private void LadenDataTableMitErfassteLadungstraeger()
		{
			BelegLadungstraeger belLadungstraeger;

			for (int i=0;i<_beleg.LadungstraegerList.Count;i++)
			{
				belLadungstraeger = (BelegLadungstraeger)_beleg.LadungstraegerList[i];
				switch (belLadungstraeger.Verursacher)
				{
					case (int)Enumerations.MDELadungstraegerVerursacher.Auto:
						LadenAnzahlLadungstraegers (_dtLadungstraegerAuto, belLadungstraeger);
						LadenAnzahlLadungstraegers (_dtLadungstraegerLieferung, belLadungstraeger);
						break;
					case (int)Enumerations.MDELadungstraegerVerursacher.Lieferung:
						LadenAnzahlLadungstraegers (_dtLadungstraegerLieferung, belLadungstraeger);
						break;
					case (int)Enumerations.MDELadungstraegerVerursacher.Ruecknahme:
						LadenAnzahlLadungstraegers (_dtLadungstraegerRuecknahme, belLadungstraeger);
						break;
				}
			}
		}
		#endregion


		#region LadenAnzahlLadungstraegers
		/// <summary>
		/// Skips null entries, uninitialized entries and entries with Anzahl 0. It finds the row
		/// through RowFilter and adds to its count rather than replacing it, so two entries of 3
		/// and 4 for one carrier give 7. A key with no matching row is dropped. The filter is left
		/// set to this key.
		/// </summary>
		private void LadenAnzahlLadungstraegers (DataTable dtLadungstraeger, BelegLadungstraeger belLadungstraeger)
		{
			if (belLadungstraeger == null)
				return;

			if (!belLadungstraeger.IsInitialize)
				return;

			if (belLadungstraeger.Anzahl == 0)
				return;

			string            strFilter;
			DataRow           drSel;

			strFilter = "Ladungstraeger = " + Tools.Str2Sql(belLadungstraeger.Ladungstraeger);
			dtLadungstraeger.DefaultView.RowFilter = strFilter;
			if (dtLadungstraeger.DefaultView.Count == 0)
				return;

			drSel= dtLadungstraeger.DefaultView[0].Row;
			// The column holds int because the query selects the literal 0.
			drSel["Anzahl"] = (int)drSel["Anzahl"] + belLadungstraeger.Anzahl;
			
		}
		#endregion


		#region GetNewLadungstraeger
		/// <summary>
		/// Asks for a carrier through BelegLadungstraeger's dialog and then for a count, and
		/// returns a new entry for the given Verursacher. It returns null if either dialog is
		/// cancelled or no carrier key comes back.
		/// </summary>
		private BelegLadungstraeger GetNewLadungstraeger(Enumerations.MDELadungstraegerVerursacher Verursacher)
		{
			BelegLadungstraeger		belLadungstraeger;
			frmInput                eingabeDlg;
			DialogResult			dialogResult;
			string					strLadungstraeger;
			string					strLadungstraegerName;
			int						iAnzahl = 0;
			string					sAnzahl;

			belLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
			dialogResult = belLadungstraeger.GetLadungstraegerDialog(out strLadungstraeger, out strLadungstraegerName);
			// An empty key counts as a cancel.
			if (dialogResult == DialogResult.Cancel || strLadungstraeger == "")
				return null;
			
			Cursor.Current = Cursors.WaitCursor;
			eingabeDlg = new frmInput();
			Cursor.Current = Cursors.Default;
			eingabeDlg.Text = "Ladungstraeger";
			eingabeDlg.lblInfo.Text = strLadungstraegerName + " Anzahl";
			
			bool error = false;
			// Repeats until the text parses to a number greater than 0. For "0", "-3" or "abc" it
			// shows the invalid-count message, clears the input and opens the dialog again.
			do
			{
				error = false;
				eingabeDlg.ShowDialog();
				if (eingabeDlg.DialogResult == DialogResult.Cancel)
					return null;

				sAnzahl = eingabeDlg.ReturnValue;
				try
				{
					iAnzahl = int.Parse(sAnzahl);
					if (iAnzahl <= 0)
					{
						Messages.ZeigeMeldung((int)Enumerations.Messages.AnzahlIstUngueltig);
						eingabeDlg.txtEingabe.Text = "";
						error = true;
					}
				}
				catch
				{
					Messages.ZeigeMeldung((int)Enumerations.Messages.AnzahlIstUngueltig);
					eingabeDlg.txtEingabe.Text = "";
					error = true;
				}
			}while(error);
			
			// Unlike the entries built when saving, this one gets the document's SessionID.
			belLadungstraeger.InitBelegLadungstraeger(_beleg.SessionID, 0, 
                                                     strLadungstraeger, strLadungstraegerName, (short)Verursacher, iAnzahl);
			return belLadungstraeger;
		}
		#endregion



		#region CaptionsInit
		private void CaptionsInit()
		{
            
		}
		#endregion



		#region SetAnzahlLiferung
		/// <summary>
		/// Uses the Lieferung label's text for the empty check and its Tag as the carrier key. It
		/// returns false if the label is empty or the text is not an integer, the latter after a
		/// message. Otherwise it returns true, even when no row matches the key. It sets the count
		/// rather than adding to it, accepts negatives, and leaves the table filtered to the key.
		/// </summary>
		private bool SetAnzahlLiferung()
		{
			bool retValue = false;
			string strlblLadungstRaegerLief;
			string strlblLadungstRaegerLiefTag;
			string strFilter;
			int iAnzahl;
			DataRow drSel;

			strlblLadungstRaegerLief = lblLadungstRaegerLief.Text;
			strlblLadungstRaegerLiefTag = (string) lblLadungstRaegerLief.Tag;
			if (strlblLadungstRaegerLief == "")
				return retValue;
			try
			{
				iAnzahl = int.Parse(txtLieferungAnzahl.Text.Trim());
				retValue = true;
			}
			catch
			{
				Messages.ZeigeMeldung((int)Enumerations.Messages.AnzahlIstUngueltig);
				return retValue;
			}
			strFilter = "Ladungstraeger = " + Tools.Str2Sql(strlblLadungstRaegerLiefTag);
			_dtLadungstraegerLieferung.DefaultView.RowFilter = strFilter;
			if (_dtLadungstraegerLieferung.DefaultView.Count == 0)
				return retValue;

			drSel= _dtLadungstraegerLieferung.DefaultView[0].Row;
			drSel["Anzahl"] = iAnzahl;
			
			return retValue;
		}
		#endregion

		#region SetAnzahlRuecknahme
		/// <summary>
		/// Same steps as SetAnzahlLiferung, using the Ruecknahme label, text box and table.
		/// </summary>
		private bool SetAnzahlRuecknahme()
		{
			bool retValue = false;
			string strlblLadungstraegerRueck;
			string strlblLadungstraegerRueckTag;
			string strFilter;
			int iAnzahl;
			DataRow drSel;

			strlblLadungstraegerRueck = lblLadungstraegerRueck.Text;
			strlblLadungstraegerRueckTag = (string) lblLadungstraegerRueck.Tag;
			if (strlblLadungstraegerRueck == "")
				return retValue;
			try
			{
				iAnzahl = int.Parse(txtRueckAnzahl.Text.Trim());
				retValue = true;
			}
			catch
			{
				Messages.ZeigeMeldung((int)Enumerations.Messages.AnzahlIstUngueltig);
				return retValue;
			}
			strFilter = "Ladungstraeger = " + Tools.Str2Sql(strlblLadungstraegerRueckTag);
			_dtLadungstraegerRuecknahme.DefaultView.RowFilter = strFilter;
			if (_dtLadungstraegerRuecknahme.DefaultView.Count == 0)
				return retValue;

			drSel = _dtLadungstraegerRuecknahme.DefaultView[0].Row;
			drSel["Anzahl"] = iAnzahl;
			
			return retValue;
		}
		#endregion



		#region SpeichernLadungstraeger
		/// <summary>
		/// Clears the document's list and rebuilds it from the three tables in order: Auto, then
		/// Lieferung, then Ruecknahme. Each new entry gets session ID 0. The tables' filters are
		/// left set afterwards, since the form closes next.
		/// </summary>
		private void SpeichernLadungstraeger()
		{
			string strFilter;
			string strLadungstraeger; 
			string strLadungstraegerName;
			int iAnzahl;
			int iDiffAnzahl;
			int iAutoAnzahl;
			DataRow           drSel;
			BelegLadungstraeger belLadungstraeger;

			Cursor.Current = Cursors.WaitCursor;

			// Entfernen von Bestehende Ladungstraeger im Beleg
			_beleg.LadungstraegerList.Clear();

			#region Auto Ladungstraeger
			
			// Only carriers with a count above 0 become Auto entries.
			_dtLadungstraegerAuto.DefaultView.RowFilter = "Anzahl > 0";
			for (int i=0;i<_dtLadungstraegerAuto.DefaultView.Count;i++)
			{
				drSel= _dtLadungstraegerAuto.DefaultView[i].Row;
				strLadungstraeger = (string) drSel["Ladungstraeger"];
				if (drSel.IsNull("Bezeichnung") == true)
					strLadungstraegerName = "";
				else
					strLadungstraegerName = (string) drSel["Bezeichnung"];
				iAnzahl = (int) drSel["Anzahl"];
			
				belLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
				belLadungstraeger.InitBelegLadungstraeger(0, 0, 
                                                         strLadungstraeger, strLadungstraegerName, (short)Enumerations.MDELadungstraegerVerursacher.Auto, iAnzahl);
				this._beleg.AddLadungstraeger(belLadungstraeger);
			}
			#endregion

			#region Lieferung Ladungstraeger

			// Walks Rows rather than the view, so every carrier is visited whatever filter is set.
			// The Auto loop must finish first, because GetLadumgstraegerAnzahl below sets the Auto
			// table's filter to a single key.
			for (int i=0;i<_dtLadungstraegerLieferung.Rows.Count;i++)
			{
				drSel = _dtLadungstraegerLieferung.Rows[i];
				strLadungstraeger = (string) drSel["Ladungstraeger"];
				if (drSel.IsNull("Bezeichnung") == true)
					strLadungstraegerName = "";
				else
					strLadungstraegerName = (string) drSel["Bezeichnung"];
				iAnzahl = (int) drSel["Anzahl"];

				// The Auto count for the same key; carriers with 0 on both sides are skipped.
				iAutoAnzahl = GetLadumgstraegerAnzahl(_dtLadungstraegerAuto, strLadungstraeger);
				if (iAnzahl != 0 || iAutoAnzahl != 0)
				{
					// Lieferung 7 with Auto 5 stores 2, Lieferung 3 with Auto 5 stores -2, and
					// equal counts store nothing.
					iDiffAnzahl = iAnzahl - iAutoAnzahl;
					if (iDiffAnzahl != 0)
					{
						belLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
						belLadungstraeger.InitBelegLadungstraeger(0, 0, 
                                                                 strLadungstraeger, strLadungstraegerName, (short)Enumerations.MDELadungstraegerVerursacher.Lieferung, iDiffAnzahl);
						this._beleg.AddLadungstraeger(belLadungstraeger);
					}
				}
			}


			#endregion

			#region Rücknahme Ladungstraeger
			// As with Auto, only counts above 0 are stored.
			_dtLadungstraegerRuecknahme.DefaultView.RowFilter = "Anzahl > 0";
			for (int i=0;i<_dtLadungstraegerRuecknahme.DefaultView.Count;i++)
			{
				drSel= _dtLadungstraegerRuecknahme.DefaultView[i].Row;
				strLadungstraeger = (string) drSel["Ladungstraeger"];
				if (drSel.IsNull("Bezeichnung") == true)
					strLadungstraegerName = "";
				else
					strLadungstraegerName = (string) drSel["Bezeichnung"];
				iAnzahl = (int) drSel["Anzahl"];


				belLadungstraeger = new BelegLadungstraeger(_dbManager, _mandant, _tools);
				belLadungstraeger.InitBelegLadungstraeger(0, 0, 
                                                         strLadungstraeger, strLadungstraegerName, (short)Enumerations.MDELadungstraegerVerursacher.Ruecknahme, iAnzahl);
				this._beleg.AddLadungstraeger(belLadungstraeger);
			}
			#endregion
			
			Cursor.Current = Cursors.Default;
		}
		#endregion



		#region GetGesamtLadumgstraegerAnzahl
		/// <summary>
		/// Sums Anzahl over all rows of the table, ignoring any view filter.
		/// </summary>
		private int GetGesamtLadumgstraegerAnzahl(DataTable dtLadungstraeger)
		{
			int iAnzahl=0;
			int iSum=0;

			for (int i=0;i<dtLadungstraeger.Rows.Count;i++)
			{
				iSum = (int) dtLadungstraeger.Rows[i]["Anzahl"];
				iAnzahl = iAnzahl + iSum;
			}
			return iAnzahl;
		}
		#endregion

		#region GetLadumgstraegerAnzahl
		/// <summary>
		/// Filters the table to one key and sums the visible counts, giving 0 if nothing matches.
		/// The filter stays set to that key afterwards.
		/// </summary>
		private int GetLadumgstraegerAnzahl(DataTable dtLadungstraeger, string Ladungstraeger)
		{
			int iAnzahl=0;
			int iSum=0;

			dtLadungstraeger.DefaultView.RowFilter = "Ladungstraeger = " + Tools.Str2Sql(Ladungstraeger);
			for (int i=0;i<dtLadungstraeger.DefaultView.Count;i++)
			{
				iSum = (int) dtLadungstraeger.DefaultView[i]["Anzahl"];
				iAnzahl = iAnzahl + iSum;
			}
			return iAnzahl;
		}
		#endregion


		#region Speichern
		/// <summary>
		/// Any exception while saving is shown in a message box, and the form closes either way.
		/// Because the list is cleared first, a failure leaves only the entries added before it.
		/// </summary>
		private void Speichern()
		{
			try
			{
                SpeichernLadungstraeger();
			}
			catch(Exception ex)
			{
				System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE");
			}
			
			this.Close();
		}
		#endregion

		#region Events

		/// <summary>
		/// Copies the clicked row into the edit fields: name into the label text, key into the
		/// label Tag, count into the text box. The row is fetched by table position using the
		/// grid's row index.
		/// </summary>
		private void dgVerursacherManuellLief_Click(object sender, System.EventArgs e)
		{
			_currentRowIndexLieferung = dgVerursacherManuellLief.CurrentRowIndex;
			// A negative index means no current row.
			if (_currentRowIndexLieferung < 0)
				return;
			dgVerursacherManuellLief.Select(_currentRowIndexLieferung);

			int iAnzahl;
			string strLadungstraeger;
			string strBezeichnung;
			DataRow drSel;

			drSel = _dtLadungstraegerLieferung.Rows[_currentRowIndexLieferung];
			if (drSel.IsNull("Bezeichnung") == true)
				strBezeichnung = "";
			else
				strBezeichnung = (string) drSel["Bezeichnung"];

			strLadungstraeger = (string) drSel["Ladungstraeger"];
			iAnzahl = (int) drSel["Anzahl"];
			lblLadungstRaegerLief.Text = strBezeichnung;
			lblLadungstRaegerLief.Tag = strLadungstraeger;

			// The count is selected and focused so the first key press replaces it.
			txtLieferungAnzahl.Text = iAnzahl.ToString();
			txtLieferungAnzahl.SelectAll();
			txtLieferungAnzahl.Focus();
		}
			
		/// <summary>
		/// Acts only on Enter (character 13). It writes the typed count into the row whose key is
		/// in the label Tag. Text that is not an integer clears the fields silently, and a negative
		/// count shows a message and clears them. Zero is accepted here, unlike in
		/// GetNewLadungstraeger.
		/// </summary>
		private void txtLieferungAnzahl_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar != 13)
				return;

			// No row picked, so the input is simply cleared.
			if (lblLadungstRaegerLief.Text == "")
			{
				txtLieferungAnzahl.Text = "";
				return;
			}

			int iAnzahl;
			try
			{
				iAnzahl = int.Parse(txtLieferungAnzahl.Text);
			}
			catch
			{
				txtLieferungAnzahl.Text = "";
				lblLadungstRaegerLief.Text = "";
				lblLadungstRaegerLief.Tag = "";
				return;
			}

			if (iAnzahl < 0)
			{
				Messages.ZeigeMeldung((int)Enumerations.Messages.AnzahlIstUngueltig);
				txtLieferungAnzahl.Text = "";
				lblLadungstRaegerLief.Text = "";
				lblLadungstRaegerLief.Tag = "";
				return;
			}

			_dtLadungstraegerLieferung.DefaultView.RowFilter = "Ladungstraeger = " + Tools.Str2Sql(lblLadungstRaegerLief.Tag.ToString());
			// A row is expected here, because the key in Tag was taken from a row of this same
			// table.
			DataRow drSel= _dtLadungstraegerLieferung.DefaultView[0].Row;
			drSel["Anzahl"] = int.Parse(txtLieferungAnzahl.Text);
			// The filter is reset to "1=1" before the grid is rebound so it lists every carrier
			// again instead of the single looked-up row.
			dgVerursacherManuellLief.DataBindings.Clear();
			_dtLadungstraegerLieferung.DefaultView.RowFilter = "1=1";
			dgVerursacherManuellLief.DataSource = _dtLadungstraegerLieferung;
			dgVerursacherManuellLief.Refresh();

			// Selects the same row again, then moves focus to the OK button.
			dgVerursacherManuellLief.Select(_currentRowIndexLieferung);
			btnOK.Focus();

			// Clearing the label means another Enter without a new click does nothing.
			txtLieferungAnzahl.Text = "";
			lblLadungstRaegerLief.Text = "";
			lblLadungstRaegerLief.Tag = "";

		}

		/// <summary>
		/// Mirrors the Lieferung click handler for the Ruecknahme grid and table.
		/// </summary>
		private void dgVerursacherManuellRueck_Click(object sender, System.EventArgs e)
		{
			this._currentRowIndexRuecknamhme = dgVerursacherManuellRueck.CurrentRowIndex;
			if (this._currentRowIndexRuecknamhme < 0)
				return;
			dgVerursacherManuellRueck.Select(this._currentRowIndexRuecknamhme);

			int iAnzahl;
			string strLadungstraeger;
			string strBezeichnung;
			DataRow drSel;

			drSel = _dtLadungstraegerRuecknahme.Rows[this._currentRowIndexRuecknamhme];
			if (drSel.IsNull("Bezeichnung") == true)
				strBezeichnung = "";
			else
				strBezeichnung = (string) drSel["Bezeichnung"];

			strLadungstraeger = (string) drSel["Ladungstraeger"];
			iAnzahl = (int) drSel["Anzahl"];
			lblLadungstraegerRueck.Text = strBezeichnung;
			lblLadungstraegerRueck.Tag = strLadungstraeger;

			txtRueckAnzahl.Text = iAnzahl.ToString();
			txtRueckAnzahl.SelectAll();
			txtRueckAnzahl.Focus();
		}

		/// <summary>
		/// Mirrors the Lieferung Enter handler for the Ruecknahme tab. Focus still goes to btnOK
		/// afterwards.
		/// </summary>
		private void txtRueckAnzahl_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (e.KeyChar != 13)
				return;

			if (lblLadungstraegerRueck.Text == "")
			{
				// Unlike the Lieferung handler, this also clears the Tag.
				lblLadungstraegerRueck.Tag = "";
				txtRueckAnzahl.Text = "";
				return;
			}

			int iAnzahl;
			try
			{
				iAnzahl = int.Parse(txtRueckAnzahl.Text);
			}
			catch
			{
				txtRueckAnzahl.Text = "";
				lblLadungstraegerRueck.Text = "";
				lblLadungstraegerRueck.Tag = "";
				return;
			}

			if (iAnzahl < 0)
			{
				Messages.ZeigeMeldung((int)Enumerations.Messages.AnzahlIstUngueltig);
				txtRueckAnzahl.Text = "";
				lblLadungstraegerRueck.Text = "";
				lblLadungstraegerRueck.Tag = "";
				return;
			}
			
			_dtLadungstraegerRuecknahme.DefaultView.RowFilter = "Ladungstraeger = " + Tools.Str2Sql(lblLadungstraegerRueck.Tag.ToString());
			DataRow drSel = _dtLadungstraegerRuecknahme.DefaultView[0].Row;
			drSel["Anzahl"] = int.Parse(txtRueckAnzahl.Text);
			dgVerursacherManuellRueck.DataBindings.Clear();
			_dtLadungstraegerRuecknahme.DefaultView.RowFilter = "1=1";
			dgVerursacherManuellRueck.DataSource = _dtLadungstraegerRuecknahme;
			dgVerursacherManuellRueck.Refresh();
			dgVerursacherManuellRueck.Select(_currentRowIndexRuecknamhme);
			
			btnOK.Focus();
			
			txtRueckAnzahl.Text = "";
			lblLadungstraegerRueck.Text = "";
			lblLadungstraegerRueck.Tag = "";

		}
		#endregion



        #region Button / MenuEvents
        
        /// <summary>
        /// The OK button on each tab saves the whole form, both tabs included.
        /// </summary>
        private void btnOk_Click(object sender, System.EventArgs e)
        {
            Speichern();
        }
        
        private void btnOK2_Click(object sender, EventArgs e)
        {
            Speichern();
        }

        #endregion


        
        #region FormEvents

		/// <summary>
		/// Stores the form's position in Konfigurator so the next form can open in the same place.
		/// On Win32NT it also records this form as FormParent.
		/// </summary>
		private void frmLadungstraeger_Deactivate(object sender, System.EventArgs e)
		{
			Konfigurator.FormLocation = this.Location;
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
				Konfigurator.FormParent = this;
		}

		/// <summary>
		/// Takes the shared position. On Win32NT it hides the form recorded as FormParent unless
		/// that form has this form's Name.
		/// </summary>
		private void frmLadungstraeger_Activated(object sender, System.EventArgs e)
		{
			this.Location = Konfigurator.FormLocation;
			this.Visible = true;
			if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
				if ((Konfigurator.FormParent != null) && (Konfigurator.FormParent.Name != this.Name))
					Konfigurator.FormParent.Visible = false;

			this.Focus();
		}

		/// <summary>
		/// On Win32NT any resize is undone by setting the configured size, which drops the extra 24
		/// the constructor added.
		/// </summary>
		private void frmLadungstraeger_Resize(object sender, System.EventArgs e)
		{
			if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
				return;

            Size = Konfigurator.FormSize;
		}
		#endregion


		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Designer-created components are disposed only on an explicit Dispose, not from a
			// finalizer.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

        #region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLadungstraeger));
			this.tab = new System.Windows.Forms.TabControl();
			this.tabLieferung = new System.Windows.Forms.TabPage();
			this.PanelLieferung = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.lblLadungstRaegerLief = new System.Windows.Forms.Label();
			this.txtLieferungAnzahl = new System.Windows.Forms.TextBox();
			this.lblLieferung = new System.Windows.Forms.Label();
			this.dgVerursacherManuellLief = new System.Windows.Forms.DataGrid();
			this.dataGridTableStyle1 = new System.Windows.Forms.DataGridTableStyle();
			this.tabRucknahme = new System.Windows.Forms.TabPage();
			this.PanelRucknahme = new System.Windows.Forms.Panel();
			this.btnOK2 = new System.Windows.Forms.Button();
			this.lblRuecknahme = new System.Windows.Forms.Label();
			this.dgVerursacherManuellRueck = new System.Windows.Forms.DataGrid();
			this.dataGridTableStyle2 = new System.Windows.Forms.DataGridTableStyle();
			this.lblLadungstraegerRueck = new System.Windows.Forms.Label();
			this.txtRueckAnzahl = new System.Windows.Forms.TextBox();
			this.tab.SuspendLayout();
			this.tabLieferung.SuspendLayout();
			this.PanelLieferung.SuspendLayout();
			this.tabRucknahme.SuspendLayout();
			this.PanelRucknahme.SuspendLayout();
			this.SuspendLayout();
			// 
			// tab
			// 
			this.tab.Controls.Add(this.tabLieferung);
			this.tab.Controls.Add(this.tabRucknahme);
			this.tab.Location = new System.Drawing.Point(0, 0);
			this.tab.Name = "tab";
			this.tab.SelectedIndex = 0;
			this.tab.Size = new System.Drawing.Size(238, 291);
			this.tab.TabIndex = 0;
			// 
			// tabLieferung
			// 
			this.tabLieferung.Controls.Add(this.PanelLieferung);
			this.tabLieferung.Location = new System.Drawing.Point(0, 0);
			this.tabLieferung.Name = "tabLieferung";
			this.tabLieferung.Size = new System.Drawing.Size(238, 268);
			this.tabLieferung.Text = "Lieferung";
			// 
			// PanelLieferung
			// 
			this.PanelLieferung.BackColor = System.Drawing.Color.White;
			this.PanelLieferung.Controls.Add(this.btnOK);
			this.PanelLieferung.Controls.Add(this.lblLieferung);
			this.PanelLieferung.Controls.Add(this.dgVerursacherManuellLief);
			this.PanelLieferung.Controls.Add(this.txtLieferungAnzahl);
			this.PanelLieferung.Controls.Add(this.lblLadungstRaegerLief);
			this.PanelLieferung.Location = new System.Drawing.Point(0, 0);
			this.PanelLieferung.Name = "PanelLieferung";
			this.PanelLieferung.Size = new System.Drawing.Size(240, 265);
			// 
			// btnOK
			// 
			this.btnOK.BackColor = System.Drawing.Color.LightGray;
			this.btnOK.Location = new System.Drawing.Point(109, 222);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(114, 30);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// lblLadungstRaegerLief
			// 
			this.lblLadungstRaegerLief.BackColor = System.Drawing.Color.White;
			this.lblLadungstRaegerLief.Location = new System.Drawing.Point(6, 189);
			this.lblLadungstRaegerLief.Name = "lblLadungstRaegerLief";
			this.lblLadungstRaegerLief.Size = new System.Drawing.Size(112, 18);
			this.lblLadungstRaegerLief.Text = "Lief";
			// 
			// txtLieferungAnzahl
			// 
			this.txtLieferungAnzahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular);
			this.txtLieferungAnzahl.Location = new System.Drawing.Point(124, 189);
			this.txtLieferungAnzahl.Name = "txtLieferungAnzahl";
			this.txtLieferungAnzahl.Size = new System.Drawing.Size(99, 21);
			this.txtLieferungAnzahl.TabIndex = 4;
			this.txtLieferungAnzahl.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtLieferungAnzahl_KeyPress);
			// 
			// lblLieferung
			// 
			this.lblLieferung.BackColor = System.Drawing.Color.White;
			this.lblLieferung.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
			this.lblLieferung.ForeColor = System.Drawing.SystemColors.Highlight;
			this.lblLieferung.Location = new System.Drawing.Point(3, 1);
			this.lblLieferung.Name = "lblLieferung";
			this.lblLieferung.Size = new System.Drawing.Size(234, 19);
			this.lblLieferung.Text = "Lieferung";
			this.lblLieferung.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			// 
			// dgVerursacherManuellLief
			// 
			this.dgVerursacherManuellLief.BackgroundColor = System.Drawing.Color.White;
			this.dgVerursacherManuellLief.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
			this.dgVerursacherManuellLief.GridLineColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.dgVerursacherManuellLief.HeaderBackColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.dgVerursacherManuellLief.Location = new System.Drawing.Point(3, 23);
			this.dgVerursacherManuellLief.Name = "dgVerursacherManuellLief";
			this.dgVerursacherManuellLief.RowHeadersVisible = false;
			this.dgVerursacherManuellLief.Size = new System.Drawing.Size(220, 162);
			this.dgVerursacherManuellLief.TabIndex = 6;
			this.dgVerursacherManuellLief.TableStyles.Add(this.dataGridTableStyle1);
			this.dgVerursacherManuellLief.Click += new System.EventHandler(this.dgVerursacherManuellLief_Click);
			// 
			// dataGridTableStyle1
			// 
			this.dataGridTableStyle1.MappingName = "jallaRex";
			// 
			// tabRucknahme
			// 
			this.tabRucknahme.Controls.Add(this.PanelRucknahme);
			this.tabRucknahme.Location = new System.Drawing.Point(0, 0);
			this.tabRucknahme.Name = "tabRucknahme";
			this.tabRucknahme.Size = new System.Drawing.Size(238, 268);
			this.tabRucknahme.Text = "Rьcknahme";
			// 
			// PanelRucknahme
			// 
			this.PanelRucknahme.BackColor = System.Drawing.Color.White;
			this.PanelRucknahme.Controls.Add(this.btnOK2);
			this.PanelRucknahme.Controls.Add(this.lblRuecknahme);
			this.PanelRucknahme.Controls.Add(this.dgVerursacherManuellRueck);
			this.PanelRucknahme.Controls.Add(this.lblLadungstraegerRueck);
			this.PanelRucknahme.Controls.Add(this.txtRueckAnzahl);
			this.PanelRucknahme.Location = new System.Drawing.Point(0, 0);
			this.PanelRucknahme.Name = "PanelRucknahme";
			this.PanelRucknahme.Size = new System.Drawing.Size(240, 265);
			// 
			// btnOK2
			// 
			this.btnOK2.BackColor = System.Drawing.Color.LightGray;
			this.btnOK2.Location = new System.Drawing.Point(109, 222);
			this.btnOK2.Name = "btnOK2";
			this.btnOK2.Size = new System.Drawing.Size(114, 30);
			this.btnOK2.TabIndex = 10;
			this.btnOK2.Text = "OK";
			this.btnOK2.Click += new System.EventHandler(this.btnOK2_Click);
			// 
			// lblRuecknahme
			// 
			this.lblRuecknahme.BackColor = System.Drawing.Color.White;
			this.lblRuecknahme.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
			this.lblRuecknahme.ForeColor = System.Drawing.SystemColors.Highlight;
			this.lblRuecknahme.Location = new System.Drawing.Point(3, 1);
			this.lblRuecknahme.Name = "lblRuecknahme";
			this.lblRuecknahme.Size = new System.Drawing.Size(234, 19);
			this.lblRuecknahme.Text = "Rьcknahme";
			this.lblRuecknahme.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			// 
			// dgVerursacherManuellRueck
			// 
			this.dgVerursacherManuellRueck.BackgroundColor = System.Drawing.Color.White;
			this.dgVerursacherManuellRueck.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular);
			this.dgVerursacherManuellRueck.GridLineColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.dgVerursacherManuellRueck.HeaderBackColor = System.Drawing.SystemColors.ActiveCaptionText;
			this.dgVerursacherManuellRueck.Location = new System.Drawing.Point(3, 23);
			this.dgVerursacherManuellRueck.Name = "dgVerursacherManuellRueck";
			this.dgVerursacherManuellRueck.RowHeadersVisible = false;
			this.dgVerursacherManuellRueck.Size = new System.Drawing.Size(220, 162);
			this.dgVerursacherManuellRueck.TabIndex = 8;
			this.dgVerursacherManuellRueck.TableStyles.Add(this.dataGridTableStyle2);
			this.dgVerursacherManuellRueck.Click += new System.EventHandler(this.dgVerursacherManuellRueck_Click);
			// 
			// dataGridTableStyle2
			// 
			this.dataGridTableStyle2.MappingName = "jallaRex";
			// 
			// lblLadungstraegerRueck
			// 
			this.lblLadungstraegerRueck.BackColor = System.Drawing.Color.White;
			this.lblLadungstraegerRueck.Location = new System.Drawing.Point(6, 189);
			this.lblLadungstraegerRueck.Name = "lblLadungstraegerRueck";
			this.lblLadungstraegerRueck.Size = new System.Drawing.Size(112, 18);
			this.lblLadungstraegerRueck.Text = "Rueck";
			// 
			// txtRueckAnzahl
			// 
			this.txtRueckAnzahl.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular);
			this.txtRueckAnzahl.Location = new System.Drawing.Point(124, 189);
			this.txtRueckAnzahl.Name = "txtRueckAnzahl";
			this.txtRueckAnzahl.Size = new System.Drawing.Size(99, 21);
			this.txtRueckAnzahl.TabIndex = 6;
			this.txtRueckAnzahl.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtRueckAnzahl_KeyPress);
			// 
			// frmLadungstraeger
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(238, 300);
			this.Controls.Add(this.tab);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimizeBox = false;
			this.Name = "frmLadungstraeger";
			this.Text = "Ladungstraeger";
			this.Deactivate += new System.EventHandler(this.frmLadungstraeger_Deactivate);
			this.Activated += new System.EventHandler(this.frmLadungstraeger_Activated);
			this.Resize += new System.EventHandler(this.frmLadungstraeger_Resize);
			this.tab.ResumeLayout(false);
			this.tabLieferung.ResumeLayout(false);
			this.PanelLieferung.ResumeLayout(false);
			this.tabRucknahme.ResumeLayout(false);
			this.PanelRucknahme.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
    }
}
