/*
 * Turns a scanned pallet into document positions, checks and proposes stock quantities, and
 * resolves typed or scanned article input on the device form. initPositionen gathers the pallet
 * and its child pallets, either through a stored procedure when online or by a recursive table
 * query when offline. It narrows them by a selection dialog or by auto-selection, checks their
 * release status and zero quantities, creates the positions, and deletes what it created if a step
 * fails. The _istPanelBelegPositionDisabled flag locks the position panel for the whole run. The
 * stock methods read the stock of _aktuelleLagerplatzId through the article's cache and clear that
 * cache afterwards. suchenArtikel normalizes the input, searches online and then locally, and ends
 * with an optional article split.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Runtime.CompilerServices;

using System.Windows.Forms;

using System.Data;
using System.Data.SqlClient;
using System.Xml.Serialization;

using belnetor.Waage.Core;
using System.Linq;
using System.Data.Common;
using NORDIC_MHL;
using belnetor.MDE.Shared;
using belnetor.MDE.Interface;
using System.Text;
using System.Runtime.InteropServices.ComTypes;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Ends the lock taken by disableContorlsFuerAufloesen. Clearing the flag lets
        /// enablePanelBelegPosition and disablePanelBelegPosition act on the panel again. Every
        /// exit path of initPositionen calls this, so the panel is never left locked after a pallet
        /// is resolved.
        /// </summary>
        private void enableContorlsFuerAufloesen()
        {
            _istPanelBelegPositionDisabled = false;
            panelBelegPosition.Enabled = true;
        }

        /// <summary>
        /// Disables the panel and sets the lock flag. While the flag is set, the ordinary enable
        /// and disable helpers do nothing, so other code cannot re-enable the panel in the middle
        /// of a pallet resolution.
        /// </summary>
        private void disableContorlsFuerAufloesen()
        {
            _istPanelBelegPositionDisabled = true;
            panelBelegPosition.Enabled = false;
        }

        /// <summary>
        /// Enables the panel only when no resolution lock is active. While locked, the call is
        /// ignored and the panel stays disabled.
        /// </summary>
        private void enablePanelBelegPosition()
        {
            if (_istPanelBelegPositionDisabled == false)
            {
                panelBelegPosition.Enabled = true;
            }
        }

        /// <summary>
        /// Also does nothing while locked. The panel is already disabled by the lock in that case,
        /// so skipping the call changes nothing visible.
        /// </summary>
        private void disablePanelBelegPosition()
        {
            if (_istPanelBelegPositionDisabled == false)
            {
                panelBelegPosition.Enabled = false;
            }
        }
        /// <summary>
        /// Returns false when the pallet's release status is not allowed by the document type's
        /// release mode, after showing message 5350 with the status text and the shipping unit. For
        /// a blocked pallet, a non-empty blocking reason is appended to the status text, so status
        /// "X" with reason "Y" is shown as "X - Y". An empty reason leaves the status text alone.
        /// </summary>
        private bool pruefenPaletteFreigabe(Palette pal)
        {
            bool isOk = true;

            // Sperrstatus prüfen
            if (Tools.ValidateFreigabeStatus(pal.FreigabeStatus, _session.aktuellerBeleg.Belegart.FreigabeStatusZulaessigModus) == false)
            {
                string vUnit = pal.Versandeinheit.ToString();
                string statusbez = pal.GetFreigabeStatusBezeichnung();
                string sperrgrund = string.Empty;

                if (pal.FreigabeStatus == Enumerations.FreigabeStatus.Gesperrt)
                {
                    // Laden des Sperrgrundes
                    sperrgrund = pal.GetSpergrundBezeichnung();
                    if (string.IsNullOrEmpty(sperrgrund) == false)
                    {
                        statusbez += " - " + sperrgrund;
                    }
                }

                // Zeige Meldung
                Messages.ZeigeMeldung(5350, statusbez, vUnit);
                isOk = false;
            }
            return isOk;
        }
        /// <summary>
        /// Creates document positions for a scanned pallet and its child pallets, and returns false
        /// only when a release check, position creation or quantity check fails. Two cancel paths
        /// return true without creating anything: a failed child-pallet load and a rejected zero
        /// quantity. In both, isOk is still untouched. Positions are read back from
        /// _aktuelleBelegPosition after each erzeugeBelegPosition call.
        /// </summary>
        private bool initPositionen(Palette palette)
        {
            // Index 0 always holds the scanned pallet and the children follow it.
            // initDilaogMitKindPaletten and autoAuswahlLetztesKind rely on this order when they
            // remove the first entry.
            List<Palette> paletten = new List<Palette>();
            long versandeinheit;
            short belegjahr;
            bool isOk = true;
            bool cancel;

            cancel = false;

            Application.DoEvents();
            paletten.Add(palette);
            versandeinheit = palette.Versandeinheit;
            belegjahr = palette.BelegJahr;
            // Locks the panel for the whole resolution. Each of the four return paths below
            // unlocks it again.
            disableContorlsFuerAufloesen();

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            Application.DoEvents();

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            // Online, the stored-procedure overload is used, which can report cancel when no data
            // set comes back or the data cannot be read. Offline, the recursive query is used,
            // which has no cancel signal and returns an empty list instead.
            if (_konfigurator.Settings.Online)
            {
                paletten.AddRange(getKindPaletten(versandeinheit, belegjahr, out cancel));
            }
            else
            {
                paletten.AddRange(getKindPaletten(versandeinheit, belegjahr));
            }

            if (cancel)
            {
                paletten.Clear();
            }

            System.Windows.Forms.Cursor.Current = Cursors.Default;

            // A failed load ends here with isOk still true, so the caller sees success although no
            // position was created.
            if (cancel)
            {
                enableContorlsFuerAufloesen();
                return isOk;
            }


            Application.DoEvents();

            // Value 4 lets the user pick children in a dialog, and value 5 keeps only the last
            // child with a positive base quantity. Both drop the scanned pallet itself whenever it
            // has children. Any other value keeps the scanned pallet and all children, and an
            // emptied list simply creates nothing below.
            if (_session.aktuellerBeleg.Belegart.PalInPalWirkung == 4)
            {
                initDilaogMitKindPaletten(paletten);
            }

            if (_session.aktuellerBeleg.Belegart.PalInPalWirkung == 5)
            {
                autoAuswahlLetztesKind(paletten);
            }

            // Every pallet's release status is checked before any position is created. The first
            // blocked pallet stops the check, so nothing is created and false is returned.
            for (int i = 0; i < paletten.Count; i++)
            {
                Palette pal = paletten[i];
                isOk = pruefenPaletteFreigabe(pal);
                if (isOk == false)
                {
                    cancel = true;
                    break;
                }
            }

            if (cancel)
            {
                enableContorlsFuerAufloesen();
                paletten.Clear();
                return isOk;
            }

            // The zero-quantity rule runs only when several pallets remain. Pallets without a
            // position are skipped. Any master position with a base quantity of 0 or less cancels
            // the whole run, and because the release checks have passed, isOk is true on this
            // return.
            if (paletten.Count > 1)
            {
                if (!_session.aktuellerBeleg.Belegart.IstNullMengenErlaubt)
                {
                    for (int i = 0; i < paletten.Count; i++)
                    {
                        if (!paletten[i].IsPaletteOhnePosition())
                        {
                            if (paletten[i].MasterPosition.MengeBasis <= 0)
                            {
                                MessageBox.Show("Nullmengen sind nicht erlaubt!", "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                                cancel = true;

                                break;
                            }
                        }
                    }

                    if (cancel)
                    {
                        enableContorlsFuerAufloesen();
                        paletten.Clear();
                        return isOk;
                    }
                }
            }

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            Application.DoEvents();

            List<BelegPosition> listBelPos = new List<BelegPosition>();

            const string MESSAGE_BITTE_WARTEN = "Bitte warten!";
            // The progress bar is only shown for multi-pallet runs. It gets Count + 1 steps and is
            // moved once per pallet, e.g. 4 steps for 3 pallets, of which 3 are used.
            if (paletten.Count > 1)
            {
                Tools.Metr.Init(MESSAGE_BITTE_WARTEN, paletten.Count + 1);
                Application.DoEvents();
            }
            BelegPosition belPos;

            // Walks backwards, so the entry at index 0 is created last. That entry is the scanned
            // parent whenever it was kept, and _fuellenBelPosTab is true only on that final step.
            for (int i = paletten.Count - 1; i > -1; i--)
            {
                if (paletten.Count > 1)
                {
                    Tools.Metr.MoveBar();
                    Application.DoEvents();
                }
                bool istPaletteImBelegSchonVorhanden = false;
                Palette pal = paletten[i];
                // When a document type forbids the same pallet twice, the existing position with
                // the same shipping unit and year is tagged with the scanned pallet and message
                // 5014 is shown. No new position is made, and the tagged position is not in
                // listBelPos, so a later rollback leaves it in place.
                if (_session.aktuellerBeleg.Belegart.MehrfachePalettenInBelegZulaessig == false)
                {
                    for (int j = 0; j < _session.aktuellerBeleg.BelPosList.Count; j++)
                    {
                        belPos = _session.aktuellerBeleg.BelPosList[j];
                        if (belPos.Palette != null)
                        {
                            if (belPos.Palette.Versandeinheit == pal.Versandeinheit && belPos.Palette.BelegJahr == pal.BelegJahr)
                            {
                                belPos.SetGescanntVersandeinheit(palette.BelegJahr, palette.Versandeinheit);
                                istPaletteImBelegSchonVorhanden = true;
                                Messages.ZeigeMeldung(5014, palette.Versandeinheit.ToString());
                                break;
                            }
                        }
                    }
                }
                if (istPaletteImBelegSchonVorhanden == false)
                {
                    if (i != 0)
                    {
                        this._fuellenBelPosTab = false;
                    }
                    else
                    {
                        this._fuellenBelPosTab = true;
                    }



                    // A failed creation stops the loop and triggers the rollback below. A fresh
                    // NVEParser is passed for each pallet, and the shipping unit is given as text.
                    isOk = erzeugeBelegPosition(pal.MasterPosition.Artikel, pal, null, new NVEParser(), pal.Versandeinheit.ToString());
                    this.Visible = true;
                    if (isOk == false)
                    {
                        cancel = true;
                        isOk = false;
                        break;
                    }

                    // Collects each created position for a possible rollback. It is tagged with
                    // the year and shipping unit of the pallet that was actually scanned, not its
                    // own.
                    if (_aktuelleBelegPosition != null)
                    {
                        listBelPos.Add(_aktuelleBelegPosition);
                        _aktuelleBelegPosition.SetGescanntVersandeinheit(palette.BelegJahr, palette.Versandeinheit);
                    }

                    if (_aktuelleBelegPosition != null)
                    {
                        // A non-zero second quantity shown on the new position is applied through
                        // SetMenge2Position and then saved. A value of 0 skips both calls.
                        Decimal menge2 = _aktuelleBelegPosition.Menge2Display;
                        if (menge2 != 0)
                        {
                            SetMenge2Position(ref menge2, _aktuelleBelegPosition);
                            SaveGescanntePositionenWennMengeAenderbar(_aktuelleBelegPosition);
                        }
                    }

                    if (isOk && _aktuelleBelegPosition != null)
                    {
                        // The target-quantity check for the second quantity runs only for child
                        // pallets, not for the scanned pallet itself. Its failure cancels the run
                        // like any other failure.
                        if (pal.Versandeinheit != versandeinheit || pal.BelegJahr != belegjahr)
                        {
                            isOk = checkSollMenge2Artikel(_aktuelleBelegPosition);
                        }
                    }


                    if (isOk == false)
                    {
                        cancel = true;
                        isOk = false;
                        break;
                    }
                }
            }
            if (paletten.Count > 1)
            {
                Tools.Metr.Close();
            }

            // On cancel, every position created in this run is deleted by its Index, so a partly
            // resolved pallet leaves no positions behind.
            if (cancel)
            {
                if (listBelPos.Count > 0)
                {
                    for (int i = 0; i < listBelPos.Count; i++)
                    {
                        belPos = listBelPos[i];
                        _session.aktuellerBeleg.DeleteBelegPosition(belPos.Index);
                    }
                }
            }

            // Clears the scanned-unit tag on the position that belongs to the scanned pallet
            // itself, while children keep it. Example: scanning unit 1000 with children 1001 and
            // 1002 leaves 1001 and 1002 tagged with 1000, and the position of 1000 tagged 0/0.
            for (int i = 0; i < listBelPos.Count; i++)
            {
                belPos = listBelPos[i];
                if (belPos.Palette != null)
                {
                    if (belPos.Palette.Versandeinheit == palette.Versandeinheit && belPos.Palette.BelegJahr == palette.BelegJahr)
                    {
                        belPos.SetGescanntVersandeinheit(0, 0);
                    }
                }
            }

            enableContorlsFuerAufloesen();
            System.Windows.Forms.Cursor.Current = Cursors.Default;
            this._fuellenBelPosTab = true;
            return isOk;
        }
        /// <summary>
        /// Offline lookup of all descendants, depth first: each child is followed at once by its
        /// own descendants. For parent P with children A (child A1) and B, the result is A, A1, B.
        /// A missing or empty table returns an empty list, and pallets that fail to load are
        /// skipped together with their subtree.
        /// </summary>
        private List<Palette> getKindPaletten(long vaterVersandeinheit, short vaterBelegjahr)
        {
            string sql;
            DataTable dt;
            long vUnit;
            short jahr;
            List<Palette> paletten = new List<Palette>();

            sql = @"SELECT Versandeinheit,Belegjahr FROM abaPaletten WHERE VaterVersandeinheit = " + vaterVersandeinheit.ToString() + " AND VaterBelegjahr = " + vaterBelegjahr.ToString() + " AND Mandant = " + _mandantId.ToString();
            dt = _dbManager.GetDataTable(sql, "abaPaletten");
            if (dt == null)
            {
                return paletten;
            }
            if (dt.Rows.Count == 0)
            {
                return paletten;
            }
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                DataRow row = dt.Rows[i];
                // These unboxing casts need the columns to arrive as exactly long and short. Any
                // other boxed type throws InvalidCastException.
                vUnit = (long)row[0];
                jahr = (short)row[1];
                Palette pal = new Palette(_mandant, _dbManager, _tools, _session);
                pal.ReadPaletteFromDB2(vUnit, jahr);
                if (pal.IsInitialize)
                {
                    paletten.Add(pal);
                    paletten.AddRange(getKindPaletten(pal.Versandeinheit, pal.BelegJahr));
                }
            }
            return paletten;
        }
        /// <summary>
        /// Online lookup of the child pallets through a stored procedure with typed parameters for
        /// parent unit, parent year and client. cancel is set when no data set comes back or when
        /// reading it throws. The returned list then holds what was built so far, which is empty
        /// when no data set arrives.
        /// </summary>
        private List<Palette> getKindPaletten(long vaterVersandeinheit, short vaterBelegjahr, out bool cancel)
        {
            const string STORED_PROCEDURE = "abaMDEsp_getPaletten";

            string sql;
            DataSet dataSet = null;
            List<Palette> paletten = new List<Palette>();
            cancel = false;

            List<SqlParameter> parameter = new List<SqlParameter>();
            SqlParameter parameterInputVersandeinheit = new SqlParameter("@VaterVersandeinheit", SqlDbType.BigInt);
            parameterInputVersandeinheit.Value = vaterVersandeinheit;
            parameter.Add(parameterInputVersandeinheit);

            SqlParameter parameterInputBelegjahr = new SqlParameter("@VaterBelegjahr", SqlDbType.SmallInt);
            parameterInputBelegjahr.Value = vaterBelegjahr;
            parameter.Add(parameterInputBelegjahr);

            SqlParameter parameterInputMandant = new SqlParameter("@Mandant", SqlDbType.SmallInt);
            parameterInputMandant.Value = _mandantId;
            parameter.Add(parameterInputMandant);

            dataSet = _dbManager.ExecuteProcedure(STORED_PROCEDURE, parameter);
            if (dataSet == null)
            {
                cancel = true;
                return paletten;
            }

            try
            {
                // The tables are named by position so that InitPaletten can find them by name. At
                // least four result tables are required, and fewer throw into the catch below. A
                // fifth table is optional.
                dataSet.DataSetName = "Palette";
                dataSet.Tables[0].TableName = "abaPaletten";
                dataSet.Tables[1].TableName = "abaPalettenPos";
                dataSet.Tables[2].TableName = "abaPalettenPosChargen";
                dataSet.Tables[3].TableName = "abaPalettenPosSerienNr";


                if (dataSet.Tables.Count > 4)
                {
                    dataSet.Tables[4].TableName = "abaTmpMDEGescanntePositionen";
                }

                Palette pal = new Palette(_mandant, _dbManager, _tools, _session);
                paletten = pal.InitPaletten(dataSet);
            }
            catch (Exception ex)
            {
                // Any error while naming the tables or building the pallets is shown to the user
                // and turned into a cancel, not passed on.
                MessageBox.Show(ex.Message, "MDE Belege");
                cancel = true;
            }

            // The data set is disposed once the pallets are built, on both the success and the
            // error path.
            if (dataSet != null)
            {
                dataSet.Dispose();
                dataSet = null;
            }

            return paletten;
        }
        /// <summary>
        /// Replaces the list in place with the children the user checks. A list with 0 or 1 entries
        /// is left unchanged, so a pallet without children keeps itself. Cancel, any result other
        /// than OK, or no checked items leaves the list empty.
        /// </summary>
        private void initDilaogMitKindPaletten(List<Palette> paletten)
        {
            if (paletten.Count == 0)
            {
                return;
            }
            if (paletten.Count == 1)
            {
                return;
            }

            // The scanned parent is removed, so only children are offered and item i of the list
            // view matches paletten[i].
            paletten.RemoveAt(0);
            System.Windows.Forms.ListView list = null;
            DialogResult result = openFormMitKindPaletten(paletten, out list);
            if (result == DialogResult.Cancel)
            {
                paletten.Clear();
            }
            else
            {
                if (list != null)
                {
                    if (list.Items.Count > 0)
                    {
                        List<Palette> listOfCheckedPal = new List<Palette>();
                        // Maps checked rows back by position. This works because loadKindVEInForm
                        // adds exactly one item per pallet in list order.
                        for (int i = 0; i < list.Items.Count; i++)
                        {
                            if (list.Items[i].Checked)
                            {
                                Palette pal = paletten[i];
                                listOfCheckedPal.Add(pal);
                            }
                        }
                        paletten.Clear();
                        for (int i = 0; i < listOfCheckedPal.Count; i++)
                        {
                            paletten.Add(listOfCheckedPal[i]);
                        }
                    }
                    else
                    {
                        paletten.Clear();
                    }
                }
                else
                {
                    paletten.Clear();
                }
            }
        }
        /// <summary>
        /// Replaces the list in place with the last child whose master position has a positive base
        /// quantity. Lists with 0 or 1 entries are untouched. Example: after the parent is removed,
        /// children A(0), B(5), C(0) are scanned from the end and the list becomes [B]. If no child
        /// qualifies, the list ends up empty.
        /// </summary>
        private void autoAuswahlLetztesKind(List<Palette> paletten)
        {
            if (paletten.Count == 0)
            {
                return;
            }
            if (paletten.Count == 1)
            {
                return;
            }

            paletten.RemoveAt(0);

            Palette pal = null;
            bool istPalKgfAuswahlOk = false;
            for (int i = paletten.Count - 1; i > -1; i--)
            {
                pal = null;
                pal = paletten[i];
                if (pal.MasterPosition != null)
                {
                    if (pal.MasterPosition.MengeBasis > 0)
                    {
                        istPalKgfAuswahlOk = true;
                        paletten.Clear();
                        break;
                    }
                }
            }

            if (istPalKgfAuswahlOk)
            {
                paletten.Add(pal);
            }
            else
            {
                paletten.Clear();
            }
        }
        /// <summary>
        /// Builds a check-box list view in details mode, fills it with the children, and shows it
        /// modally. The list view comes back through list only on OK and is null for every other
        /// dialog result, which initDilaogMitKindPaletten treats as "keep nothing".
        /// </summary>
        private DialogResult openFormMitKindPaletten(List<Palette> paletten, out System.Windows.Forms.ListView list)
        {
            string strHeadVersandeinheit = new String('*', 8);
            string strHeadArtikelnummer = new String('*', 60);
            string strHeadMenge = new String('*', 7);
            frmAuswahl frmVEAuswahl = new frmAuswahl();
            string strTitle = new String('*', 244);
            frmVEAuswahl.Text = strHeadMenge + "-" + strTitle;

            frmVEAuswahl.lstView.View = System.Windows.Forms.View.Details;
            frmVEAuswahl.lstView.CheckBoxes = true;
            frmVEAuswahl.lstView.FullRowSelect = true;
            frmVEAuswahl.lstView.Columns.Add(strHeadVersandeinheit, -2, System.Windows.Forms.HorizontalAlignment.Left);
            frmVEAuswahl.lstView.Columns.Add(strHeadArtikelnummer, -2, System.Windows.Forms.HorizontalAlignment.Left);
            frmVEAuswahl.lstView.Columns.Add("Index", -2, System.Windows.Forms.HorizontalAlignment.Left);
            frmVEAuswahl.lstView.Columns.Add(strHeadMenge, -2, System.Windows.Forms.HorizontalAlignment.Left);

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            loadKindVEInForm(frmVEAuswahl, paletten);
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;

            frmVEAuswahl.ShowDialog();

            list = null;
            if (frmVEAuswahl.DialogResult == DialogResult.OK)
            {
                list = frmVEAuswahl.lstView;
            }
            return frmVEAuswahl.DialogResult;
        }
        /// <summary>
        /// Adds one row per pallet in list order. The row shows the article number, the quantity in
        /// trading units without trailing zeros, the parent position index (empty when 0), the
        /// shipping unit and the pallet's ToString text. A null or empty list adds nothing.
        /// </summary>
        private void loadKindVEInForm(frmAuswahl frmVEAuswahl, List<Palette> paletten)
        {
            if (paletten == null)
            {
                return;
            }
            if (paletten.Count == 0)
            {
                return;
            }

            ListViewItem listViewItem = null;
            for (int i = 0; i < paletten.Count; i++)
            {
                listViewItem = new ListViewItem();
                listViewItem.Text = paletten[i].MasterPosition.Artikelnummer;
                listViewItem.SubItems.Add(paletten[i].MasterPosition.MengeHandelseinheit.ToString("G0"));
                listViewItem.SubItems.Add(paletten[i].VaterPosIndex == 0 ? string.Empty : paletten[i].VaterPosIndex.ToString());
                listViewItem.SubItems.Add(paletten[i].Versandeinheit.ToString());
                listViewItem.SubItems.Add(paletten[i].ToString());

                frmVEAuswahl.lstView.Items.Add(listViewItem);
            }
        }
        /// <summary>
        /// Returns true only in pallet mode, when the input is not an NVE and resolves to an
        /// article. In that case a position is built just to carry the article and the stock dialog
        /// is opened. An NVE returns false so the input can be handled as a pallet scan, and empty
        /// input or non-pallet mode also return false.
        /// </summary>
        private bool showMHDListeBeiArtikelEingabe(string eingabe)
        {
            if (eingabe == "")
            {
                return false;
            }
            if (IsPalettenMode())
            {
                NVEParser parser = new NVEParser();
                parser.ParseNVE(eingabe);
                if (parser.IsNVE)
                {
                    return false;
                }

                Artikel art = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
                suchenArtikel(art, eingabe);

                if (art.IsInitialize == false)
                {
                    return false;
                }

                BelegPosition belPos = new BelegPosition(_session.aktuellerBeleg, _dbManager, _mandant, _tools);
                belPos.Artikel = art;
                belPos.Artikelnummer = art.Artikelnummer;

                showBestandDialog(belPos);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Writes the stock of the current storage place into the quantity field as a proposal.
        /// This only happens for article positions with an initialized article, a known storage
        /// place, and a document type that asks for it. A stock of 0, a missing value or a failed
        /// lookup leaves the field unchanged.
        /// </summary>
        private void artikelLagerBestandVorschlagenInMengeFeld(BelegPosition belpos, Artikel artikel)
        {
            if (belpos == null)
            {
                return;
            }
            if (belpos.Typ != Enumerations.PositionTyp.Artikel)
            {
                return;
            }

            if (artikel.IsInitialize == false)
            {
                return;
            }

            if (_aktuelleLagerplatzId == 0)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeInMengeFeld == false)
            {
                return;
            }

            // The status label text is saved first and restored on both the success and the error
            // path.
            string statusText = lblPosStatustext.Text;
            Decimal menge = 0;
            try
            {
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                DataSet dataSet = artikel.GetLagerBestand(_aktuelleLagerplatzId);
                System.Windows.Forms.Cursor.Current = Cursors.Default;

                DataTable table = dataSet.Tables[0];
                if (table.Rows.Count > 0)
                {
                    DataRow row = table.Rows[0];
                    if (row["Bestand"] != DBNull.Value)
                    {
                        menge = (Decimal)row["Bestand"];
                        try
                        {
                            // Rounds to the position's decimal places. Decimal.Round throws for a
                            // count outside 0 to 28, and that case falls back to 0, which
                            // suppresses the proposal.
                            menge = Decimal.Round(menge, (int)belpos.MengeNKS);
                        }
                        catch
                        {
                            menge = 0;
                        }
                    }
                }
                lblPosStatustext.Text = statusText;
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                lblPosStatustext.Text = statusText;
                Messages.ZeigeMeldung(5098, ex.Message);
            }
            if (menge == 0)
            {
                return;
            }

            // Converts the stock from base units into the position's unit, with rounding to its
            // decimal places, before it is compared with the remaining quantity.
            menge = Tools.MengeUmrechnen(menge, belpos.MengeUmrechnung, belpos.MengeNKS, false);
            // For target documents, the proposal is capped at the remaining quantity shown in the
            // label. Example: stock 12 and rest 5 propose 5, stock 3 and rest 5 propose 3. An
            // unreadable or zero rest proposes the full stock and leaves MengeVorschlag unset.
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                Decimal mengeRest = 0;
                try
                {
                    mengeRest = Decimal.Parse(lblPosRestMengePos.Text);
                }
                catch
                {
                    mengeRest = 0;
                }
                if (mengeRest == 0)
                {
                    txtPosMenge.Text = menge.ToString("G0");
                    txtPosMenge.SelectAll();
                    return;
                }
                if (menge >= mengeRest)
                {
                    belpos.MengeVorschlag = mengeRest;
                    txtPosMenge.Text = mengeRest.ToString("G0");
                    txtPosMenge.SelectAll();
                }
                else
                {
                    belpos.MengeVorschlag = menge;
                    txtPosMenge.Text = menge.ToString("G0");
                    txtPosMenge.SelectAll();
                }
            }
            else
            {
                txtPosMenge.Text = menge.ToString("G0");
                txtPosMenge.SelectAll();
            }
        }


        /// <summary>
        /// Checks the entered quantity against the stock of the current storage place. It returns
        /// true at once when checking is off, the device is offline, the article is missing, not
        /// stock-managed or subject to proof, the document type has Bestandswirkung 1, no storage
        /// place is set, or both quantities are 0. On failure, the position is removed from the
        /// document, so callers must not use pos afterwards.
        /// </summary>
        private bool positionLagerBestandPruefen(BelegPosition pos, Decimal inputMenge, out Decimal outMenge)
        {
            bool isOk = true;
            outMenge = 0;

            if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 0)
            {
                return isOk;
            }

            if (_dbManager.Konfiguration.Settings.Online == false)
            {
                return isOk;
            }


            if (pos == null)
            {
                return isOk;
            }

            if (pos.Artikel == null)
            {
                return isOk;
            }
            if (pos.Artikel.IsInitialize == false)
            {
                return isOk;
            }


            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
            {
                return isOk;
            }

            if (pos.Artikel.Nachweispflicht == 1)
            {
                return isOk;
            }

            if (pos.StuecklistenTyp != Enumerations.StuecklistenTyp.Unterposition && pos.Artikel.Lagerfuehrung == false)
            {
                return isOk;
            }

            if (pos.Artikel.Lagerfuehrung == false)
            {
                // bei nicht lagergeführtem Artikel wird die Lagerhaltung übersprungen
                return true;
            }

            if (_aktuelleLagerplatzId == 0)
            {
                return isOk;
            }

            if (pos.Menge == 0)
            {
                if (inputMenge == 0)
                {
                    return isOk;
                }
            }

            Decimal menge = 0;
            bool istMengeZuGering = false;
            Decimal inputMengeUmgerechnet = 0;

            Decimal entnahmemenge = 0;

            // An input of 0 means "check the quantity already on the position". Any other input
            // replaces it for the check.
            if (inputMenge == 0)
            {
                inputMengeUmgerechnet = pos.Menge;
            }
            else
            {
                inputMengeUmgerechnet = inputMenge;
            }
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
            // Only the null check uses the returned data set. The stock rows are read from the
            // article's ArtikelLagerplatzbestaende.
            DataSet dataSet = pos.Artikel.GetLagerBestand(_aktuelleLagerplatzId);
            System.Windows.Forms.Cursor.Current = Cursors.Default;
            if (dataSet == null)
            {
                return isOk;
            }
            DataTable table = pos.Artikel.ArtikelLagerplatzbestaende.Tables[0];
            if (table.Rows.Count > 0)
            {
                DataRow row = table.Rows[0];
                if (row["Bestand"] != DBNull.Value)
                {
                    menge = (Decimal)row["Bestand"];
                    try
                    {
                        menge = decimal.Round(menge, (int)pos.Artikel.DezimalstellenLager);
                    }
                    catch
                    {
                        istMengeZuGering = true;
                        isOk = false;
                    }
                }
            }

            // When rounding to the warehouse decimals throws, the check fails. This path returns
            // before the deletion step, so the position stays in the document.
            if (istMengeZuGering)
            {
                pos.Artikel.ClearLagerplatzbestaende();
                return isOk;
            }

            menge = Tools.MengeUmrechnen(menge, pos.MengeUmrechnung, pos.MengeNKS, false);


            // Mode 1 warns and lets the user decide. With no stock, message 5176 shows the
            // shortfall, e.g. 0 - 4 = -4, and Yes keeps the quantity while No fails the check.
            // When the input exceeds the stock, message 5175 offers to reduce the quantity to the
            // stock, and No keeps the input. A disabled quantity field fails the check in both
            // cases, whatever the answer.
            if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 1)
            {
                if (menge <= 0)
                {
                    if (txtPosMenge.Enabled == false)
                    {
                        Messages.ZeigeMeldung(5183);
                        isOk = false;
                    }
                    if (Messages.ZeigeMeldung(5176, (menge - inputMengeUmgerechnet).ToString("G0"), inputMengeUmgerechnet.ToString()) == DialogResult.Yes)
                    {
                        entnahmemenge = 0;
                    }
                    else
                    {
                        isOk = false;
                    }
                }
                else if (inputMengeUmgerechnet > menge)
                {
                    if (txtPosMenge.Enabled == false)
                    {
                        Messages.ZeigeMeldung(5183);
                        isOk = false;
                    }
                    if (Messages.ZeigeMeldung(5175, menge.ToString()) == DialogResult.Yes)
                    {
                        entnahmemenge = menge;
                    }
                }
            }

            else if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 3)
            {
                // Mode 3 blocks hard: no stock or too little stock shows message 5183 and the
                // stock dialog, then fails. Any other mode passes once the stock has been read.
                if (menge <= 0 || inputMengeUmgerechnet > menge)
                {
                    Messages.ZeigeMeldung(5183);
                    showArtikelBestandDialog(pos);
                    isOk = false;
                }
            }


            if (isOk == false)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }

            // Applies an accepted reduction. Example: stock 3 and input 5, confirmed, set the
            // quantity to 3, recompute the base quantity with four decimals, and return 3 through
            // outMenge.
            if (isOk && entnahmemenge > 0)
            {
                Decimal mengeUm = pos.MengeUmrechnung;
                pos.Menge = entnahmemenge;
                pos.MengeBasis = Tools.MengeUmrechnen(entnahmemenge, mengeUm, (int)MengenNachkommaStellen.Vier, true);
                outMenge = entnahmemenge;
            }

            // The cached stock is cleared so the next check loads fresh values.
            // positionLagerBestandAnfordern loads only while this cache is empty.
            pos.Artikel.ClearLagerplatzbestaende();
            return isOk;
        }

        /// <summary>
        /// Leaves the batch stock check to the position. A failure removes the position and clears
        /// _aktuelleBelegPosition, the same as in the plain stock check.
        /// </summary>
        private bool positionChargeLagerBestandPruefen(BelegPosition pos, Decimal inputMenge, out Decimal outMenge)
        {
            bool isOk = true;
            outMenge = 0;

            isOk = pos.PruefenChargeLagerBestand(inputMenge, out outMenge);

            if (isOk == false)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }

            return isOk;
        }



        /// <summary>
        /// Preloads the storage-place stock into the article's cache, so a later check does not
        /// have to fetch it. It only loads after autoSyncRepl succeeds, while stock checking
        /// applies, and while the cache is still empty.
        /// </summary>
        private void positionLagerBestandAnfordern(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }
            if (pos.Artikel == null)
            {
                return;
            }
            if (pos.Artikel.IsInitialize == false)
            {
                return;
            }
            if (pos.Nachweispflicht == 1)
            {
                return;
            }
            if (_aktuelleLagerplatzId == 0)
            {
                return;
            }
            if (autoSyncRepl() == false)
            {
                return;
            }


            if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 0)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
            {
                return;
            }

            if (pos.Artikel.ArtikelLagerplatzbestaende != null)
            {
                return;
            }

            string sql = string.Empty;
            pos.Artikel.GetLagerBestand(_aktuelleLagerplatzId);

        }
        /// <summary>
        /// Opens the process storage-place information for a position's pallet, but only online,
        /// for a real shipping unit, and when the document type enables it. For a mixed pallet, an
        /// empty article number is passed in place of the position's article number.
        /// </summary>
        private void showPalettenVorgangsLagerPlatzauskunft(BelegPosition pos)
        {
            if (pos == null)
            {
                return;
            }
            if (pos.Palette == null)
            {
                return;
            }
            if (pos.Palette.Versandeinheit == 0)
            {
                return;
            }
            if (_konfigurator.Settings.Online == false)
            {
                return;
            }
            if (_session.aktuellerBeleg.Belegart.MitVorgangsPalettenLagerPlatzauskunft == 0)
            {
                return;
            }

            int ppsVKID = pos.Palette.GetPpsVkVerursacherVorID(pos.Palette.Versandeinheit);
            string artikelnummer = string.Empty;
            if (pos.Palette.IstMischpalette())
            {
                artikelnummer = "";
            }
            else
            {
                artikelnummer = pos.Artikelnummer;
            }

            pos.Palette.OpenPalettenVorgangsLagerPlatzAuskunft(this.Location, ppsVKID, artikelnummer, _session.aktuellerBeleg.Belegart.MengeArt);
        }

    
      

        /// <summary>
        /// Resolves input into the given article object and never returns a value. Success shows in
        /// artikel.IsInitialize. The input is first normalized in one of three mutually exclusive
        /// ways. It is then searched online and locally, and a failed search is retried with the
        /// unchanged input.
        /// </summary>
        private void suchenArtikel(Artikel artikel, string clause)
        {
            BarCodeParser barCodeParser = new BarCodeParser(_tools);

            string originalClause = clause;
            string upgradeIdKonvention = string.Empty;

            DialogResult dialogResult = DialogResult.OK;

            if (_konfigurator.IsEANSearch(_konfigurator.Settings.Online))
            {
                if (clause.Length > 2)
                {
                    StringBuilder sb;
                    // A barcode already stored in _artikelBarCode is parsed in preference to the
                    // typed text. Only inputs longer than 2 characters are parsed at all.
                    if (_artikelBarCode != null && _artikelBarCode.Length > 0)
                    {
                        BarCode.Parse(_artikelBarCode);
                    }
                    else
                    {
                        sb = new StringBuilder(clause);
                        BarCode.Parse(sb);
                    }

                    AiSchemaDetails aiSchemaDetails = null;
                    aiSchemaDetails = BarCode.GetEan("01");
                    AiSchemaDetails aiSchemaDetails2 = null;
                    aiSchemaDetails2 = BarCode.GetEan("02");
                    AiSchemaDetails aiSchemaDetails3 = null;
                    aiSchemaDetails3 = BarCode.GetEan("93");

                    // Keys 01, 02 and 93 are tried in that order, and the first one with content
                    // wins. For 01 and 02, the first AnbruchLaenge characters of the content are
                    // dropped, while for 93 the content is used whole.
                    if (aiSchemaDetails != null && aiSchemaDetails.Inhalt != string.Empty)
                    {
                        clause = aiSchemaDetails.Inhalt.Substring(aiSchemaDetails.AnbruchLaenge);
                    }
                    else if (aiSchemaDetails2 != null && aiSchemaDetails2.Inhalt != string.Empty)
                    {
                        clause = aiSchemaDetails2.Inhalt.Substring(aiSchemaDetails2.AnbruchLaenge);
                    }
                    else if (aiSchemaDetails3 != null && aiSchemaDetails3.Inhalt != string.Empty)
                    {
                        clause = aiSchemaDetails3.Inhalt;
                    }
                }
            }
            else if (_konfigurator.Settings.InArtikelFeldSonderBarcodeErlauben)
            {
                // Inputs longer than 27 characters are cut to the 6 characters that start at index
                // 5. Example: a 30-character input keeps characters 5 to 10, and shorter inputs
                // stay as they are.
                if (clause.Length > 27)
                {
                    clause = clause.Substring(5, 6);
                }
            }
            else
            {
                // "A100::42::X" gives article "A100" and variant id "42", because the variant id
                // is taken only when the input splits into exactly three parts. "A100:42" gives
                // "A100" and "42", while "A100;7" gives just "A100". A separator at position 0 is
                // ignored, because the checks use IndexOf > 0.
                if (clause.IndexOf("::") > 0)
                {
                    clause = clause.Substring(0, clause.IndexOf("::"));

                    string[] split = System.Text.RegularExpressions.Regex.Split(originalClause, "::");
                    if (split.Length == 3)
                    {
                        upgradeIdKonvention = split[1];
                    }
                }

                else if (clause.IndexOf(":") > 0)
                {
                    clause = clause.Substring(0, clause.IndexOf(":"));
                    upgradeIdKonvention = originalClause.Substring(originalClause.IndexOf(":") + 1);
                }

                else if (clause.IndexOf(";") > 0)
                {
                    clause = clause.Substring(0, clause.IndexOf(";"));
                }
            }
            if (_konfigurator.Settings.Online)
            {
                Application.DoEvents();
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                artikel.Reset();


                // Wenn eine AuspraegungsID übergeben wurde
                if (string.IsNullOrEmpty(upgradeIdKonvention) == false && Tools.IsNumber(upgradeIdKonvention))
                {
                    int auspraegungID = Int32.Parse(upgradeIdKonvention);
                    // Setzt denn Codeschlüssel (AuspraegungID) um in die UpgradeId
                    artikel.SetAuspraegungIDVorschlag(auspraegungID);
                }
                // Wenn ArtikelMitSeriennummernSuche gesetzt ist, ermittle die Artikelnummer aus der Seriennummer 
                // auf die gesuchte Artikelnummer
                if (_session.aktuellerBeleg.Belegart.ArtikelMitSeriennummernSuche != 0)
                {
                    int vorID = 0;
                    string posGuid = string.Empty;
                    // The document-type setting is used as the document type id for the
                    // serial-number lookup.
                    int belegartIdForSeriennummerSuche = _session.aktuellerBeleg.Belegart.ArtikelMitSeriennummernSuche;
                    // Ermittle die Artikelnummer aus der Seriennummer
                    string artikelNrVonSeriennummerSuche = artikel.GetArtikelnummerZuVorgangID(belegartIdForSeriennummerSuche, clause, out vorID, out posGuid);

                    // Wenn eine Artikelnummer für die Seriennummer gefunden wurde, 
                    // ersetzt die Artikelnummer in der Variable clause
                    if (artikelNrVonSeriennummerSuche != string.Empty)
                    {
                        // Sammelbeleg?
                        if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.Sollbeleg.IstSammelbeleg)
                        {
                            // ist im Sammelbeleg eine Position mit dem vom Artikel enthalten, der übergeben wird?
                            bool isExist = _session.Sollbeleg.IsArtikelMitVorPosIDInBelegExist(artikelNrVonSeriennummerSuche, vorID);

                            if (isExist)
                            {
                                clause = artikelNrVonSeriennummerSuche;
                            }
                        }
                        else
                        {
                            clause = artikelNrVonSeriennummerSuche;
                        }
                    }
                }
                DataSet dataSet = artikel.GetKHKArtikel(_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB, clause);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
                Application.DoEvents();

                dialogResult = artikel.InitArtikelFromPublisher();
                if (artikel.IsInitialize == false)
                {
                    // A miss on the normalized text is retried once with the raw input. The dialog
                    // result of the retry is not stored.
                    if (clause != originalClause)
                    {
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                        artikel.Reset();
                        dataSet = artikel.GetKHKArtikel(_konfigurator.ArtikelSucheEinstellungen.ArtikelSucheBereichInPublisherDB, originalClause);
                        System.Windows.Forms.Cursor.Current = Cursors.Default;
                        Application.DoEvents();
                        if (dataSet != null)
                        {
                            artikel.InitArtikelFromPublisher();
                        }
                    }
                }
            }
            // A cancel from the online lookup ends the search with no local lookup and no split.
            if (dialogResult == DialogResult.Cancel)
            {
                return;
            }

            // The local search runs offline and also online when the online lookup found nothing.
            // For purchase and order-disposition documents without a recipient, supplier data is
            // loaded whether or not an article was found.
            if (_konfigurator.Settings.Online == false || artikel.IsInitialize == false)
            {
                // Wenn eine AuspraegungsID übergeben wurde
                if (string.IsNullOrEmpty(upgradeIdKonvention) == false && Tools.IsNumber(upgradeIdKonvention))
                {
                    int auspraegungID = Int32.Parse(upgradeIdKonvention);
                    // Setzt denn Codeschlüssel (AuspraegungID) um in die UpgradeId
                    artikel.SetAuspraegungIDVorschlag(auspraegungID);
                }
                artikel.SuchenArtikel(clause);
                if (artikel.IsInitialize == false)
                {
                    if (clause != originalClause)
                    {
                        artikel.SuchenArtikel(originalClause);
                    }
                }

                if (_session.aktuellerBeleg.Belegart.IstEKBeleg || _session.aktuellerBeleg.Belegart.IstBestelldispo)
                {
                    if (_session.aktuellerBeleg.Belegart.MitEmpfaenger == false)
                    {
                        artikel.InitArtikelLieferant();
                    }
                }
            }



            // The split dialog always runs last, on whatever article the searches produced.
            artikelSplit(ref artikel);

            Application.DoEvents();
        }

        /// <summary>
        /// Optionally replaces the found article with a split article chosen in a dialog. This only
        /// happens for an initialized article, a document type with IstArtikelSplit, an OK result
        /// and a non-empty split number. Online, the article is reset before the reload, so a
        /// failed lookup leaves it uninitialized. On success, the split's variant id is set on it.
        /// </summary>
        private void artikelSplit(ref Artikel artikel)
        {
            if (artikel == null)
            {
                return;
            }
            if (artikel.IsInitialize == false)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.IstArtikelSplit == false)
            {
                return;
            }

            PpsArtikelSplit artikelSplit = new PpsArtikelSplit(_dbManager);
            artikelSplit.Init(artikel);
            DialogResult dr = artikelSplit.OpenArtikeSplitForm();

            if (dr != DialogResult.OK)
            {
                return;
            }

            if (artikelSplit.ArtikelnummerSplit == string.Empty)
            {
                return;
            }

            if (_dbManager.Konfiguration.Settings.Online)
            {
                artikel.Reset();
                // The online reload searches only by article number, unlike the configured search
                // scope used in suchenArtikel.
                Konfigurator.ArtikelSucheBereich sucheBereich = new Konfigurator.ArtikelSucheBereich();
                sucheBereich.Artikelnummer = true;
                DataSet dataSet = artikel.GetKHKArtikel(sucheBereich, artikelSplit.ArtikelnummerSplit);
                if (dataSet != null)
                {
                    artikel.InitArtikelFromPublisher();
                }
            }
            else
            {
                artikel.ReadArtikelKHKByArtikelNummer(artikelSplit.ArtikelnummerSplit);
            }

            if (artikel.IsInitialize)
            {
                artikel.AuspraegungID = artikelSplit.AuspraegungIDSplit;
            }
        }
        /// <summary>
        /// Loads batch stock for the relevant article, but only when _autoSync is set. In pallet
        /// mode, the article comes from the master position of an initialized, non-mixed pallet.
        /// Otherwise, it is the given initialized article. Articles without batch obligation are
        /// skipped.
        /// </summary>
        private void initArtikelChargeBestand(Palette pal, Artikel art)
        {
            if (_autoSync == false)
            {
                return;
            }
            Artikel artikel;
            if (IsPalettenMode())
            {
                if (pal == null)
                {
                    return;
                }
                if (pal.IsInitialize == false)
                {
                    return;
                }
                if (pal.IstMischpalette())
                {
                    return;
                }
                artikel = pal.MasterPosition.Artikel;
            }
            else
            {
                if (art == null)
                {
                    return;
                }
                if (art.IsInitialize == false)
                {
                    return;
                }
                artikel = art;
            }

            if (artikel.Chargenpflicht == 0)
            {
                return;
            }

            getArtikelLagerBestandChargen(artikel);

        }
    }
}
