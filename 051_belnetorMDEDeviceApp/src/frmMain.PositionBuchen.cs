/*
 * Handles the main form's window events and the booking of a document position through a quantity
 * dialog. Activated, Deactivate and Resize share the form location, size and last active form
 * through Konfigurator. There are three booking paths: against the Sollbeleg, with a resource list
 * through Direktproduktion, and without a resource list. Each one shows a frmBuchen dialog and
 * repeats it until the input parses or the user cancels. It then stores any batch or expiry entry
 * in the position's first reference, applies the quantity and, for documents with GRAI, adds a
 * palette reference. Finally _session.aktuellerBeleg.ResourcePosition moves up to its parent and
 * the position tab is refreshed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ServiceModel;


using belnetor.MDE.Shared;
using belnetor.MDE.Interface;
using belnetor.Waage.Core;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : Form
    {
        # region Event

        /// <summary>
        /// Restores the location that the last deactivated form stored. On Win32NT it also hides
        /// the form recorded in FormParent when that form has a different Name, so the previously
        /// active form disappears while this one shows.
        /// </summary>
        private void frmMain_Activated(object sender, EventArgs e)
        {
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT && Konfigurator.FormParent != null &&
                Konfigurator.FormParent.Name != this.Name)
            {
                Konfigurator.FormParent.Visible = false;
            }
        }


        /// <summary>
        /// Saves the current location so the next activated form can open at the same place. On
        /// Win32NT it also records this form as FormParent, which the Activated handler of a form
        /// with another name then hides.
        /// </summary>
        private void frmMain_Deactivate(object sender, EventArgs e)
        {
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void imgBeenden_Paint(object sender, PaintEventArgs e)
        {
        }

        private void imgAnmeldungAnmelden_MouseDown(object sender, MouseEventArgs e)
        {

        }

        private void imgAnmeldungAnmelden_MouseUp(object sender, MouseEventArgs e)
        {

        }

        private void pictureBox1_Paint(object sender, PaintEventArgs e)
        {

        }

        /// <summary>
        /// On Win32NT every resize is reverted to the configured FormSize, so the window keeps a
        /// fixed size there. Other platforms accept the new size.
        /// </summary>
        private void frmMain_Resize(object sender, EventArgs e)
        {
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }
            Size = Konfigurator.FormSize;
        }

        /// <summary>
        /// Passes message number 5141 and a text argument to Messages.ZeigeMeldung.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            Messages.ZeigeMeldung(5141, "Referenznummer|");
        }
        /// <summary>
        /// Used when the document has no resource list. The selected position becomes the
        /// document's ResourcePosition and tab 2 is redrawn with no position preselected. Nothing
        /// happens when no position is selected.
        /// </summary>
        private void positionAufloesenIstBelegOhneRessourcenliste()
        {
            if (_aktuelleBelegPosition == null) return;

            _session.aktuellerBeleg.SetResourcePosition(_aktuelleBelegPosition);

            showTab2BelegPos(null);
        }
        /// <summary>
        /// Same as the method above, with two extra steps. StuecklistenTyp is set to 11 before the
        /// position becomes ResourcePosition. Direktproduktion.Aufloesen then runs after the
        /// position is set, so it sees the position as current.
        /// </summary>
        private void positionAufloesenIstBelegMitRessourcenliste()
        {
            if (_aktuelleBelegPosition == null) return;

            _aktuelleBelegPosition.StuecklistenTyp = 11;
            _session.aktuellerBeleg.SetResourcePosition(_aktuelleBelegPosition);

            _session.Direktproduktion.Aufloesen();

            showTab2BelegPos(null);
        }

        /// <summary>
        /// Books the current resource position against the matching resource position of
        /// _session.Sollbeleg. The guards return silently when the session, either document or
        /// either ResourcePosition is null, so nothing is shown or changed in that case.
        /// </summary>
        private void positionBuchenSollebeleg()
        {
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;
            if (_session.aktuellerBeleg.ResourcePosition == null) return;
            if (_session.Sollbeleg == null) return;
            if (_session.Sollbeleg.ResourcePosition == null) return;

            // The result of aktualisierenPositionLP is held back until both chek calls have run,
            // so those checks still apply to _aktuelleBelegPosition when the update reports false.
            // Only then does a false result end the method.
            bool isChecked = aktualisierenPositionLP();

            chekArtikel2FABelegPosition(_aktuelleBelegPosition);
            chekPpsSollCharge(_aktuelleBelegPosition);

            if (!isChecked) return;

            string meldung = string.Empty;

            // pruefenBelegPos fills meldung through ref when the position fails its checks. In
            // that case the warning is shown and nothing is booked or moved.
            if (_aktuelleBelegPosition != null && !pruefenBelegPos(ref meldung, _aktuelleBelegPosition.Index))
            {
                MessageBox.Show(meldung, this._tools.AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                return;
            }

            // _restmenge stays 0 unless the position has a ReferenzBelegPositionSoll. When it is 0
            // or below, the whole dialog block is skipped and control goes straight to moving both
            // ResourcePositions up a level. For example, RestSollMenge 5 opens the dialog and 0
            // does not.
            decimal _restmenge = 0;
            if (_session.aktuellerBeleg.ResourcePosition.ReferenzBelegPositionSoll != null)
            {
                _restmenge = _session.aktuellerBeleg.ResourcePosition.RestSollMenge;
            }

            BelegPosition isPos = null;

            if (_session.aktuellerBeleg.ResourcePosition != null)
            {
                isPos = _session.aktuellerBeleg.ResourcePosition;
            }

            if (_restmenge > 0)
            {
                setPositionPauseEnd();

                frmBuchen formBuchen = new frmBuchen();
                formBuchen.Text = _session.Sollbeleg.ResourcePosition.Artikelnummer;
                formBuchen.label1.Text = _session.Sollbeleg.ResourcePosition.Artikelnummer;
                formBuchen.label2.Text = _session.Sollbeleg.ResourcePosition.Bezeichnung1;
                formBuchen.label3.Text = _session.Sollbeleg.ResourcePosition.Bezeichnung2;
                // The header shows the remaining quantity, formatted with the current culture,
                // followed by the Sollbeleg position's unit. For example, 12.5 appears as
                // "Restmenge  12.5  " or "Restmenge  12,5  " and then the unit.
                formBuchen.label4.Text = "Restmenge  " + _restmenge.ToString() + "  " + _session.Sollbeleg.ResourcePosition.Mengeneinheit;
                formBuchen.label5.Text = "Menge";
                formBuchen.txtMenge.Text = "";

                // Article settings shape the batch and expiry fields. Chargenpflicht 0 hides both
                // fields. When it is non-zero, each field stays visible but is disabled when its
                // manual-entry flag is 0.
                if (isPos.Artikel.Chargenpflicht == 0)
                {
                    formBuchen.lblCharge.Visible = false;
                    formBuchen.txtCharge.Visible = false;
                    formBuchen.lblVerfallsdatum.Visible = false;
                    formBuchen.txtVerfallsdatum.Visible = false;
                }
                if (isPos.Artikel.Chargenpflicht != 0 && isPos.Artikel.USER_ChargennummerManuelleEingabe == 0)
                {
                    formBuchen.lblCharge.Enabled = false;
                    formBuchen.txtCharge.Enabled = false;
                }
                if (isPos.Artikel.Chargenpflicht != 0 && isPos.Artikel.USER_MHDManuelleEingabe == 0)
                {
                    formBuchen.lblVerfallsdatum.Enabled = false;
                    formBuchen.txtVerfallsdatum.Enabled = false;
                }

                // noError works as a retry flag: it is set to true when a parse fails and keeps
                // the do/while loop reopening the dialog. bmenge stays 0 when the quantity box is
                // left empty.
                bool noError = false;
                string Menge = string.Empty;
                decimal bmenge = 0;

                string spCharge = string.Empty;
                DateTime spVerfallsdatum = new DateTime();

                // The same frmBuchen instance is shown again on each pass, so the user's previous
                // entries are still in the boxes. Cancel returns at once, and nothing is booked
                // and no position is moved.
                do
                {
                    noError = false;
                    formBuchen.ShowDialog();
                    if (formBuchen.DialogResult == DialogResult.Cancel)
                    {
                        spCharge = string.Empty;
                        spVerfallsdatum = new DateTime();
                        return;
                    }

                    // An empty quantity box is not an error. bmenge keeps its last value, which is
                    // 0 on the first pass.
                    if (formBuchen.txtMenge.Text != string.Empty)
                    {
                        //- Menge
                        try
                        {
                            Menge = formBuchen.txtMenge.Text.Trim();
                            // Tools.ChangeDecimalSeparator adjusts the separator before
                            // decimal.Parse, which uses the current culture.
                            Menge = Tools.ChangeDecimalSeparator(Menge);
                            bmenge = decimal.Parse(Menge);
                            // With MengeNKS 0, Int32.Parse of the decimal's text throws for any
                            // fraction or trailing decimal digits. "2.5" fails, and so does "3.0"
                            // because the decimal keeps its scale, while "3" passes. A failure
                            // lands in the catch and counts as invalid input.
                            if (isPos.MengeNKS == 0)
                            {
                                int i = Int32.Parse(bmenge.ToString());
                            }
                        }
                        catch
                        {
                            // After message 407 the quantity text is selected for correction. The
                            // continue skips reading the batch and date and goes to the loop
                            // condition, which is now true, so the dialog opens again.
                            Messages.ZeigeMeldung(407);
                            noError = true;
                            formBuchen.txtMenge.SelectAll();
                            formBuchen.txtMenge.Focus();
                            continue;

                        }

                    }
                    //-- sonderbestand chargen_nummer
                    if (isPos.Artikel.USER_ChargennummerManuelleEingabe == -1)
                    {
                        spCharge = formBuchen.txtCharge.Text;
                    }
                    // -- sonderbestand verfall datum
                    if (isPos.Artikel.USER_MHDManuelleEingabe == -1 && formBuchen.txtVerfallsdatum.Text != null
                        && formBuchen.txtVerfallsdatum.Text != string.Empty)
                    {
                        try
                        {
                            spVerfallsdatum = DateTime.Parse(formBuchen.txtVerfallsdatum.Text.Trim());
                        }
                        catch
                        {
                            Messages.ZeigeMeldung(407);
                            noError = true;
                            formBuchen.txtVerfallsdatum.SelectAll();
                            formBuchen.txtVerfallsdatum.Focus();
                        }
                    }


                } while (noError);

                // Runs only when a batch or a non-default date was entered, because
                // default(DateTime) means "no date". The first reference entry gets bmenge, its
                // basis quantity from GetBasisMenge using the position's MengeArt, and a batch
                // list with a single Gesperrt entry. BelPosReferenzListe must therefore hold at
                // least one element.
                if (spCharge != string.Empty || spVerfallsdatum != new DateTime())
                {
                    BelegPositionReferenz itemReferenz = isPos.BelPosReferenzListe[0];
                    itemReferenz.Menge = bmenge;
                    itemReferenz.MengeBasis = isPos.GetBasisMenge(bmenge, (Enumerations.MDEMengeArten)(int)isPos.MengeArt);
                    itemReferenz.BelPosReferenzChListe.Clear();
                    itemReferenz.NewBelPosRefCh(0, 0, spCharge, itemReferenz.MengeBasis, spVerfallsdatum, Enumerations.FreigabeStatus.Gesperrt, 0, true);
                }

                if (isPos != null)
                {
                    // SetMenge2Position receives bmenge by ref, so the value shown in txtPosMenge
                    // is the one after that call.
                    SetMenge2Position(ref bmenge, isPos);

                    this.txtPosMenge.Text = bmenge.ToString("G0");
                    this.txtPosMenge.Focus();
                }
                // For document types with MitGRAI, the first reference's palette list is replaced
                // by one entry. That entry carries the position's Menge and MengeBasis as set by
                // SetMenge2Position, and openGraiForm then runs for the position.
                if (isPos != null && _session.aktuellerBeleg.Belegart.MitGRAI)
                {
                    isPos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Clear();
                    isPos.BelPosReferenzListe[0].NewPaletteRefPos(0, 0, 0, 0, isPos.Menge, isPos.MengeBasis, 0, true);
                    openGraiForm(null, isPos);
                }
            }

            // This part is also reached when _restmenge is 0. Both documents step their
            // ResourcePosition up to its ParentPosition, or to null at the top, so the actual and
            // Soll documents stay on the same level. The tab is then redrawn and btnPosNeu_Click
            // prepares the next position.
            _aktuelleBelegPosition = isPos;
            if (_session.aktuellerBeleg.ResourcePosition.ParentPosition != null)
            {
                _session.aktuellerBeleg.SetResourcePosition(_session.aktuellerBeleg.ResourcePosition.ParentPosition);
            }
            else
            {
                _session.aktuellerBeleg.SetResourcePosition(null);
            }

            if (_session.Sollbeleg.ResourcePosition.ParentPosition != null)
            {
                _session.Sollbeleg.SetResourcePosition(_session.Sollbeleg.ResourcePosition.ParentPosition);
            }
            else
            {
                _session.Sollbeleg.SetResourcePosition(null);
            }
            showTab2BelegPos(isPos);
            btnPosNeu_Click(btnPosNeu, null);
        }
        /// <summary>
        /// Books a position of a document with a resource list through Direktproduktion. If
        /// IstMenge2RessourcenErledigt reports the resources as not done and the user does not
        /// answer Yes to message 5302, a browse form for the document opens instead and nothing is
        /// booked.
        /// </summary>
        private void positionBuchenIstBelegMitRessourcenliste()
        {
            BelegPosition isPos = null;

            if (_session.aktuellerBeleg.ResourcePosition != null)
            {
                isPos = _session.aktuellerBeleg.ResourcePosition;
            }

            int positionsIndex;
            if (!_session.Direktproduktion.IstMenge2RessourcenErledigt(isPos) && Messages.ZeigeMeldung(5302) != DialogResult.Yes)
            {
                _session.Direktproduktion.OpenBelegPositionFormBlattern(_session.aktuellerBeleg, out positionsIndex);
                return;
            }
            setPositionPauseEnd();

            frmBuchen formBuchen = new frmBuchen();
            formBuchen.Text = _session.aktuellerBeleg.ResourcePosition.Artikelnummer;
            formBuchen.label1.Text = _session.aktuellerBeleg.ResourcePosition.Artikelnummer;
            formBuchen.label2.Text = _session.aktuellerBeleg.ResourcePosition.Bezeichnung1;
            formBuchen.label3.Text = _session.aktuellerBeleg.ResourcePosition.Bezeichnung2;
            formBuchen.label5.Text = "Menge";
            // Unlike the Sollbeleg path, the quantity box starts with the position's current
            // Menge, so confirming without editing books that quantity.
            formBuchen.txtMenge.Text = _session.aktuellerBeleg.ResourcePosition.Menge.ToString();

            if (isPos.Artikel.Chargenpflicht == 0)
            {
                formBuchen.lblCharge.Visible = false;
                formBuchen.txtCharge.Visible = false;
                formBuchen.lblVerfallsdatum.Visible = false;
                formBuchen.txtVerfallsdatum.Visible = false;
            }
            if (isPos.Artikel.Chargenpflicht != 0 && isPos.Artikel.USER_ChargennummerManuelleEingabe == 0)
            {
                formBuchen.lblCharge.Enabled = false;
                formBuchen.txtCharge.Enabled = false;
            }
            if (isPos.Artikel.Chargenpflicht != 0 && isPos.Artikel.USER_MHDManuelleEingabe == 0)
            {
                formBuchen.lblVerfallsdatum.Enabled = false;
                formBuchen.txtVerfallsdatum.Enabled = false;
            }


            bool noError = false;
            string Menge = string.Empty;
            decimal bmenge = 0;

            string spCharge = string.Empty;
            DateTime spVerfallsdatum = new DateTime();

            do
            {
                noError = false;
                formBuchen.ShowDialog();
                if (formBuchen.DialogResult == DialogResult.Cancel)
                {
                    spCharge = string.Empty;
                    spVerfallsdatum = new DateTime();
                    return;
                }

                if (formBuchen.txtMenge.Text != string.Empty)
                {
                    //- Menge
                    try
                    {
                        Menge = formBuchen.txtMenge.Text.Trim();
                        Menge = Tools.ChangeDecimalSeparator(Menge);
                        bmenge = decimal.Parse(Menge);
                        if (isPos.MengeNKS == 0)
                        {
                            int i = Int32.Parse(bmenge.ToString());
                        }
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        noError = true;
                        formBuchen.txtMenge.SelectAll();
                        formBuchen.txtMenge.Focus();
                        continue;

                    }

                }
                //-- sonderbestand chargen_nummer
                if (isPos.Artikel.USER_ChargennummerManuelleEingabe == -1)
                {
                    spCharge = formBuchen.txtCharge.Text;
                }
                // -- sonderbestand verfall datum
                if (isPos.Artikel.USER_MHDManuelleEingabe == -1 && formBuchen.txtVerfallsdatum.Text != null
                    && formBuchen.txtVerfallsdatum.Text != string.Empty)
                {
                    try
                    {
                        spVerfallsdatum = DateTime.Parse(formBuchen.txtVerfallsdatum.Text.Trim());
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        noError = true;
                        formBuchen.txtVerfallsdatum.SelectAll();
                        formBuchen.txtVerfallsdatum.Focus();
                    }
                }


            } while (noError);

            if (spCharge != string.Empty || spVerfallsdatum != new DateTime())
            {
                BelegPositionReferenz itemReferenz = isPos.BelPosReferenzListe[0];
                itemReferenz.Menge = bmenge;
                itemReferenz.MengeBasis = isPos.GetBasisMenge(bmenge, (Enumerations.MDEMengeArten)(int)isPos.MengeArt);
                itemReferenz.BelPosReferenzChListe.Clear();
                itemReferenz.NewBelPosRefCh(0, 0, spCharge, itemReferenz.MengeBasis, spVerfallsdatum, Enumerations.FreigabeStatus.Gesperrt, 0, true);
            }

            if (isPos != null)
            {
                SetMenge2Position(ref bmenge, isPos);

                this.txtPosMenge.Text = bmenge.ToString("G0");
                this.txtPosMenge.Focus();
            }
            if (isPos != null && _session.aktuellerBeleg.Belegart.MitGRAI)
            {
                isPos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Clear();
                isPos.BelPosReferenzListe[0].NewPaletteRefPos(0, 0, 0, 0, isPos.Menge, isPos.MengeBasis, 0, true);
                openGraiForm(null, isPos);
            }

            // The position is stepped up first, so Direktproduktion.Buchen runs with the parent,
            // or with no resource position, as current.
            _aktuelleBelegPosition = isPos;
            if (_session.aktuellerBeleg.ResourcePosition.ParentPosition != null)
            {
                _session.aktuellerBeleg.SetResourcePosition(_session.aktuellerBeleg.ResourcePosition.ParentPosition);
            }
            else
            {
                _session.aktuellerBeleg.SetResourcePosition(null);
            }

            _session.Direktproduktion.Buchen();
            // When the top level has been reached, the Direktproduktion object is dropped from the
            // session.
            if (_session.aktuellerBeleg.ResourcePosition == null)
            {
                _session.Direktproduktion = null;
            }
            showTab2BelegPos(isPos);
            btnPosNeu_Click(btnPosNeu, null);
        }
        /// <summary>
        /// Books a position of a document without a resource list. It uses the same dialog,
        /// validation loop and reference updates as the other paths, with the quantity box
        /// prefilled from the position's Menge.
        /// </summary>
        private void positionBuchenOhneRessourcenliste()
        {
            BelegPosition isPos = null;

            if (_session.aktuellerBeleg.ResourcePosition != null)
            {
                isPos = _session.aktuellerBeleg.ResourcePosition;
            }

            setPositionPauseEnd();

            frmBuchen formBuchen = new frmBuchen();
            formBuchen.Text = _session.aktuellerBeleg.ResourcePosition.Artikelnummer;
            formBuchen.label1.Text = _session.aktuellerBeleg.ResourcePosition.Artikelnummer;
            formBuchen.label2.Text = _session.aktuellerBeleg.ResourcePosition.Bezeichnung1;
            formBuchen.label3.Text = _session.aktuellerBeleg.ResourcePosition.Bezeichnung2;
            formBuchen.label5.Text = "Menge";
            formBuchen.txtMenge.Text = _session.aktuellerBeleg.ResourcePosition.Menge.ToString();

            if (isPos.Artikel.Chargenpflicht == 0)
            {
                formBuchen.lblCharge.Visible = false;
                formBuchen.txtCharge.Visible = false;
                formBuchen.lblVerfallsdatum.Visible = false;
                formBuchen.txtVerfallsdatum.Visible = false;
            }
            if (isPos.Artikel.Chargenpflicht != 0 && isPos.Artikel.USER_ChargennummerManuelleEingabe == 0)
            {
                formBuchen.lblCharge.Enabled = false;
                formBuchen.txtCharge.Enabled = false;
            }
            if (isPos.Artikel.Chargenpflicht != 0 && isPos.Artikel.USER_MHDManuelleEingabe == 0)
            {
                formBuchen.lblVerfallsdatum.Enabled = false;
                formBuchen.txtVerfallsdatum.Enabled = false;
            }

            // At the top level, where there is no ParentPosition, the OK button text is replaced
            // with entry 201 from the Strings table.
            if (_session.aktuellerBeleg.ResourcePosition.ParentPosition == null)
            {
                formBuchen.btnOK.Text = Strings.String("*", 201).String;
            }

            bool noError = false;
            string Menge = string.Empty;
            decimal bmenge = 0;

            string spCharge = string.Empty;
            DateTime spVerfallsdatum = new DateTime();

            do
            {
                noError = false;
                formBuchen.ShowDialog();
                if (formBuchen.DialogResult == DialogResult.Cancel)
                {
                    spCharge = string.Empty;
                    spVerfallsdatum = new DateTime();
                    return;
                }

                if (formBuchen.txtMenge.Text != string.Empty)
                {
                    //- Menge
                    try
                    {
                        Menge = formBuchen.txtMenge.Text.Trim();
                        Menge = Tools.ChangeDecimalSeparator(Menge);
                        bmenge = decimal.Parse(Menge);
                        if (isPos.MengeNKS == 0)
                        {
                            int i = Int32.Parse(bmenge.ToString());
                        }
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        noError = true;
                        formBuchen.txtMenge.SelectAll();
                        formBuchen.txtMenge.Focus();
                        continue;

                    }

                }
                //-- sonderbestand chargen_nummer
                if (isPos.Artikel.USER_ChargennummerManuelleEingabe == -1)
                {
                    spCharge = formBuchen.txtCharge.Text;
                }
                // -- sonderbestand verfall datum
                if (isPos.Artikel.USER_MHDManuelleEingabe == -1 && formBuchen.txtVerfallsdatum.Text != null
                    && formBuchen.txtVerfallsdatum.Text != string.Empty)
                {
                    try
                    {
                        spVerfallsdatum = DateTime.Parse(formBuchen.txtVerfallsdatum.Text.Trim());
                    }
                    catch
                    {
                        Messages.ZeigeMeldung(407);
                        noError = true;
                        formBuchen.txtVerfallsdatum.SelectAll();
                        formBuchen.txtVerfallsdatum.Focus();
                    }
                }


            } while (noError);

            if (spCharge != string.Empty || spVerfallsdatum != new DateTime())
            {
                BelegPositionReferenz itemReferenz = isPos.BelPosReferenzListe[0];
                itemReferenz.Menge = bmenge;
                itemReferenz.MengeBasis = isPos.GetBasisMenge(bmenge, (Enumerations.MDEMengeArten)(int)isPos.MengeArt);
                itemReferenz.BelPosReferenzChListe.Clear();
                itemReferenz.NewBelPosRefCh(0, 0, spCharge, itemReferenz.MengeBasis, spVerfallsdatum, Enumerations.FreigabeStatus.Gesperrt, 0, true);
            }

            if (isPos != null)
            {
                SetMenge2Position(ref bmenge, isPos);

                this.txtPosMenge.Text = bmenge.ToString("G0");
                this.txtPosMenge.Focus();
            }
            if (isPos != null && _session.aktuellerBeleg.Belegart.MitGRAI)
            {
                isPos.BelPosReferenzListe[0].BelPosReferenzPalettenList.Clear();
                isPos.BelPosReferenzListe[0].NewPaletteRefPos(0, 0, 0, 0, isPos.Menge, isPos.MengeBasis, 0, true);
                openGraiForm(null, isPos);
            }

            _aktuelleBelegPosition = isPos;
            if (_session.aktuellerBeleg.ResourcePosition.ParentPosition != null)
            {
                _session.aktuellerBeleg.SetResourcePosition(_session.aktuellerBeleg.ResourcePosition.ParentPosition);
            }
            else
            {
                _session.aktuellerBeleg.SetResourcePosition(null);
            }
            showTab2BelegPos(isPos);
            btnPosNeu_Click(btnPosNeu, null);
            // Once the top level is reached after stepping up, the whole document is saved through
            // the save button's handler. This happens after the tab is redrawn and a new position
            // is prepared.
            if (_session.aktuellerBeleg.ResourcePosition == null)
            {
                btnBelegSpeichern_Click(btnPosBelegSpeichern, null);
            }
        }
        /// <summary>
        /// Starts label setup for the current MDE position.
        /// </summary>
        private void BelPosMenuAnzahlEtiketten_Click(object sender, EventArgs e)
        {
            initArtikelEtikettenAusMDEPosition();
        }

        /// <summary>
        /// Shows the back image as pressed and then returns to panelMain.
        /// </summary>
        private void imgBelegartAuswahlZurueck_Click(object sender, EventArgs e)
        {
            clickImage(this.imgBelegartAuswahlZurueck, true);
            showPanel(this.panelMain);
        }
        /// <summary>
        /// The pressed image is shown while the mouse button is down, and MouseUp restores the
        /// normal image.
        /// </summary>
        private void imgBelegartAuswahlZurueck_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }
        private void imgBelegartAuswahlZurueck_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        /// <summary>
        /// The combo text is converted to Int16 as the client id. Text that is not a number, or is
        /// out of the Int16 range, throws. An exception from the panel color or short code loading
        /// also ends in the catch, so _mandantId keeps its old value when the conversion fails. The
        /// cursor is reset on both paths.
        /// </summary>
        private void cboAnmeldungMandant_SelectedIndexChanged(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                this._mandantId = Convert.ToInt16(this.cboAnmeldungMandant.Text);
                this.loadPanelFarbe();
                this.loadMandantKuerzel(string.Empty);
            }
            catch
            {
                Cursor.Current = Cursors.Default;
            }
            Cursor.Current = Cursors.Default;
        }

        private void txtPosMenge_LostFocus(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Parks the current document after the user confirms message 5336.
        /// </summary>
        private void BelPosMenuBelegParken_Click(object sender, EventArgs e)
        {
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;

            if (Messages.ZeigeMeldung(5336) != DialogResult.Yes) return;
            // When the document type's ScanModus is 1, the live document is unlocked and not
            // saved. Otherwise it is locked with SperrStatus 1 and gets ScanModus 1 if the type's
            // mode is 0, or the type's own mode otherwise, and the session is saved.
            if (_session.aktuellerBeleg.Belegart.ScanModus == 1)    // nach dem Parken wieder freigeben
            {
                _session.aktuellerBeleg.EntsperrenLiveBeleg();
            }
            else
            {
                _session.aktuellerBeleg.SperrStatus = (short)1;  // auf MDE einsperren zur Weiterbearbeitung

                if (_session.aktuellerBeleg.Belegart.ScanModus == 0)
                {
                    _session.aktuellerBeleg.ScanModus = (short)1;
                }
                else
                {
                    _session.aktuellerBeleg.ScanModus = _session.aktuellerBeleg.Belegart.ScanModus;
                }

                _session.Save(null);
            }

            // In online mode the pending SQL is sent right away under a wait cursor. In both modes
            // the main screen is shown afterwards.
            if (_dbManager.Konfiguration.Settings.Online)
            {
                Cursor.Current = Cursors.WaitCursor;

                _dbManager.SendSql();

                Cursor.Current = Cursors.Default;
            }



            zeige_Hauptbildschirm();
        }

        private void cboAnmeldungErfasser_KeyPress(object sender, KeyPressEventArgs e)
        {
           
        }

        private void cboAnmeldungErfasser_TextChanged(object sender, EventArgs e)
        {
           
        }

        #endregion
    }
}
