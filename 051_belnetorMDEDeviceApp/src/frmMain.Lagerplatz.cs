/*
 * Assigns the scanned storage location to the current document position's location fields
 * according to the document type's flags. It resolves a pallet number to a location, with a choice
 * dialog when the pallet exists in several years, and checks whether a location must be entered.
 * It also fills the document-type list, counts open target documents and handles shutdown and the
 * settings form. Finally it creates a position from a scanned location code. The members share
 * `_session.aktuellerBeleg`, `_aktuelleBelegPosition`, `_aktuelleLagerplatzId` and
 * `_konfigurator`. Most of them return early when the current document or position is null.
 */
namespace belnetor.MDE.Device.App
{
    using System;
    using System.Data;
    using System.Windows.Forms;
    using System.Data.SqlServerCe;
    using System.Collections.Generic;
    using Microsoft.WindowsCE.Forms;
    using System.Text;
    using System.Web.Services;
    using System.Web.Services.Protocols;

    public partial class frmMain : System.Windows.Forms.Form
    {
        /// <summary>
        /// Writes `_aktuelleLagerplatzId` into `LagerplatzID`, `HerkunftsLPKennung` or
        /// `ZielLPKennung` of the current position, depending on which Belegart flag matches first.
        /// It may ask for a target location or pallet along the way. It returns false when that
        /// dialog is cancelled or the pallet lookup fails, and otherwise returns whatever
        /// `executeEvents` returns.
        /// </summary>
        private bool aktualisierenPositionLP()
        {
            // A missing document or position counts as success, so callers get true and nothing is
            // changed.
            bool result = true;

            #region Check

            if (_session.aktuellerBeleg == null)
            {
                return result;
            }

            if (_aktuelleBelegPosition == null)
            {
                return result;
            }

            #endregion

            // Resolves a default target location in three steps, each applied only if the previous
            // gave 0. Example: Belegart default 5 with Sollbeleg default 8 on a target-document
            // type gives 8. If both are 0 and the position already holds 12, the result is 12.
            int defaultZiellagerplatzID = 0;

            if (_session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID > 0)
            {
                defaultZiellagerplatzID = _session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID;
            }

            // The Sollbeleg default overrides the Belegart default only for target-document types,
            // and only when the Sollbeleg has a positive value.
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                if (_session.Sollbeleg != null)
                {
                    if (_session.Sollbeleg.DefaultZiellagerplatzID > 0)
                    {
                        defaultZiellagerplatzID = _session.Sollbeleg.DefaultZiellagerplatzID;
                    }
                }
            }

            // The fallback must read the position's `LagerplatzID` here, before the branches below
            // overwrite it with the scanned location.
            if (defaultZiellagerplatzID == 0)
            {
                if (_aktuelleBelegPosition.LagerplatzID != 0)
                {
                    defaultZiellagerplatzID = _aktuelleBelegPosition.LagerplatzID;
                }
            }

            #region Pflichtfelder einspeichern

            // The branches are exclusive and tested in this order, so a Belegart with several
            // flags set is handled by the first one that matches.
            if (_session.aktuellerBeleg.Belegart.IstEKBeleg)
            {
                //EK Lagerplatz
                _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
            {
                //VK Lagerplatz
                _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstBestelldispo)
            {
                //Bestelldispo
                _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstInventur)
            {
                //Inv Lagerplatz
                _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstKommissionierung)
            {
                //Kommi 
                _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;
            }
            else if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)
            {
                //LB Anpassung
                //HerkunftsLPKennung immer setzen
                //wer LagerplatzID setzen will, setzt diese später im Datensatz
                //gemäss der eingestellten Bestandswirkung

                if (IsLagerUmbuchung())
                {
                    //nicht auf LagerplatzID setzen
                    _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;

                    // A Sammelbeleg with Bestandswirkung 0 needs no target location here.
                    // Otherwise, Bestandswirkung -1 or 0 requires one, while Bestandswirkung 1
                    // only stores the origin location.
                    if (!(_session.aktuellerBeleg.Belegart.Bestandswirkung == 0 && _session.aktuellerBeleg.Belegart.IstSammelbeleg))
                    {
                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1 || _session.aktuellerBeleg.Belegart.Bestandswirkung == 0)
                        {
                            // With a known default location, no dialog is shown and both the
                            // location and the target become that default.
                            if (defaultZiellagerplatzID != 0)
                            {
                                _aktuelleBelegPosition.LagerplatzID = defaultZiellagerplatzID;
                                _aktuelleBelegPosition.ZielLPKennung = defaultZiellagerplatzID;
                            }
                            else
                            {
                                int colLagerplatzID = 0;
                                long ve = 0;
                                // The dialog returns either a location id or a pallet number
                                // (`ve`). When both are non-zero, the location id wins because it
                                // is tested first.
                                DialogResult result1 = this.GetZielLagerDialog(out colLagerplatzID, out ve);
                                if (result1 == DialogResult.OK && colLagerplatzID != 0)
                                {
                                    // Passing -1 for the origin leaves `HerkunftsLPKennung` as set
                                    // just above. With `komplett` false, only the current position
                                    // changes.
                                    this.aktualisierenLPBelPos(colLagerplatzID, -1, colLagerplatzID, false);
                                }
                                else if (result1 == DialogResult.OK && ve != 0)
                                {
                                    int lagerplatzID = 0;
                                    short belegjahr = 0;
                                    // `getPaletteDaten` may show a pallet choice and error
                                    // messages. On failure the method ends with false and
                                    // `executeEvents` is not run.
                                    if (!this.getPaletteDaten(ve, out lagerplatzID, out belegjahr))
                                    {
                                        return result = false;
                                    }
                                    else
                                    {
                                        // Creates a separate position for the pallet, with that
                                        // pallet's year. The pallet's current location becomes
                                        // both its location and its target.
                                        BelegPosition belPosPalette = _session.aktuellerBeleg.InitBelegPositionPalette(ve, belegjahr);
                                        belPosPalette.ZielLPKennung = lagerplatzID;
                                        belPosPalette.LagerplatzID = lagerplatzID;

                                        // This call only sets the current position's
                                        // `LagerplatzID` and `ZielLPKennung` to -1000.
                                        this.aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(false);
                                    }
                                }
                                else
                                {
                                    // Reached on Cancel, or on OK with neither a location nor a
                                    // pallet chosen. Either way the position update is abandoned.
                                    return result = false;
                                }
                            }
                        }
                    }
                }

