/*
 * Works out, level by level, which component rows of a direct-production resource list still need
 * quantities on the device, and lets the user page through the open ones. InitresourceList loads
 * the list into one DataTable, and every other method queries it by rewriting the same
 * DefaultView.RowFilter. Each method therefore sets its own filter before reading and leaves it
 * changed for the next caller. Aufloesen and Buchen move a level counter that every filter uses.
 * The browse dialog rebuilds target and booked quantities per component, shows what remains, and
 * stores the chosen row index, which GetOfneneBelPosId then uses as the point to start its scan.
 */
namespace belnetor.MDE.Device.App {
using System;
using System.Data;
using System.Windows.Forms;
using System.Collections.Generic;

using Microsoft.WindowsCE.Forms;


public class DirektProduktion {
	
	Session _session;
	DBManager _dbManager;
	short _mandant;
	Tools _tools;
	/// <summary>
	/// Current level within the resource list; it starts at 0, goes up with Aufloesen and down with
	/// Buchen, and the level filters read it.
	/// </summary>
	int _aktuelleEbene = 0;
	/// <summary>
	/// Working list for the browse dialog, cleared and rebuilt on each opening.
	/// </summary>
	List<RestPosition> _restPositionen = new List<RestPosition>();
	/// <summary>
	/// Index of the row the user last picked in the dialog (a RestPosition.Index);
	/// GetOfneneBelPosId skips view rows before it, and 0 means start from the top.
	/// </summary>
	int _positionenenListBlatternIndex;

	public BelegPosition ResourcePosition;
	/// <summary>
	/// Stays null until InitresourceList runs; the existence checks and GetSollMengePro1Dbl then
	/// return false or 0, while the other queries expect it to be loaded.
	/// </summary>
	public DataTable abaMdeGetRessourcenliste;

	public DirektProduktion(short mandant, Session sesion, DBManager dbManager, Tools tools) {
		_mandant = mandant;
		_session = sesion;
		_dbManager = dbManager;
		_tools = tools;
		this.abaMdeGetRessourcenliste = null;
	}

	/// <summary>
	/// Replaces the whole table with the result of the database function, called with the client,
	/// the string arguments run through Tools.Str2Sql, a literal 0, and the marker of the current
	/// document type.
	/// </summary>
	public void InitresourceList(string artikelnummer, int auspraegungID) {
		string sql = "SELECT tRess.* FROM dbo.abaMdeGetRessourcenliste ( {0}, {1}, {2}, 0, {3}) AS tRess";
		string strSQL = String.Format(sql, _mandant.ToString(),Tools.Str2Sql(artikelnummer),auspraegungID.ToString(),Tools.Str2Sql(_session.aktuellerBeleg.Belegart.Kennzeichen));
		this.abaMdeGetRessourcenliste = _dbManager.GetDataTableFromPublisher(strSQL,"abaMdeGetRessourcenliste");
	}

	/// <summary>
	/// Goes one level deeper, restarts browsing at row 0 and takes the session document's current
	/// resource position as the parent for the level queries.
	/// </summary>
	public void Aufloesen() {
		++_aktuelleEbene;
		this._positionenenListBlatternIndex = 0;
		ResourcePosition = _session.aktuellerBeleg.ResourcePosition;
	}

	/// <summary>
	/// Goes back up one level, with the same reset and refresh as Aufloesen.
	/// </summary>
	public void Buchen() {
		--_aktuelleEbene;
		_positionenenListBlatternIndex = 0;
		ResourcePosition = _session.aktuellerBeleg.ResourcePosition;
	}

	/// <summary>
	/// A position can be broken down when its article either has rows one level deeper or is a
	/// parent at the current level. Both checks run on _session.Direktproduktion rather than this
	/// instance; an empty article number gives false.
	/// </summary>
	public bool IstPositionAufloesen(BelegPosition pos) {
		if (pos == null) return false;
		bool istAufloesen = false;
		if (pos.Artikelnummer != String.Empty) {
			if (_session.Direktproduktion.IstArtikelAufNexteEbeneExist(pos.Artikelnummer,pos.AuspraegungID) ||
				_session.Direktproduktion.IstResursenZuArtikelExistiert(pos.Artikelnummer,pos.AuspraegungID)) {
				istAufloesen = true;
			}
		}
		return istAufloesen;
	}

