/*
 * Drives a modal dialog that edits the pallet-label settings of a document position, which are
 * held on a single sub-position. OpenForm fills the carrier combo box from the database and
 * preselects a carrier. It then obtains or creates the sub-position through InitPosition, shows
 * the form and, on OK, writes the entered values back through setValues. The carrier list in
 * _listLadungstraeger is reloaded for each dialog and maps combo descriptions to carrier codes and
 * back. SetValuesDefault fills the same sub-position fields without any dialog.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using System.Drawing;
using System.IO.Ports;

namespace belnetor.MDE.Device.App
{
    class OnlineEtikettierung
    {
        DBManager _dbManager;
        Mandant _mandant;
        Session _session;
        Tools _tools;
        /// <summary>
        /// Filled by loadLadungstraeger in the same order as the combo items and searched by
        /// getLadungstraeger.
        /// </summary>
        List<LT> _listLadungstraeger = new List<LT>();

        public OnlineEtikettierung(Session session, Mandant mandant, DBManager dbmanager, Tools tools)
        {
            _dbManager = dbmanager;
            _mandant= mandant;
            _session = session;
            _tools = tools;
        }

        public BelegPosition InitPosition(BelegPosition pos)
        {
            BelegPosition OnlineEtikettierungPos = null;
            // With no sub-position a new one is created; with exactly one it is reused; with more
            // than one the method returns null.
            if (pos.BelPosSubPosListe.Count == 0)
            {
                // ResourcePosition points at pos only while InitBelegPosition runs and is cleared
                // again afterwards, so the setting lasts for this creation alone.
                _session.aktuellerBeleg.ResourcePosition = pos;
                OnlineEtikettierungPos = _session.aktuellerBeleg.InitBelegPosition();
                OnlineEtikettierungPos.Menge = pos.Menge;
                OnlineEtikettierungPos.MengeBasis = pos.MengeBasis;
                // 1002 is the position type given to the created sub-position; keep it as it
                // stands.
                OnlineEtikettierungPos.PosType = 1002;
                OnlineEtikettierungPos.Artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
                //Session Mandant anpassen
                OnlineEtikettierungPos.BelegJahr = _mandant.BelegIahr;
                //Standadwerte festlegen
                OnlineEtikettierungPos.Ladungstraeger = pos.Artikel.USER_PalettenLadungstraeger;
                // Reference data is reset to zeros and empty strings before the parent link is
                // cleared.
                OnlineEtikettierungPos.InitBelegPositionReferenz(0, 0, 0, 0, 0, string.Empty, string.Empty, 0, string.Empty, string.Empty, 0, true);
                OnlineEtikettierungPos.ParentPosition = null;
                // Die AktuellePosition des Beleges wieder auf Null setzen
                _session.aktuellerBeleg.ResourcePosition = null;
            }
            else if (pos.BelPosSubPosListe.Count == 1) 
            {
                OnlineEtikettierungPos = pos.BelPosSubPosListe[0];
                // A reused sub-position takes the parent's current quantities, so it follows later
                // changes to Menge.
                OnlineEtikettierungPos.Menge = pos.Menge;
                OnlineEtikettierungPos.MengeBasis = pos.MengeBasis;
            }
            return OnlineEtikettierungPos; 
        }

        public void OpenForm(BelegPosition pos, Point formLocation)
        {
            frmOnlineEtikettierung _frm = new frmOnlineEtikettierung();
            // The carrier list must be loaded before selectCboItem, which looks descriptions up in
            // it and in the combo items.
            loadLadungstraeger(_frm);
            selectCboItem(pos, _frm);
            _frm.lblEinheit.Text = pos.Mengeneinheit;
            BelegPosition posSub = InitPosition(pos);
            _frm.txtSollmengeHandelseinheitJePalette.Text = pos.Artikel.USER_VPVKUmrechnung.ToString();
            // Label count priority is a non-zero count already on the sub-position, else a
            // non-zero article default, else 1; for example, sub-position 0 and article 3 shows 3.
            if (posSub.PalettenEtikettAnzahl != null && posSub.PalettenEtikettAnzahl != 0)
            { _frm.txtPalettenetikettAnzahl.Text = posSub.PalettenEtikettAnzahl.ToString(); }
            else if (pos.Artikel.USER_PalettenetikettAnzahl != 0)
            { _frm.txtPalettenetikettAnzahl.Text = pos.Artikel.USER_PalettenetikettAnzahl.ToString(); }
            else
            { _frm.txtPalettenetikettAnzahl.Text = "1"; }
            if(posSub.MitUebernameInArtikelstamm != null && posSub.MitUebernameInArtikelstamm == true)
            { _frm.chkMitUebernameInArtikelstamm.Checked = true; }
            _frm.txtSollmengeHandelseinheitJePalette.SelectAll();
            _frm.txtSollmengeHandelseinheitJePalette.Focus();
            _frm.ShowDialog();
            DialogResult dlgResult = _frm.DialogResult;
            // OK saves the form values, Cancel removes every sub-position of pos, and any other
            // result changes nothing.
            if (dlgResult == DialogResult.OK)
            { setValues(pos, posSub, _frm); }
            else if(dlgResult== DialogResult.Cancel)
            { pos.BelPosSubPosListe.Clear(); }
            _frm.Dispose();
            _frm = null;
        }

        private void selectCboItem(BelegPosition pos, frmOnlineEtikettierung frm) 
        {
            string ladungstrZuColletierung = string.Empty; 
            BelegPosition posSub = null;
            if (pos.BelPosSubPosListe.Count > 0)
            {
                posSub = pos.BelPosSubPosListe[0];
            }

            // The carrier code comes from the existing sub-position when it has one, else from the
            // article's default pallet carrier.
            if (posSub != null && posSub.Ladungstraeger != string.Empty)
            { ladungstrZuColletierung = posSub.Ladungstraeger; }
            else
            { ladungstrZuColletierung = pos.Artikel.USER_PalettenLadungstraeger; }

            if (ladungstrZuColletierung == string.Empty)
            { return; }
            // If the code is not found, a default LT with a null description comes back; it
            // matches no combo item, so nothing is selected.
            string bezeichnung = getLadungstraeger(ladungstrZuColletierung, "").Bezeichnung;
            for (int i = 0; i < frm.cboLadungstraeger.Items.Count; i++)
            {
                if (frm.cboLadungstraeger.Items[i].ToString() == bezeichnung)
                {
                    frm.cboLadungstraeger.SelectedIndex = i;
                    break;
                }
            }
        }

        private void setValues(BelegPosition pos, BelegPosition posSub, frmOnlineEtikettierung frm)
        {
            // The texts are parsed as typed; text that is not a number makes decimal.Parse or
            // int.Parse throw.
            posSub.SollmengeHandelseinheitJePalette = decimal.Parse(frm.txtSollmengeHandelseinheitJePalette.Text);
            posSub.PalettenEtikettAnzahl = int.Parse(frm.txtPalettenetikettAnzahl.Text);
            posSub.MitUebernameInArtikelstamm = frm.chkMitUebernameInArtikelstamm.Checked;
            string ladungstraegerBezeichnung =  frm.cboLadungstraeger.Text;
            // The chosen description is turned back into its carrier code; with no text in the
            // combo the sub-position keeps its carrier.
            if (ladungstraegerBezeichnung != string.Empty)
            { posSub.Ladungstraeger = getLadungstraeger("", ladungstraegerBezeichnung).Ladungstraeger; }
            
        }
            
        public void SetValuesDefault(BelegPosition pos, BelegPosition posSub)
        {
            decimal umrechnung = 1;
            
            // A conversion factor of 0 is treated as 1, so MengeBasis 4 with factor 12 gives 48,
            // and with factor 0 gives 4.
            if (pos.Artikel.USER_Handelseinheit.USER_UmrechnungHandelseinheit != 0)
            {
                umrechnung = pos.Artikel.USER_Handelseinheit.USER_UmrechnungHandelseinheit;
            }

            posSub.SollmengeHandelseinheitJePalette = pos.MengeBasis * umrechnung;

            if (pos.Artikel.USER_PalettenetikettAnzahl != 0)
            {
                posSub.PalettenEtikettAnzahl = pos.Artikel.USER_PalettenetikettAnzahl;
            }
            else
            {
                posSub.PalettenEtikettAnzahl = 1;
            }
            posSub.MitUebernameInArtikelstamm = false;
            posSub.Ladungstraeger = pos.Artikel.USER_PalettenLadungstraeger;
        }

        private void loadLadungstraeger(frmOnlineEtikettierung frm)
        {
            // Selects only carriers of the current client with Typ 0 and Aktiv -1, ordered by
            // description so the combo lists them alphabetically.
            string sqlLadungstraeger = @"SELECT Ladungstraeger,Bezeichnung FROM jallaRex " +
                                              "WHERE Mandant = " + _mandant.MandantID.ToString() + " " +
                                              "AND Typ = 0 " +
                                              "AND Aktiv = -1 " +
                                              "ORDER BY Bezeichnung";
            string ladungstraeger = string.Empty;
            string ladungstraegerBez = string.Empty;
            _listLadungstraeger.Clear();
            frm.cboLadungstraeger.Items.Clear();
            System.Data.DataTable dtLadstrager = _dbManager.GetDataTable(sqlLadungstraeger, "jallaRex");
            // A null table leaves both the list and the combo empty.
            if (dtLadstrager == null) { return; }
            try
            {
                for (int i = 0; i < dtLadstrager.Rows.Count; i++)
                {
                    System.Data.DataRow dr = dtLadstrager.Rows[i];
                    // Null columns become empty strings.
                    ladungstraeger = (dr.IsNull(0)) ? string.Empty : (string)dr["Ladungstraeger"];
                    ladungstraegerBez = (dr.IsNull(1)) ? string.Empty : (string)dr["Bezeichnung"];
                    frm.cboLadungstraeger.Items.Add(ladungstraegerBez);
                    LT ls = new LT();
                    ls.Ladungstraeger = ladungstraeger;
                    ls.Bezeichnung = ladungstraegerBez;
                    _listLadungstraeger.Add(ls);
                }
            }
            catch
            {
                // On any failure while copying rows, the lookup list is emptied.
                _listLadungstraeger.Clear();
            }
        }

        /// <summary>
        /// Returns the first entry whose code equals ladungstraeger or whose description equals
        /// bezeichnung; otherwise returns a default LT.
        /// </summary>
        private LT getLadungstraeger(string ladungstraeger, string bezeichnung)
        {
            LT lt = new LT();
            for (int i = 0; i < _listLadungstraeger.Count; i++)
            {
                if (_listLadungstraeger[i].Ladungstraeger == ladungstraeger
                || _listLadungstraeger[i].Bezeichnung == bezeichnung)
                {
                    lt = _listLadungstraeger[i];
                    break;
                }
            }
            return lt;
        }

        /// <summary>
        /// A value type, so getLadungstraeger hands back a copy; the default instance has both
        /// fields null.
        /// </summary>
        private struct LT
        {
            public string Ladungstraeger;
            public string Bezeichnung;
        }

    }
}