                // The Sammelbeleg branch and this branch make the same assignments. For Zugang the
                // scanned location becomes both location and target; for Entnahme it becomes only
                // the origin. Umbuchungen are excluded from both branches and were handled above.
                if (this.IsLagerBewegung() && !IsSammelBeleg() && !IsLagerUmbuchung())
                {
                    if (this.IsZugang())
                    {
                        _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
                        _aktuelleBelegPosition.ZielLPKennung = _aktuelleLagerplatzId;
                    }
                    else if (IsEntnahme())
                    {
                        _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;
                    }
                }
                else if (this.IsLagerBewegung() && this.IsSammelBeleg() && !IsLagerUmbuchung())
                {
                    if (this.IsZugang())
                    {
                        _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
                        _aktuelleBelegPosition.ZielLPKennung = _aktuelleLagerplatzId;
                    }
                    else if (IsEntnahme())
                    {
                        _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;
                    }
                }
            }
            else if (_session.aktuellerBeleg.Belegart.IstPPS && _session.aktuellerBeleg.Belegart.StandardBelegartKennzeichen == "FM")
            {
                //Fertigmelden LP einer gebuchten Palette
                if (!_session.aktuellerBeleg.Belegart.IstSammelbeleg)
                {
                    // Sammelbeleg types of this kind leave the position untouched. Otherwise the
                    // default target location is used if there is one, and the dialog is shown if
                    // not.
                    if (defaultZiellagerplatzID != 0)
                    {
                        _aktuelleBelegPosition.LagerplatzID = defaultZiellagerplatzID;
                        _aktuelleBelegPosition.ZielLPKennung = defaultZiellagerplatzID;
                    }
                    else
                    {
                        int lagerplatzIDNeu = 0;
                        long veNeu = 0;
                        // Unlike the Umbuchung path, a chosen location id is written straight into
                        // the current position's location and target.
                        DialogResult result1 = this.GetZielLagerDialog(out lagerplatzIDNeu, out veNeu);
                        if (result1 == DialogResult.OK && lagerplatzIDNeu != 0)
                        {
                            _aktuelleBelegPosition.LagerplatzID = lagerplatzIDNeu;
                            _aktuelleBelegPosition.ZielLPKennung = lagerplatzIDNeu;
                        }
                        else if (result1 == DialogResult.OK && veNeu != 0)
                        {
                            int lagerplatzID = 0;
                            short belegjahr = 0;
                            if (!this.getPaletteDaten(veNeu, out lagerplatzID, out belegjahr))
                            {
                                return result = false;
                            }
                            else
                            {
                                // The pallet gets its own position, located at the pallet's
                                // current location. The current position keeps the scanned
                                // location as its origin, and its location and target are set to
                                // -1000.
                                BelegPosition belPosPalette = _session.aktuellerBeleg.InitBelegPositionPalette(veNeu, belegjahr);
                                belPosPalette.ZielLPKennung = lagerplatzID;
                                belPosPalette.LagerplatzID = lagerplatzID;

                                _aktuelleBelegPosition.HerkunftsLPKennung = _aktuelleLagerplatzId;
                                _aktuelleBelegPosition.LagerplatzID = -1000;
                                _aktuelleBelegPosition.ZielLPKennung = -1000;
                            }
                        }
                        else
                        {
                            // Cancel, or OK with neither value chosen, ends the update with false.
                            return result = false;
                        }
                    }
                }
            }
            else
            {
                //ohne Einlagerung und Auslagerung

                switch (_session.aktuellerBeleg.Belegart.StandardBelegartKennzeichen)
                {
                    // The switch has only a default case, so every other Belegart stores the
                    // scanned location in `LagerplatzID`.
                    default:
                        _aktuelleBelegPosition.LagerplatzID = _aktuelleLagerplatzId;
                        break;
                }
            }

            #endregion

            if (result)
            {
                // Events run only when all earlier steps succeeded. Their result becomes the
                // method's result, so a failing handler also yields false.
                result = executeEvents(_aktuelleBelegPosition, "aktualisierenPositionLP", null);
            }