	/// <summary>
	/// Returns the per-unit quantity of a component at the current level. When several rows match,
	/// the last one in the view wins, and no match gives 0.
	/// </summary>
	public double GetSollMengePro1Dbl(string artikelnummer, int auspraegungID) {
		double sollMengePro1Dbl = 0;
		if (this.abaMdeGetRessourcenliste == null) return sollMengePro1Dbl;
		if (this.abaMdeGetRessourcenliste.Rows.Count == 0) return sollMengePro1Dbl;
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Ressourcenummer = {2} AND AuspraegungIDRessource = {3}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),_aktuelleEbene.ToString(),Tools.Str2Sql(artikelnummer),auspraegungID.ToString());
		for (int x=0;x<this.abaMdeGetRessourcenliste.DefaultView.Count;x++) {
			DataRow defRow = this.abaMdeGetRessourcenliste.DefaultView[x].Row;
			double mengePro1Dbl = (defRow.IsNull("MengePro1Dbl") ? 0 : (double)defRow["MengePro1Dbl"]);
			short mengeNKS = (defRow.IsNull("MengeNKS") ? (short)0 : (short)defRow["MengeNKS"]);
			sollMengePro1Dbl = mengePro1Dbl;
		}
		return sollMengePro1Dbl;
	}

	/// <summary>
	/// Matches on the component columns (Ressourcenummer and AuspraegungIDRessource), so it asks
	/// whether the article is a component at this level.
	/// </summary>
	public bool IstArtikelInRessourceExist(string artikelnummer, int auspraegungID) {
		bool istExist = false;
		if (this.abaMdeGetRessourcenliste == null) return istExist;
		if (this.abaMdeGetRessourcenliste.Rows.Count == 0) return istExist;
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Ressourcenummer = {2} AND AuspraegungIDRessource = {3}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),_aktuelleEbene.ToString(),Tools.Str2Sql(artikelnummer),auspraegungID.ToString());
		if (this.abaMdeGetRessourcenliste.DefaultView.Count > 0) {
			istExist = true;
		}
		return istExist;
	}

	/// <summary>
	/// Matches on the parent columns, so it asks whether the article has components at the current
	/// level.
	/// </summary>
	public bool IstResursenZuArtikelExistiert(string artikelnummer, int auspraegungID) {
		bool istExist = false;
		if (this.abaMdeGetRessourcenliste == null) return istExist;
		if (this.abaMdeGetRessourcenliste.Rows.Count == 0) return istExist;
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Artikelnummer = {2} AND AuspraegungID = {3}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),_aktuelleEbene.ToString(),Tools.Str2Sql(artikelnummer),auspraegungID.ToString());
		if (this.abaMdeGetRessourcenliste.DefaultView.Count > 0) {
			istExist = true;
		}
		return istExist;
	}

	/// <summary>
	/// Same parent-side match as IstResursenZuArtikelExistiert, but one level below the current
	/// one.
	/// </summary>
	public bool IstArtikelAufNexteEbeneExist(string artikelnummer, int auspraegungID) {
		bool istExist = false;
		if (this.abaMdeGetRessourcenliste == null) return istExist;
		if (this.abaMdeGetRessourcenliste.Rows.Count == 0) return istExist;
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Artikelnummer = {2} AND AuspraegungID = {3}";
		int ebene = _aktuelleEbene + 1;
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),ebene.ToString(),Tools.Str2Sql(artikelnummer),auspraegungID.ToString());

		if (this.abaMdeGetRessourcenliste.DefaultView.Count > 0) {
			istExist = true;
		}
		return istExist;
	}

	/// <summary>
	/// Finds the first component row of resourcePos, from the browse index on, whose target
	/// quantity is not yet covered, and returns its BelPosID, or 0 when every row is covered or
	/// resourcePos is null.
	/// </summary>
	public int GetOfneneBelPosId(BelegPosition resourcePos) {
		int ID = 0;
		if (resourcePos == null) return ID;
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Artikelnummer = {2} AND AuspraegungID = {3}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),_aktuelleEbene.ToString(),Tools.Str2Sql(resourcePos.Artikelnummer),resourcePos.AuspraegungID.ToString());
		for (int x=0;x<this.abaMdeGetRessourcenliste.DefaultView.Count;x++) {
			if (x < _positionenenListBlatternIndex) continue;
			// With no browse position and no sub-positions booked, nothing can be covered yet, so
			// the first row is returned straight away.
			if (_positionenenListBlatternIndex == 0 && resourcePos.BelPosSubPosListe.Count == 0) {
				ID = (int)(this.abaMdeGetRessourcenliste.DefaultView[0].Row["BelPosID"]);
				break;
			}

			DataRow defRow = this.abaMdeGetRessourcenliste.DefaultView[x].Row;
			string artikelnummer = (defRow.IsNull("Ressourcenummer") ? "" : (string)defRow["Ressourcenummer"]);
			int auspraegungID = (defRow.IsNull("AuspraegungIDRessource") ? 0 : (int)defRow["AuspraegungIDRessource"]);
			double mengePro1Dbl = (defRow.IsNull("MengePro1Dbl") ? 0 : (double)defRow["MengePro1Dbl"]);
			short mengeNKS = (defRow.IsNull("MengeNKS") ? (short)0 : (short)defRow["MengeNKS"]);
			string lagermengeneinheit = (defRow.IsNull("Lagermengeneinheit") ? "" : (string)defRow["Lagermengeneinheit"]);
			decimal umrechnungsfaktor = _session.aktuellerBeleg.ResourcePosition.MengeUmrechnung;

			bool ok = false;
			// The first sub-position with the same article and variant decides the row: nothing
			// matching, or a booked quantity below target, leaves ok false and selects this row.
			for (int y=0;y<resourcePos.BelPosSubPosListe.Count;y++) {
				string endArtikelnummer = resourcePos.BelPosSubPosListe[y].Artikelnummer;
				int endAuspraegungID = resourcePos.BelPosSubPosListe[y].AuspraegungID;
				short mengeArt = resourcePos.BelPosSubPosListe[y].MengeArt;
				if (artikelnummer == endArtikelnummer && auspraegungID == endAuspraegungID) {
					ok = true;
				}
				if (ok) {
					// Target is parent quantity times per-unit quantity, rounded to the row's
					// decimals. For example, 10 × 0.25 rounded to 2 places gives 2.50; with 2
					// booked, the difference of 0.5 keeps the row open.
					double endSollMengeDbl = Convert.ToDouble(_session.aktuellerBeleg.ResourcePosition.Menge) * mengePro1Dbl;
					decimal endSollMengeDec = Convert.ToDecimal(endSollMengeDbl);
					endSollMengeDec = Decimal.Round(endSollMengeDec, mengeNKS);
					decimal menge = _session.aktuellerBeleg.GetMenge2Artikel(0,endArtikelnummer,endAuspraegungID,mengeArt,lagermengeneinheit,umrechnungsfaktor,0,0,0);
					decimal diffMenge = endSollMengeDec - menge;
					if (diffMenge > 0) {
						ok = false;
						break;
					}
					break;
				}
			}
			if (!ok) {
				ID = (int)(this.abaMdeGetRessourcenliste.DefaultView[x].Row["BelPosID"]);
				break;
			}
		}
		return ID;
	}

	/// <summary>
	/// Every output is reset to an empty or zero value first, so an unknown BelPosID yields
	/// defaults; otherwise non-null columns of the first matching row are copied.
	/// </summary>
	public void GetOfnenePositionDaten(
		int belPosID,
		out string artikelnummer, out int auspraegungID,
		out string matchcode, out double mengePro1Dbl,
		out decimal umrechnungsfaktor, out string lagermengeneinheit,
		out short mengeNKS, out int platzID
		) {

		string rowFilter = "Mandant = {0} AND BelPosID = {1}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),belPosID.ToString());
		artikelnummer = "";
		auspraegungID = 0;
		matchcode = "";
		mengePro1Dbl = 0;
		umrechnungsfaktor = 0;
		lagermengeneinheit = "";
		mengeNKS = 0;
		platzID = 0;
		if (this.abaMdeGetRessourcenliste.DefaultView.Count > 0) {  
			DataRow defRow = this.abaMdeGetRessourcenliste.DefaultView[0].Row;
			artikelnummer = (defRow.IsNull("Ressourcenummer") ? "" : (string)defRow["Ressourcenummer"]);
			matchcode = (defRow.IsNull("Matchcode") ? "" : (string)defRow["Matchcode"]);
			mengePro1Dbl = (defRow.IsNull("MengePro1Dbl") ? 0 : (double)defRow["MengePro1Dbl"]);
			umrechnungsfaktor = (defRow.IsNull("Umrechnungsfaktor") ? 0 : (decimal)defRow["Umrechnungsfaktor"]);
			lagermengeneinheit = (defRow.IsNull("Lagermengeneinheit") ? "" : (string)defRow["Lagermengeneinheit"]);
			mengeNKS = (defRow.IsNull("MengeNKS") ? (short)0 : (short)defRow["MengeNKS"]);
			platzID = (defRow.IsNull("PlatzID") ? 0 : (int)defRow["PlatzID"]);
		}
	}

	/// <summary>
	/// True when every component row of pos at the current level has a matching sub-position whose
	/// booked quantity, converted to the storage unit, reaches the target. A null pos, or no
	/// component rows at all, counts as done.
	/// </summary>
	public bool IstMenge2RessourcenErledigt(BelegPosition pos) {
		bool ok = true;
		if (pos == null) return ok; 
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Artikelnummer = {2} AND AuspraegungID = {3}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),_aktuelleEbene.ToString(),Tools.Str2Sql(pos.Artikelnummer),pos.AuspraegungID.ToString());
		bool okArtikel;
		bool endMenge2ResErledigt;
		for (int x=0;x<this.abaMdeGetRessourcenliste.DefaultView.Count;x++) {
			DataRow defRow = this.abaMdeGetRessourcenliste.DefaultView[x].Row;
			string artikelnummer = (defRow.IsNull("Ressourcenummer") ? "" : (string)defRow["Ressourcenummer"]);
			int auspraegungID = (defRow.IsNull("AuspraegungIDRessource") ? 0 : (int)defRow["AuspraegungIDRessource"]);
			double mengePro1Dbl = (defRow.IsNull("MengePro1Dbl") ? 0 : (double)defRow["MengePro1Dbl"]);
			short mengeNKS = (defRow.IsNull("MengeNKS") ? (short)0 : (short)defRow["MengeNKS"]);
			// The target per component is the per-unit quantity times the parent's quantity in
			// storage units, rounded to the row's decimals. For example, 2 × 3 gives 6, so 6
			// booked gives a difference of 0 and counts as done.
			double RessourceMenge2Dbl = Convert.ToDouble(pos.GetMenge(pos.MengeBasis,Enumerations.MDEMengeArten.MDEMengeArtLager));
			decimal RessourceMenge2Dec = Convert.ToDecimal(mengePro1Dbl * RessourceMenge2Dbl);
			RessourceMenge2Dec = Decimal.Round(RessourceMenge2Dec, (int)mengeNKS);
			okArtikel = false;
			endMenge2ResErledigt = false;
			for (int y=0;y<pos.BelPosSubPosListe.Count;y++) {
				BelegPosition endPos = pos.BelPosSubPosListe[y];
				if (endPos.Artikelnummer == artikelnummer && endPos.AuspraegungID == auspraegungID) {
					okArtikel = true;
				}
				if (okArtikel && endPos.Artikelnummer == artikelnummer && endPos.AuspraegungID == auspraegungID) {
					decimal _menge = _session.aktuellerBeleg.GetMenge2Artikel(0,endPos.Artikelnummer,endPos.AuspraegungID,endPos.MengeArt,endPos.Mengeneinheit,endPos.MengeUmrechnung,0,0,0);
					// The booked amount is brought to a base quantity first and then into the
					// parent's storage unit, so it can be compared with the target in the same
					// unit.
					decimal endMenge2Pos = endPos.GetBasisMenge(_menge,(Enumerations.MDEMengeArten)endPos.MengeArt);
					decimal endMenge2 = pos.GetMenge(endMenge2Pos,Enumerations.MDEMengeArten.MDEMengeArtLager);
					decimal diffMenge = RessourceMenge2Dec - endMenge2;
					if (diffMenge <= 0) {
						endMenge2ResErledigt = true;
						break;
					}
				}
			}
			// One component that is missing or short is enough to make the whole result false.
			if (!okArtikel) {
				ok = false;
				break;
			}
			if (!endMenge2ResErledigt) {
				ok = false;
				break;
			}
		}
		return ok;
	}

	/// <summary>
	/// Shows the open components of the document's resource position in a selection dialog.
	/// ItemIndex returns the picked row's index, which is also kept for GetOfneneBelPosId; on
	/// cancel or no selection it falls back to the document's BlatternIndex, and any value below -1
	/// becomes -1.
	/// </summary>
	public virtual DialogResult OpenBelegPositionFormBlattern(Beleg beleg, out int ItemIndex)
	{
		frmAuswahl frmPositionenenBlattern = new frmAuswahl();
		string itemCol = "PosIndex";
		string artCol = new string('*',8);
		string bezCol = new string('*',77);
		string mengCol = "Restmenge";
		ItemIndex = -1;
		frmPositionenenBlattern.Text = beleg.ResourcePosition.Artikelnummer + "\t" + beleg.ResourcePosition.Bezeichnung1;
		frmPositionenenBlattern.lstView.View = View.Details;
		frmPositionenenBlattern.lstView.CheckBoxes = false;
		frmPositionenenBlattern.lstView.FullRowSelect = true;
		// The first column is 0 wide, so it holds the row index without showing it; the other
		// columns are given width -2.
		frmPositionenenBlattern.lstView.Columns.Add(itemCol,0,HorizontalAlignment.Left);
		frmPositionenenBlattern.lstView.Columns.Add(artCol,-2,HorizontalAlignment.Left);
		frmPositionenenBlattern.lstView.Columns.Add(bezCol,-2,HorizontalAlignment.Left);
		frmPositionenenBlattern.lstView.Columns.Add(mengCol,-2,HorizontalAlignment.Left);
		Cursor.Current = Cursors.WaitCursor;
		LoadAuswahlForm2ResourcePositionBlattern(frmPositionenenBlattern, beleg);
		Cursor.Current = Cursors.Default;
		// Preselects the entry chosen last time, found by its hidden index text.
		if (_positionenenListBlatternIndex != 0) {
			for (int x=0;x<frmPositionenenBlattern.lstView.Items.Count;x++) {
				ListViewItem lvItem = frmPositionenenBlattern.lstView.Items[x];
				if (lvItem.Text == _positionenenListBlatternIndex.ToString()) {
					frmPositionenenBlattern.lstView.Items[x].Selected = true;
					break;
				}
			}
		}
		frmPositionenenBlattern.ShowDialog();
		if (frmPositionenenBlattern.DialogResult == DialogResult.OK) {
			if (frmPositionenenBlattern.lstView.SelectedIndices.Count > 0) {
				ItemIndex = frmPositionenenBlattern.lstView.SelectedIndices[0];
				ListViewItem lvItem = frmPositionenenBlattern.lstView.Items[ItemIndex];
				// The list index is mapped back through the item text, because fillListView leaves
				// out rows with nothing remaining, so the two indexes can differ.
				ItemIndex = int.Parse(lvItem.Text);
				_positionenenListBlatternIndex = ItemIndex;
			} else {
				ItemIndex = (beleg.BlatternIndex > -1 ? beleg.BlatternIndex : -1);
			}
		} else {
			ItemIndex = (beleg.BlatternIndex > -1 ? beleg.BlatternIndex : -1);
		}
		return frmPositionenenBlattern.DialogResult;
	}

	/// <summary>
	/// The order matters: the target pass clears and rebuilds the list, the booked pass adds to it,
	/// and the recalculation then moves any overshoot on to later entries before display.
	/// </summary>
	private void LoadAuswahlForm2ResourcePositionBlattern(frmAuswahl frmPositionenenBlattern, Beleg beleg) {
		fillSollMenge2ResourceRestPositionen();
		fillIstMenge2ResourceRestPosition(beleg);
		RecalcRestPositionen();
		fillListView(frmPositionenenBlattern);
	}

	/// <summary>
	/// Creates one entry per component row at the current level, in view order, with a target of
	/// parent quantity × per-unit quantity rounded to the row's decimals, and a booked quantity of
	/// 0.
	/// </summary>
	private void fillSollMenge2ResourceRestPositionen() {
		_restPositionen.Clear();
		string rowFilter = "Mandant = {0} AND Ebene = {1} AND Artikelnummer = {2} AND AuspraegungID = {3}";
		this.abaMdeGetRessourcenliste.DefaultView.RowFilter = String.Format(rowFilter,
			_mandant.ToString(),_aktuelleEbene.ToString(),Tools.Str2Sql(ResourcePosition.Artikelnummer),ResourcePosition.AuspraegungID.ToString());
		for (int x=0;x<this.abaMdeGetRessourcenliste.DefaultView.Count;x++) {
			DataRow defRow = this.abaMdeGetRessourcenliste.DefaultView[x].Row;
			RestPosition restPos = new RestPosition();
			double mengePro1Dbl = (defRow.IsNull("MengePro1Dbl") ? 0 : (double)defRow["MengePro1Dbl"]);
			short mengeNKS = (defRow.IsNull("MengeNKS") ? (short)0 : (short)defRow["MengeNKS"]);
			double sollMengeAll = Convert.ToDouble(ResourcePosition.Menge);
			decimal sollMenge = Convert.ToDecimal(mengePro1Dbl * sollMengeAll);
			sollMenge = Decimal.Round(sollMenge, mengeNKS);

			restPos.Index = x;
			restPos.BelPosID = (int)defRow["BelPosID"];
			restPos.Artikelnummer = (defRow.IsNull("Ressourcenummer") ? "" : (string)defRow["Ressourcenummer"]);
			restPos.AuspraegungID = (defRow.IsNull("AuspraegungIDRessource") ? 0 : (int)defRow["AuspraegungIDRessource"]);
			restPos.Matchcode = (defRow.IsNull("Matchcode") ? "" : (string)defRow["Matchcode"]);
			restPos.MengeArt = ResourcePosition.MengeArt;
			restPos.Mengeneinheit = (defRow.IsNull("Lagermengeneinheit") ? "" : (string)defRow["Lagermengeneinheit"]);
			restPos.Umrechnung = ResourcePosition.MengeUmrechnung;
			restPos.SollMenge = sollMenge;
			restPos.IstMenge = 0;
			_restPositionen.Add(restPos);
		}
	}

	/// <summary>
	/// Adds the quantities of all sub-positions booked under the document's resource position.
	/// </summary>
	private void fillIstMenge2ResourceRestPosition(Beleg istBeleg) {
		if (istBeleg.ResourcePosition == null) return;
		for (int x=0;x < istBeleg.ResourcePosition.BelPosSubPosListe.Count;x++) {
			BelegPosition pos = istBeleg.ResourcePosition.BelPosSubPosListe[x];
			fillIstMenge2RestPosition(pos);
		}
	}

	/// <summary>
	/// Credits the whole quantity of the position to the first entry with the same article,
	/// variant, quantity kind and conversion factor that still has something remaining. Positions
	/// not marked SaveZulassig, and quantities with no open entry, are left out.
	/// </summary>
	private void fillIstMenge2RestPosition(BelegPosition pos) {
		if (pos == null) return;
		if (!pos.SaveZulassig) return;
		for (int x=0;x<_restPositionen.Count;x++) {
			RestPosition restPos = _restPositionen[x];
			if (restPos.Artikelnummer==pos.Artikelnummer && restPos.AuspraegungID==pos.AuspraegungID && restPos.MengeArt==pos.MengeArt && restPos.Umrechnung==pos.MengeUmrechnung &&
				(restPos.SollMenge-restPos.IstMenge) > 0) {
				restPos.IstMenge = restPos.IstMenge + pos.Menge;
				break;
			}
		}
	}

	/// <summary>
	/// Looks for entries that have been booked past their target and hands the excess on.
	/// </summary>
	private void RecalcRestPositionen() {
		for (int x=0;x<_restPositionen.Count;x++) {
			RestPosition restPos = _restPositionen[x];
			if ((restPos.SollMenge-restPos.IstMenge) < 0) {
				RecalcRestPosition(restPos, x);
			}
		}
	}

	/// <summary>
	/// Moves the excess to later entries with the same key that still have room, starting at the
	/// given index (the entry itself never qualifies). For example, targets of 5 and 5 with 7
	/// booked on the first: the first is set back to 5 and the second gets 2, leaving 3. An entry
	/// pushed past its target in turn recurses.
	/// </summary>
	private void RecalcRestPosition(RestPosition restPos, int restPosIndex) {
		decimal restMenge;
		for (int x=restPosIndex;x<_restPositionen.Count;x++) {
			RestPosition istRestPos = _restPositionen[x];
			if (restPos.Artikelnummer==istRestPos.Artikelnummer && restPos.AuspraegungID==istRestPos.AuspraegungID && restPos.MengeArt==istRestPos.MengeArt && restPos.Umrechnung==istRestPos.Umrechnung &&
				(restPos.SollMenge-restPos.IstMenge) < 0 && (istRestPos.SollMenge-istRestPos.IstMenge) > 0) {
				restMenge = restPos.SollMenge - restPos.IstMenge;
				restPos.IstMenge = restPos.IstMenge + restMenge;
				restMenge = restMenge * -1;
				istRestPos.IstMenge = istRestPos.IstMenge + restMenge;
				if ((istRestPos.SollMenge-istRestPos.IstMenge) < 0) {
					RecalcRestPosition(istRestPos, x);
				}
			}
		}
	}

	/// <summary>
	/// Lists every entry whose remainder is non-zero, negative included; the text holds the entry's
	/// index and the last column holds the remainder formatted with "G0".
	/// </summary>
	private void fillListView(frmAuswahl frmPositionenenBlattern) {
		frmPositionenenBlattern.lstView.Items.Clear();
		foreach (RestPosition restPos in _restPositionen) {
			decimal restMenge = restPos.SollMenge - restPos.IstMenge;
			if (restMenge != 0) {
				ListViewItem lvItem;
				lvItem = new ListViewItem();
				lvItem.Text = restPos.Index.ToString();
				lvItem.SubItems.Add(restPos.Artikelnummer);
				lvItem.SubItems.Add(restPos.Matchcode);
				lvItem.SubItems.Add(restMenge.ToString("G0"));
				frmPositionenenBlattern.lstView.Items.Add(lvItem);						
			}
		}
	}
	#region RestPositionKlasse
	/// <summary>
	/// One component row of the browse list, with its target and booked quantities; the matching
	/// key is article, variant, quantity kind and conversion factor.
	/// </summary>
	class RestPosition {
		public int Index;
		public int BelPosID;
		public string Artikelnummer;
		public int AuspraegungID;
		public string Matchcode;
		public int MengeArt;
		public string Mengeneinheit;
		public decimal Umrechnung;
		public decimal SollMenge;
		public decimal IstMenge;
	}	
	#endregion
}
}
