/*
 * Builds, checks, totals and removes the positions of a Beleg, as one part of the partial class.
 * Each position is created from an Artikel and may get a Charge, Seriennummer or Verfallsdatum,
 * taken from a scanned code or from the KHKChargen table, before a suggested quantity is applied
 * and the position is returned. The check and total methods walk BelPosList. For a position
 * without SaveZulassig they usually look at its BelPosSubPosListe instead, and they match on
 * article, AuspraegungID, unit and price fields. When ResourcePosition is set, GetMenge2Artikel
 * and DeleteBelegPosition work on that position's subpositions instead of BelPosList. Deleting a
 * position also updates the temporary scan row, the Ladungstraeger counts, the display indices and
 * the finished positions of Sesion.Sollbeleg.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Data;

using belnetor.Waage.Core;

namespace belnetor.MDE.Device.App
{
	public partial class Beleg
	{
		#region -------------------------- Constructor --------------------------
		#endregion
		#region -------------------------- Properties ---------------------------
		#endregion
		#region -------------------------- Methods ------------------------------

		#region InitBelegPosition
		/// <summary>
		/// Creates a position for one article with neutral defaults, and returns null for a null
		/// article. The order of steps matters: the reference and its Charge entries must exist
		/// before setArtikelMengeVorschlag runs. That method writes into BelPosReferenzListe[0] and
		/// copies the quantity into a Charge only when exactly one Charge exists.
		/// </summary>
		public BelegPosition InitBelegPosition(Artikel artikel)
		{


			if ((artikel == null))
			{
				return null;
			}
			var artMenge = string.Empty;
			short artMengenArt = 0;
			short artMengeNKS = 0;
			// SetArtikelMengeArt derives the unit text, unit kind and decimal places from the
			// article. These feed both the overload call below and MengeNKS.
			SetArtikelMengeArt(artikel, out artMengenArt, out artMenge, out artMengeNKS);

			var belegPosition = InitBelegPosition(
				0
				, 0
				, 0
				, artikel.Artikelnummer
				, artikel.AuspraegungID
				, artikel.EANNummer
				, artikel.Matchcode
				, artikel.Bezeichnung1
				, artikel.Bezeichnung2
				, artMenge
				, artMengenArt
				, artMengeNKS
				, 0
				, 0
				, 0
				, 0
				, 0
				, 0
				, 0
				, artikel.Nachweispflicht
				, artikel.Chargenpflicht
				, 0
				, 0
				, 0
				, 1
				, ""
				, 0
				, 0
				, 0
				, true
			);

			belegPosition.MengeNKS = artMengeNKS;
			// The basis unit and its decimal places are what GetBasisMenge relies on later, when
			// Menge is converted into MengeBasis for the reference.
			belegPosition.MengeBasiseinheit = artikel.Basismengeneinheit;
			belegPosition.MengeBasisNKS = artikel.DezimalstellenBasis;

			belegPosition.Artikel = artikel;
			belegPosition.Typ = Enumerations.PositionTyp.Artikel;
			// The reference created here becomes BelPosReferenzListe[0]. Many methods in this file
			// read that first entry as the position's reference.
			var belPosRef = belegPosition.InitBelegPositionReferenz(
				0
				, 0
				, 0
				, 0
				, 0
				, ""
				, ""
				, 0
				, ""
				, ""
				, 0
				, true
			);

			// The out result is not used here. The copy runs before the suggestion step, so
			// whatever soll reference it leaves on the position is seen by
			// setArtikelMengeVorschlag.
			BelegPosition dummy;
			CopyValuesFromSollPosition(belegPosition, out dummy);
			initTmpMDEGescanntePositionen(belegPosition);

			// Each Charge listed on the article gets a reference entry with quantity 0, a default
			// date and status Freigegeben. When there is exactly one such entry, the suggested
			// basis quantity is later written into it.
			if((artikel.Chargen != null))
			{
				for ( int i = 0; i < artikel.Chargen.Count; i++)
				{
					belPosRef.NewBelPosRefCh(
						0
						, 0
						, artikel.Chargen[i]
						, 0
						, new DateTime()
						, Enumerations.FreigabeStatus.Freigegeben
						, 0
						, true);
				}
			}

			setArtikelMengeVorschlag(belegPosition, artikel);

			setMengeFuerArtikelPosition(belegPosition);

			return belegPosition;
		}


        /// <summary>
        /// Builds a position for one Seriennummer. The quantity is fixed at 1, vorPosId is stored
        /// on the reference, and no quantity suggestion is applied. An empty seriennummer still
        /// yields a position, only without a serial entry.
        /// </summary>
        public BelegPosition InitBelegPositionMitSeriennummer(Artikel artikel, string seriennummer, int vorPosId)
		{
			if ((artikel == null))
			{
				return null;
			}
			var artMenge = string.Empty;
			
			short artMengenArt = 0;
			short artMengeNKS = 0;
			BelegPosition dummy = null;
			if ((artikel == null))
			{
				return null;
			}
			SetArtikelMengeArt(artikel, out artMengenArt, out artMenge, out artMengeNKS);
			var belegPosition = InitBelegPosition(
				0
				, 0
				, 0
				, artikel.Artikelnummer
				, artikel.AuspraegungID
				, artikel.EANNummer
				, artikel.Matchcode
				, artikel.Bezeichnung1
				, artikel.Bezeichnung2
				, artMenge
				, artMengenArt
				, artMengeNKS
				, 0
				, 0
				, 0
				, 0
				, 0
				, 0
				, 0
				, artikel.Nachweispflicht
				, artikel.Chargenpflicht
				, 0
				, 0
				, 0
				, 1
				, ""
				, 0
				, 0
				, 0
				, true
			);
			belegPosition.MengeNKS = artMengeNKS;
			belegPosition.MengeBasiseinheit = artikel.Basismengeneinheit;
			belegPosition.MengeBasisNKS = artikel.DezimalstellenBasis;

			belegPosition.Artikel = artikel;
            belegPosition.Typ = Enumerations.PositionTyp.Artikel;
			var belPosRef = belegPosition.InitBelegPositionReferenz(
				0
				, 0
				, 0
				, 0
				, vorPosId
				, ""
				, ""
				, 0
				, ""
				, ""
				, 0
				, true
			);

            // For a soll Belegart whose initialized Sollbeleg is a Sammelbeleg, the overload that
            // takes vorPosId is used. Otherwise the plain copy runs, as in InitBelegPosition.
            if (this.Belegart.IstSollBeleg && Sesion.Sollbeleg != null && Sesion.Sollbeleg.IsInitialize && Sesion.Sollbeleg.IstSammelbeleg)
            {
                CopyValuesFromSollPosition(belegPosition, vorPosId, out dummy);
            }
            else
            {
                CopyValuesFromSollPosition(belegPosition, out dummy);
            }
			initTmpMDEGescanntePositionen(belegPosition);

			// Reference [0] is read again after the copy step. Then the position and its reference
			// both get quantity 1, and the reference's MengeBasis is converted through
			// GetBasisMenge.
			belPosRef = belegPosition.BelPosReferenzListe[0];
			belegPosition.Menge = 1;
			belPosRef.Menge = belegPosition.Menge;
			belPosRef.MengeBasis = belegPosition.GetBasisMenge(belegPosition.Menge);
			belPosRef = belegPosition.BelPosReferenzListe[0];
            if (seriennummer != string.Empty)
            {
                belPosRef.NewBelPosRefSN(
                                            0
                                            , seriennummer
                                            , string.Empty
                                            , new DateTime()
                                            , 0
                                            );
            }

			return belegPosition;
		}

		/// <summary>
		/// Builds a position for an entered Charge. The base position is built first, including its
		/// suggestion. The Charge is added only when Belegart.MitNachweispflicht is set,
		/// Chargenpflicht is 1 or 3, and the text is not empty.
		/// </summary>
		public BelegPosition InitBelegPositionMitCharge(Artikel artikel, string charge)
		{
			if ((artikel == null))
			{
				return null;
			}
			var newMdeBelPos = InitBelegPosition(artikel);
			var PosRef = newMdeBelPos.BelPosReferenzListe[0];
			if(Belegart.MitNachweispflicht)
			{
				if (newMdeBelPos.Chargenpflicht == 1 || newMdeBelPos.Chargenpflicht == 3)
				{
                    if (charge != "")
                    {
                        // Only spaces are trimmed at both ends; tabs and other whitespace remain
                        // part of the Charge.
                        String trimmedCh = charge.TrimStart(' ');
                        charge = trimmedCh.TrimEnd(' ');

                        // Looks up Verfallsdatum for this article, Charge and Mandant. The date is
                        // used only when exactly one row comes back; no row, several rows or a
                        // null column all leave DateTime.MinValue.
                        String sqlStrChargenInfos = "SELECT Verfallsdatum FROM KHKChargen WHERE Artikel = " + Tools.Str2Sql(newMdeBelPos.Artikelnummer) + " AND Charge = " + Tools.Str2Sql(charge) + " AND Mandant = " + _mandant.MandantID.ToString();
                        DataTable dtblChargenInfos = _dbManager.GetDataTable(sqlStrChargenInfos, "KHKartikel");
                        var verfallTXT = DateTime.MinValue;
                        if ((dtblChargenInfos != null) && (dtblChargenInfos.Rows.Count == 1))
                        {
                            DataRow dtrChargensInfos = dtblChargenInfos.Rows[0];
                            verfallTXT = (dtrChargensInfos.IsNull("Verfallsdatum") ? DateTime.MinValue : (DateTime)dtrChargensInfos["Verfallsdatum"]);
                        }
                        PosRef.NewBelPosRefCh
                            (
                            0
                            , 0
                            , charge
                            , 0
                            , verfallTXT
                            , Enumerations.FreigabeStatus.Freigegeben
                            , 0
                            , true);
                    }
				}
			}
			
			// Suggestion and quantity are applied a second time because the Charge was added after
			// the first pass. If it is now the only Charge entry, it receives the suggested basis
			// quantity.
			setArtikelMengeVorschlag(newMdeBelPos, artikel);
			setMengeFuerArtikelPosition(newMdeBelPos);

			return newMdeBelPos;
		}
		
		/// <summary>
		/// Reads the parsed scan held in BarCode under the keys 15, 17, 21 and 10, and adds date,
		/// Seriennummer and Charge data for whichever keys are present. Unlike
		/// InitBelegPositionMitCharge, no Nachweispflicht or Chargenpflicht check is made before a
		/// Charge is added.
		/// </summary>
		public BelegPosition InitBelegPositionMitBarcode(Artikel artikel)
		{
			if ((artikel == null))
			{
				return null;
			}
			var newMdeBelPos = InitBelegPosition(artikel);
			var PosRef = newMdeBelPos.BelPosReferenzListe[0];

			DateTime verfallTxt = new DateTime(); 
			AiSchemaDetails containedEanInfo15 = null;
			AiSchemaDetails containedEanInfo17 = null;
			AiSchemaDetails containedEanInfo21 = null;
			AiSchemaDetails containedEanInfo10 = null;

            containedEanInfo15 = BarCode.GetEan("15");
            containedEanInfo17 = BarCode.GetEan("17");
            containedEanInfo21 = BarCode.GetEan("21");
            containedEanInfo10 = BarCode.GetEan("10");

			// Key 15 takes priority over key 17: the key 17 date is read only when key 15 is
			// missing or empty. Each value is parsed with its own Format string, and a parse
			// failure leaves the default DateTime instead of throwing.
			if (containedEanInfo15 != null && containedEanInfo15.Inhalt != string.Empty)
			{
                try
                {
                    verfallTxt = (DateTime.ParseExact(containedEanInfo15.Inhalt, containedEanInfo15.Format, null));
                }
                catch
                {
                    verfallTxt = new DateTime();
                }
			}
			else if (containedEanInfo17 != null && containedEanInfo17.Inhalt != string.Empty)
				{
                try
                {
                    verfallTxt = (DateTime.ParseExact(containedEanInfo17.Inhalt, containedEanInfo17.Format, null));
                }
                catch
                {
                    verfallTxt = new DateTime();
                }
				}
			// A non-empty key 21 value becomes a Seriennummer entry carrying the date found above,
			// or the default date if none was found.
			if (containedEanInfo21 != null && containedEanInfo21.Inhalt != string.Empty)
			{
			    string snTXT = containedEanInfo21.Inhalt;
			    if (!string.IsNullOrEmpty(snTXT))
			    {
			        var trimmedSn = snTXT.TrimStart(' ');
			        snTXT = trimmedSn.TrimEnd(' ');
			    }

                PosRef.NewBelPosRefSN(
                                        0
                                        , snTXT
                                        , string.Empty
                                        , verfallTxt
                                        , 0
                                        );
			}

			// A non-empty key 10 value becomes a Charge entry.
			if (containedEanInfo10 != null && containedEanInfo10.Inhalt != string.Empty)
			{
				string chTXT = containedEanInfo10.Inhalt;
				if (!string.IsNullOrEmpty(chTXT))
			        {
					var trimmedCh = chTXT.TrimStart(' ');
					chTXT = trimmedCh.TrimEnd(' ');
				}
				
                // The KHKChargen Verfallsdatum replaces the barcode date only when exactly one row
                // matches and the column holds a real date. Otherwise the barcode date, or the
                // default, is kept.
                string sqlStrChargenInfos = "SELECT Verfallsdatum FROM KHKChargen WHERE Artikel = " + Tools.Str2Sql(newMdeBelPos.Artikelnummer) + " AND Charge = " + Tools.Str2Sql(chTXT) + " AND Mandant = " + _mandant.MandantID.ToString();
                DataTable dtblChargenInfos = _dbManager.GetDataTable(sqlStrChargenInfos, "KHKartikel");
                var verfallTXT = DateTime.MinValue;
                if ((dtblChargenInfos != null) && (dtblChargenInfos.Rows.Count == 1))
                {
                    DataRow dtrChargensInfos = dtblChargenInfos.Rows[0];
                    verfallTXT = (dtrChargensInfos.IsNull("Verfallsdatum") ? DateTime.MinValue : (DateTime)dtrChargensInfos["Verfallsdatum"]);
                    if (verfallTXT != DateTime.MinValue) { verfallTxt = verfallTXT; }

                }
			    
				
				
				PosRef.NewBelPosRefCh
					(
					0
					, 0
					, chTXT
					, 0
					, verfallTxt
					, Enumerations.FreigabeStatus.Freigegeben
					, 0
					, true);
			}

			// Running the suggestion again lets a Charge entry added here receive the suggested
			// basis quantity when it is the only one.
			setArtikelMengeVorschlag(newMdeBelPos, artikel);
			setMengeFuerArtikelPosition(newMdeBelPos);

			return newMdeBelPos;
		}

		/// <summary>
		/// Reads a barcode with fixed positions. Four characters from index 15 are parsed as MMyy,
		/// and eight characters from index 19 hold the Charge. The barcode must have at least 27
		/// characters; shorter input makes the Charge Substring throw ArgumentOutOfRangeException
		/// to the caller.
		/// </summary>
		public BelegPosition InitBelegPosition(Artikel artikel, string barcode)
		{
			if ((artikel == null))
			{
				return null;
			}
			var newMdeBelPos = InitBelegPosition(artikel);
			var PosRef = newMdeBelPos.BelPosReferenzListe[0];
			
			DateTime verfallTxt = new DateTime(); 
			try {
				var mhd = barcode.Substring(15, 4);
				// MMyy parses to the first day of that month. Adding one month and subtracting one
				// day moves the date to the last day of the month; for example, a February value
				// ends on the 28th, or the 29th in a leap year.
				verfallTxt = DateTime.ParseExact(mhd, "MMyy", null);
				verfallTxt = verfallTxt.AddMonths(1);
                verfallTxt = verfallTxt.AddDays(-1);
			}
			catch {
				// Any failure in this block, including a string too short for the date part,
				// leaves the default DateTime.
				verfallTxt = new DateTime(); 
			}
			
			// Spaces are trimmed and then the last character is dropped. For example, "AB1234X "
			// becomes "AB1234X" and then "AB1234". An all-space field stays empty and adds no
			// Charge.
			var ch = barcode.Substring(19, 8);
			var trimmedCh = ch.TrimStart(' ');
			ch = trimmedCh.TrimEnd(' ');
			if (ch != string.Empty)
				ch = ch.Substring(0,(ch.Length-1));
			

			if(Belegart.MitNachweispflicht)
			{
				if (newMdeBelPos.Chargenpflicht == 1 || newMdeBelPos.Chargenpflicht == 3)
				{
					if (ch != "")
					{
						PosRef.NewBelPosRefCh
							(
							0
							, 0
							, ch
							, 0
							, verfallTxt
							, Enumerations.FreigabeStatus.Freigegeben
							, 0
							, true);
					}
				}
			}
			
			setArtikelMengeVorschlag(newMdeBelPos, artikel);
			setMengeFuerArtikelPosition(newMdeBelPos);

			return newMdeBelPos;
		}


		/// <summary>
		/// Creates a position with PosType 1002 and an empty Artikel built for the current Mandant.
		/// A palette reference entry and the NVE are added only for a non-zero nve; with 0, the
		/// position keeps only its empty reference.
		/// </summary>
		public BelegPosition InitBelegPositionPalette(long nve, short belegjahr)
		{
			BelegPositionReferenz posRef;
			var newMdeBelPos = InitBelegPosition();
		    newMdeBelPos.PosType = 1002;

		    newMdeBelPos.Artikel = new Artikel(_dbManager,_tools,_mandant.MandantID,false);
			

			newMdeBelPos.BelegJahr = belegjahr;
			posRef = newMdeBelPos.InitBelegPositionReferenz(
				0
				, 0
				, 0
				, 0
				, 0
				, string.Empty
				, string.Empty
				, 0
				, string.Empty
				, string.Empty
				, 0
				, true);
			if (nve != 0)
			{
				posRef.AddPaletteRefPos(0, nve, 0, 0, 0, 0, 0, true);

				newMdeBelPos.NVE = nve;
			
				newMdeBelPos.BelegJahr = belegjahr;
			}
			return newMdeBelPos;
		}
		#endregion
		#region Setzen des Artikel Mengen Vorschlages !!!!!
		/// <summary>
		/// Decides the suggested quantity. A position whose soll reference has StuecklistenTyp 2
		/// gets none. The article's USER_MengenvorschlagMDE wins when it is non-zero and the
		/// Belegart does not switch it off. Otherwise, with MitSollmengeVorschlag, a positive
		/// remaining quantity from Sesion.Sollbeleg is used. A result of zero leaves the position
		/// unchanged.
		/// </summary>
		private void setArtikelMengeVorschlag(BelegPosition belPos, Artikel artikel)
		{
			var vorschlagMenge = new decimal(0);
            if (belPos.ReferenzBelegPositionSoll != null && belPos.ReferenzBelegPositionSoll.StuecklistenTyp == 2)
            {
                return;
            }
			if (artikel.USER_MengenvorschlagMDE != 0
				&& Belegart.USER_MengenvorschlagMDE_deaktivieren == 0)
			{
				// decimal.Round uses banker's rounding to MengeNKS places. For example, 2.345 with
				// two places gives 2.34, while 2.355 gives 2.36.
				vorschlagMenge = decimal.Round(artikel.USER_MengenvorschlagMDE, (int)belPos.MengeNKS);
			}
            else if (this.Belegart.MitSollmengeVorschlag && belPos.ReferenzBelegPositionSoll != null && Sesion.Sollbeleg != null)
			{
                var restMengeInSoll = Sesion.Sollbeleg.GetRestMenge2Position(this, belPos.ReferenzBelegPositionSoll);
                if (restMengeInSoll > 0)
                {
                    vorschlagMenge = decimal.Round(restMengeInSoll, (int)belPos.MengeNKS);
                }
            }

			if (vorschlagMenge == 0)
			{
				return;
			}
			belPos.MengeVorschlag = vorschlagMenge;

			// In MengeAenderbarModus 0 the suggestion also becomes the real quantity, on the
			// position and on reference [0], and the basis quantity is derived through
			// GetBasisMenge.
			if (Belegart.MengeAenderbarModus == 0)
			{
				var belPosRef = belPos.BelPosReferenzListe[0];
				belPos.Menge = vorschlagMenge;
				belPosRef.Menge = belPos.Menge;
				belPosRef.MengeBasis = belPos.GetBasisMenge(belPos.Menge);

				//Bei Chargen ..
				if (belPosRef.BelPosReferenzChListe.Count == 1)
				{
					// The Charge entry receives the basis quantity, not Menge. With zero or
					// several Charge entries, none is changed.
					var belPosRefCharge = belPosRef.BelPosReferenzChListe[0];
					belPosRefCharge.Menge = belPosRef.MengeBasis;
				}
			}
		}
		
		#endregion
		#region Überprüfung
		/// <summary>
		/// Returns true only when at least two top-level positions carry this NVE; a single match
		/// counts as no duplicate. Subpositions are not checked.
		/// </summary>
		public bool IstNVEDoppelt(long NVE)
		{
			BelegPosition posDummy;
			var exist = false;
			var count = 0;
			for (int i = 0; i < BelPosList.Count; i++)
			{
				posDummy = (BelegPosition)BelPosList[i];
				if (posDummy.NVE == NVE)
				{
					count++;
				}
				posDummy = null;
			}

			if (count > 1)
			{
				exist = true;
			}
			GC.Collect();
			return exist;
		}

		/// <summary>
		/// Returns true at the first top-level position that matches article number and
		/// AuspraegungID. Subpositions and SaveZulassig play no part.
		/// </summary>
		public virtual bool IstArtikelInBelegExist(string Artikelnummer, int AuspraegungID)
		{
			var exist = false;
			if (BelPosList.Count == 0)
			{
				return exist;
			}

			BelegPosition pos;

			for (int i = 0; i < BelPosList.Count; i++)
			{
				pos = (BelegPosition)BelPosList[i];
				if (pos.Artikelnummer == Artikelnummer && pos.AuspraegungID == AuspraegungID)
				{
					exist = true;
					break;
				}
			}
			return exist;
		}

		/// <summary>
		/// Compares the Tag of each Seriennummer entry, looking only in reference [0] of each
		/// top-level position, and stops at the first hit. An empty list gives false.
		/// </summary>
		public bool IstTagInBelegExist(string tag)
		{
			var exist = false;

			for (int i = 0; i < this.BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				var belPosRef = pos.BelPosReferenzListe[0];

				for (int j = 0; j < belPosRef.BelPosReferenzSnListe.Count; j++)
				{
					if(belPosRef.BelPosReferenzSnListe[j].Tag == tag)
					{
						exist = true;
						break;
					}
				}
				if(exist)
				{
					break;
				}
			}
			return exist;
		}

		/// <summary>
		/// Counts saveable positions that point to the given soll position by MdeBelPosID. A
		/// position without SaveZulassig is not counted itself; its direct subpositions are checked
		/// instead, one level deep. Returns 0 for a non-soll Belegart or a null sollPos.
		/// </summary>
		public int IstSollPositionGescannt(BelegPosition sollPos)
		{
            if (!this.Belegart.IstSollBeleg)
            {
                return 0;
            }
			if ((sollPos == null))
			{
				return 0;
			}

			var anzahlGescannt = 0;

			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];

				if (pos.SaveZulassig)
				{
					if ((pos.ReferenzBelegPositionSoll != null) && pos.ReferenzBelegPositionSoll.MdeBelPosID == sollPos.MdeBelPosID)
					{
						anzahlGescannt++;
					}
				}
				else
				{
					for (int j = 0; j < pos.BelPosSubPosListe.Count; j++)
					{
						var subPos = (BelegPosition)pos.BelPosSubPosListe[j];
						if (subPos.SaveZulassig && subPos.ReferenzBelegPositionSoll != null && subPos.ReferenzBelegPositionSoll.MdeBelPosID == sollPos.MdeBelPosID)
						{
							anzahlGescannt++;
						}
					}
				}
			}
			return anzahlGescannt;
		}

		/// <summary>
		/// Deletes positions that are saveable, not of PosType 1000, 1001 or 1002, not confirmed,
		/// and have Menge of zero or below. Nothing happens when null quantities are allowed, when
		/// IstPositionAutoInit is off, or when the list is empty. The result tells whether anything
		/// was deleted.
		/// </summary>
		public bool DeletePositionMitNichtBestatigteMenge()
		{
			var exist = false;
			if (this.Belegart.IstNullMengenErlaubt)
			{
				return exist;
			}
			if (!Belegart.IstPositionAutoInit)
			{
				return exist;
			}
			if (this.BelPosList.Count == 0)
			{
				return exist;
			}
			var i = 0;
			while (BelPosList.Count > i)
			{
				var pos = (BelegPosition)BelPosList[i];



				// i is advanced before the test, so the loop moves on when nothing is deleted.
				// After a deletion, i restarts at 0 because the list has changed, so the loop ends
				// only after a full pass without a deletion.
				i++;
				if (((pos.SaveZulassig) && pos.PosType != 1001 && pos.PosType != 1002 && pos.PosType != 1000 && !pos.IstMengeBestaetigt && !(pos.Menge > 0)))
				{
					DeleteBelegPositionen(pos.Index);

					exist = true;
					i = 0;
				}
			}
			return exist;
		}

		public bool IstNullMengeInPositionenExist(out string msg)
		{
			var exist = false;
			msg = string.Empty;

			if (this.BelPosList.Count == 0)
			{
				return exist;
			}
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				// Reports saveable positions with Menge of zero or below, skipping PosType 1000 to
				// 1002. msg lists their 1-based numbers taken from Index; for example, Index 0 and
				// 2 give "1,3", and an empty msg means none were found.
				if ((pos.SaveZulassig) && pos.PosType != 1001 && pos.PosType != 1002 && pos.PosType != 1000 && pos.Menge <= 0)
				{
                    var posNR = pos.Index + 1;

					exist = true;
                    if (msg == string.Empty) { msg = posNR.ToString(); }
                    else
                    {
                        msg = msg + "," + posNR.ToString();
                    }
				}
			}
			return exist;
		}

		public bool IstReferenzBelPosIDExist(int referenzBelPosID)
		{
			var exist = false;
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				// Only reference [0] of each top-level position is compared with referenzBelPosID.
				var belPosRef = pos.BelPosReferenzListe[0];
				if(belPosRef.ReferenzBelPosID == referenzBelPosID)
				{
					exist = true;
				}
				if(exist)
				{
					break;
				}
			}
			return exist;
		}

		/// <summary>
		/// Checks only positions with the given article number, and only their reference [0].
		/// posIndex is the BelPosList index of the first hit, or -1 if there is none.
		/// </summary>
		public bool IstSerinnummerInPositionenExist(string artikelnummer, string seriennummer, out int posIndex)
		{
			var exist = false;
			posIndex = -1;
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				var belPosRef = pos.BelPosReferenzListe[0];
				if (pos.Artikelnummer != artikelnummer)
				{
					continue;
				}
				for (int j = 0; j < belPosRef.BelPosReferenzSnListe.Count; j++)
				{
					if (belPosRef.BelPosReferenzSnListe[j].Seriennummer == seriennummer)
					{
						posIndex = i;
						exist = true;
						break;
					}
				}
				if (exist)
				{
					break;
				}
			}
			return exist;
		}
		#endregion

		#region adding/mengen
		/// <summary>
		/// Merges into every initialized entry with the same Ladungstraeger and Verursacher by
		/// adding Anzahl; for example, 3 plus 2 gives 5. In that case addNew ends true and the
		/// passed object is not stored. The loop does not stop at the first match.
		/// </summary>
		public void AddLadungstraeger(BelegLadungstraeger ladungstraeger)
		{
			//Pruefen, ob nicht schon vorhanden
			var addNew = false;
			for (int i = 0; i < this.LadungstraegerList.Count; i++) {
				var ladDummy = (BelegLadungstraeger)LadungstraegerList[i];
				if (ladDummy.IsInitialize 
				    && ladDummy.Ladungstraeger == ladungstraeger.Ladungstraeger
				    && ladDummy.Verursacher == ladungstraeger.Verursacher)
				{
					addNew = true;
					ladDummy.Anzahl = ladDummy.Anzahl + ladungstraeger.Anzahl;
				}
			}
			if (!addNew) {
				this.LadungstraegerList.Add(ladungstraeger);
			}

		}

		public void AddBelegePositionToBeleg(BelegPosition belPos)
		{
			// Index is set to the count before adding, so it matches the list position; for
			// example, the third position gets Index 2.
			belPos.Index = BelPosList.Count;
			BelPosList.Add(belPos);
		}

		/// <summary>
		/// Returns null for an empty list or for an Index at or beyond the count.
		/// </summary>
		public virtual BelegPosition GetBelegPosition(int Index)
		{
			BelegPosition belPos = null;
			if (BelPosList.Count == 0)
			{
				return belPos;
			}
			if (BelPosList.Count <= Index)
			{
				return belPos;
			}

			belPos = (BelegPosition)BelPosList[Index];
			return belPos;
		}

		/// <summary>
		/// Sums Menge over saveable top-level positions. For a position without SaveZulassig, its
		/// direct subpositions that are saveable are summed instead.
		/// </summary>
		public virtual decimal GetMenge2Beleg()
		{
			var menge = new decimal(0);

			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];

				if (pos.SaveZulassig)
				{
					menge = menge + pos.Menge;
				}
				else
				{
					for (int j = 0; j < pos.BelPosSubPosListe.Count; j++)
					{
						var subPos = (BelegPosition)pos.BelPosSubPosListe[j];
						if (subPos.SaveZulassig)
						{
							menge = menge + subPos.Menge;
						}
					}

				}
			}
			return menge;
		}
		
		/// <summary>
		/// Totals Menge for one article line described by the key fields. Without ResourcePosition
		/// it walks BelPosList and skips positions tied to a different soll position. A matching
		/// saveable top-level position is counted and its subpositions are skipped; otherwise its
		/// direct subpositions are checked against the same fields.
		/// </summary>
		public virtual decimal GetMenge2Artikel(int mdeBelPosId, string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal mengeUmrechnung, int farbeID, decimal einzelpreis, int mdeBelPosStID)
		{
			var menge = new decimal(0);
			if (ResourcePosition == null)
			{
				for (int i = 0; i < BelPosList.Count; i++)
				{
					var pos = (BelegPosition)BelPosList[i];
					if (pos.ReferenzBelegPositionSoll != null && pos.ReferenzBelegPositionSoll.MdeBelPosID != mdeBelPosId)
					{
						continue;
					}
					if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID &&
						pos.MengeArt == mengeArt && pos.Mengeneinheit == mengeneinheit && 
						pos.MengeUmrechnung == mengeUmrechnung && pos.FarbeID == farbeID && pos.MdeBelPosStID == mdeBelPosStID &&
						pos.Einzelpreis == einzelpreis && pos.SaveZulassig)
					{
						menge = menge + pos.Menge;
						continue;
					}
					for (int j = 0; j < pos.BelPosSubPosListe.Count; j++)
					{
						var subPos = (BelegPosition)pos.BelPosSubPosListe[j];
						if (subPos.Artikelnummer == artikelnummer && subPos.AuspraegungID == auspraegungID &&
						subPos.MengeArt == mengeArt && subPos.Mengeneinheit == mengeneinheit && subPos.MengeUmrechnung == mengeUmrechnung
						&& subPos.FarbeID == farbeID && subPos.MdeBelPosStID == mdeBelPosStID &&
						subPos.Einzelpreis == einzelpreis && subPos.SaveZulassig)
						{
							menge = menge + subPos.Menge;
						}

					}

				}
			}
			else if (ResourcePosition != null)
			{
				// With ResourcePosition set, only its subpositions count. A subposition is also
				// skipped when SollbelegBelPosId is non-zero and differs from mdeBelPosId. Here a
				// mengeUmrechnung of 0 matches any conversion, zero quantities are ignored, and
				// neither SaveZulassig nor MdeBelPosStID is checked.
				BelegPosition soll = null;
				soll = ResourcePosition;
				for (int j = 0; j < soll.BelPosSubPosListe.Count; j++)
				{
					var pos = (BelegPosition)soll.BelPosSubPosListe[j];
					if (pos.ReferenzBelegPositionSoll != null && pos.ReferenzBelegPositionSoll.MdeBelPosID != mdeBelPosId)
					{
						continue;
					}
					if (pos.SollbelegBelPosId != 0 && pos.SollbelegBelPosId != mdeBelPosId)
					{
						continue;
					}
					if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID &&
					pos.MengeArt == mengeArt && pos.Mengeneinheit == mengeneinheit &&
					pos.FarbeID == farbeID && pos.Menge != 0 &&

						(mengeUmrechnung == 0 || pos.MengeUmrechnung == mengeUmrechnung) &&
						pos.Einzelpreis == einzelpreis)
					{
						menge = menge + pos.Menge;
					}
				}
			}

			return menge;
		}

		/// <summary>
		///  Bereits verarbeitete Mengen ermitteln (z.B. Gutschri mit Rechnung)
		/// </summary>
		public virtual decimal GetMengeVerarbeitet2Artikel(int mdeBelPosID, string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal mengeUmrechnung, int farbeID, decimal einzelpreis, int mdeBelPosStID)
		{
			// Adds MengeVerarbeitet from every reference, not only [0], of each matching saveable
			// position. The soll filter is applied after the field match, and a matched top-level
			// position causes its subpositions to be skipped.
			var menge = new decimal(0);
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				BelegPositionReferenz posRef;

				if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID &&
					pos.MengeArt == mengeArt && pos.Mengeneinheit == mengeneinheit && pos.MengeUmrechnung == mengeUmrechnung &&
					pos.FarbeID == farbeID && pos.Einzelpreis == einzelpreis && pos.MdeBelPosStID == mdeBelPosStID && pos.SaveZulassig)
				{
					if (pos.ReferenzBelegPositionSoll != null && pos.ReferenzBelegPositionSoll.MdeBelPosID != mdeBelPosID)
					{
						continue;
					}
					for (int j = 0; j < pos.BelPosReferenzListe.Count; j++)
					{
						posRef = pos.BelPosReferenzListe[j];
						menge = menge + posRef.MengeVerarbeitet;
					}
					continue;
				}
				for (int j = 0; j < pos.BelPosSubPosListe.Count; j++)
				{
					var subPos = (BelegPosition)pos.BelPosSubPosListe[j];
					if (subPos.Artikelnummer == artikelnummer && subPos.AuspraegungID == auspraegungID &&
					subPos.MengeArt == mengeArt && subPos.Mengeneinheit == mengeneinheit && subPos.MengeUmrechnung == mengeUmrechnung
					&& subPos.FarbeID == farbeID && subPos.Einzelpreis == einzelpreis && subPos.MdeBelPosStID == mdeBelPosStID
					&& subPos.SaveZulassig)
					{
						if (subPos.ReferenzBelegPositionSoll != null && subPos.ReferenzBelegPositionSoll.MdeBelPosID != mdeBelPosID)
						{
							continue;
						}
						for (int k = 0; k < subPos.BelPosReferenzListe.Count; k++)
						{
							posRef = subPos.BelPosReferenzListe[k];
							menge = menge + posRef.MengeVerarbeitet;
						}
					}
				}
			}
			return menge;
		}

		/// <summary>
		/// Sums MengeBasis of matching saveable positions. Unlike GetMenge2Artikel, a matching
		/// top-level position does not stop its subpositions from being added too, and no soll
		/// filter is applied.
		/// </summary>
		public virtual decimal GetMengeBasis2Artikel(string artikelnummer, int auspraegungID, int mengeArt, string mengeneinheit, decimal mengeUmrechnung, int farbeID, decimal einzelpreis)
		{
			var menge = new decimal(0);
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];

				if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID &&
					pos.MengeArt == mengeArt && pos.Mengeneinheit == mengeneinheit && pos.MengeUmrechnung == mengeUmrechnung &&
					pos.FarbeID == farbeID && pos.Einzelpreis == einzelpreis)
				{
					if(pos.SaveZulassig)
					{
						menge = menge + pos.MengeBasis;
					}
					
				}
				for (int j = 0; j < pos.BelPosSubPosListe.Count; j++)
				{
					var subPos = (BelegPosition)(pos.BelPosSubPosListe[j]);
					if (subPos.Artikelnummer == artikelnummer && subPos.AuspraegungID == auspraegungID &&
					subPos.MengeArt == mengeArt && subPos.Mengeneinheit == mengeneinheit && subPos.MengeUmrechnung == mengeUmrechnung
					&& subPos.FarbeID == farbeID && subPos.Einzelpreis == einzelpreis )
					{
						if(subPos.SaveZulassig)
						{
							menge = menge + subPos.MengeBasis;
						}
					}
				}
			}
			return menge;
		}
		
		/// <summary>
		/// Same sum, but keyed only by article number and AuspraegungID, so positions with
		/// different units, prices or FarbeID values are added together.
		/// </summary>
		public virtual decimal GetMengeBasis2Artikel(string artikelnummer, int auspraegungID)
		{
			var menge = new decimal(0);
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID)
				{
					if(pos.SaveZulassig)
					{
						menge = menge + pos.MengeBasis;
					}
				}
				for (int j = 0; j < pos.BelPosSubPosListe.Count; j++)
				{
					var subPos = (BelegPosition)pos.BelPosSubPosListe[j];
					if (subPos.Artikelnummer == artikelnummer && subPos.AuspraegungID == auspraegungID)
					{
						if(subPos.SaveZulassig)
						{
							menge = menge +  subPos.MengeBasis;
						}
					}
				}
			}
			return menge;
		}

		/// <summary>
		/// Sums the Menge of Charge entries equal to charge across all references of matching
		/// saveable top-level positions. It then descends into their subpositions through the
		/// overload below.
		/// </summary>
		public virtual decimal GetMengeBasis2Carge(string artikelnummer, int auspraegungID, string charge)
		{
			var menge = new decimal(0);
			for (int i = 0; i < BelPosList.Count; i++)
			{
				var pos = (BelegPosition)BelPosList[i];
				if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID)
				{
					if (pos.SaveZulassig)
					{
						for (int j = 0; j < pos.BelPosReferenzListe.Count; j++)
						{
							var posRef = (BelegPositionReferenz)pos.BelPosReferenzListe[j];
							for (int k = 0; k < posRef.BelPosReferenzChListe.Count; k++)
							{
								var posRefCh = (BelegPositionReferenzCh)posRef.BelPosReferenzChListe[k];
								if (posRefCh.Charge == charge)
								{
									menge = menge + posRefCh.Menge;
								}

							}
						}
						if (pos.BelPosSubPosListe.Count > 0)
						{
							menge = menge + GetMengeBasis2Carge(artikelnummer, auspraegungID, charge, pos);
						}
					}
				}
			}
			
			return menge;
		}

		/// <summary>
		/// Walks the subposition tree recursively. Each level descends only below positions that
		/// match the article and are saveable, so a non-matching subposition hides its whole
		/// subtree.
		/// </summary>
		public virtual decimal GetMengeBasis2Carge(string artikelnummer, int auspraegungID, string charge, BelegPosition posSub)
		{
			var menge = new decimal(0);
			for (int i = 0; i < posSub.BelPosSubPosListe.Count; i++)
			{
				var pos = (BelegPosition)posSub.BelPosSubPosListe[i];
				if (pos.Artikelnummer == artikelnummer && pos.AuspraegungID == auspraegungID )
				{
					if (pos.SaveZulassig)
					{
						for (int j = 0; j < pos.BelPosReferenzListe.Count; j++)
						{
							var posRef = (BelegPositionReferenz)pos.BelPosReferenzListe[j];
							for (int k = 0; k < posRef.BelPosReferenzChListe.Count; k++)
							{
								var posRefCh = (BelegPositionReferenzCh)posRef.BelPosReferenzChListe[k];
								if (posRefCh.Charge == charge)
								{
									menge = menge + posRefCh.Menge;
								}
							}
						}
						if (pos.BelPosSubPosListe.Count > 0)
						{
							menge = menge + GetMengeBasis2Carge(artikelnummer, auspraegungID, charge, pos);
						}
					}
				}

			}
			return menge;
		}

		/// <summary>
		/// Returns the first top-level position with this article number and AuspraegungID, or
		/// null. belPos is reset after each miss, so a failed search returns null rather than the
		/// last item.
		/// </summary>
		public virtual BelegPosition BelegPosition(string artikelnummer, int auspraegungID)
		{
			BelegPosition belPos = null;
			if (BelPosList.Count == 0)
			{
				return belPos;
			}
			for (int i = 0; i < BelPosList.Count; i++)
			{
				belPos = (BelegPosition)BelPosList[i];
				if (belPos.Artikelnummer == artikelnummer && belPos.AuspraegungID == auspraegungID)
				{
					break;
				}
				belPos = null;
			}
			return belPos;
		}

		#endregion

		#region delete
		public int DeleteTmpMDEGescanntePositionen()
		{
			// Sends two DELETE statements in one command, for abaTmpMDEGescanntePositionen and
			// abaTmpMDEIgnoreLagerBestand. Both are limited to this Mandant, MachineID and
			// MdeBelID. The method returns the count reported by ExecuteNonQueryPublisher.
			var sqlString = "DELETE FROM abaTmpMDEGescanntePositionen WHERE Mandant      = "
					+ MandantID.ToString()
					+ " AND MachineID      = " + Tools.Str2Sql(MachineID) + " AND MdeBelID       = " + MdeBelID.ToString()
					+ " ;DELETE FROM abaTmpMDEIgnoreLagerBestand  WHERE Mandant      = "
					+ MandantID.ToString()
					+ " AND MachineID      = " + Tools.Str2Sql(MachineID) + " AND MdeBelID       = " + MdeBelID.ToString();
			var anzRows = this._dbManager.ExecuteNonQueryPublisher(sqlString.ToString());
			return anzRows;
		}

		/// <summary>
		/// Deletes this document's abaMdeBelege row only when Belegart.ScanModus is 1; otherwise it
		/// returns 0 without touching the database.
		/// </summary>
		public int DeleteLiveBeleg()
		{
			if (Belegart.ScanModus != 1)
			{
				return 0;
			}
			var sqlString = "DELETE FROM abaMdeBelege WHERE Mandant      = "
					+ MandantID.ToString()
					+ " AND MachineID      = " + Tools.Str2Sql(MachineID) + " AND MdeBelID       = " + MdeBelID.ToString();
					
			var anzRows = this._dbManager.ExecuteNonQuery(sqlString);
			return anzRows;
		}
		#endregion

		#region
		/// <summary>
		/// anzeigeIndex counts in BelPosList, or in ResourcePosition's subpositions when that is
		/// set. An index at or past the end returns without any change.
		/// </summary>
		public void DeleteBelegPosition(int anzeigeIndex)
		{
			BelegPosition pos = null;
			if (this.ResourcePosition == null)
			{
				if (anzeigeIndex >= BelPosList.Count)
				{
					return;
				}
				pos = (BelegPosition)BelPosList[anzeigeIndex];
			}
			else
			{
				if (anzeigeIndex >= this.ResourcePosition.BelPosSubPosListe.Count)
				{
					return;
				}
				pos = (BelegPosition)ResourcePosition.BelPosSubPosListe[anzeigeIndex];
			}

			// The temporary scan row is deleted only when the configuration reports Online.
			if (pos != null &&
				pos.TmpMDEGescanntePositionen != null &&
				this._dbManager.Konfiguration.Settings.Online)
			{
				pos.TmpMDEGescanntePositionen.Delete();
			}
			// For a soll Belegart, the removal of a position linked to a soll position is written
			// to the ActivityLog before the position is removed.
			if (this.Belegart.IstSollBeleg && pos != null &&
				pos.ReferenzBelegPositionSoll != null)
			{
                ActivityLog.SollBelegPositionDelete(this.Sesion.Sollbeleg, pos.ReferenzBelegPositionSoll);
			}
			// For an initialized Palette, the first Ladungstraeger entry with the same
			// Ladungstraeger and Verursacher 0 is reduced by one, or removed from the list when
			// its Anzahl is 1.
			if (pos.Palette != null)
			{
				if (pos.Palette.IsInitialize)
				{
					if (this.LadungstraegerList != null)
					{
						for (int k = 0; k < this.LadungstraegerList.Count; k++)
						{
							var ltDummy = (BelegLadungstraeger)this.LadungstraegerList[k];
							if (ltDummy.Ladungstraeger == pos.Palette.Ladungstraeger && ltDummy.Verursacher == 0)
							{
								if (ltDummy.Anzahl > 1)
								{
									ltDummy.Anzahl = ltDummy.Anzahl - 1;
									break;
								}
								else if (ltDummy.Anzahl == 1)
								{
									ltDummy = null;
									this.LadungstraegerList.RemoveAt(k);
									break;
								}
							}
						}
					}
				}
			}
			pos = null;
			if (this.ResourcePosition == null)
			{
				BelPosList.RemoveAt(anzeigeIndex);
			}
			else
			{
				ResourcePosition.BelPosSubPosListe.RemoveAt(anzeigeIndex);
			}
			// After the removal, display indices are renumbered so Index again matches list
			// positions. With an initialized Sollbeleg, its finished soll positions are reset.
			this.RefreshAnzeigeIndex();
            if (this.Sesion.Sollbeleg != null && this.Sesion.Sollbeleg.IsInitialize)
            {
                this.Sesion.Sollbeleg.ResetFertigeSollPositionen();
            }
		}
		#endregion
	}
}
#endregion