            return result;
        }

        /// <summary>
        /// Returns the document's transport-unit location only when the Belegart uses transport
        /// units, and 0 otherwise. It needs `aktuellerBeleg` to be non-null, because
        /// `mitTransporteinheit` dereferences it.
        /// </summary>
        private int geTransporteinheitLagerID()
        {
            int result = 0;

            if (mitTransporteinheit())
            {
                result = _session.aktuellerBeleg.TransporteinheitLagerID;
            }

            return result;
        }

        /// <summary>
        /// -1 in any argument means "keep the current value". With `komplett` true the values go to
        /// every position in `BelPosList`; otherwise they go only to `_aktuelleBelegPosition`,
        /// which must then be set. Example: `(7, -1, 7, false)` sets `LagerplatzID` and
        /// `ZielLPKennung` to 7 and keeps `HerkunftsLPKennung`.
        /// </summary>
        private void aktualisierenLPBelPos(int haupLagerplatzID, int herkunftsLPKennung, int zielLPKennung, bool komplett)
        {
            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (komplett)
            {
                for (int i = 0; i < _session.aktuellerBeleg.BelPosList.Count; i++)
                {
                    BelegPosition belPos = _session.aktuellerBeleg.BelPosList[i];

                    if (haupLagerplatzID != -1)
                    {
                        belPos.LagerplatzID = haupLagerplatzID;
                    }

                    if (herkunftsLPKennung != -1)
                    {
                        belPos.HerkunftsLPKennung = herkunftsLPKennung;
                    }

                    if (zielLPKennung != -1)
                    {
                        belPos.ZielLPKennung = zielLPKennung;
                    }

                    belPos = null;
                }
            }
            else
            {
                if (haupLagerplatzID != -1)
                {
                    _aktuelleBelegPosition.LagerplatzID = haupLagerplatzID;
                }

                if (herkunftsLPKennung != -1)
                {
                    _aktuelleBelegPosition.HerkunftsLPKennung = herkunftsLPKennung;
                }

                if (zielLPKennung != -1)
                {
                    _aktuelleBelegPosition.ZielLPKennung = zielLPKennung;
                }
            }
        }

        /// <summary>
        /// Sets the current position's `LagerplatzID` and `ZielLPKennung` to -1000 and leaves
        /// `HerkunftsLPKennung` as it is. Nothing happens without a document or a position.
        /// </summary>
        private void aktualisierenLpBelPosCopyLagerUndZiellagerInHerkunftsLager(bool komplett)
        {
            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (_aktuelleBelegPosition == null)
            {
                return;
            }

            _aktuelleBelegPosition.LagerplatzID = -1000;
            _aktuelleBelegPosition.ZielLPKennung = -1000;
        }

        /// <summary>
        /// Loads the pallet rows for `ve` with year 0. If several rows come back, the user picks
        /// one and the table is reloaded for that year; a single row supplies the year directly.
        /// The returned flag comes from `checkPalette`, and the location is read from the first row
        /// of the final table. Both outputs stay 0 when nothing is found.
        /// </summary>
        private bool getPaletteDaten(long ve, out int lagerpaltzID, out short belegjahr)
        {
            lagerpaltzID = 0;
            belegjahr = 0;

            bool result = true;
            Palette oPalette = new Palette(_mandant, _dbManager, _tools, _session);
            DataTable dtPaletteData = oPalette.GetPalettenDataTable(ve, 0);

            // A null table skips straight to `checkPalette`, which reports message 5015 for it.
            if ((dtPaletteData != null) && (dtPaletteData.Rows.Count > 1))
            {
                int selectedIndex = -1;
                // Example: three rows returned and the user picks index 1. The year is taken from
                // row 1, then the table is queried again with that year.
                DialogResult dr = this.openPalettenAuswahlDialog(dtPaletteData, out selectedIndex);
                if (dr != DialogResult.OK)
                {
                    return result = false;
                }

                if (selectedIndex == -1)
                {
                    return result = false;
                }

                // The cast requires `Belegjahr` to be stored as Int16. A null value would make it
                // throw.
                belegjahr = (short)dtPaletteData.Rows[selectedIndex]["Belegjahr"];
                dtPaletteData = oPalette.GetPalettenDataTable(ve, belegjahr);
            }
            else if ((dtPaletteData != null) && (dtPaletteData.Rows.Count == 1))
            {
                belegjahr = (short)dtPaletteData.Rows[0]["Belegjahr"];
            }

            // This runs even for a null or empty table, so the not-found message always comes from
            // `checkPalette`.
            result = this.checkPalette(ve, dtPaletteData);

            if ((dtPaletteData != null) && (dtPaletteData.Rows.Count > 0))
            {
                // The location is filled in even when `checkPalette` failed, so callers must check
                // the return value before using it.
                lagerpaltzID = dtPaletteData.Rows[0].IsNull("LagerplatzID") ? 0 : (int)dtPaletteData.Rows[0]["LagerplatzID"];
            }

            return result;
        }

        /// <summary>
        /// Shows the pallet rows in a details list and returns the dialog result. `selectedIndex`
        /// is set only on OK with a selected item, and is -1 otherwise.
        /// </summary>
        private DialogResult openPalettenAuswahlDialog(DataTable dt, out int selectedIndex)
        {
            frmAuswahl auswahl = new frmAuswahl();
            selectedIndex = -1;

            auswahl.Text = "VE";
            auswahl.lstView.View = View.Details;
            auswahl.lstView.CheckBoxes = false;
            auswahl.lstView.FullRowSelect = true;

            ColumnHeader chName = new ColumnHeader();
            chName.Text = "INDEX";
            chName.TextAlign = HorizontalAlignment.Left;
            // A zero-width INDEX column keeps the row number hidden. Width -2 sizes the other
            // columns to their header text.
            chName.Width = 0;
            auswahl.lstView.Columns.Add(chName);

            ColumnHeader chWert = new ColumnHeader();
            chWert.Text = "VE";
            chWert.TextAlign = HorizontalAlignment.Left;
            chWert.Width = -2;
            auswahl.lstView.Columns.Add(chWert);

            ColumnHeader chBelegjahr = new ColumnHeader();
            chBelegjahr.Text = "Belegjahr";
            chBelegjahr.TextAlign = HorizontalAlignment.Left;
            chBelegjahr.Width = -2;
            auswahl.lstView.Columns.Add(chBelegjahr);

            ColumnHeader chKurzbezeichnung = new ColumnHeader();
            chKurzbezeichnung.Text = "Kurzbezeichnung";
            chKurzbezeichnung.TextAlign = HorizontalAlignment.Left;
            chKurzbezeichnung.Width = -2;
            auswahl.lstView.Columns.Add(chKurzbezeichnung);

            // Items are added in table order, so a list index equals the DataTable row index that
            // `getPaletteDaten` reads. A null `Kurzbezeichnung` is shown as empty text.
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                long ve = (long)dt.Rows[i]["Versandeinheit"];
                short belegjahr = (short)dt.Rows[i]["Belegjahr"];
                string kurzbezeichnung = dt.Rows[i].IsNull("Kurzbezeichnung") ? "" : (string)dt.Rows[i]["Kurzbezeichnung"];
                ListViewItem achItem = new ListViewItem();
                achItem.Text = i.ToString();
                achItem.SubItems.Add(ve.ToString());
                achItem.SubItems.Add(belegjahr.ToString());
                achItem.SubItems.Add(kurzbezeichnung);
                auswahl.lstView.Items.Add(achItem);
            }

            auswahl.ShowDialog();

            // OK with no selection still returns OK but leaves -1, which `getPaletteDaten` treats
            // as a failure.
            if ((auswahl.DialogResult == DialogResult.OK) && (auswahl.lstView.SelectedIndices.Count > 0))
            {
                selectedIndex = auswahl.lstView.SelectedIndices[0];
            }

            return auswahl.DialogResult;
        }

        /// <summary>
        /// A null or empty table shows message 5015 and fails at once. Otherwise only the first row
        /// is checked, for release status and for a location. Both checks always run, so messages
        /// 5348 and 5204 can both appear before false is returned.
        /// </summary>
        private bool checkPalette(long ve, DataTable dt)
        {
            bool result = true;

            if (dt == null)
            {
                Messages.ZeigeMeldung(5015, ve.ToString());
                return result = false;
            }

            if (dt.Rows.Count == 0)
            {
                Messages.ZeigeMeldung(5015, ve.ToString());
                return result = false;
            }

            // A null `FreigabeStatus` is treated as `Ungeprueft` before it is validated against
            // the Belegart's allowed mode.
            Enumerations.FreigabeStatus freigabeStatus = dt.Rows[0].IsNull("FreigabeStatus") ? Enumerations.FreigabeStatus.Ungeprueft : (Enumerations.FreigabeStatus)dt.Rows[0]["FreigabeStatus"];
            if (!Tools.ValidateFreigabeStatus(freigabeStatus, _session.aktuellerBeleg.Belegart.FreigabeStatusZulaessigModus))
            {
                Messages.ZeigeMeldung(5348, ve.ToString());
                result = false;
            }

            int lagerplatzID = dt.Rows[0].IsNull("LagerplatzID") ? 0 : (int)dt.Rows[0]["LagerplatzID"];
            if (lagerplatzID == 0)
            {
                Messages.ZeigeMeldung(5204, ve.ToString());
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Automatic replication simply follows the configurator's Online setting.
        /// </summary>
        private bool autoSyncRepl()
        {
            bool result = _konfigurator.Settings.Online;
            return result;
        }

        private bool mitTransporteinheit()
        {
            bool result = (_session.aktuellerBeleg.Belegart.MitTransporteinheit);
            return result;
        }

        /// <summary>
        /// Runs `sql`, expecting columns 0 to 2 to hold the code, the description and the
        /// target-document flag. Every row adds two list box items, the description and a blank
        /// line, and adds the code and "" to a parallel list. List box index i therefore maps to
        /// `Tag[i]`, and blank lines map to "".
        /// </summary>
        private void fillListBox2BelegType(string sql)
        {
            this.lstBelegarten.Items.Clear();

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            using (SqlCeDataReader dr = this._dbManager.ExecuteReader(sql))
            {
                try
                {
                    List<string> belegartKennzeichenList = new List<string>();
                    string kennzeichen = "";
                    string bezeichnung = "";
                    Int16 IstSollbeleg;

                    while (dr.Read())
                    {
                        // Codes are upper-cased before they are stored and before they are used in
                        // the open-document count.
                        kennzeichen = dr.GetString(0).ToUpper();
                        bezeichnung = (dr.IsDBNull(1)) ? "" : dr.GetString(1);
                        IstSollbeleg = dr.IsDBNull(2) ? (short)0 : dr.GetInt16(2);

                        // The open-document count is prefixed only for target-document types. It
                        // also needs Grundlage 1010 to exist, its value to parse to a short that
                        // `KHKBooleanToBool` accepts, and the device to be online. Example: 3 open
                        // documents turn "Wareneingang" into "(3) Wareneingang".
                        if (IstSollbeleg == -1)
                        {
                            string mitSollbelegen;
                            short mitSollbelegenWert;
                            bool mitSollbelegeLesen;
                            Structurs.Grundlage g = _tools.Grundlage(1010);

                            if (g.Exist)
                            {
                                mitSollbelegen = _tools.Grundlage(1010).Wert;
                                mitSollbelegenWert = 0;
                                try
                                {
                                    // A value that cannot be parsed leaves 0, which is passed to
                                    // `KHKBooleanToBool`.
                                    mitSollbelegenWert = short.Parse(mitSollbelegen);
                                }
                                catch { }
                                mitSollbelegeLesen = Tools.KHKBooleanToBool(mitSollbelegenWert);
                                if (!_konfigurator.Settings.Online)
                                    mitSollbelegeLesen = false;
                                if (mitSollbelegeLesen)
                                {
                                    // This issues one count query per target-document row read.
                                    bezeichnung = "(" + this.getSollbelegeCount(kennzeichen) + ") " + bezeichnung;
                                }
                            }
                        }

                        this.lstBelegarten.Items.Add(bezeichnung);
                        belegartKennzeichenList.Add(kennzeichen);
                        this.lstBelegarten.Items.Add("");
                        belegartKennzeichenList.Add("");
                    }
                    
                    // An exception ends the loop and is swallowed. Rows already added stay in the
                    // list box, and `Tag` is assigned only when the loop finishes.
                    this.lstBelegarten.Tag = belegartKennzeichenList;
                }
                catch (Exception) { }
                finally
                {
                    if (!dr.IsClosed)
                        dr.Close();
                }
            }

            Cursor.Current = Cursors.Default;
            // The document-type panel is shown without a menu.
            this.showPanel(panelBelegartAuswahl);
            this.Menu = null;
        }

        /// <summary>
        /// Returns true when the location field has non-blank text, or when the Belegart suggests a
        /// location. Otherwise it blocks an empty location for inventories and for the
        /// stock-movement cases listed below: it shows message 5012, switches to the position tab
        /// and returns false. Every other Belegart accepts an empty location.
        /// </summary>
        private bool istLPEingegeben()
        {
            bool result = true;

            if (!this.txtPosLagerplatz.Text.Trim().Equals(""))
            {
                return true;
            }
            else
            {
                //wenn aus einem Wareneingang
                //leerer LP erlaubt
                //z.B. Beleg "BB" von Einkauf = 1
                if (_session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
                {
                    return true;
                }
            }

            //Pflichtfeld

            if (_session.aktuellerBeleg.Belegart.IstInventur)
            {
                Messages.ZeigeMeldung(5012);
                this.showTab2BelegPos(null);
                return result = false;
            }
            else if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)
            {
                //ist auch LB Anpassung (4) !!!
                if (_session.aktuellerBeleg.Belegart.IstLagerUmbuchung)
                {
                    #region Umbuchung
                    // In a Sammelbeleg Umbuchung only Bestandswirkung -1 outside pallet mode
                    // blocks; 1 and 0 accept an empty location.
                    if (this.IsSammelBeleg())
                    {
                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1 && !IsPalettenMode())
                        {
                            #region Abgang (Bestandswirkung = -1)

                            Messages.ZeigeMeldung(5012);
                            this.showTab2BelegPos(null);
                            return result = false;

                            #endregion
                        }

                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
                        {
                            #region Zugang (Bestandswirkung = 1)
                            //hier frei
                            #endregion
                        }

                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 0)
                        {
                            #region Neutral (Bestandswirkung = 0)

                            //hier frei
                            #endregion
                        }
                    }
                    else
                    {
                        // A single-document Umbuchung needs a location unless pallet mode is
                        // active, whatever its Bestandswirkung.
                        if (!IsPalettenMode())
                        {
                            #region Einzelbeleg
                            Messages.ZeigeMeldung(5012);
                            this.showTab2BelegPos(null);
                            return result = false;
                            #endregion
                        }
                    }
                    #endregion
                }
                else
                {
                    //unterstützt alle 3 Varianten Zugang [1], Abgang [-1], Sammelbewegung [0] 
                    //im Online modus
                    #region Anpassung
                    if (this.IsSammelBeleg())
                    {
                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1 && !IsPalettenMode())
                        {
                            #region Abgang (Bestandswirkung = -1)

                            Messages.ZeigeMeldung(5012);
                            this.showTab2BelegPos(null);
                            return result = false;

                            #endregion
                        }

                        if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
                        {
                            #region Zugang (Bestandswirkung = 1)
                            //hier frei
                            #endregion
                        }
                    }
                    else
                    {
                        // Example: a single-document Anpassung with Bestandswirkung 1 and an empty
                        // field falls through and returns true. With -1 outside pallet mode it is
                        // blocked.
                        if ((_session.aktuellerBeleg.Belegart.Bestandswirkung == -1) && (!IsPalettenMode()))
                        {
                            #region Abgang (Bestandswirkung = -1)

                            Messages.ZeigeMeldung(5012);
                            this.showTab2BelegPos(null);
                            return result = false;

                            #endregion
                        }
                    }
                    #endregion
                }
            }

            return result;
        }

        /// <summary>
        /// Runs only for Belegarten that require proof and are VK, EK, stock movement, inventory or
        /// special documents. It opens the batch form when `Chargenpflicht` is 1 or 3. Unless that
        /// form's result is Cancel, it then opens the serial-number form when `Nachweispflicht` is
        /// 1 or 3.
        /// </summary>
        private void loadBelegPosDetailsForm()
        {
            if (_aktuelleBelegPosition == null)
            {
                return;
            }

            if (!_session.aktuellerBeleg.Belegart.MitNachweispflicht)
            {
                return;
            }

            if (!(_session.aktuellerBeleg.Belegart.IstVKBeleg ||
                _session.aktuellerBeleg.Belegart.IstEKBeleg ||
                _session.aktuellerBeleg.Belegart.IstLagerbewegung ||
                _session.aktuellerBeleg.Belegart.IstInventur ||
                _session.aktuellerBeleg.Belegart.IstSonderBeleg))
            {
                return;
            }

            // 1 - Pflicht
            // 3 - Pflicht, on the fly
            if (_aktuelleBelegPosition.Chargenpflicht == 1)
            {
                _aktuelleBelegPosition.OpenBelegpositionChargeForm();
            }
            else if (_aktuelleBelegPosition.Chargenpflicht == 3)
            {
                _aktuelleBelegPosition.OpenBelegpositionChargeForm();
            }

            // The position is checked again before its details-form result is read after the batch
            // form.
            if (_aktuelleBelegPosition == null)
            {
                return;
            }

            //Abbruch beim Artikel-ChargenForm
            if (this._aktuelleBelegPosition.ShowDetailsFormDialogResult == DialogResult.Cancel)
            {
                return;
            }

            // 1 - Pflicht
            // 3 - Pflicht, on the fly
            if (_aktuelleBelegPosition.Nachweispflicht == 1)
            {
                _aktuelleBelegPosition.OpenBelegpositionSeriennummerForm();
            }

            if (_aktuelleBelegPosition.Nachweispflicht == 3)
            {
                _aktuelleBelegPosition.OpenBelegpositionSeriennummerForm();
            }

            // Brings focus back to the main form after the detail forms close.
            this.Focus();
        }

        private void beenden()
        {
            // The login fields are copied to the configurator before `Save`, so the chosen
            // database, Mandant and Erfasser are restored at the next start.
            this.setLastDeviceSettings();

            this._konfigurator.DataBasePath = this.txtAnmeldungDBPath.Text;
            this._konfigurator.Settings.Mandant = this.cboAnmeldungMandant.Text;
            this._konfigurator.Settings.Erfasser = this.cboAnmeldungErfasser.Text;
            this._konfigurator.Save();

            Cursor.Current = Cursors.WaitCursor;
            // The configuration is written to the database before the connection is closed,
            // because that write uses it.
            _dbManager.SaveConfigInDB();
            Cursor.Current = Cursors.Default;

            _dbManager.CloseConnection();
            this.soundTschus();
            // The question is answered and frmStart closes itself once this dialog returns; on Mono
            // Application.Exit in a modal form raised Closing again (endless question) and left frmStart's loop running.
            this.Closing -= this.frmMain_Closing;
            this.Close();
        }

        /// <summary>
        /// Counts open target documents for a type code. Online, the query goes through
        /// `GetDataTableFromPublisher`; offline, it reads the local SqlCe database. It returns 0
        /// when no row is read, and offline errors are swallowed with the same result.
        /// </summary>
        private int getSollbelegeCount(string kennzeichen)
        {
            int result = 0;

            string sqlq = "select count(*) from abaMdeBelege where " + this.getQueryFilter2SollBelege(kennzeichen);

            DataTable dt = null;
            if (this._konfigurator.Settings.Online)
            {
                dt = _dbManager.GetDataTableFromPublisher(sqlq, "abaMdeBelege");
                if (dt != null && dt.Rows.Count > 0)
                {
                    result = (int)dt.Rows[0][0];
                }
            }
            else
            {
                using (SqlCeDataReader dr = _dbManager.ExecuteReader(sqlq))
                {
                    try
                    {
                        if (dr.Read())
                        {
                            result = dr.GetInt32(0);
                        }
                    }
                    catch (Exception) { }
                    finally
                    {
                        if (!dr.IsClosed)
                            dr.Close();
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Builds a WHERE fragment for the open target documents of the current Mandant and code. A
        /// document counts when `InBearbeitung` is empty, or when it contains this device's
        /// MachineID as a whole entry of a comma-separated list. Example: MachineID "M1" matches
        /// "M1", "M1,M2", "M0,M1,M2" and "M2,M1", but not "M12".
        /// </summary>
        private string getQueryFilter2SollBelege(string kennzeichen)
        {
            // The leading space lets the fragment be appended directly after "where".
            string or = " abaMDEBelege.Mandant = " + this._mandant.MandantID.ToString();
            or += " AND (abaMDEBelege.IstSollBeleg = -1)";
            or += " AND (abaMDEBelege.IstVerarbeitet <> -1)";
            or += " AND (abaMDEBelege.IstBearbeitet <> -1)";
            or += " AND (abaMDEBelege.MdeBelegkennzeichen = " + Tools.Str2Sql(kennzeichen) + ")";
            or += " AND (abaMDEBelege.InBearbeitung IS NULL "; // Leer
            or += " OR abaMDEBelege.InBearbeitung = ''"; // Leer
            or += " OR ( "; // oder
            or += " abaMDEBelege.InBearbeitung = " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID); // sich selber
            or += " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql(this._dbManager.Konfiguration.MachineID + ",%"); // vorne
            or += " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql("%," + this._dbManager.Konfiguration.MachineID + ",%"); // mittendrin
            or += " OR abaMDEBelege.InBearbeitung LIKE " + Tools.Str2Sql("%," + this._dbManager.Konfiguration.MachineID); // hinten
            or += " )) ";

            return or;
        }

        /// <summary>
        /// Reads the user's type codes with the given `Aktiv` value. If any of them is "*", the
        /// list is replaced by every Belegart with `Aktiv = -1`, whatever `aktiv` was. Example:
        /// user rows "WE" and "*" return the full active list.
        /// </summary>
        private List<string> getBelegartenKenzeichenList(Int16 aktiv)
        {
            string userFilter = "SELECT Kennzeichen FROM abaMdeBelegartenUser WHERE Mandant = " + this._mandant.MandantID.ToString()
                 + " AND UserName = " + Tools.Str2Sql(this._mandant.Erfasser) + " AND Aktiv = " + aktiv.ToString();
            
            List<string> kennzeichenList1 = new List<string>();
            using (SqlCeDataReader dr = this._dbManager.ExecuteReader(userFilter))
            {
                while (dr.Read())
                {
                    kennzeichenList1.Add(dr.GetString(0));
                }
                dr.Close();
            }

            for (int i = 0; i < kennzeichenList1.Count; i++)
            {
                if (kennzeichenList1[i] == "*")
                {
                    string globalFilter = "SELECT Kennzeichen FROM abaMdeBelegarten WHERE Aktiv = -1";
                    kennzeichenList1.Clear();
                    using (SqlCeDataReader dr = this._dbManager.ExecuteReader(globalFilter))
                    {
                        while (dr.Read())
                        {
                            kennzeichenList1.Add(dr.GetString(0));
                        }
                        dr.Close();
                    }
                    // After the replacement the loop stops, so only the first "*" is acted on.
                    break;
                }
            }

            return kennzeichenList1;
        }

        /// <summary>
        /// Asks for a password first when one is configured, and stops on cancel or on a mismatch
        /// (message 5148). After the settings dialog closes, a change of program language triggers
        /// a reload of captions and lists.
        /// </summary>
        private void loadOptionForm()
        {
            if (this._konfigurator.Settings.PasswortZuEinstellungen != "")
            {
                frmInputBox oFrm = new frmInputBox();
                oFrm.lblInfo.Text = Strings.String("*", 276).String;

                char[] cArray = "*".ToCharArray();
                oFrm.txtEingabe.PasswordChar = cArray[0];

                oFrm.ShowDialog();

                if (oFrm.DialogResult != DialogResult.OK)
                {
                    return;
                }

                if (oFrm.txtEingabe.Text != this._konfigurator.Settings.PasswortZuEinstellungen)
                {
                    Messages.ZeigeMeldung(5148);
                    return;
                }
            }

            // The language is captured before the dialog so that a change made in the dialog can
            // be detected.
            string activatedProgrammSprache = this._konfigurator.ProgrammSprache.Language;
            Cursor.Current = Cursors.WaitCursor;
            frmEnstellungen fSettings = new frmEnstellungen(this._konfigurator, this._dbManager);
            Cursor.Current = Cursors.Default;
            fSettings.ShowDialog();
            if (activatedProgrammSprache != this._konfigurator.ProgrammSprache.Language)
            {
                this.captionsInit(true);
                // Mandant and Erfasser lists are reloaded before the saved choices are selected
                // again, because the selection searches the refilled lists.
                this.loadErfasserAndMandanten();
                this.loadLastDeviceSettings();
            }
        }

        /// <summary>
        /// Selects the first combo entries whose text equals the saved Mandant and Erfasser. When
        /// there is no match, the current selection is left unchanged.
        /// </summary>
        private void loadLastDeviceSettings()
        {
            short yearCache = this._konfigurator.Settings.BelegJahr;
            string mandant = this._konfigurator.Settings.Mandant;
            string erfasser = this._konfigurator.Settings.Erfasser;
            for (int i = 0; i < this.cboAnmeldungMandant.Items.Count; i++)
            {
                if (this.cboAnmeldungMandant.Items[i].ToString() == mandant)
                {
                    this.cboAnmeldungMandant.SelectedIndex = i;
                    break;
                }
            }

            for (int i = 0; i < this.cboAnmeldungErfasser.Items.Count; i++)
            {
                if (this.cboAnmeldungErfasser.Items[i].ToString() == erfasser)
                {
                    this.cboAnmeldungErfasser.SelectedIndex = i;
                    break;
                }
            }
        }

        /// <summary>
        /// Copies the login fields into the configurator without saving it; `beenden` saves
        /// afterwards.
        /// </summary>
        private void setLastDeviceSettings()
        {
            this._konfigurator.DataBasePath = this.txtAnmeldungDBPath.Text;
            this._konfigurator.Settings.Mandant = this.cboAnmeldungMandant.Text;
            this._konfigurator.Settings.Erfasser = this.cboAnmeldungErfasser.Text;
        }

        /// <summary>
        /// Opens the pallet form with the scanned barcode. Any exception while creating or showing
        /// it is shown as a message box.
        /// </summary>
        private void erzeugeNeuePalette(StringBuilder barcode)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                frmPalette oFrm = new frmPalette(_dbManager, _mandant, _tools, _session, barcode);
                Cursor.Current = Cursors.Default;
                oFrm.ShowDialog();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Runs only online and with a current location. It shows the location's stock for
        /// choosing, and sets `cancel` only when that dialog returns Cancel. A null DataSet returns
        /// without cancelling.
        /// </summary>
        private void initLagerBestand(out bool cancel)
        {
            cancel = false;

            if (!this._konfigurator.Settings.Online)
            {
                return;
            }

            if (this._aktuelleLagerplatzId == 0)
            {
                return;
            }

            ArtikelZuLagerplatz artikelZuLager = new ArtikelZuLagerplatz(this._mandant.MandantID, this._session, this._dbManager, this._tools, this._aktuelleLagerplatzId);
            DataSet ds = artikelZuLager.GetLagerBestand(this._aktuelleLagerplatzId);
            if (ds == null)
            {
                return;
            }

            int selectedItemIndex = 0;
            DialogResult result = artikelZuLager.OpenArtikelAuswahlDialog(ds.Tables[0], out selectedItemIndex);
            if (result == DialogResult.Cancel)
            {
                cancel = true;
            }
        }

        /// <summary>
        /// Handles a scanned code that is 17 characters long and starts with "7001", and whose
        /// parsed location text is non-empty. It fills the location field, runs
        /// `pruefenLagerPlatz`, then builds a position for that location and runs the batch checks
        /// on it. Other input returns with `cancel` false and nothing changed.
        /// </summary>
        private void initArtikelZuLager(string ean, out bool cancel)
        {
            cancel = false;

            if (!this._autoSync)
            {
                return;
            }

            if (ean == null)
            {
                return;
            }

            if (ean == String.Empty)
            {
                return;
            }

            if (ean.Length != 17)
            {
                return;
            }

            // `IndexOf` with start 0 and count 4 examines only the first four characters, so
            // "7001" must be the prefix.
            if (ean.IndexOf("7001", 0, 4) == -1)
            {
                return;
            }

            string EAN4LP = this._tools.Lagerplatz.ParseEan(ean);
            if (EAN4LP == String.Empty)
            {
                return;
            }

            // `cancel` is set before the try, so the caller skips its normal scan handling even
            // when the steps below throw.
            cancel = true; // abbruch wegen Lagerplatzdaten

            try
            {
                // Every branch fills the field in the same way. A non-Umbuchung stock movement
                // whose Bestandswirkung is neither -1 nor 1 skips it, but still builds a position.
                if (this.IsLagerBewegung())
                {
                    if (this.IsLagerUmbuchung())
                    {
                        this.txtPosLagerplatz.Text = EAN4LP;
                        this.pruefenLagerPlatz();
                    }
                    else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                    {
                        this.txtPosLagerplatz.Text = EAN4LP;
                        this.pruefenLagerPlatz();
                    }
                    else if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
                    {
                        if (this.IsSammelBeleg())
                        {
                            this.txtPosLagerplatz.Text = EAN4LP;
                            this.pruefenLagerPlatz();
                        }
                        else
                        {
                            this.txtPosLagerplatz.Text = EAN4LP;
                            this.pruefenLagerPlatz();
                        }
                    }
                }
                else
                {
                    this.txtPosLagerplatz.Text = EAN4LP;
                    this.pruefenLagerPlatz();
                }

                // Constructed after `pruefenLagerPlatz`, so it gets `_aktuelleLagerplatzId` as it
                // stands after that call.
                ArtikelZuLagerplatz artikelZuLager = new ArtikelZuLagerplatz(this._mandant.MandantID, this._session, this._dbManager, this._tools, this._aktuelleLagerplatzId);
                this._aktuelleBelegPosition = artikelZuLager.ErzeugeBelegPosition();

                this.chekCharge2SollbelegPosition(this._aktuelleBelegPosition);

                this.checkNotAllowedChargen(this._aktuelleBelegPosition, true);
                this.chekChargeMenge2Sollbeleg(this._aktuelleBelegPosition, true);

                // A null position after the checks clears the article field instead of showing the
                // position tab.
                if (this._aktuelleBelegPosition != null)
                {
                    this.showTab2BelegPos(this._aktuelleBelegPosition);
                    artikelLagerBestandVorschlagenInMengeFeld(this._aktuelleBelegPosition, this._aktuelleBelegPosition.Artikel);
                }
                else
                {
                    this.txtPosArtikel.Text = String.Empty;
                }
            }
            catch (Exception ex)
            {
                // On an error the article field is cleared, and the code, message and stack trace
                // are written to the log.
                this.txtPosArtikel.Text = String.Empty;

                if (String.IsNullOrEmpty(ean))
                {
                    ean = String.Empty;
                }

                Log.Save("frmMain.initArtikelZuLager(string ean, out bool cancel) \n"
                    + "ean-" + ean + "\n"
                    + ex.Message + "\n"
                    + ex.StackTrace);
            }
        }

        /// <summary>
        /// Creates a position from the current location without a scan. It requires auto sync, a
        /// current document with `ArtikelZuLagerplatzModus` 1, and a non-zero location. It runs the
        /// same batch checks as the scan variant and saves scanned positions when the quantity
        /// cannot be changed.
        /// </summary>
        private void initArtikelZuLager()
        {
            if (!this._autoSync)
            {
                return;
            }

            if (this._session == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg == null)
            {
                return;
            }

            if (this._session.aktuellerBeleg.Belegart.ArtikelZuLagerplatzModus != 1)
            {
                return;
            }

            if (this._aktuelleLagerplatzId == 0)
            {
                return;
            }

            ArtikelZuLagerplatz artikelZuLager = new ArtikelZuLagerplatz(this._mandant.MandantID, this._session, this._dbManager, this._tools, this._aktuelleLagerplatzId);
            this._aktuelleBelegPosition = artikelZuLager.ErzeugeBelegPosition();

            this.chekCharge2SollbelegPosition(this._aktuelleBelegPosition);

            this.checkNotAllowedChargen(this._aktuelleBelegPosition, true);
            this.chekChargeMenge2Sollbeleg(this._aktuelleBelegPosition, true);

            // This runs before the null check below, so it also receives a position that the
            // checks set to null.
            SaveGescanntePositionenWennMengeNichAenderbar(this._aktuelleBelegPosition);

            // When no position remains, the location field is cleared and focused for a new scan.
            if (this._aktuelleBelegPosition == null)
            {
                this.txtPosLagerplatz.Text = String.Empty;
                this.txtPosLagerplatz.Focus();
                return;
            }

            this.showTab2BelegPos(this._aktuelleBelegPosition);
            artikelLagerBestandVorschlagenInMengeFeld(this._aktuelleBelegPosition, this._aktuelleBelegPosition.Artikel);
        }
    }
}
