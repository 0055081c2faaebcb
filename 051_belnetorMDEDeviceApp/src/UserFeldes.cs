/*
 * Loads the user-defined fields set up for one class from a local SQL Server CE database. It lets
 * the user edit up to nine of them in a fixed-slot form and turns the entered values into SQL
 * column and value lists. ReadUserFields fills FieldsList2Dialog first and then builds FieldsList
 * through InitUserFeld, which reads that list to set visibility, so this order matters.
 * OpenUserFieldsForm puts the i-th shown field in control slot i, and SetValues reads the slots
 * back by the same index. GetUserFieldsName and GetUserFieldsValues walk FieldsList in the same
 * order, so names and values line up.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Windows.Forms;
using System.Data.Common;



namespace belnetor.MDE.Device.App
{
	#region Class: UserField
	/// <summary>
	/// Each instance is bound to one Mandant, database manager and tools object. Every
	/// ReadUserFields call reloads its fields for one class and Kennzeichen.
	/// </summary>
	public class UserFeldes
	{
		/// <summary>
		/// Holds one field's metadata from a USysClassFields row plus its current value.
		/// InitUserFeld derives Typecode from KHKType, and Typecode then drives parsing in
		/// SetValues and SQL conversion in GetUserFieldsValues.
		/// </summary>
		internal class UserField
		{
			public string Class = string.Empty;
			public string Name = string.Empty;
			public string Description = string.Empty;
			public Enumerations.KHKTypecode KHKType;
			public TypeCode Typecode;
			/// <summary>
			/// Maximum length for string values. SetValues cuts longer text to this many
			/// characters, so with Size 0 any string becomes empty.
			/// </summary>
			public int Size;
			/// <summary>
			/// True once a non-null value has been assigned through Value. GetUserFieldsName and
			/// GetUserFieldsValues include only fields with this flag set.
			/// </summary>
			public bool IsInitialize;
			/// <summary>
			/// Set by SetUnvisibleUserFeld. OpenUserFieldsForm shows only visible fields, and the
			/// text and combo loaders copy this flag into the control's Enabled state.
			/// </summary>
			public bool Visible;
			public bool ReadOnly;
			/// <summary>
			/// 0 selects a text box and 1 a combo box filled from the semicolon list in
			/// ComboBoxSource. 2 selects a combo box filled from the group table named by
			/// ComboBoxSource, and other nonzero values get a combo box with no items.
			/// </summary>
			public short ComboBoxMode;
			public string ComboBoxSource = string.Empty;
			/// <summary>
			/// Used as written in GetUserFieldsValues when the value is empty or cannot be
			/// converted, so it must already be valid SQL literal text.
			/// </summary>
			public string DefaultValue = string.Empty;
			private object _Value;
			public UserField()
			{
			}
			/// <summary>
			/// Assigning null clears IsInitialize and any other value sets it, so the flag follows
			/// the last assignment made through this property.
			/// </summary>
			internal object Value
			{
				get
				{
					if (_Value == null) return null;
					return _Value;
				}
				set
				{
					_Value = value;
					if (value == null)
					{
						this.IsInitialize = false;
						return;
					}
					this.IsInitialize = true;
				}
			}
		}
		/// <summary>
		/// UserField objects in the order of the USysClassFields query, sorted by Description. Each
		/// ReadUserFields call clears and refills it.
		/// </summary>
		internal ArrayList FieldsList;
		/// <summary>
		/// Names of the fields configured for the dialog. ReadUserFields sets it to null when there
		/// is no active configuration row; every field is then visible, but OpenUserFieldsForm does
		/// not show the form.
		/// </summary>
		internal List<string> FieldsList2Dialog = new List<string>();
		private DBManager _dBManager;
		private Tools _tools;
		/// <summary>
		/// Class, Kennzeichen and user from the last ReadUserFields call, kept so SetValues can
		/// reload the fields. _user is stored and passed back but not used in the queries here.
		/// </summary>
		private string _class;
		private short _mandantID;
		private string _belegartKennzeichen;
		private string _user;
		private IFormatProvider _dateFormat;

		#region Construktor
		// Constructor:
		public UserFeldes(short MandantID, DBManager dbManager, Tools tools)
		{
			this._dBManager = dbManager;
			// FieldsList is created here and ReadUserFields only clears it, so nothing in this
			// class sets it to null.
			this.FieldsList = new ArrayList();
			this._tools = tools;
			// A fixed en-US culture created once and passed as the format provider to
			// Tools.DateTime2SQl in GetUserFieldsValues.
			this._dateFormat = new CultureInfo("en-US", true);
			this._mandantID = MandantID;
		}
		#endregion

		#region Property

		#region Property: GetUserFieldsName
		/// <summary>
		/// Gibt alle Felder die Intitialisiert wurden
		/// zurück. Hierbei werden die Felder durch Komma getrennt
		/// hintereinander geschrieben.
		/// </summary>
		/// <value>string</value>
		/// <returns>String</returns>
		internal string GetUserFieldsName
		{
			get
			{
				UserFeldes.UserField userField;
				string _Felder = "";

				if (this.FieldsList == null)
				{
					return "";
				}
				// Each initialized field adds a comma before its name, so the result is either
				// empty or starts with a comma. For example, field A set and field B unset give
				// ",A".
				for (int i = 0; i < this.FieldsList.Count; i++)
				{
					userField = (UserFeldes.UserField)this.FieldsList[i];
					if (userField.IsInitialize)
					{
						_Felder += "," + userField.Name;
					}
				}
				return _Felder;
			}
		}
		#endregion

		#region Property: GetUserFieldsValues
		/// <summary>
		/// Gibt alle Felderwerte die Intitialisiert wurden
		/// zurück. Hierbei werden die Werte wie in einem
		/// Insert Into Statement hintereinander geschrieben.
		/// Die Feldwerte werden als SQL gerecht konvertiert.
		/// </summary>
		/// <value>string</value>
		/// <returns>String</returns>
		internal string GetUserFieldsValues
		{
			get
			{
				UserFeldes.UserField uf;
				// Builds one comma-prefixed SQL literal for each initialized field, in FieldsList
				// order, to match the names from GetUserFieldsName.
				string _SQLString = "";
				string tmp;

				if (this.FieldsList == null)
				{
					return "";
				}
				for (int i = 0; i < this.FieldsList.Count; i++)
				{
					uf = (UserFeldes.UserField)this.FieldsList[i];
					if (uf.IsInitialize)
					{
						try
						{
							// If the value's text form is empty, DefaultValue is used as written,
							// or NULL when DefaultValue is empty too.
							if (String.IsNullOrEmpty(uf.Value.ToString()))
							{
								//Fehler aus V4 Punkt 222 korrigiert
								if (String.IsNullOrEmpty(uf.DefaultValue))
								{
									_SQLString += ",NULL";
								}
								else
								{
									_SQLString += "," + uf.DefaultValue;
								}
								continue;
							}
							// For Int16 and Int32 the value 0 is written as NULL. A value of 0
							// gives ",NULL" and a value of 7 gives ",7". Boolean fields have
							// Typecode Int16, so they follow this rule as well.
							if (uf.Typecode == TypeCode.Int16)
							{
								tmp = (uf.Value.ToString() != "0") ? uf.Value.ToString() : "NULL";
								_SQLString += "," + tmp;
							}
							else if (uf.Typecode == TypeCode.Int32)
							{
								tmp = (uf.Value.ToString() != "0") ? uf.Value.ToString() : "NULL";
								_SQLString += "," + tmp;
							}
							else if (uf.Typecode == TypeCode.Decimal)
							{
								// Empty values were handled above, so this branch always calls
								// Tools.Decimal2SqlString on the value's text.
								tmp = (uf.Value.ToString() != String.Empty) ? Tools.Decimal2SqlString(uf.Value.ToString()) : "NULL";
								_SQLString += "," + tmp;
							}
							else if (uf.Typecode == TypeCode.DateTime)
							{
								// The unboxing cast throws if the stored value is not a DateTime,
								// and control then goes to the catch below.
								DateTime _datetime = (DateTime)uf.Value;
								_SQLString += "," + Tools.DateTime2SQl(_datetime, "G", this._dateFormat, true);
							}
							else
							{
								// Strings and any other type code go through Tools.Str2Sql with
								// its second argument set to true.
								_SQLString += "," + Tools.Str2Sql(uf.Value.ToString(), true);
							}
						}
						catch
						{
							// Any exception while converting one field falls back to that field's
							// DefaultValue or NULL. The field still adds exactly one entry, so the
							// list stays aligned with GetUserFieldsName.
							if (String.IsNullOrEmpty(uf.DefaultValue))
							{
								_SQLString += ",NULL";
							}
							else
							{
								_SQLString += "," + uf.DefaultValue;
							}
						}
					}
				}
				return _SQLString;
			}
		}

		#endregion

		#region Property: IsInitialize
		/// <summary>
		/// Prueft, ob Felder in der FieldsList vorhanden sind.
		/// War versucht wurde die Liste aus einer Collection
		/// aufzubauen.
		/// </summary>
		/// <value>bool</value>
		/// <returns></returns>
		internal bool IsInitialize
		{
			get
			{
				// True only when FieldsList holds at least one field, that is, when the last
				// ReadUserFields found at least one USysClassFields row that converted and had a
				// known type.
				if (this.FieldsList == null)
				{
					return false;
				}
				if (this.FieldsList.Count > 0)
				{
					return true;
				}
				return false;
			}
		}
		#endregion

		#endregion

		#region Methods

		#region Method: ReadUserfield
		/// <summary>
		/// Liest alle Benutzer Felder für eine bestimmte Klasse aus (globalen Sicht)
		/// </summary>
		/// <param name="Class">Aktuelle Klasse für die ein neuer Datensatz angelegt werden soll.</param>
		/// <param name="belegartKennzeichen"></param>
		/// <param name="User"></param>
		internal void ReadUserFields(string Class, string belegartKennzeichen, string User)
		{
			// Remembers the arguments so SetValues can call this method again to discard the
			// user's input and reload.
			this._belegartKennzeichen = belegartKennzeichen;
			this._user = User;
			this._class = Class;
			// Clearing first means each call replaces the previous field set rather than adding to
			// it.
			FieldsList.Clear();

			string _SQLString;
			int _Count = 0;

			// Counts active configuration rows for this Mandant, Kennzeichen and class to decide
			// whether a dialog name list exists.
			_SQLString = "SELECT COUNT(*) FROM abaMdeBelegartenUserFields WHERE " +
				" Mandant = " + _mandantID.ToString() +
				" AND Kennzeichen = " + Tools.Str2Sql(_belegartKennzeichen) +
				" AND Class = " + Tools.Str2Sql(Class) +
				" AND Aktiv = -1";

			using (System.Data.SqlServerCe.SqlCeDataReader dr = _dBManager.ExecuteReader(_SQLString))
			{
				if (dr.Read())
				{
					_Count = dr.GetInt32(0);
				}
				if (!dr.IsClosed)
				{
					dr.Close();
				}
			}

			// When rows exist, the Field column of each active row becomes a dialog name. When
			// there are none, FieldsList2Dialog becomes null.
			if (_Count > 0)
			{
				_SQLString = "SELECT Field FROM abaMdeBelegartenUserFields WHERE " +
				" Mandant = " + _mandantID.ToString() +
				" AND Kennzeichen = " + Tools.Str2Sql(_belegartKennzeichen) +
				" AND Class = " + Tools.Str2Sql(Class) +
				" AND Aktiv = -1";

				FieldsList2Dialog = new List<string>();
				FieldsList2Dialog.Clear();
				using (System.Data.SqlServerCe.SqlCeDataReader dr = _dBManager.ExecuteReader(_SQLString))
				{
					while (dr.Read())
					{
						FieldsList2Dialog.Add(dr.GetString(0));
					}
					if (!dr.IsClosed)
					{
						dr.Close();
					}
				}
			}
			else
			{
				FieldsList2Dialog = null;
			}

			// This must come after the dialog list is built, because InitUserFeld calls
			// SetUnvisibleUserFeld, which reads FieldsList2Dialog. The Description ordering sets
			// the slot order in the form.
			_SQLString = "SELECT * FROM USysClassFields WHERE Class = " + Tools.Str2Sql(Class) + " ORDER BY Description";
			DataTable dt = _dBManager.getDataTableFromCE(_SQLString, "USysClassFields");
			for (int i = 0; dt.Rows.Count > i; i++)
			{
				// InitUserFeld adds the field only when its row converts and its type is known.
				// Its return value is not used here.
				this.InitUserFeld(dt.Rows[i]);
			}

		}

		#endregion

		#region Method: OpenUserFieldsForm
		/// <summary>
		/// Geneirert einen Form in Abhägigkeit der aktuellen Filedliste.
		/// gibt das Ergebnis des Formular zurück.
		/// Zulässige Werte sind: OK.
		/// </summary>
		/// <returns>DialogResult</returns>
		internal DialogResult OpenUserFieldsForm()
		{
			UserFeldes.UserField uf;

			ArrayList _FieldListArray = new ArrayList();
			// Returns None without showing anything when no fields were loaded or the dialog name
			// list is null or empty.
			if (!this.IsInitialize)
			{
				return DialogResult.None;
			}
			if (this.FieldsList2Dialog == null)
			{
				return DialogResult.None;
			}
			if (this.FieldsList2Dialog.Count == 0)
			{
				return DialogResult.None;
			}

			Cursor.Current = Cursors.WaitCursor;
			frmUserFelder UserFieldteEingabe = new frmUserFelder();
			// Collects fields that are named in the dialog list and visible. SetUnvisibleUserFeld
			// makes every named field visible, so this is the set of named fields found in
			// USysClassFields.
			for (int i = 0; i < this.FieldsList.Count; i++)
			{
				uf = (UserFeldes.UserField)this.FieldsList[i];
				if (this.FieldsList2Dialog.Contains(uf.Name) && uf.Visible)
				{
					_FieldListArray.Add(uf);
				}
			}

			int _count = _FieldListArray.Count;
			// The form has nine slots, 0 to 8, so only the first nine collected fields are shown.
			// Position i in _FieldListArray is slot i, which SetValues relies on. Each loader
			// returns early unless the field's type and ComboBoxMode fit its kind of control.
			for (int i = 0; i < _count && i < 9; i++)
			{
				uf = (UserFeldes.UserField)_FieldListArray[i];

				this.LoadTextBoxes(UserFieldteEingabe, i, uf);
				this.LoadComboBoxes(UserFieldteEingabe, i, uf);
				this.LoadCheckBox(UserFieldteEingabe, i, uf);
			}

			if (_count > 0)
			{
				// Preselects the text in txt0 so the first keystroke replaces it.
				UserFieldteEingabe.txt0.SelectAll();
				UserFieldteEingabe.txt0.Focus();
			}

			Cursor.Current = Cursors.Default;
			// If no field passed the filter, the form is never shown and None is returned.
			if (_count == 0)
			{
				return DialogResult.None;
			}
			else
			{
				UserFieldteEingabe.ShowDialog();
				DialogResult dlgResult = UserFieldteEingabe.DialogResult;
				// Only OK copies the inputs back. Every other result is reported as Cancel and
				// leaves the fields untouched. The form is disposed only after SetValues, which
				// may show it again.
				switch (dlgResult)
				{
					case DialogResult.OK:
						this.SetValues(UserFieldteEingabe, _FieldListArray);
						UserFieldteEingabe.Dispose();
						return dlgResult;
					default:
						UserFieldteEingabe.Dispose();
						return DialogResult.Cancel;
				}
			}
		}
		#endregion

		#region Method: InitUserFeld
		/// <summary>
		/// Initialisiert ein UserField aus einem DataRow und gibt das UserField zurück.
		/// Die Initialisierung erfolgt aus der USysClassFields Tabelle.
		/// </summary>
		/// <param name="drUSysClassFields">Aktuelles Feld aus der USysClassFields Tabelle.</param>
		/// <returns>UserFeldes.UserField</returns>
		private UserFeldes.UserField InitUserFeld(DataRow drUSysClassFields)
		{
			string[] _Params = new string[3];
			bool _Succes = true;

			UserFeldes.UserField uf = new UserFeldes.UserField();
			try
			{
				// Each column is cast to a fixed type: string, short for Type, ReadOnly and
				// ComboBoxMode, and int for Size. A column of another type throws and ends in the
				// catch. Null columns become empty strings or 0.
				uf.Class = (string)(drUSysClassFields.IsNull("Class") ? "" : drUSysClassFields["Class"]);
				uf.Name = (string)(drUSysClassFields.IsNull("Field") ? "" : drUSysClassFields["Field"]);
				uf.Description = (string)(drUSysClassFields.IsNull("Description") ? "" : drUSysClassFields["Description"]);
				uf.KHKType = (Enumerations.KHKTypecode)(drUSysClassFields.IsNull("Type") ? (short)0 : (short)drUSysClassFields["Type"]);
				uf.Size = (int)(drUSysClassFields.IsNull("Size") ? 0 : drUSysClassFields["Size"]);
				uf.ReadOnly = belnetor.MDE.Device.App.Tools.KHKBooleanToBool(drUSysClassFields.IsNull("ReadOnly") ? (short)0 : (short)drUSysClassFields["ReadOnly"]);
				uf.ComboBoxMode = (short)(drUSysClassFields.IsNull("ComboBoxMode") ? (short)0 : (short)drUSysClassFields["ComboBoxMode"]);
				uf.ComboBoxSource = (string)(drUSysClassFields.IsNull("ComboBoxSource") ? "" : drUSysClassFields["ComboBoxSource"]);
				uf.DefaultValue = (string)(drUSysClassFields.IsNull("DefaultValue") ? "" : drUSysClassFields["DefaultValue"]);

				// Visibility comes from FieldsList2Dialog, which ReadUserFields fills before it
				// calls this method.
				this.SetUnvisibleUserFeld(uf);

				// Maps the stored type to a TypeCode. Booleans map to Int16, so
				// GetUserFieldsValues and SetValues treat them as short numbers.
				if (uf.KHKType == Enumerations.KHKTypecode.KHKBoll)
					uf.Typecode = TypeCode.Int16;
				else if (uf.KHKType == Enumerations.KHKTypecode.KHKInt16)
					uf.Typecode = TypeCode.Int16;
				else if (uf.KHKType == Enumerations.KHKTypecode.KHKInt32)
					uf.Typecode = TypeCode.Int32;
				else if (uf.KHKType == Enumerations.KHKTypecode.KHKDecimal)
					uf.Typecode = TypeCode.Decimal;
				else if (uf.KHKType == Enumerations.KHKTypecode.KHKDatetime)
					uf.Typecode = TypeCode.DateTime;
				else if (uf.KHKType == Enumerations.KHKTypecode.KHKString)
					uf.Typecode = TypeCode.String;
				else
				{
					// An unknown type shows message 5072 with the class, field name and numeric
					// type, and the field is left out of FieldsList.
					_Params[0] = uf.Class; _Params[1] = uf.Name; _Params[2] = ((int)uf.KHKType).ToString();

					// Kein Zugriff auf UserField mit unbekanntem Datentyp
					Messages.ZeigeMeldung(5072, _Params);
					_Succes = false;
				}

			}
			catch
			{
				// Any error while reading the row shows message 5072 and returns a new empty
				// UserField that is not added to FieldsList.
				Messages.ZeigeMeldung(5072, "USysClassFields");
				_Succes = false;
				uf = new UserFeldes.UserField();
			}
			if (_Succes)
			{
				this.FieldsList.Add(uf);
			}
			return uf;
		}
		#endregion

		#region Method: SetUnvisibleUserFeld
		/// <summary>
		/// Prueft ob UserField-Visibility auf false gesetzt werden soll
		/// oder nicht.
		/// </summary>
		/// <param name="UserField">UserField-Name .</param>
		private void SetUnvisibleUserFeld(UserFeldes.UserField UserField)
		{
			// With no dialog list every field is visible. Otherwise only fields whose Name is in
			// the list by exact match are visible, so a list {A, B} makes field C invisible.
			if (this.FieldsList2Dialog == null)
			{
				UserField.Visible = true;
				return;
			}
			if (this.FieldsList2Dialog.Contains(UserField.Name))
			{
				UserField.Visible = true;
				return;
			}
			UserField.Visible = false;
		}
		#endregion

		#region Method: LoadTextBoxes
		/// <summary>
		/// Lädt die CheckBoxen auf das Form-Template.
		/// </summary>
		/// <param name="frmUserfield">Form-Template</param>
		/// <param name="ItemIndex">Bezeichnung der CheckBox</param>
		/// <param name="UserField">UserField - Instanz mit zugehörigem Feld.</param>
		private void LoadCheckBox(frmUserFelder frmUserfield, int ItemIndex, UserFeldes.UserField UserField)
		{
			// Only boolean fields get a check box, which is always enabled and shows unchecked
			// when the value is null. An ItemIndex outside 0 to 8 matches no branch and changes
			// nothing.
			if (UserField.KHKType != Enumerations.KHKTypecode.KHKBoll)
			{
				return;
			}
			if (ItemIndex == 0)
			{
				frmUserfield.lbl0.Text = UserField.Description;
				frmUserfield.checkBox0.Enabled = true;
				frmUserfield.checkBox0.Visible = true;
				frmUserfield.checkBox0.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 1)
			{
				frmUserfield.lbl1.Text = UserField.Description;
				frmUserfield.checkBox1.Enabled = true;
				frmUserfield.checkBox1.Visible = true;
				frmUserfield.checkBox1.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 2)
			{
				frmUserfield.lbl2.Text = UserField.Description;
				frmUserfield.checkBox2.Enabled = true;
				frmUserfield.checkBox2.Visible = true;
				frmUserfield.checkBox2.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 3)
			{
				frmUserfield.lbl3.Text = UserField.Description;
				frmUserfield.checkBox3.Enabled = true;
				frmUserfield.checkBox3.Visible = true;
				frmUserfield.checkBox3.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 4)
			{
				frmUserfield.lbl4.Text = UserField.Description;
				frmUserfield.checkBox4.Enabled = true;
				frmUserfield.checkBox4.Visible = true;
				frmUserfield.checkBox4.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 5)
			{
				frmUserfield.lbl5.Text = UserField.Description;
				frmUserfield.checkBox5.Enabled = true;
				frmUserfield.checkBox5.Visible = true;
				frmUserfield.checkBox5.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 6)
			{
				frmUserfield.lbl6.Text = UserField.Description;
				frmUserfield.checkBox6.Enabled = true;
				frmUserfield.checkBox6.Visible = true;
				frmUserfield.checkBox6.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 7)
			{
				frmUserfield.lbl7.Text = UserField.Description;
				frmUserfield.checkBox7.Enabled = true;
				frmUserfield.checkBox7.Visible = true;
				frmUserfield.checkBox7.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
			else if (ItemIndex == 8)
			{
				frmUserfield.lbl8.Text = UserField.Description;
				frmUserfield.checkBox8.Enabled = true;
				frmUserfield.checkBox8.Visible = true;
				frmUserfield.checkBox8.Checked = (UserField.Value != null) ? belnetor.MDE.Device.App.Tools.KHKBooleanToBool(UserField.Value) : false;
			}
		}
		/// <summary>
		/// Lädt die TextBoxen auf das Form-Template.
		/// </summary>
		/// <param name="frmUserfield">Form-Template</param>
		/// <param name="ItemIndex">Bezeichnung der Textbox</param>
		/// <param name="UserField">UserField - Instanz mit zugehörigem Feld.</param>
		private void LoadTextBoxes(frmUserFelder frmUserfield, int ItemIndex, UserFeldes.UserField UserField)
		{
			// Boolean fields and fields with a nonzero ComboBoxMode are left to the other loaders,
			// so each non-boolean field gets either a text box or a combo box.
			if (UserField.KHKType == Enumerations.KHKTypecode.KHKBoll)
			{
				return;
			}
			if (UserField.ComboBoxMode != 0)
			{
				return;
			}
			if (ItemIndex == 0)
			{
				frmUserfield.lbl0.Text = UserField.Description;
				// The current value is shown through ToString, so dates and decimals appear in the
				// device culture's format.
				frmUserfield.txt0.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				// Enabled follows Visible, and SetValues later reads only enabled text boxes.
				frmUserfield.txt0.Enabled = UserField.Visible;
				frmUserfield.txt0.Visible = true;
			}
			else if (ItemIndex == 1)
			{
				frmUserfield.lbl1.Text = UserField.Description;
				frmUserfield.txt1.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt1.Enabled = UserField.Visible;
				frmUserfield.txt1.Visible = true;
			}
			else if (ItemIndex == 2)
			{
				frmUserfield.lbl2.Text = UserField.Description;
				frmUserfield.txt2.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt2.Enabled = UserField.Visible;
				frmUserfield.txt2.Visible = true;
			}
			else if (ItemIndex == 3)
			{
				frmUserfield.lbl3.Text = UserField.Description;
				frmUserfield.txt3.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt3.Enabled = UserField.Visible;
				frmUserfield.txt3.Visible = true;
			}
			else if (ItemIndex == 4)
			{
				frmUserfield.lbl4.Text = UserField.Description;
				frmUserfield.txt4.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt4.Enabled = UserField.Visible;
				frmUserfield.txt4.Visible = true;
			}
			else if (ItemIndex == 5)
			{
				frmUserfield.lbl5.Text = UserField.Description;
				frmUserfield.txt5.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt5.Enabled = UserField.Visible;
				frmUserfield.txt5.Visible = true;
			}
			else if (ItemIndex == 6)
			{
				frmUserfield.lbl6.Text = UserField.Description;
				frmUserfield.txt6.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt6.Enabled = UserField.Visible;
				frmUserfield.txt6.Visible = true;
			}
			else if (ItemIndex == 7)
			{
				frmUserfield.lbl7.Text = UserField.Description;
				frmUserfield.txt7.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt7.Enabled = UserField.Visible;
				frmUserfield.txt7.Visible = true;
			}
			else if (ItemIndex == 8)
			{
				frmUserfield.lbl8.Text = UserField.Description;
				frmUserfield.txt8.Text = (UserField.Value != null) ? UserField.Value.ToString() : "";
				frmUserfield.txt8.Enabled = UserField.Visible;
				frmUserfield.txt8.Visible = true;
			}
		}
		/// <summary>
		/// Lädt die ComboBoxen auf das Form-Template.
		/// </summary>
		/// <param name="frmUserfield">Form-Template</param>
		/// <param name="ItemIndex">Bezeichnung der ComboBox</param>
		/// <param name="UserField">UserField - Instanz mit zugehörigem Feld.</param>
		private void LoadComboBoxes(frmUserFelder frmUserfield, int ItemIndex, UserFeldes.UserField UserField)
		{
			// Any nonzero ComboBoxMode gets a combo box, whatever the KHKType.
			if (UserField.ComboBoxMode == 0)
			{
				return;
			}

			if (ItemIndex == 0)
			{
				frmUserfield.lbl0.Text = UserField.Description;
				frmUserfield.cbo0.Enabled = UserField.Visible;
				frmUserfield.cbo0.Visible = true;
				// setValue2Combox fills the items and preselects the current value.
				this.setValue2Combox(frmUserfield.cbo0, UserField);
			}
			else if (ItemIndex == 1)
			{
				frmUserfield.lbl1.Text = UserField.Description;
				frmUserfield.cbo1.Enabled = UserField.Visible;
				frmUserfield.cbo1.Visible = true;
				this.setValue2Combox(frmUserfield.cbo1, UserField);
			}
			else if (ItemIndex == 2)
			{
				frmUserfield.lbl2.Text = UserField.Description;
				frmUserfield.cbo2.Enabled = UserField.Visible;
				frmUserfield.cbo2.Visible = true;
				this.setValue2Combox(frmUserfield.cbo2, UserField);
			}
			else if (ItemIndex == 3)
			{
				frmUserfield.lbl3.Text = UserField.Description;
				frmUserfield.cbo3.Enabled = UserField.Visible;
				frmUserfield.cbo3.Visible = true;
				this.setValue2Combox(frmUserfield.cbo3, UserField);
			}
			else if (ItemIndex == 4)
			{
				frmUserfield.lbl4.Text = UserField.Description;
				frmUserfield.cbo4.Enabled = UserField.Visible;
				frmUserfield.cbo4.Visible = true;
				this.setValue2Combox(frmUserfield.cbo4, UserField);
			}
			else if (ItemIndex == 5)
			{
				frmUserfield.lbl5.Text = UserField.Description;
				frmUserfield.cbo5.Enabled = UserField.Visible;
				frmUserfield.cbo5.Visible = true;
				this.setValue2Combox(frmUserfield.cbo5, UserField);
			}
			else if (ItemIndex == 6)
			{
				frmUserfield.lbl6.Text = UserField.Description;
				frmUserfield.cbo6.Enabled = UserField.Visible;
				frmUserfield.cbo6.Visible = true;
				this.setValue2Combox(frmUserfield.cbo6, UserField);
			}
			else if (ItemIndex == 7)
			{
				frmUserfield.lbl7.Text = UserField.Description;
				frmUserfield.cbo7.Enabled = UserField.Visible;
				frmUserfield.cbo7.Visible = true;
				this.setValue2Combox(frmUserfield.cbo7, UserField);
			}
			else if (ItemIndex == 8)
			{
				frmUserfield.lbl8.Text = UserField.Description;
				frmUserfield.cbo8.Enabled = UserField.Visible;
				frmUserfield.cbo8.Visible = true;
				this.setValue2Combox(frmUserfield.cbo8, UserField);
			}
		}
		/// <summary>
		/// Bindet den Wert fürs Anzeigen an die Combobox.
		/// </summary>
		/// <param name="cbo">ComboBox - Instanz</param>
		/// <param name="UserField">UserField - Instanz mit zugehörigem Feld.</param>
		private void setValue2Combox(ComboBox cbo, UserFeldes.UserField UserField)
		{
			// An empty source leaves the combo box with no items.
			if (UserField.ComboBoxSource == string.Empty)
			{
				return;
			}

			if (UserField.ComboBoxMode == 1)
			{
				// Mode 1 adds a blank entry first, then the semicolon-separated parts. For
				// example, "A;B;C" gives the items "", A, B and C, and a value of B selects index
				// 2. Without a match nothing is selected.
				string[] _items = UserField.ComboBoxSource.Split(';');

				cbo.Items.Add(string.Empty);
				for (int i = 0; i < _items.Length; i++)
				{
					cbo.Items.Add(_items[i]);
				}

				if (UserField.Value != null && UserField.Value.ToString() != string.Empty)
				{
					string _value = UserField.Value.ToString();
					for (int i = 0; i < cbo.Items.Count; i++)
					{
						if (cbo.Items[i].ToString() == _value)
						{
							cbo.SelectedIndex = i;
							break;
						}
					}
				}
			}
			else if (UserField.ComboBoxMode == 2)
			{
				// In mode 2, Tag holds the query result so getValueComboBox can read it later. Tag
				// stays null when the query returns no rows.
				cbo.Tag = null;

				// Reads group codes and names for the property named by ComboBoxSource and this
				// Mandant. The UNION adds one blank row, and all rows are ordered by Gruppe.
				string _sqlString = "select KHKGruppen.Gruppe,KHKGruppen.Bezeichnung from KHKGruppen inner join USysUserdefinedGroups on (KHKGruppen.Typ = USysUserdefinedGroups.ID) where USysUserdefinedGroups.Property = " + Tools.Str2Sql(UserField.ComboBoxSource) + " and KHKGruppen.Mandant = " + this._mandantID.ToString() +
									" UNION select '', '' order by KHKGruppen.Gruppe";
				DataTable _dt = _dBManager.GetDataTable(_sqlString, "KHKGruppen");

				if (_dt != null && _dt.Rows.Count > 0)
				{
					cbo.Tag = _dt;
					string _value = string.Empty;
					if (UserField.Value != null && UserField.Value.ToString() != string.Empty)
					{
						_value = UserField.Value.ToString();
					}
					int _SelectedIndex = -1;
					// Items are added in row order, so row index i equals item index i and can
					// serve as SelectedIndex. Only the Gruppe code is shown, not the Bezeichnung.
					// If several rows match, the last one wins.
					for (int i = 0; i < _dt.Rows.Count; i++)
					{
						string _item = (_dt.Rows[i].IsNull("Gruppe")) ? "" : (string)_dt.Rows[i]["Gruppe"];
						cbo.Items.Add(_item);
						// An empty value never matches, so no row is selected for a field without
						// a value.
						if (_value != string.Empty && _value == _item)
						{
							_SelectedIndex = i;
						}
					}
					if (_SelectedIndex != -1)
					{
						cbo.SelectedIndex = _SelectedIndex;
					}
				}
			}
		}
		#endregion

		#region Method: Contains
		/// <summary>
		/// Prueft ob ein UserField vorhanden ist.
		/// </summary>
		/// <param name="NameUserField">UserField-Name</param>
		/// <returns>bool</returns>
		internal bool Contains(string NameUserField)
		{
			UserFeldes.UserField uf;
			bool exist = false;

			// Linear, case-sensitive search on Name. Returns true at the first match and false for
			// an empty list.
			for (int i = 0; i < FieldsList.Count; i++)
			{
				uf = (UserFeldes.UserField)FieldsList[i];
				if (uf.Name == NameUserField)
				{
					exist = true;
					break;
				}
			}
			return exist;
		}
		#endregion

		#region Method: ResetUserFieldsForm
		/// <summary>
		/// Blendet das UserField Formular aus.
		/// </summary>
		/// <param name="frmUserfield">frmUserFelder - Instanz</param>
		private void ResetUserFieldsForm(frmUserFelder frmUserfield)
		{
			// Clears, disables and hides every text box and clears every label among the form's
			// top-level controls. Combo boxes and check boxes are left as they are.
			for (int i = 0; i < frmUserfield.Controls.Count; i++)
			{
				if (frmUserfield.Controls[i] is TextBox)
				{
					frmUserfield.Controls[i].Text = "";
					frmUserfield.Controls[i].Enabled = false;
					frmUserfield.Controls[i].Visible = false;
				}

				if (frmUserfield.Controls[i] is Label)
				{
					frmUserfield.Controls[i].Text = "";
				}
			}
		}
		#endregion

		#region Methods: SetValue/GetValue
		/// <summary>
		/// Setzt den Wert des UserField eines Artikels mit bestimmtem Namen (Spezifikation).
		/// </summary>
		/// <param name="NameUserFeld">Feldname</param>
		/// <param name="Value">neuer Wert</param>
		internal void SetValue(string NameUserFeld, object Value)
		{
			UserFeldes.UserField uf;
			// Only the first field with this exact Name is changed, and an unknown name does
			// nothing. A null Value leaves the field as it is. A value that fails conversion shows
			// message 5073, but the failure is not returned to the caller.
			for (int i = 0; i < FieldsList.Count; i++) // Position setzen
			{
				uf = (UserFeldes.UserField)FieldsList[i];
				if (uf.Name == NameUserFeld)
				{
					this.SetValues(uf, Value);
					return;
				}
			}
		}
		/// <summary>
		/// Gibt den Wert des userField zurück.
		/// </summary>
		/// <param name="NameUserField">Feldname.</param>
		/// <param name="NullZulassig">NULL zulässig.</param>
		/// <returns></returns>
		internal object GetValue(string NameUserField, bool NullZulassig)
		{
			UserFeldes.UserField uf;
			object value = null;
			// With NullZulassig the stored value is returned as is, possibly null. Without it, a
			// null value becomes a typed zero: boolean gives int 0, Int16 gives (short)0, Int32
			// gives 0, Decimal gives 0.0M, DateTime gives a DateTime with zero ticks and String
			// gives "". An unknown name returns null either way.
			for (int i = 0; i < FieldsList.Count; i++)
			{
				uf = (UserFeldes.UserField)FieldsList[i];
				if (uf.Name == NameUserField)
				{
					if (NullZulassig)
					{
						value = uf.Value;
						break;
					}
				}
				if (uf.Name == NameUserField && !NullZulassig)
				{
					// The boolean default is a boxed int, while a value stored through SetValues
					// is a short. The boxed type therefore depends on whether a value was ever
					// set.
					if (uf.KHKType == Enumerations.KHKTypecode.KHKBoll)
					{
						if (uf.Value == null)
						{
							value = 0;
							break;
						}
						else
						{
							value = uf.Value;
							break;
						}
					}
					if (uf.KHKType == Enumerations.KHKTypecode.KHKInt16)
					{
						if (uf.Value == null)
						{
							value = (short)0;
							break;
						}
						else
						{
							value = uf.Value;
							break;
						}
					}
					if (uf.KHKType == Enumerations.KHKTypecode.KHKInt32)
					{
						if (uf.Value == null)
						{
							value = 0;
							break;
						}
						else
						{
							value = uf.Value;
							break;
						}
					}
					if (uf.KHKType == Enumerations.KHKTypecode.KHKDecimal)
					{
						if (uf.Value == null)
						{
							value = 0.0M;
							break;
						}
						else
						{
							value = uf.Value;
							break;
						}
					}
					if (uf.KHKType == Enumerations.KHKTypecode.KHKDatetime)
					{
						if (uf.Value == null)
						{
							value = new DateTime(0);
							break;
						}
						else
						{
							value = uf.Value;
							break;
						}
					}
					if (uf.KHKType == Enumerations.KHKTypecode.KHKString)
					{
						if (uf.Value == null)
						{
							value = "";
							break;
						}
						else
						{
							value = uf.Value;
							break;
						}
					}
				}
			}
			return value;
		}
		#endregion

		#region Method: getValueComboBox
		/// <summary>
		/// Gibt den Wert der ComboBox zurück.
		/// </summary>
		/// <param name="uf">Userfield.</param>
		/// <param name="cbo">ComboBox.</param>
		/// <returns></returns>
		private string getValueComboBox(UserFeldes.UserField uf, ComboBox cbo)
		{
			string _out = string.Empty;
			// A null field yields an empty string.
			if (uf == null)
			{
				return _out;
			}
			// Modes 1 and 2 both return cbo.Text. In mode 2 the loop over the table in Tag only
			// confirms a matching Gruppe and leaves the text unchanged. Other modes return an
			// empty string.
			if (uf.ComboBoxMode == 1)
			{
				_out = cbo.Text;
			}
			else if (uf.ComboBoxMode == 2)
			{
				_out = cbo.Text;
				if (cbo.Tag != null)
				{
					DataTable _dt = (DataTable)cbo.Tag;
					for (int i = 0; i < _dt.Rows.Count; i++)
					{
						string _tmp = (_dt.Rows[i].IsNull("Gruppe")) ? "" : (string)_dt.Rows[i]["Gruppe"];
						if (_out == _tmp)
						{
							_out = _tmp;
							break;
						}
					}
				}
			}
			return _out;
		}
		#endregion

		#region Methods: SetValues
		/// <summary>
		/// Übernimmt die Eingaben des Formulars in die UserFields.
		/// </summary>
		/// <param name="frmUserfield">UserField - Instanz.</param>
		/// <param name="FieldsListeRef">UserField - Instanzliste.</param>
		private void SetValues(frmUserFelder frmUserfield, ArrayList FieldsListeRef)
		{
			UserFeldes.UserField uf;
			string _Value;
			// Each pass walks the nine text slots, then the combo slots, then the check boxes. A
			// failed text conversion shows the form again and, after OK, restarts the pass from
			// slot 0, so earlier slots are parsed again with their possibly edited text.
			bool _MustLoop = true;
			while (_MustLoop)
			{
				_MustLoop = false;
				// An enabled text box in slot i belongs to FieldsListeRef[i]. Empty or blank text
				// sets the value to null, which clears IsInitialize so the field drops out of both
				// SQL lists.
				if (frmUserfield.txt0.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[0];
					if (frmUserfield.txt0.Text.Trim() != "")
					{
						_Value = frmUserfield.txt0.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt0.SelectAll();
							frmUserfield.txt0.Focus();

							// ShowDialog reopens the same form with the user's entries intact,
							// because it is disposed only after this method returns.
							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								// After a non-OK close, message 5074 asks whether to discard the
								// input. Any answer but Yes restarts the pass, which reaches the
								// same failing entry and shows the form again.
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									// Yes reloads the fields from the database and replaces
									// FieldsList with new objects, so every value set during this
									// dialog is discarded.
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt1.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[1];
					if (frmUserfield.txt1.Text.Trim() != "")
					{
						_Value = frmUserfield.txt1.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt1.SelectAll();
							frmUserfield.txt1.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt2.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[2];
					if (frmUserfield.txt2.Text.Trim() != "")
					{
						_Value = frmUserfield.txt2.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt2.SelectAll();
							frmUserfield.txt2.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt3.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[3];
					if (frmUserfield.txt3.Text.Trim() != "")
					{
						_Value = frmUserfield.txt3.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt3.SelectAll();
							frmUserfield.txt3.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt4.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[4];
					if (frmUserfield.txt4.Text.Trim() != "")
					{
						_Value = frmUserfield.txt4.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt4.SelectAll();
							frmUserfield.txt4.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt5.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[5];
					if (frmUserfield.txt5.Text.Trim() != "")
					{
						_Value = frmUserfield.txt5.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt5.SelectAll();
							frmUserfield.txt5.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt6.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[6];
					if (frmUserfield.txt6.Text.Trim() != "")
					{
						_Value = frmUserfield.txt6.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt6.SelectAll();
							frmUserfield.txt6.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt7.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[7];
					if (frmUserfield.txt7.Text.Trim() != "")
					{
						_Value = frmUserfield.txt7.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt7.SelectAll();
							frmUserfield.txt7.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}
				if (frmUserfield.txt8.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[8];
					if (frmUserfield.txt8.Text.Trim() != "")
					{
						_Value = frmUserfield.txt8.Text.Trim();
						if (!this.SetValues(uf, _Value))
						{
							frmUserfield.txt8.SelectAll();
							frmUserfield.txt8.Focus();

							frmUserfield.ShowDialog();
							if (frmUserfield.DialogResult == DialogResult.OK)
							{
								_MustLoop = true;
								continue;
							}
							else
							{
								DialogResult _dlgResult = Messages.ZeigeMeldung(5074);

								if (_dlgResult != DialogResult.Yes)
								{
									_MustLoop = true;
									continue;
								}
								else
								{
									ReadUserFields(this._class, this._belegartKennzeichen, this._user);
									return;
								}
							}
						}
					}
					else
					{
						uf.Value = null;
					}
				}

				// A combo slot is read only when an item is selected. A conversion failure here
				// shows message 5073 but does not reopen the form.
				if (frmUserfield.cbo0.Enabled && frmUserfield.cbo0.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[0];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo0);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo1.Enabled && frmUserfield.cbo1.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[1];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo1);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo2.Enabled && frmUserfield.cbo2.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[2];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo2);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo3.Enabled && frmUserfield.cbo3.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[3];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo3);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo4.Enabled && frmUserfield.cbo4.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[4];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo4);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo5.Enabled && frmUserfield.cbo5.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[5];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo5);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo6.Enabled && frmUserfield.cbo6.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[6];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo6);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo7.Enabled && frmUserfield.cbo7.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[7];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo7);
					this.SetValues(uf, _Value);
				}
				if (frmUserfield.cbo8.Enabled && frmUserfield.cbo8.SelectedIndex != -1)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[8];
					_Value = this.getValueComboBox(uf, frmUserfield.cbo8);
					this.SetValues(uf, _Value);
				}

				// Each enabled check box writes its state through Tools.BoolToKHKbool, so an
				// unchecked box also stores a value and the field becomes initialized when that
				// value parses as Int16.
				if (frmUserfield.checkBox0.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[0];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox0.Checked));
				}
				if (frmUserfield.checkBox1.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[1];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox1.Checked));
				}
				if (frmUserfield.checkBox2.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[2];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox2.Checked));
				}
				if (frmUserfield.checkBox3.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[3];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox3.Checked));
				}
				if (frmUserfield.checkBox4.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[4];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox4.Checked));
				}
				if (frmUserfield.checkBox5.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[5];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox5.Checked));
				}
				if (frmUserfield.checkBox6.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[6];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox6.Checked));
				}
				if (frmUserfield.checkBox7.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[7];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox7.Checked));
				}
				if (frmUserfield.checkBox8.Enabled)
				{
					uf = (UserFeldes.UserField)FieldsListeRef[8];
					this.SetValues(uf, belnetor.MDE.Device.App.Tools.BoolToKHKbool(frmUserfield.checkBox8.Checked));
				}
			}
		}

		/// <summary>
		/// Setzt den Wert Value für ein bestimmtes UserField.
		/// </summary>
		/// <param name="UserField">UserField - Instanz.</param>
		/// <param name="Value">globales Object</param>
		private bool SetValues(UserFeldes.UserField UserField, object Value)
		{
			string[] _params = new string[2];
			string _ValueTmp;
			bool _Success = true;

			// A null input leaves the field unchanged and counts as success.
			if (Value == null)
			{
				return _Success;
			}
			try
			{
				// Value is replaced only after a successful conversion, so a failure keeps the
				// previous value. Type codes other than the five below leave the field unchanged
				// and return true.
				if (UserField.Typecode == TypeCode.Int16)
				{
					// Int16.Parse and Int32.Parse use the current culture. Text such as "12.5", or
					// "70000" for an Int16 field, throws and is reported below.
					UserField.Value = Int16.Parse(Value.ToString());
				}
				else if (UserField.Typecode == TypeCode.Int32)
				{
					UserField.Value = Int32.Parse(Value.ToString());
				}
				else if (UserField.Typecode == TypeCode.Decimal)
				{
					// Tools.ChangeDecimalSeparator is applied before Convert.ToDecimal. Results
					// outside plus or minus 922337203685477.5807 are rejected by the throw and
					// reported like a parse error.
					decimal _dec = Convert.ToDecimal(Tools.ChangeDecimalSeparator(Value.ToString()));
					if (_dec < -922337203685477.5808M || _dec > 922337203685477.5807M)
					{
						throw (new Exception("Ungultige Eingabe!"));
					}
					UserField.Value = _dec;
				}
				else if (UserField.Typecode == TypeCode.DateTime)
				{
					// DateTime.Parse reads the text in the current culture's date format.
					UserField.Value = DateTime.Parse(Value.ToString());
				}
				else if (UserField.Typecode == TypeCode.String)
				{
					_ValueTmp = Value.ToString();
					// Longer text is cut to Size characters, so Size 5 turns "ABCDEFG" into
					// "ABCDE".
					if (_ValueTmp.Length > UserField.Size)
					{
						UserField.Value = _ValueTmp.Substring(0, UserField.Size);
					}
					else
					{
						UserField.Value = _ValueTmp;
					}
				}
			}
			catch
			{
				// Any failure shows message 5073 with the raw input and the field description and
				// returns false. The form-based SetValues then shows the form again.
				_Success = false;
				_params[0] = Value.ToString(); _params[1] = UserField.Description;

				Messages.ZeigeMeldung(5073, _params);
			}
			return _Success;
		}
		#endregion

		#endregion

	}
	#endregion
}
