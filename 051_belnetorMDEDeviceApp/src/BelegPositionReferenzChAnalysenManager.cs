/*
 * Fetches an article's analysis characteristics through GetDataSetFromPublisher and, when the
 * document has a recipient, that account's tolerances with recorded charge measurements, into two
 * public DataTables. It then walks the charge references of a position's first reference and, for
 * each with a positive quantity, copies the analyses captured for the first-entered charge or
 * opens a dialog to enter them. The dialog is handed dtArtikelAnalysen, so GetArtikelAnalysen must
 * succeed first. ValidateCharge reads dtChargeAnalysen, which keeps whatever an earlier
 * GetChargeAnalysen call loaded. The session's current document holds the first-entry charge and
 * its analysis list: OpenArtikelAnalysenForm sets that list once and copyAnalysenMerkmale reads
 * it.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Windows.Forms;


namespace belnetor.MDE.Device.App
{
	/// <summary>
    /// Methoden zum Lesen & einspeichern der Analysen einer Charge
	/// </summary>
	class BelegPositionReferenzChAnalysenManager
	{
		#region members
		/// <summary>
		/// Datenbankmanager
		/// </summary>
		DBManager				_dbManager;
		/// <summary>
		/// aktuelle Session
		/// </summary>
		Session					_sesion;
		/// <summary>
		/// aktuelle Belegposition
		/// </summary>
		BelegPosition			_belPos;
		/// <summary>
		/// Supplies the Grundlage lookup used while building the article query.
		/// </summary>
		Tools					_tools;
		/// <summary>
		/// aktueller Mandant
		/// </summary>
		Int16					_mandantID;
		Konfigurator			_konfigurator;
        /// <summary>
        /// abaArtikelAnalysenMerkmale
        /// </summary>
        public DataTable dtArtikelAnalysen;
        /// <summary>
        /// abaArtikelAnalysenMerkmaleKto + abaChargenAnalysen
        /// </summary>
        public DataTable dtChargeAnalysen;
		#endregion

		#region constructors
		/// <summary>
		/// The configurator is taken from the database manager rather than passed in.
		/// </summary>
		public BelegPositionReferenzChAnalysenManager(DBManager dbManager,Session sesion,BelegPosition belPos, Tools tools, Int16 mandant)
		{
			_dbManager		= dbManager;
			_sesion			= sesion;
			_belPos			= belPos;
			_tools			= tools;
			_mandantID		= mandant;
			_konfigurator	= dbManager.Konfiguration;
		}

		#endregion

		#region methods

		/// <summary>
		/// Handles every charge reference with a positive quantity, whether new or existing, and
		/// returns false only when a table could not be fetched.
		/// </summary>
		public bool SetArtikelAnalysen2ChargePosition(BelegPosition pos)
		{
			bool result = true;

			// Charge analyses are fetched only when the document has a recipient; a false result
			// from either fetch returns before any dialog opens.
			result = GetArtikelAnalysen(pos.Artikelnummer);
			if (result && pos.ParentBeleg.Empfaenger != string.Empty)
			{
				result = GetChargeAnalysen(pos.ParentBeleg.Empfaenger, pos.Artikelnummer);
			}
			if (!result)
			{
				return result;
			}
			// Only the first reference of the position is processed, so the list must hold at
			// least one entry here.
			BelegPositionReferenz belPosRef = pos.BelPosReferenzListe[0];

			for (int i = 0; i < belPosRef.BelPosReferenzChListe.Count; i++)
			{
				BelegPositionReferenzCh belPosRefCH = belPosRef.BelPosReferenzChListe[i];

				// References with zero or negative quantity get no analyses.
				if (belPosRefCH.Menge <= 0)
				{
					continue;
				}

				// Analyses are copied instead of asked for only when the document type keeps the
				// first-entry charge, ChargenAnalysenBeibehalten is 1, this reference carries that
				// same non-empty charge and a non-empty analysis list for it already exists; in
				// every other case the dialog opens.
				if (_sesion.aktuellerBeleg.Belegart.IstErsteingabeChargeBeibehalten && 
					_sesion.aktuellerBeleg.Belegart.ChargenAnalysenBeibehalten == 1 &&
					_sesion.aktuellerBeleg.ErsteingabeCharge != string.Empty &&
					_sesion.aktuellerBeleg.ErsteingabeCharge == belPosRefCH.Charge &&
					_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList != null &&
					_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList.Count > 0)
				{
					copyAnalysenMerkmale(belPosRefCH.Charge,belPosRefCH);
					continue;
				}

				// Open Form für Soll/Istwert bzw. ToleranzMin/Max
				OpenArtikelAnalysenForm(belPosRefCH);
			}

			return result;
		}
		/// <summary>
		/// Same flow as SetArtikelAnalysen2ChargePosition, but limited to references marked as new
		/// charges.
		/// </summary>
		public bool SetArtikelAnalysen2NeuCharge(BelegPosition pos)
		{
			bool result = true;

			result = GetArtikelAnalysen(pos.Artikelnummer);
			if (result && pos.ParentBeleg.Empfaenger != string.Empty)
			{
				result = GetChargeAnalysen(pos.ParentBeleg.Empfaenger, pos.Artikelnummer);
			}
			if (!result)
			{
				return result;
			}
			BelegPositionReferenz belPosRef = pos.BelPosReferenzListe[0];

			for (int i = 0; i < belPosRef.BelPosReferenzChListe.Count; i++)
			{
				BelegPositionReferenzCh belPosRefCH = belPosRef.BelPosReferenzChListe[i];

				if (belPosRefCH.Menge <= 0)
				{
					continue;
				}

				// Existing charges are left alone; only references with IstNeuCharge receive
				// analyses here.
				if (!belPosRefCH.IstNeuCharge)
				{
					continue;
				}


				if (_sesion.aktuellerBeleg.Belegart.IstErsteingabeChargeBeibehalten && 
					_sesion.aktuellerBeleg.Belegart.ChargenAnalysenBeibehalten == 1 &&
					_sesion.aktuellerBeleg.ErsteingabeCharge != string.Empty &&
					_sesion.aktuellerBeleg.ErsteingabeCharge == belPosRefCH.Charge &&
					_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList != null &&
					_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList.Count > 0)
				{
					copyAnalysenMerkmale(belPosRefCH.Charge, belPosRefCH);
					continue;
				}

				// Open Form für Soll/Istwert bzw. ToleranzMin/Max
				OpenArtikelAnalysenForm(belPosRefCH);
			}

			return result;
		}
		public bool GetArtikelAnalysen(string artikelnummer)
		{
			bool result = true;
			string query = getQuery2ArtikelAnalysenMerkmale(artikelnummer);
			DataSet ds = null;

			// The wait cursor covers the remote fetch; a null DataSet shows message 5208, returns
			// false and leaves dtArtikelAnalysen as it was.
			Cursor.Current = Cursors.WaitCursor;
			ds = _dbManager.GetDataSetFromPublisher(query, "abaArtikelAnalysenMerkmale");
			Cursor.Current = Cursors.Default;

			if (ds != null)
			{
				dtArtikelAnalysen = ds.Tables[0];
			}
			else
			{
				Messages.ZeigeMeldung(5208);
				result = false;
			}

			return result;
		}
		public bool GetChargeAnalysen(string kto,string artikelnummer)
		{
			bool result = true;
			string query = getQuery2ArtikelChargeAnalysenMerkmale(kto, artikelnummer);
			DataSet ds = null;


			// No wait cursor is set for this fetch; the cursor is only reset to the default
			// afterwards.
			ds = _dbManager.GetDataSetFromPublisher(query, "abaArtikelAnalysenMerkmaleKto");
			
			Cursor.Current = Cursors.Default;

			if (ds != null)
			{
				dtChargeAnalysen = ds.Tables[0];
			}
			else
			{
				Messages.ZeigeMeldung(5208);
				result = false;
			}

			return result;
		}

		/// <summary>
		/// Returns true when no customer tolerances are loaded; otherwise checks each row for this
		/// charge that has a non-zero measured value and returns false at the first one outside its
		/// limits.
		/// </summary>
		public bool ValidateCharge(string charge)
		{
			bool valid = true;

			if (dtChargeAnalysen == null)
			{
				return valid;
			}
			if (dtChargeAnalysen.Rows.Count == 0)
			{
				return valid;
			}
			for (int i = 0; i < dtChargeAnalysen.Rows.Count; i++)
			{
				if (dtChargeAnalysen.Rows[i].IsNull("Charge"))
				{
					continue;
				}
				if ((string)dtChargeAnalysen.Rows[i]["Charge"] == string.Empty)
				{
					continue;
				}
				// Only the stored charge is trimmed, so a caller passing " A1" never matches a row
				// holding "A1".
				if (dtChargeAnalysen.Rows[i]["Charge"].ToString().Trim() != charge)
				{
					continue;
				}
				if (dtChargeAnalysen.Rows[i].IsNull("IstWertNum"))
				{
					continue;
				}
				if ((decimal)dtChargeAnalysen.Rows[i]["IstWertNum"] == 0)
				{
					continue;
				}
				decimal istWert = (decimal)dtChargeAnalysen.Rows[i]["IstWertNum"];
				decimal min = dtChargeAnalysen.Rows[i].IsNull("ToleranzAbsolutMinNum") ? 0 : (decimal)dtChargeAnalysen.Rows[i]["ToleranzAbsolutMinNum"];
				decimal max = dtChargeAnalysen.Rows[i].IsNull("ToleranzAbsolutMaxNum") ? 0 : (decimal)dtChargeAnalysen.Rows[i]["ToleranzAbsolutMaxNum"];
				// A row without a minimum, or with a minimum of zero, has no lower limit; a row
				// with neither limit is skipped. Example: min 0, max 5, measured 9 is not
				// valid.
				if (min == 0 && max == 0)
				{
					continue;
				}
				// Example: min 2, max 5, measured 1.5 fails here; measured 4 passes both checks.
				if (min != 0 && istWert < min)
				{
					valid = false;
					break;
				}
				if (istWert > max && max != 0)
				{
					valid = false;
					break;
				}
			}
			return valid;
		}
		/// <summary>
		/// Adds one analysis to the reference for each entry in the document's first-entry list,
		/// carrying over target value, limits, decimal places and measured value; the guards repeat
		/// the caller's checks so the method can be called on its own.
		/// </summary>
		void copyAnalysenMerkmale(string charge,BelegPositionReferenzCh posRefCh)
		{
			if (string.IsNullOrEmpty(_sesion.aktuellerBeleg.ErsteingabeCharge))
			{ 
				return;
			}

			if (charge != _sesion.aktuellerBeleg.ErsteingabeCharge)
			{
				return;
			}

			if (_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList == null)
			{
				return;
			}
			for (int i = 0; i < _sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList.Count; i++)
			{
				BelegPositionReferenzChAnalysen ana = _sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList[i];

				posRefCh.NewBelPosRefChAnalysen(ana.MerkmalID, ana.Bezeichnung, ana.SollwertNum,
											 ana.ToleranzAbsolutMinNum, ana.ToleranzAbsolutMaxNum,
											 ana.Nks, ana.IstwertNum);
			}

		}
		#region Querry-Methods
		/// <summary>
		/// Methode zur Rückgabe des SqlQuerrys für das holen der Artikel-Analysen
		/// </summary>
		/// <param name="artikelnummer"></param>
		/// <returns></returns>
		string getQuery2ArtikelAnalysenMerkmale(string artikelnummer)
		{
			string adressnummer = string.Empty;
			string query;
			
			// Grundlage 1006 is looked up when building the article query.
			Structurs.Grundlage gr = _tools.Grundlage(1006);
			
			if (gr.Exist)
			{
				Structurs.Grundlage gr2 = _tools.Grundlage(1006);
				adressnummer = gr2.Wert;
			}

			// Selects the tenant's characteristics for the article that have MDE set to -1, joined
			// to abaAnalysenMerkmale for the name, group and decimal places; the article number
			// passes through Tools.Str2Sql.
			query =	@"SELECT 
                    abaArtikelAnalysenMerkmale.Mandant
                    ,abaArtikelAnalysenMerkmale.MerkmalID
                    ,abaAnalysenMerkmale.Bezeichnung
                    ,abaAnalysenMerkmale.MerkmalGruppe
                    ,abaArtikelAnalysenMerkmale.SollWertNum
                    ,abaArtikelAnalysenMerkmale.ToleranzAbsolutMinNum
                    ,abaArtikelAnalysenMerkmale.ToleranzAbsolutMaxNum
                    ,abaAnalysenMerkmale.Nks 
                    FROM 
                    abaArtikelAnalysenMerkmale 
                    INNER JOIN abaAnalysenMerkmale ON 
                    (abaArtikelAnalysenMerkmale.Mandant = abaAnalysenMerkmale.Mandant 
					AND abaArtikelAnalysenMerkmale.MerkmalID = abaAnalysenMerkmale.MerkmalID) 
                    WHERE 
                    abaArtikelAnalysenMerkmale.Mandant = " + _mandantID.ToString() + 
                    @" AND abaArtikelAnalysenMerkmale.Artikelnummer = " + Tools.Str2Sql(artikelnummer) +
                    @" AND abaArtikelAnalysenMerkmale.MDE = " + (-1).ToString();


			return query;
		}
		string getQuery2ArtikelChargeAnalysenMerkmale(string kto,string artikelnummer)
		{
			// Reads the account's per-characteristic tolerances, left-joined through the article
			// characteristics to recorded charge analyses, so each row carries the Charge and
			// IstWertNum that ValidateCharge compares against the limits.
			string query =	@"SELECT 
							abaArtikelAnalysenMerkmaleKto.MerkmalID 
							,abaArtikelAnalysenMerkmaleKto.Kto
                            ,abaArtikelAnalysenMerkmaleKto.ToleranzAbsolutMinNum
                            ,abaArtikelAnalysenMerkmaleKto.ToleranzAbsolutMaxNum
							,abaChargenAnalysen.Charge
							,abaChargenAnalysen.IstWertNum

							FROM abaArtikelAnalysenMerkmaleKto 

							LEFT JOIN abaArtikelAnalysenMerkmale 
							ON     (abaArtikelAnalysenMerkmaleKto.Mandant				= abaArtikelAnalysenMerkmale.Mandant
					    	 AND    abaArtikelAnalysenMerkmaleKto.Artikelnummer			= abaArtikelAnalysenMerkmale.Artikelnummer 
						     AND    abaArtikelAnalysenMerkmaleKto.MerkmalID				= abaArtikelAnalysenMerkmale.MerkmalID) 

							LEFT JOIN abaChargenAnalysen
							ON      (abaArtikelAnalysenMerkmale.Mandant					= abaChargenAnalysen.Mandant
							AND     abaArtikelAnalysenMerkmale.Artikelnummer			= abaChargenAnalysen.Artikelnummer 
							AND     abaArtikelAnalysenMerkmale.MerkmalID				= abaChargenAnalysen.MerkmalID)

							WHERE    abaArtikelAnalysenMerkmaleKto.Mandant	= " + _mandantID.ToString() +
							" AND     abaArtikelAnalysenMerkmaleKto.Artikelnummer =  " + Tools.Str2Sql(artikelnummer) +
							" AND     abaArtikelAnalysenMerkmaleKto.Kto =  " + Tools.Str2Sql(kto) +
							@" AND abaArtikelAnalysenMerkmale.MDE = " + (-1).ToString() + 
							@" AND (IstWertNum IS NOT NULL OR IstWertNum <> 0)";

							return query;
		}
		#endregion
		#region Öffnen OpenArtikelAnalysenForm
		/// <summary>
		/// öffnet form zum Eingeben der analysen-werte
		/// </summary>
		/// <param name="belPosRefCH"></param>
		public void OpenArtikelAnalysenForm(BelegPositionReferenzCh belPosRefCH)
		{
			// The dialog gets the article characteristics table and the charge reference;
			// ShowDialog blocks until it closes.
			frmBelPosChargenAnalysen frmchargenanalysen = new frmBelPosChargenAnalysen(_dbManager, _sesion, _belPos,belPosRefCH,dtArtikelAnalysen);
			frmchargenanalysen.Text = "Charge Analysen '" + belPosRefCH.Charge + "'";
			frmchargenanalysen.ShowDialog();

			// After the first dialog for the first-entry charge produces analyses, they are stored
			// on the document once, so later positions with the same charge take the copy path
			// instead of reopening the dialog; an existing stored list is never replaced.
			if (_sesion.aktuellerBeleg.Belegart.IstErsteingabeChargeBeibehalten && 
				!string.IsNullOrEmpty(_sesion.aktuellerBeleg.ErsteingabeCharge) &&
				_sesion.aktuellerBeleg.ErsteingabeCharge == belPosRefCH.Charge &&
				belPosRefCH.BelegPositionReferenzChAnalysenList != null &&
				belPosRefCH.BelegPositionReferenzChAnalysenList.Count > 0 &&
				_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList == null)
			{
				_sesion.aktuellerBeleg.ErsteingabeBelegPositionReferenzChAnalysenList = belPosRefCH.BelegPositionReferenzChAnalysenList;
			}
		}
		#endregion
		#endregion

	}
}
