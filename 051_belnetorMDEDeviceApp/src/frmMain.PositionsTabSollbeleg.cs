/*
 * Fills the position tab of the main form for target documents (Sollbeleg) and for
 * direct-production progress confirmation. For target documents it shows the next suggested target
 * position or the target behind a recorded line, with its article text, remaining quantity,
 * batches, remaining colli and a proposed storage place. fillBelPosTab2SollBeleg is the central
 * path: it branches to the pallet-picking variant or asks _session.Sollbeleg for a suggestion,
 * writes the info lines, fills the colli fields, unlocks the previous suggestion and then stores
 * the new one in _aktuelleBelegPositionSoll. That field is shared state, and the unlock overloads
 * read it, so it must still hold the old suggestion when they run. Unlocking only happens online,
 * for a target document type whose lock mode is automatic locking.
 */
using belnetor.MDE.Shared;
using belnetor.Waage.Core;
using Microsoft.WindowsCE.Forms;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
  /// <summary>
  /// Zusammenfassung für frmMain.
  /// </summary>
  public partial class frmMain : System.Windows.Forms.Form
	{

		#region private Member

		/// <summary>
		/// Releases the lock on the current suggestion _aktuelleBelegPositionSoll after the
		/// recorded line istPos, unless istPos belongs to that same target position.
		/// </summary>
		private void vorgeschlageneSollPositionEntschperren(BelegPosition istPos)
		{
			// sperremodus
			if (!_dbManager.Konfiguration.Settings.Online ||
				_session == null ||
				_session.aktuellerBeleg == null ||
				!_session.aktuellerBeleg.Belegart.IstSollBeleg ||
				_session.aktuellerBeleg.Belegart.SollbelegSperrModus != (int)Sollbeleg.EnumSollbelegSperrmodus.automatische_Sperrung)
			{
				// Offline, without a current target document, or in any lock mode other than
				// automatic locking, nothing is unlocked.
				return;
			}

			if (istPos == null)
			{
				return;
			}

			// With no current suggestion, the flag stays false and nothing is unlocked.
			bool entschperren = false;
			// zusatzbedingung
			if (_aktuelleBelegPositionSoll == null)
			{
				entschperren = false;
			}
			else
			{
				// A recorded line without a target reference did not use the suggestion. Its lock
				// is released only while IstSollPositionGescannt returns 0 for it.
				if (istPos.ReferenzBelegPositionSoll == null && _aktuelleBelegPositionSoll != null)
				{
					if (_session.aktuellerBeleg.IstSollPositionGescannt(_aktuelleBelegPositionSoll) == 0)
					{
						entschperren = true;
					}
				}
				else if (istPos.ReferenzBelegPositionSoll == null && _aktuelleBelegPositionSoll == null)
				{
					entschperren = false;
				}
				else if (istPos.ReferenzBelegPositionSoll.ReferenzBelegPositionSoll != null &&
					_aktuelleBelegPositionSoll != null)
				{
					// The suggestion is compared by MdeBelPosID with the reference of istPos's
					// reference. A match keeps the lock. If istPos has a reference that has no
					// reference of its own, no branch applies and the lock stays.
					if (istPos.ReferenzBelegPositionSoll.ReferenzBelegPositionSoll.MdeBelPosID == _aktuelleBelegPositionSoll.MdeBelPosID)
					{
						entschperren = false;
					}
					else
					{
						if (_session.aktuellerBeleg.IstSollPositionGescannt(_aktuelleBelegPositionSoll)  == 0)
						{
							entschperren = true;
						}
					}
				}
			}

			if (entschperren)
			{
				// Saves the cursor, shows the wait cursor while the unlock call runs, then
				// restores it.
				Cursor cursor = Cursor.Current;
				Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				// The unlock is identified by this device's machine ID and client, the target
				// document's machine, session and document IDs, and the position's MdeBelPosID and
				// MdeBelPosStID.
				_session.Sollbeleg.PositionEntschperren(_konfigurator.MachineID, _mandant.MandantID, _session.Sollbeleg.MachineID, _session.Sollbeleg.SessionID, _session.Sollbeleg.MdeBelID, _aktuelleBelegPositionSoll.MdeBelPosID, _aktuelleBelegPositionSoll.MdeBelPosStID);
				Cursor.Current = cursor;
			}
		}

		/// <summary>
		/// Releases the lock on alteSollPosition when the suggestion moves to newSollPosition.
		/// fillBelPosTab2SollBeleg calls it before it overwrites _aktuelleBelegPositionSoll.
		/// Example: old ID 5, new ID 7, old unscanned unlocks 5. Old 5 and new 5 do nothing.
		/// </summary>
		private void vorgeschlageneSollPositionEntschperren(BelegPosition alteSollPosition, BelegPosition newSollPosition)
		{
			// sperremodus
			if (!_dbManager.Konfiguration.Settings.Online ||
				_session == null ||
				_session.aktuellerBeleg == null ||
				!_session.aktuellerBeleg.Belegart.IstSollBeleg ||
				_session.aktuellerBeleg.Belegart.SollbelegSperrModus != (int)Sollbeleg.EnumSollbelegSperrmodus.automatische_Sperrung ||
				alteSollPosition == null || newSollPosition == null)
			{
				// Besides the mode checks shared with the other overloads, a null old or new
				// position also ends the call.
				return;
			}

			bool entschperren = false;
			// zusatzbedingung
			if (alteSollPosition.MdeBelPosID == newSollPosition.MdeBelPosID)
			{
				entschperren = false;
			}
			else
			{
				if (alteSollPosition.MdeBelPosID != newSollPosition.MdeBelPosID)
				{
					// Only an old position without any scanned quantity is released, so work
					// already started on it keeps it locked.
					if (_session.aktuellerBeleg.IstSollPositionGescannt(alteSollPosition) == 0)
					{
						entschperren = true;
					}
				}
			}

			if (entschperren)
			{
				Cursor cursor = Cursor.Current;
				Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				_session.Sollbeleg.PositionEntschperren(_konfigurator.MachineID, _mandant.MandantID, _session.Sollbeleg.MachineID, _session.Sollbeleg.SessionID, _session.Sollbeleg.MdeBelID, alteSollPosition.MdeBelPosID, alteSollPosition.MdeBelPosStID);
				Cursor.Current = cursor;
			}
		}
		
		/// <summary>
		/// Releases the lock on the current suggestion without comparing it to anything, as long as
		/// IstSollPositionGescannt returns 0 for it.
		/// </summary>
		private void vorgeschlageneSollPositionEntschperren()
		{
			// sperremodus
			if (!_dbManager.Konfiguration.Settings.Online ||
				_session == null ||
				_session.aktuellerBeleg == null ||
				!_session.aktuellerBeleg.Belegart.IstSollBeleg ||
				_session.aktuellerBeleg.Belegart.SollbelegSperrModus != (int)Sollbeleg.EnumSollbelegSperrmodus.automatische_Sperrung)
			{
				return;
			}

			bool entschperren = false;
			// zusatzbedingung
			if (_aktuelleBelegPositionSoll == null)
			{
				// A null suggestion has nothing to unlock.
				return;
			}
			else
			{
				if (_session.aktuellerBeleg.IstSollPositionGescannt(_aktuelleBelegPositionSoll) == 0)
				{
					entschperren = true;
				}
			}

			if (entschperren)
			{
				Cursor cursor = Cursor.Current;
				Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				_session.Sollbeleg.PositionEntschperren(_konfigurator.MachineID, _mandant.MandantID, _session.Sollbeleg.MachineID, _session.Sollbeleg.SessionID, _session.Sollbeleg.MdeBelID, _aktuelleBelegPositionSoll.MdeBelPosID, _aktuelleBelegPositionSoll.MdeBelPosStID);
				Cursor.Current = cursor;
			}
		}

		/// <summary>
		/// Copies the panel colour onto the position labels so they match the panel after it is
		/// tinted with a position colour. Does nothing while the panel is hidden.
		/// </summary>
		private void setPositionLabelBackColor()
		{
			if (!this.panelBelegPosition.Visible)
			{
				return;
			}
			lblPosLagerplatz.BackColor = panelBelegPosition.BackColor;
			lblPosArtikel.BackColor = panelBelegPosition.BackColor;
			lblPosMenge.BackColor = panelBelegPosition.BackColor;
			lblPosMengeneinheit.BackColor = panelBelegPosition.BackColor;
			lblPosRestMenge.BackColor = panelBelegPosition.BackColor;
			lblPosStatustext.BackColor = panelBelegPosition.BackColor;
			lblPosBelegPosMege.BackColor = panelBelegPosition.BackColor;
			lblPosSpeicherStatus.BackColor = panelBelegPosition.BackColor;
		}

		/// <summary>
		/// Reads one article master value for an article and variant. The SQL column expression
		/// comes from the document type's ArtikelStammFeldAnzeigeUnterBezeichnung2 setting. Returns
		/// empty when that setting is empty, the query gives no table or no row, or reading fails.
		/// </summary>
		private string getArtikelStammFeldAnzeigeUnterBezeichnung2(string artikelnummer, int auspraegungID)
    {
			string result = string.Empty;

			if (_session.aktuellerBeleg.Belegart.ArtikelStammFeldAnzeigeUnterBezeichnung2 == string.Empty)
      {
				return result;
      }

			string askSql = string.Empty;
			DataTable dt = null;

			// The configured expression is inserted as given, and the article number passes
			// through Tools.Str2Sql. The WHERE filter on KHKArtikelVarianten.AuspraegungID means a
			// row only comes back when a variant row with exactly that ID exists.
			askSql = "SELECT " + _session.aktuellerBeleg.Belegart.ArtikelStammFeldAnzeigeUnterBezeichnung2 +
				" FROM KHKArtikel " +
				" LEFT JOIN KHKArtikelVarianten ON(KHKArtikel.Artikelnummer = KHKArtikelVarianten.Artikelnummer AND KHKArtikel.Mandant = KHKArtikelVarianten.Mandant)" +
				" WHERE KHKArtikel.Artikelnummer = " + Tools.Str2Sql(artikelnummer) +
				" AND KHKArtikel.Mandant = " + _mandant.MandantID.ToString() +
				" AND KHKArtikelVarianten.AuspraegungID = " + auspraegungID.ToString();
			// Online the query goes to the publisher database, offline to the local CE database,
			// so the configured column has to be readable in both.
			if (_konfigurator.Settings.Online)
			{
				dt = _dbManager.GetDataTableFromPublisher(askSql, "KHKArtikel");
			}
			else
			{
				dt = _dbManager.getDataTableFromCE(askSql, "KHKArtikel");
			}

			if (dt == null)
			{
				return result;
			}

			if (dt.Rows.Count == 0)
			{
				return result;
			}

			try
			{
				// Only the first column of the first row is used, and a database null becomes an
				// empty string.
				result = dt.Rows[0].IsNull(0) ? string.Empty : dt.Rows[0][0].ToString();
			}
			catch (Exception ex)
			{
				Log.Save(ex.Message + " \n" + ex.StackTrace);
				result = string.Empty;
			}

			return result;
		}

		private string InfoAnzeigeUnterBezeichnung2(BelegPosition belPos)
		{
			if (_session == null)
			{
				return string.Empty;
			}

			if (_session.aktuellerBeleg == null)
			{
				return string.Empty;
			}

			if (belPos == null)
			{
				return string.Empty;
			}

			string result = string.Empty;

			SqlParameter parInfoText = new SqlParameter("@InfoUnterBezeichnung2", System.Data.SqlDbType.VarChar);
			parInfoText.Value = string.Empty;

			executeEvents(belPos, "InfoAnzeigeUnterBezeichnung2", parInfoText);
			if (parInfoText != null && parInfoText.Value != null)
			{
				result = (string)parInfoText.Value;
			}

			return result;
		}

		/// <summary>
		/// Joins the batch numbers of pos with commas. For example, batches A and B give "A,B". A
		/// null position or an empty list gives an empty string.
		/// </summary>
		private string getBelegPositionChargenAnzeigeUnterBezeichnung2(BelegPosition pos)
		{
			string result = string.Empty;

			if (pos == null)
			{
				return result;
			}

			for (int i = 0; i < pos.ChargenListe.Count; i++)
			{
				if (result == string.Empty)
				{
					result = pos.ChargenListe[i].Charge;
				}
				else
				{
					result = result + "," + pos.ChargenListe[i].Charge;
				}
			}

			return result;
		}

		/// <summary>
		/// For direct-production progress confirmation on a non-target document with a production
		/// resource position, it shows the next open production line. It only acts when no recorded
		/// line is passed in.
		/// </summary>
		private void fillBelPosTab2DirektProduction(BelegPosition belPos)
		{
			// keine Onlineproduktion
			if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus != (int)Sollbeleg.EnumSollbelegOnlineProduktionModus.FortschrittbestätigunDirektproduktion)
			{
				return;
			}
			// keine Sollbeleg
			if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return;
			}
			if (_session.Direktproduktion == null)
			{
				return;
			}
			// keine Fertigungsposition
			if (_session.aktuellerBeleg.ResourcePosition == null)
			{
				return;
			}

			if (belPos == null)
			{
				// A result of 0 means no open line, and the tab is left as it is.
				int belPosId = _session.Direktproduktion.GetOfneneBelPosId(_session.aktuellerBeleg.ResourcePosition);
				if (belPosId == 0)
				{
					return;
				}
				string artikelnummer = string.Empty;
				int auspraegungsId = 0;
				string artikelBezeichnung1 = string.Empty;
				double umrechnungMenge = 0.0;
				decimal artikelMenge = 0.0m;
				string mengenEinheit = string.Empty;
				short artikelMengenNachkommaStellen = 0;
				int ausschussLagerID = 0;

			
				_session.Direktproduktion.GetOfnenePositionDaten(belPosId, out artikelnummer, out auspraegungsId, out artikelBezeichnung1, out umrechnungMenge, out artikelMenge, out mengenEinheit, out artikelMengenNachkommaStellen, out ausschussLagerID);

				

				postionTabPositionInfoTextLoeschen();
				// Variant articles show number and variant ID joined by a colon. For example,
				// article A100 with variant 3 shows "A100:3".
				if (auspraegungsId == 0)
				{
					postionTabPositionInfoTextAdd(artikelnummer);
					postionTabPositionInfoTextAdd(artikelBezeichnung1);
				}
				else
				{
					postionTabPositionInfoTextAdd(artikelnummer + ":" + auspraegungsId.ToString());
					postionTabPositionInfoTextAdd(artikelBezeichnung1);
				}

				if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
				{
					// The scrap storage ID of the open line is proposed as storage place and
					// checked by pruefenLagerPlatz.
					txtPosLagerplatz.Text = ausschussLagerID.ToString();
					pruefenLagerPlatz();
				}

				// Restmenge anzeigen bzw. Fortschritt in jetziger Einheit
				double actMenge = Convert.ToDouble(_session.aktuellerBeleg.ResourcePosition.Menge) * umrechnungMenge;
				// The resource quantity is converted into the open line's unit by umrechnungMenge
				// via double, then turned back into decimal.
				decimal actMengeF = (decimal)actMenge;

				lblPosRestMenge.Visible = true;
				lblPosRestMengePos.Visible = true;
				lblPosMengeneinheit.Text = mengenEinheit;

				// Rounds to the article's configured decimal places before the confirmed quantity
				// is subtracted.
				actMengeF = decimal.Round(actMengeF, (int)artikelMengenNachkommaStellen);

				// Seit dem letzten Sync schon Menge Artikel 1 bestätigt
				decimal bestaetigteMenge = _session.aktuellerBeleg.GetMenge2Artikel(0, artikelnummer, auspraegungsId, _session.aktuellerBeleg.ResourcePosition.MengeArt, mengenEinheit, _session.aktuellerBeleg.ResourcePosition.MengeUmrechnung, 0, 0, 0);

				// Example: resource quantity 10 and factor 2.5 give 25. With 8 already confirmed
				// in the current document, the rest shown is 17.
				decimal restMenge = actMengeF - bestaetigteMenge;
				lblPosRestMengePos.Text = restMenge.ToString("G0");
			}
		}

		/// <summary>
		/// Fills the position tab for a target document. With a recorded line belPos, it logs the
		/// remaining quantity of that line's target reference and shows its colli. Without one, it
		/// picks the next target position, shows it, proposes a storage place, unlocks the previous
		/// suggestion and makes the new one current. Exceptions in the suggestion path are logged
		/// and not rethrown.
		/// </summary>
		private void fillBelPosTab2SollBeleg(BelegPosition belPos)
		{
			BelegPosition soll = null;
			decimal menge = 0;
			int lgid = 0;

			// Keeps the previous suggestion so the unlock near the end can compare it with the new
			// one after _aktuelleBelegPositionSoll is cleared below.
			BelegPosition altSollPos = _aktuelleBelegPositionSoll;

			if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return;
			}

			// Picken und Palletten und was wir brauchenFortschrittbestätigung
			if (IsPalettenMode() && _session.aktuellerBeleg.Belegart.MitPalettenPicken)
			{
				// In pallet mode, when the document type picks pallets, the pick-place variant
				// takes over completely.
				fillBelPosTab2SolBelegPickPlatz(belPos);
				return;
			}

			// ist Sollbeleg mit Menge
			if (belPos != null)
			{
				// For a recorded line, the rest of its target reference is computed for the
				// activity log only.
				if (belPos.ReferenzBelegPositionSoll != null)
				{
					menge = _session.Sollbeleg.GetRestMenge2Position(_session.aktuellerBeleg, belPos.ReferenzBelegPositionSoll);
					ActivityLog.SollPosition(_session.Sollbeleg, belPos.ReferenzBelegPositionSoll, belPos, menge);
				}
				// A suggestion for a different article or variant than the recorded line is
				// dropped. After that, the unlock overloads that read _aktuelleBelegPositionSoll
				// no longer treat it as current.
				if (_aktuelleBelegPositionSoll != null)
				{
					if (_aktuelleBelegPositionSoll.Artikelnummer != belPos.Artikelnummer ||
						_aktuelleBelegPositionSoll.AuspraegungID != belPos.AuspraegungID)
					{
						_aktuelleBelegPositionSoll = null;
					}
				}
				
				fillBelPosTab2SolBelegCillis(belPos.ReferenzBelegPositionSoll);
				return;
			}

			// ist Sollbeleg ohne Menge und nur bei wareneingang bzw warenausgang
			try
			{
				// Cleared before the search, so a failed search leaves no suggestion behind.
				_aktuelleBelegPositionSoll = null;
				// The smart suggestion is used only online and only when the document type does
				// not just take the first position. Otherwise the next position without recorded
				// quantity is taken.
				if (_session.aktuellerBeleg.Belegart.VorschlagSollPosition != (int)Sollbeleg.EnumVorschlagSollPosition.ErstePosition &&
					_konfigurator.Settings.Online)
				{
					// Outside paging (BlatternIndex -1), the suggestion depends on the current
					// storage place. Otherwise the paged position is used once and the index is
					// reset to -1.
					if (_session.aktuellerBeleg.BlatternIndex == -1)
					{
						// Lagerplatzvorschlag bzw schon gescannter LP
						soll = _session.Sollbeleg.GetNeztPositionVorschlag(_session.aktuellerBeleg, _aktuelleLagerplatzId);
					}
					else
					{
						
						//Erfasste Mengengerister Warenausgang in letzte gescante Position
						soll = _session.Sollbeleg.GetBelegPosition(_session.aktuellerBeleg.BlatternIndex);
						_session.aktuellerBeleg.BlatternIndex = -1;
						if (soll != null)
						{
							// Storage place and origin place code are taken from a fresh
							// suggestion for that paged position.
							BelegPosition pos = _session.Sollbeleg.GetNeztPositionVorschlag(_session.aktuellerBeleg, soll);
							if (pos != null)
							{
								soll.LagerplatzID = pos.LagerplatzID;
								soll.HerkunftsLPKennung = pos.HerkunftsLPKennung;
							}

						}
					}
					if (soll != null)
					{
						//für evtl. Sperremodus zwischen speichern
						if (_session.aktuellerBeleg.Belegart.SollbelegSperrModus == (int)Sollbeleg.EnumSollbelegSperrmodus.automatische_Sperrung)
						{
							// In automatic lock mode, the position is fetched again from the
							// target document by its full key.
							_session.Sollbeleg.GetBelegPosition(_session.Sollbeleg.MachineID,
						   _session.Sollbeleg.SessionID,
						   _session.Sollbeleg.MdeBelID,
						   soll.MdeBelPosID,
						   soll.MdeBelPosStID);
						}
					}
					else
					{
						// Without a smart suggestion, the next unrecorded position is used with
						// its LagerplatzID set to 0.
						soll = _session.Sollbeleg.GetNechsteNichtErfasstePosition(_session.aktuellerBeleg);
						if (soll != null)
						{
							soll.LagerplatzID = 0;
						}
					}
				}
				else
				{
					soll = _session.Sollbeleg.GetNechsteNichtErfasstePosition(_session.aktuellerBeleg);
				}

				menge = 0;
				if (soll != null)
				{
					menge = _session.Sollbeleg.GetRestMenge2Position(_session.aktuellerBeleg, soll);
				}

				if (soll != null && _session.aktuellerBeleg.Belegart.VorschlagSollPosition != (int)Sollbeleg.EnumVorschlagSollPosition.ErstePosition && _konfigurator.Settings.Online)
				{
					// In smart mode, a suggestion with no remaining quantity is dropped and
					// nothing is shown.
					if (menge == 0)
					{
						soll = null;
						menge = 0;
					}
				}

				if (soll != null)
				{
					string auspText = string.Empty;
					// Article data is loaded on demand. The variant text is only used when exactly
					// one variant row is read and it initialises.
					if (!soll.Artikel.IsInitialize)
					{
						soll.Artikel.ReadArtikelKHKByArtikelNummer(soll.Artikelnummer);
						soll.Artikel.AuspraegungID = soll.AuspraegungID;
					}
					if (soll.AuspraegungID != 0)
					{
						soll.Artikel.ArtikelVarianten.ArtikelVariant.ReadArtikelVariant(soll.Artikelnummer, soll.AuspraegungID);
						if (soll.Artikel.ArtikelVarianten.ArtikelVariant.dtMdeArtikelVarianten.Rows.Count == 1)
						{
							soll.Artikel.ArtikelVarianten.ArtikelVariant.InitArtikelVariant(soll.Artikel.ArtikelVarianten.ArtikelVariant.dtMdeArtikelVarianten.Rows[0]);
						}

						if (soll.Artikel.ArtikelVarianten.ArtikelVariant.IsInitialize)
						{
							auspText = soll.Artikel.ArtikelVarianten.ArtikelVariant.Bezeichnung;
						}
					}

					if (_session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden)
					{
						// With batch entry enabled, the shown rest is capped at the position's own
						// quantity. For example, a rest of 12 with a position quantity of 10 shows
						// 10.
						if (menge > soll.Menge)
						{
							menge = soll.Menge;
						}
					}
							
					// The info lines are rebuilt in this order: article number, descriptions,
					// variant text, batches, the position field, the article master field, and
					// finally the event text.
					postionTabPositionInfoTextLoeschen();
					if (soll.AuspraegungID == 0)
					{
						postionTabPositionInfoTextAdd(soll.Artikelnummer);
						postionTabPositionInfoTextAdd(soll.Bezeichnung1);
						// Bezeichnung2 is added only when enabled in the settings, non-empty and
						// different from Bezeichnung1.
						if (_dbManager.Konfiguration.Settings.AnzeigenBezeichnung2 && soll.Bezeichnung2 != string.Empty && soll.Bezeichnung1 != soll.Bezeichnung2)
						{
							postionTabPositionInfoTextAdd(soll.Bezeichnung2);
						}
					}
					else
					{
						postionTabPositionInfoTextAdd(soll.Artikelnummer + ":" + soll.AuspraegungID.ToString());
						postionTabPositionInfoTextAdd(soll.Bezeichnung1);
						if (_dbManager.Konfiguration.Settings.AnzeigenBezeichnung2 && soll.Bezeichnung2 != string.Empty && soll.Bezeichnung1 != soll.Bezeichnung2)
						{
							postionTabPositionInfoTextAdd(soll.Bezeichnung2);
						}
						if (auspText != string.Empty)
						{
							postionTabPositionInfoTextAdd(auspText);
						}
					}

					if (_session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden)
					{
						string chargenString2Display = this.getChargenString2Dysplay(soll, true);
						postionTabPositionInfoTextAdd(chargenString2Display);
					}

					if (soll.BelegPositionFeldAnzeigeUnterBezeichnung2 != null &&
						soll.BelegPositionFeldAnzeigeUnterBezeichnung2 != string.Empty)
					{
						postionTabPositionInfoTextAdd(soll.BelegPositionFeldAnzeigeUnterBezeichnung2);
					}
					if (_session.aktuellerBeleg.Belegart.ArtikelStammFeldAnzeigeUnterBezeichnung2 != string.Empty)
					{
						string artStammFeldText = getArtikelStammFeldAnzeigeUnterBezeichnung2(soll.Artikelnummer, soll.AuspraegungID);
						postionTabPositionInfoTextAdd(artStammFeldText);
					}
					// Event für InfoAnzeigeUnterBezeichnung2
					string anzeigeInfo = InfoAnzeigeUnterBezeichnung2(soll);
					if (!string.IsNullOrEmpty(anzeigeInfo))
					{
						postionTabPositionInfoTextAdd(anzeigeInfo);
					}
					
					lblPosMengeneinheit.Text = soll.Mengeneinheit;
					lblPosRestMengePos.Text = menge.ToString("G0");
					
					// A FarbeID of 0 leaves the panel colour as it is. Any other value is split by
					// Tools.ParseRgb into red, green and blue for the panel and its labels.
					if (soll.FarbeID != 0)
					{
						int colorR;
						int colorG;
						int colorB;
						Tools.ParseRgb(soll.FarbeID, out colorR, out colorG, out colorB);

						panelBelegPosition.BackColor = Color.FromArgb(colorR, colorG, colorB);
						panelBelegPosition.Refresh();
						this.setPositionLabelBackColor();
					}
					if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
					{
						lgid = getSollLager2Position(soll);
						
						// A suggested place in a storage location forbidden for this document type
						// is not filled in.
						bool verbotenerLP = this.istLagerortVerboten(_session.aktuellerBeleg.Belegart.VerboteneLagerorte, lgid);
						if (!verbotenerLP)
						{
							txtPosLagerplatz.Text = lgid.ToString();
							pruefenLagerPlatz();
						}
					}

					fillBelPosTab2SolBelegCillis(soll);

					// This must run before the assignment below, because the overload compares the
					// old suggestion with the new one and unlocks the old one if it was left
					// unscanned.
					this.vorgeschlageneSollPositionEntschperren(altSollPos, soll);

					_aktuelleBelegPositionSoll = soll;
					// Bestand anzeigen
					if (_autoSync &&
						(_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer ||
						_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer_farbe) || _session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer_mit_bsetellmengerechnung)
					{

						// Artikel einlesen wenn noch nicht geschehen
						if (soll.Artikel == null || !soll.Artikel.IsInitialize)
						{
							// By operator precedence, the order-quantity stock mode triggers this
							// read even when _autoSync is off. The other two stock modes need
							// _autoSync.
							soll.Artikel = new Artikel(_dbManager, _tools, _mandantId, false);
							Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
							soll.Artikel.ReadArtikelKHKByArtikelNummer(soll.Artikelnummer);
							Cursor.Current = System.Windows.Forms.Cursors.Default;
							soll.Artikel.AuspraegungID = soll.AuspraegungID;
						}
					}

					// Chargen anzeigen
					if (_session.aktuellerBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden)
					{
						// The target batches of the position become the article's selected
						// batches.
						soll.Artikel.SelectedChargen = new List <Structurs.PositionCharge>();
						soll.Artikel.SelectedChargen = soll.ChargenListe;
					}
					// This runs only with auto sync and a stock-managed article. The three stock
					// modes open the stock dialog, and any other mode shows the target batches.
					if (_autoSync && soll.Artikel.Lagerfuehrung)
					{
						if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer ||
							_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer_farbe || _session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer_mit_bsetellmengerechnung)
						{
							showBestandDialog(soll);
						}
						else
						{
							// SollChargen direkt anzeigen
							showSollChargen();
						}
					}
					
					if (_session.aktuellerBeleg.Belegart.MitDialogPositionMemo == (int)Sollbeleg.EnumMitDialogBelegMemo.IntelligentBeiSollPositionAuswahl_zwingend ||
						_session.aktuellerBeleg.Belegart.MitDialogPositionMemo == (int)Sollbeleg.EnumMitDialogBelegMemo.IntelligentBeiSollPositionAuswahl_zwingendWennVorbelegt)
					{
						// In the two intelligent memo modes, the memo dialog opens only when the
						// position has a non-empty USER_MdeMemo user field.
						if (soll.UserFeldes.Contains("USER_MdeMemo"))
						{
							string memo = soll.UserFeldes.GetValue("USER_MdeMemo", false).ToString();
							if (memo != string.Empty)
							{
								soll.OpenMemoDialog();
							}
						}
					}
					if (_session.aktuellerBeleg.Belegart.SollVersandeinheitenModus != (int)Sollbeleg.EnumSollVersandeinheitenModus.keine_Eingabe_vorhanden)
					{
						// Any shipping-unit mode other than none opens the shipping-unit form for
						// the suggestion.
						soll.OpenVeSollForm();
					}
				}

				if (belPos == null)
				{
					// For a fresh suggestion, the activity log gets the suggestion (possibly null)
					// and its rest quantity.
					ActivityLog.SollPosition(_session.Sollbeleg, soll, null, menge);
				}
			}
			catch (Exception ex)
			{
				Log.Save(ex.Message + "\n " + ex.StackTrace);
			}
		}

		/// <summary>
		/// Returns the position's LagerplatzID, or 0 for a null position.
		/// </summary>
		private int getSollLager2Position(BelegPosition sollPos)
		{
			int result = 0;
			if (sollPos != null)
			{
				result = sollPos.LagerplatzID;
			}

			return result;
		}

		/// <summary>
		/// Builds the batch display line. One batch gives "Charge: A". Several give a comma list,
		/// with quantities when mitMenge is set, e.g. "Chargen: A(5),B(3)". A position without
		/// batches gives an empty string.
		/// </summary>
		private string getChargenString2Dysplay(BelegPosition pos, bool mitMenge)
		{
			string result = string.Empty;
			string chargen = string.Empty;
			if (pos == null)
			{
				return string.Empty;
			}
			
			System.Collections.Generic.List<Structurs.PositionCharge> poschargen = pos.ChargenListe;

			for (int i = 0; i < poschargen.Count; ++i)
			{
				if (chargen != string.Empty)
				{
					chargen = chargen + ",";
				}
				if (poschargen.Count > 1)
				{
					if (mitMenge)
					{
						chargen = chargen + poschargen[i].Charge + "(" + poschargen[i].Menge.ToString("G0") + ")";
					}
					else
					{
						chargen = chargen + poschargen[i].Charge;
					}
				}
				else
				{
					chargen = chargen + poschargen[i].Charge;
				}
			}
			if (poschargen.Count > 1)
			{
				result = "Chargen: " + chargen;
			}
			else if (poschargen.Count == 1)
			{
				result = "Charge: " + chargen;
			}


			return result;
		}

		/// <summary>
		/// Pallet-picking variant. Without a recorded line, it selects the next unrecorded position
		/// and chooses the storage place from the picking unit. With a recorded line, it only
		/// refreshes the rest quantity and colli.
		/// </summary>
		private void fillBelPosTab2SolBelegPickPlatz(BelegPosition belPos)
		{
			BelegPosition soll = null;
			decimal menge = 0;

			// keine Palettenpicken
			if (!IsPalettenMode())
			{
				return;
			}
			if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return;
			}
			if (!_session.aktuellerBeleg.Belegart.MitPalettenPicken)
			{
				return;
			}
			
			// Kommen wir vom sparen -> negativeRiegel -> dann keine neue Position ermitteln
			if (belPos == null)
			{
				// nächste Position ermitteln
				_aktuelleBelegPositionSoll = null;
				soll = _session.Sollbeleg.GetNechsteNichtErfasstePosition(_session.aktuellerBeleg);
				if (soll != null)
				{
					menge = _session.Sollbeleg.GetRestMenge2Position(_session.aktuellerBeleg, soll);

					postionTabPositionInfoTextLoeschen();
					postionTabPositionInfoTextAdd(soll.Artikelnummer);
					if (_dbManager.Konfiguration.Settings.AnzeigenBezeichnung2 && soll.Bezeichnung2 != string.Empty && soll.Bezeichnung1 != soll.Bezeichnung2)
					{
						postionTabPositionInfoTextAdd(soll.Bezeichnung2);
					}

					lblPosMengeneinheit.Text = soll.Mengeneinheit;
					// Here the rest is shown with default decimal formatting, not with G0.
					lblPosRestMengePos.Text = menge.ToString();

					fillBelPosTab2SolBelegCillis(soll);

					if (!soll.Artikel.IsInitialize)
					{
						soll.Artikel.ReadArtikelKHKByArtikelNummer(soll.Artikelnummer);
					}

					// The product of USER_VPVKUmrechnung and the handling-unit conversion decides
					// the place. Factors 6 and 4 give 24: a rest of 10 goes to the pick place (or
					// the main place if there is none), while a rest of 30 opens the batch stock
					// dialog in the stock modes. A product of 0 proposes nothing.
					decimal umrechnung = soll.Artikel.USER_VPVKUmrechnung * soll.Artikel.USER_Handelseinheit.USER_UmrechnungHandelseinheit;
					if (umrechnung != 0)
					{
						if (menge < umrechnung)
						{
							// kleinste Einheit -> Pickplatz
							if (soll.Artikel.USER_PickplatzID != 0)
							{
								txtPosLagerplatz.Text = soll.Artikel.USER_PickplatzID.ToString();
							}
							else
							{
								txtPosLagerplatz.Text = soll.Artikel.HauptlagerplatzID.ToString();
							}
							pruefenLagerPlatz();
						}
						else
						{
							// kommissionsierungseinheit beim Artikel vorhanden -> Artikelchargendialog anzeigen
							if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer_farbe ||
								_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer || 
								_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog == (int)Sollbeleg.EnumLagerBestandAnzeigeDialog.bestand_Artikelnummer_mit_bsetellmengerechnung)
							{
								showArtikelChargeBestandDialog(soll);
							}
						}
					}

					_aktuelleBelegPositionSoll = soll;
				}
				// Ende keine Pickposition gefunden
				return;
			}

			// erfasste Position anzeigen

			if(_aktuelleBelegPositionSoll != null)
			{
				// As in the non-pallet path, a suggestion for another article or variant stops
				// being current.
				if (_aktuelleBelegPositionSoll.Artikelnummer != belPos.Artikelnummer ||
					_aktuelleBelegPositionSoll.AuspraegungID != belPos.AuspraegungID)
				{
					_aktuelleBelegPositionSoll = null;
				}
			}
			decimal livemenge = _aktuelleBelegPosition.Menge;
			// The remainder is computed for the target line referenced by the recorded line.
			if (belPos.ReferenzBelegPositionSoll != null)
			{
				menge = _session.Sollbeleg.GetRestMenge2Position(_session.aktuellerBeleg, belPos.ReferenzBelegPositionSoll);
			}
			lblPosRestMengePos.Text = menge.ToString();

			fillBelPosTab2SolBelegCillis(belPos);
		
			return;
		}

		/// <summary>
		/// Shows the target batches of the current suggestion only in the distributed and complete
		/// batch entry modes.
		/// </summary>
		private void showSollChargen()
		{
			if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return;
			}
			if (_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.verteilte_Eingabe ||
				_session.aktuellerBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.komplette_Eingabe)
			{
				showSollChargen(_aktuelleBelegPositionSoll);
			}
		}

		/// <summary>
		/// Shows the remaining colli of a target position. The remaining quantity is the target
		/// quantity minus the quantity in the current document minus the quantity already
		/// processed, divided by the position's USER_ColliUmrechnung and rounded up. It needs colli
		/// mode on and a non-empty, non-zero conversion.
		/// </summary>
		private void fillBelPosTab2SolBelegCillis(BelegPosition belPos)
		{
			decimal livemenge = 0;
			decimal gesollmenge = 0;
			decimal vMenge = 0;
			decimal rMenge = 0;
			decimal rColli = 0;

			// nichts vorhanden
			if (belPos == null)
			{
				return;
			}
			// Sollbeleg
			if (!_session.aktuellerBeleg.Belegart.IstSollBeleg)
			{
				return;
			}
			// wir benötigen colli
			if (_session.aktuellerBeleg.Belegart.MitColli == (int)Sollbeleg.EnumMitColliModus.Keine)
			{
				return;
			}
			// muss Artikelspezifisch vorhanden sein
			if (!belPos.UserFeldes.Contains("USER_ColliUmrechnung"))
			{
				return;
			}
			// Umrechungszahl fehlt
			if (string.IsNullOrEmpty(belPos.UserFeldes.GetValue("USER_ColliUmrechnung", false).ToString()))
			{
				return;
			}
			// The unboxing cast only succeeds when the user field holds a decimal.
			decimal umrechnung = (decimal)belPos.UserFeldes.GetValue("USER_ColliUmrechnung", false);

			if (umrechnung == 0)
			{
				return;
			}
			
			// The colli entry field and rest label become visible only once a usable conversion
			// exists.
			txtPosMenge2.Enabled = true;
			txtPosMenge2.Visible = true;
			lblPosRestColliPos.Visible = true;

			gesollmenge = _session.Sollbeleg.GetMenge2Artikel(belPos.MdeBelPosID, belPos.Artikelnummer, belPos.AuspraegungID, belPos.MengeArt, belPos.Mengeneinheit, belPos.MengeUmrechnung, belPos.FarbeID, belPos.Einzelpreis.GetValueOrDefault(), belPos.MdeBelPosStID);
			vMenge = _session.Sollbeleg.GetMengeVerarbeitet2Artikel(belPos.MdeBelPosID, belPos.Artikelnummer, belPos.AuspraegungID, belPos.MengeArt, belPos.Mengeneinheit, belPos.MengeUmrechnung, belPos.FarbeID, belPos.Einzelpreis.GetValueOrDefault(), belPos.MdeBelPosStID);
			livemenge = _session.aktuellerBeleg.GetMenge2Artikel(belPos.MdeBelPosID, belPos.Artikelnummer, belPos.AuspraegungID, belPos.MengeArt, belPos.Mengeneinheit, belPos.MengeUmrechnung, belPos.FarbeID, belPos.Einzelpreis.GetValueOrDefault(), belPos.MdeBelPosStID);

			// Example: target 100, current document 20, processed 30 gives a rest of 50. With a
			// conversion of 12, that is about 4.17, rounded up to 5 colli.
			rMenge = gesollmenge - livemenge - vMenge;
			
			rColli = rMenge / umrechnung;
			// Rounding up goes through double. A negative rest from over-delivery rounds toward
			// zero, so -2.5 becomes -2.
			rColli = (decimal)Math.Ceiling(Convert.ToDouble(rColli));

			lblPosRestColliPos.Text = rColli.ToString("G0");
		}

		/// <summary>
		/// Stores the colli count of a recorded line as Menge divided by the article's
		/// USER_ColliUmrechnung, without rounding. For example, 30 / 12 stores 2.5. It skips the
		/// line when colli is off, the conversion or quantity is 0, USER_ColliAnzahl is missing, or
		/// the line cannot be saved.
		/// </summary>
		private void setBelPosCillis(BelegPosition belPos)
		{
			decimal umrechnung = 0;
			decimal anzahlcolli = 0;

			// nichts vorhanden
			if (belPos == null)
			{
				return;
			}
			// wir benötigen colli
			if (_session.aktuellerBeleg.Belegart.MitColli == (int)Sollbeleg.EnumMitColliModus.Keine)
			{
				return;
			}
			//// muss Artikelspezifisch vorhanden sein
			umrechnung = belPos.Artikel.USER_ColliUmrechnung;

			if (umrechnung == 0)
			{
				return;
			}


			if (!belPos.UserFeldes.Contains("USER_ColliAnzahl"))
			{
				return;
			}
			if (belPos.Menge == 0)
			{
				return;
			}

			if (!belPos.SaveZulassig)
			{
				return;
			}
			anzahlcolli = belPos.Menge / umrechnung;
			belPos.USER_ColliAnzahl = anzahlcolli;
			belPos.UserFeldes.SetValue("USER_ColliAnzahl", anzahlcolli);
			

			// Colliumrechnungszahl nur speichern, wenn vorhanden
			umrechnung = belPos.Artikel.USER_ColliUmrechnung;

			// The conversion is written back only into an existing USER_ColliUmrechnung user
			// field.
			if (belPos.UserFeldes.Contains("USER_ColliUmrechnung"))
			{
				belPos.UserFeldes.SetValue("USER_ColliUmrechnung", umrechnung);
			}
		}

		/// <summary>
		/// Fills the storage place field from a recorded line, which must not be null. For stock
		/// movements: transfers and outgoing stock (Bestandswirkung -1) use the origin place code,
		/// incoming stock (+1) uses the target code, and other values leave the field unchanged.
		/// </summary>
		private void positionTabFuellenLagerPlatz(BelegPosition belPos)
		{
			if (IsLagerBewegung())
			{
				if (IsLagerUmbuchung())
				{
					txtPosLagerplatz.Text = belPos.HerkunftsLPKennung.ToString();
				}
				else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
				{
					txtPosLagerplatz.Text = belPos.HerkunftsLPKennung.ToString();
				}
				else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
				{
					if (IsSammelBeleg())
					{
						txtPosLagerplatz.Text = belPos.ZielLPKennung.ToString();
					}
					else
					{
						txtPosLagerplatz.Text = belPos.ZielLPKennung.ToString();
					}
				}
				return;
			}
			// Outside stock movements, inventory and the default case use LagerplatzID, while
			// picking uses the origin place code.
			if (_session.aktuellerBeleg.Belegart.IstInventur)
			{
				txtPosLagerplatz.Text = belPos.LagerplatzID.ToString();
			}
			else if (_session.aktuellerBeleg.Belegart.IstKommissionierung)
			{
				txtPosLagerplatz.Text = belPos.HerkunftsLPKennung.ToString();
			}
			else
			{
				txtPosLagerplatz.Text = belPos.LagerplatzID.ToString();
			}
		}
	}
		#endregion
}
