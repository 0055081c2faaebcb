/*
 * Dialog that splits the quantity of the current scanned document position over the open reference
 * positions of the target document that have the same article number and variant. The constructor
 * collects those reference rows into _restPosition with their remaining target quantity and fills
 * the list, which shows only rows with something still open. The user scans a reference number,
 * gets the open quantity suggested, and confirms an amount, which is added to that row's entered
 * quantity. On OK, the first row with an entered amount is written into the current position and
 * each further row creates a new position in the current document, with batch quantities split
 * across it.
 */
using belnetor.MDE.Shared;
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    internal class PositionReferenzZuordnung : frmPositionReferenzZuordnung
    {
        public decimal MengeVorschlag;
        public int ReferenzBelPosID;
        public int ReferenzBelPosStID;
        private Session _sesion;
        private BelegPosition _aktuellePosition;
        private BelegPosition _aktuellePositionSoll;
        /// <summary>
        /// One entry per matching reference row; its Index is that row's position in
        /// dtBelegePositionenReferenz and is used as the hidden key of each list item.
        /// </summary>
        private List<PositionReferenzZuordnung.RestPosition> _restPosition = new List<PositionReferenzZuordnung.RestPosition>();

        public PositionReferenzZuordnung(Session session, BelegPosition aktuellePosition)
        {
            this._sesion = session;
            this._aktuellePosition = aktuellePosition;
            // The article number and variant of this target position decide which reference rows
            // the dialog offers.
            this._aktuellePositionSoll = aktuellePosition.ReferenzBelegPositionSoll;
            this.Text = this._aktuellePosition.Artikelnummer;
            this.btnOk.Click += new EventHandler(this.btnOk_Click);
            this.btnAbbrechen.Click += new EventHandler(this.btnAbbrechen_Click);
            this.txtScanFeld.KeyPress += new KeyPressEventHandler(this.txtScanFeld_KeyPress);
            this.txtScanFeld2.KeyPress += new KeyPressEventHandler(this.txtScanFeld2_KeyPress);
            this.txtScanFeld.Validating += new System.ComponentModel.CancelEventHandler(this.txtScanFeld_Validating);
            this.txtScanFeld2.Validating += new System.ComponentModel.CancelEventHandler(this.txtScanFeld2_Validating);
            this.lstView.SelectedIndexChanged += new EventHandler(this.lstView_SelectedIndexChanged);
            // The order matters: the rows must be collected before the list is filled, and the
            // columns must exist before items are added.
            this.loadRestPositionen();
            this.initListView();
            this.loadListView();
        }

        public void Init() => this.ShowDialog();

        private void initListView()
        {
            this.lstView.Text = Strings.String("*", 27).String;
            this.lstView.View = View.Details;
            this.lstView.CheckBoxes = false;
            this.lstView.FullRowSelect = true;
            ColumnHeader columnHeader1 = new ColumnHeader();
            columnHeader1.Text = "Index";
            columnHeader1.TextAlign = HorizontalAlignment.Left;
            // Index, ReferenzBelPosID and ReferenzBelPosStID have width 0, so only the reference
            // number and remaining quantity are visible.
            columnHeader1.Width = 0;
            this.lstView.Columns.Add(columnHeader1);
            ColumnHeader columnHeader2 = new ColumnHeader();
            columnHeader2.Text = "ReferenzBelPosID";
            columnHeader2.TextAlign = HorizontalAlignment.Left;
            columnHeader2.Width = 0;
            this.lstView.Columns.Add(columnHeader2);
            ColumnHeader columnHeader3 = new ColumnHeader();
            columnHeader3.Text = "Referenznummer";
            columnHeader3.TextAlign = HorizontalAlignment.Left;
            this.lstView.Columns.Add(columnHeader3);
            ColumnHeader columnHeader4 = new ColumnHeader();
            columnHeader4.Text = "Menge";
            columnHeader4.TextAlign = HorizontalAlignment.Left;
            this.lstView.Columns.Add(columnHeader4);
            ColumnHeader columnHeader5 = new ColumnHeader();
            columnHeader5.Text = "ReferenzBelPosStID";
            columnHeader5.TextAlign = HorizontalAlignment.Left;
            columnHeader5.Width = 0;
            this.lstView.Columns.Add(columnHeader5);
        }

        private void loadRestPositionen()
        {
            this._restPosition.Clear();
            List<int> positionenList = this.getPositionenList();
            DataTable positionenReferenz = this._sesion.Sollbeleg.dtBelegePositionenReferenz;
            for (int index = 0; index < positionenReferenz.Rows.Count; ++index)
            {
                DataRow dataRow = positionenReferenz.Rows[index];
                int key = (int)dataRow["MdeBelPosID"];
                // Only reference rows that belong to a target position of the same article and
                // variant are kept.
                if (positionenList.Contains(key))
                {
                    int referenzBelPosID = (int)dataRow["ReferenzBelPosID"];
                    string referenznummer = dataRow.IsNull("Referenznummer") ? string.Empty : (string)dataRow["Referenznummer"];
                    // IstMenge is the quantity the current document already holds for this
                    // reference position, so quantities booked before opening the dialog are
                    // already counted.
                    Decimal istMenge = this._sesion.aktuellerBeleg.GetMenge2ReferenzBelPosID(referenzBelPosID);
                    Decimal menge = dataRow.IsNull("Menge") ? new Decimal(0) : (Decimal)dataRow["Menge"];
                    Decimal mengeVerarbeitet = dataRow.IsNull("MengeVerarbeitet") ? new Decimal(0) : (Decimal)dataRow["MengeVerarbeitet"];
                    int referenzBelPosStID = dataRow.IsNull("ReferenzBelPosStID") ? 0 : (int)dataRow["ReferenzBelPosStID"];
                    // SollMenge is what is still open in the target, for example Menge 10 with
                    // MengeVerarbeitet 4 gives 6.
                    this._restPosition.Add(new PositionReferenzZuordnung.RestPosition()
                    {
                        Index = index,
                        MdeBelPosID = key,
                        ReferenzBelPosID = referenzBelPosID,
                        Referenznummer = referenznummer,
                        SollMenge = menge - mengeVerarbeitet,
                        IstMenge = istMenge,
                        EingegebeneMenge = new Decimal(0),
                        ReferenzBelPosStID = referenzBelPosStID
                    });
                }
            }
        }

        private void loadListView()
        {
            Decimal summeRestmenge = new Decimal(0);
            this.lstView.Items.Clear();
            for (int index = 0; index < this._restPosition.Count; ++index)
            {
                PositionReferenzZuordnung.RestPosition restPosition = this._restPosition[index];
                // Remaining is target minus already booked minus entered here, for example 6 − 2 −
                // 1 = 3; rows at 0 or below are left out of the list and out of the sum.
                Decimal restmenge = restPosition.SollMenge - restPosition.IstMenge - restPosition.EingegebeneMenge;
                if (!(restmenge <= new Decimal(0)))
                {
                    summeRestmenge += restmenge;
                    ListViewItem item = this.getItem(restPosition, restmenge);
                    this.lstView.Items.Add(item);
                }
            }
            // The label shows the total still open over the listed rows, for example rows with 3
            // and 4 give 7.
            this.label1.Text = summeRestmenge.ToString("G0");
        }

        private List<int> getPositionenList()
        {
            List<int> intList = new List<int>();
            DataTable dtBelegePositionen = this._sesion.Sollbeleg.dtBelegePositionen;
            for (int index = 0; index < dtBelegePositionen.Rows.Count; ++index)
            {
                DataRow dataRow = dtBelegePositionen.Rows[index];
                string artikelnummer = dataRow.IsNull("Artikelnummer") ? string.Empty : (string)dataRow["Artikelnummer"];
                int auspraegungID = dataRow.IsNull("AuspraegungID") ? 0 : (int)dataRow["AuspraegungID"];
                // A row matches only when both the article number and the variant ID equal those
                // of the target position, and a NULL variant counts as 0.
                if (this._aktuellePositionSoll.Artikelnummer == artikelnummer && this._aktuellePositionSoll.AuspraegungID == auspraegungID)
                {
                    int key = (int)dataRow["MdeBelPosID"];
                    intList.Add(key);
                }
            }
            return intList;
        }

        private ListViewItem getItem(
          PositionReferenzZuordnung.RestPosition rp,
          Decimal restmenge)
        {
            ListViewItem listViewItem = new ListViewItem();
            listViewItem.Text = rp.Index.ToString();
            listViewItem.SubItems.Add(rp.ReferenzBelPosID.ToString());
            listViewItem.SubItems.Add(rp.Referenznummer);
            listViewItem.SubItems.Add(restmenge.ToString("G0"));
            listViewItem.SubItems.Add(rp.ReferenzBelPosStID.ToString());
            return listViewItem;
        }

        /// <summary>
        /// Returns the first row with this reference number whose target quantity exceeds the
        /// booked quantity, ignoring what was entered in this dialog, and selects its list item if
        /// it is still shown.
        /// </summary>
        private PositionReferenzZuordnung.RestPosition belegSuche(string referenzNummer)
        {
            PositionReferenzZuordnung.RestPosition restPosition = (PositionReferenzZuordnung.RestPosition)null;
            bool gefunden = false;
            int index1 = -1;
            for (int index2 = 0; index2 < this._restPosition.Count; ++index2)
            {
                if (this._restPosition[index2].Referenznummer == referenzNummer && this._restPosition[index2].SollMenge > this._restPosition[index2].IstMenge)
                {
                    restPosition = this._restPosition[index2];
                    index1 = restPosition.Index;
                    gefunden = true;
                    break;
                }
            }
            if (!gefunden)
                return (PositionReferenzZuordnung.RestPosition)null;
            for (int index2 = 0; index2 < this.lstView.Items.Count; ++index2)
            {
                // List items are matched by the hidden Index in their text; a row whose remaining
                // quantity already dropped to 0 is not shown and so is not selected, but is still
                // returned.
                if (this.lstView.Items[index2].Text == index1.ToString())
                {
                    this.lstView.Items[index2].Selected = true;
                    Application.DoEvents();
                    break;
                }
            }
            return restPosition;
        }

        /// <summary>
        /// Uses the same match as belegSuche, so the amount lands on the row the scan found, and
        /// repeated entries add up.
        /// </summary>
        private void setEingegebeneMenge(string referenzNummer, Decimal menge)
        {
            for (int index = 0; index < this._restPosition.Count; ++index)
            {
                if (this._restPosition[index].Referenznummer == referenzNummer && this._restPosition[index].SollMenge > this._restPosition[index].IstMenge)
                {
                    this._restPosition[index].EingegebeneMenge += menge;
                    break;
                }
            }
        }

        private void erzeugePositionen()
        {
            bool erstePosition = true;
            // Rows are handled in the order they were collected, so the first row with an entered
            // amount always takes over the current position.
            for (int index = 0; index < this._restPosition.Count; ++index)
            {
                if (!(this._restPosition[index].EingegebeneMenge <= new Decimal(0)))
                {
                    if (erstePosition)
                    {
                        this.setReferenyZuGescentePosition(this._restPosition[index].EingegebeneMenge, this._restPosition[index].ReferenzBelPosID, this._restPosition[index].ReferenzBelPosStID);
                        this.copyValues(this._aktuellePosition, this._restPosition[index].ReferenzBelPosID);
                        erstePosition = false;
                    }
                    else if (this._aktuellePosition.Typ == Enumerations.PositionTyp.Artikel)
                        this.erzeugePosition(this._aktuellePosition.Artikel, this._restPosition[index].EingegebeneMenge, this._restPosition[index].ReferenzBelPosID, this._restPosition[index].ReferenzBelPosStID);
                    else if (this._aktuellePosition.Typ == Enumerations.PositionTyp.Palette)
                        this.erzeugePosition(this._aktuellePosition.Palette, this._restPosition[index].EingegebeneMenge, this._restPosition[index].ReferenzBelPosID, this._restPosition[index].ReferenzBelPosStID);
                }
            }
        }

        /// <summary>
        /// Copies the place and EAN values from the target position, then the reference data of the
        /// chosen target reference into the first reference entry; the position is marked as
        /// assigned only when that reference is found.
        /// </summary>
        private void copyValues(BelegPosition pos, int referenzBelPosID)
        {
            if (pos.ReferenzBelegPositionSoll == null)
                return;
            pos.LagerplatzID = pos.ReferenzBelegPositionSoll.LagerplatzID;
            pos.HerkunftsLPKennung = pos.ReferenzBelegPositionSoll.HerkunftsLPKennung;
            pos.ZielLPKennung = pos.ReferenzBelegPositionSoll.ZielLPKennung;
            pos.EANNummer = pos.ReferenzBelegPositionSoll.EANNummer;
            BelegPositionReferenz belegPosRefSoll = pos.ReferenzBelegPositionSoll.GetBelegPositionReferenz(referenzBelPosID);
            if (belegPosRefSoll == null)
                return;
            BelegPositionReferenz belegPositionReferenz1 = pos.BelPosReferenzListe[0];
            belegPositionReferenz1.VorPosID = belegPosRefSoll.VorPosID;
            belegPositionReferenz1.Kostenstelle = belegPosRefSoll.Kostenstelle;
            belegPositionReferenz1.Kostentraeger = belegPosRefSoll.Kostentraeger;
            belegPositionReferenz1.ReferenzBelID = belegPosRefSoll.ReferenzBelID;
            belegPositionReferenz1.Referenznummer = belegPosRefSoll.Referenznummer;
            belegPositionReferenz1.ReferenzTyp = belegPosRefSoll.ReferenzTyp;
            pos.IstSollReferenzZuordnet = true;
        }

        private void setReferenyZuGescentePosition(
          Decimal menge,
          int referenzBelPosID,
          int referenzBelPosStID)
        {
            // The entered amount replaces the quantity of the current position, and the base
            // quantity is derived from it.
            this._aktuellePosition.Menge = menge;
            this._aktuellePosition.MengeBasis = this._aktuellePosition.GetBasisMenge(menge);
            this._aktuellePosition.BelPosReferenzListe[0].SetReferenzBelPosID(referenzBelPosID, referenzBelPosStID);
        }

        private void erzeugePosition(
          Artikel artikel,
          Decimal menge,
          int referenzBelPosID,
          int referenzBelPosStID)
        {
            BelegPosition belegPos = this._sesion.aktuellerBeleg.InitBelegPosition(artikel);
            belegPos.Menge = menge;
            belegPos.MengeBasis = belegPos.GetBasisMenge(menge);
            belegPos.BelPosReferenzListe[0].SetReferenzBelPosID(referenzBelPosID, referenzBelPosStID);
            // Tracks how much of the new base quantity is still not assigned to a batch.
            Decimal restMengeBasis = belegPos.MengeBasis;
            // Without batches on the current position there is nothing to split, so only the
            // target values are copied.
            if (this._aktuellePosition.ChargenListe.Count == 0)
            {
                this.copyValues(belegPos, referenzBelPosID);
                return;
            }
            // A single batch takes the new base quantity of this position.
            if (this._aktuellePosition.ChargenListe.Count == 1)
            {
                belegPos.BelPosReferenzListe[0].NewBelPosRefCh(referenzBelPosID, 0, this._aktuellePosition.ChargenListe[0].Charge, belegPos.MengeBasis, new DateTime(), Enumerations.FreigabeStatus.Ungeprueft, referenzBelPosStID, true);
            }
            else
            {
                for (int index = 0; index < this._aktuellePosition.ChargenListe.Count; ++index)
                {
                    if (restMengeBasis > new Decimal(0))
                    {
                        // Batches are filled in order: each one that fits goes in whole, and the
                        // first one larger than the rest takes only the rest and ends the split.
                        // For a base quantity of 10 with batches 4, 3 and 5 this gives 4, 3 and 3.
                        if (this._aktuellePosition.ChargenListe[index].Menge <= restMengeBasis)
                        {
                            belegPos.BelPosReferenzListe[0].NewBelPosRefCh(referenzBelPosID, 0, this._aktuellePosition.ChargenListe[index].Charge, this._aktuellePosition.ChargenListe[index].Menge, new DateTime(), Enumerations.FreigabeStatus.Ungeprueft, referenzBelPosStID, true);
                            restMengeBasis -= this._aktuellePosition.ChargenListe[index].Menge;
                        }
                        else if (this._aktuellePosition.ChargenListe[index].Menge > restMengeBasis)
                        {
                            belegPos.BelPosReferenzListe[0].NewBelPosRefCh(referenzBelPosID, 0, this._aktuellePosition.ChargenListe[index].Charge, restMengeBasis, new DateTime(), Enumerations.FreigabeStatus.Ungeprueft, referenzBelPosStID, true);
                            restMengeBasis -= this._aktuellePosition.ChargenListe[index].Menge;
                            break;
                        }
                    }
                }
                // When the batches hold less than the new quantity, the leftover goes to the last
                // batch entry, for example 10 with batches 4 and 3 gives 4 and 6.
                if (restMengeBasis > new Decimal(0))
                {
                    int count = belegPos.BelPosReferenzListe[0].BelPosReferenzChListe.Count;
                    belegPos.BelPosReferenzListe[0].BelPosReferenzChListe[count - 1].Menge += restMengeBasis;
                }
            }
            this.copyValues(belegPos, referenzBelPosID);
        }

        private void erzeugePosition(
          Palette palette,
          Decimal menge,
          int referenzBelPosID,
          int referenzBelPosStID)
        {
            // Only the first position returned for the pallet is given the quantity and reference.
            List<BelegPosition> belegPositionen = this._sesion.aktuellerBeleg.InitBelegPosition(palette);
            BelegPosition belegPositionPalette = belegPositionen[0];
            belegPositionPalette.Menge = menge;
            belegPositionPalette.MengeBasis = belegPositionPalette.GetBasisMenge(menge);
            belegPositionPalette.BelPosReferenzListe[0].SetReferenzBelPosID(referenzBelPosID, referenzBelPosStID);
            Decimal restMengeBasis = belegPositionPalette.MengeBasis;
            // Unlike the article case, the batch entries are not created here but changed in place
            // by batch index, which relies on the pallet position's batch list being in the same
            // order as the current position's batches and at least as long.
            if (this._aktuellePosition.ChargenListe.Count == 0)
            {
                this.copyValues(belegPositionPalette, referenzBelPosID);
                return;
            }
            // A single batch takes the whole base quantity of this position.
            if (this._aktuellePosition.ChargenListe.Count == 1)
            {
                belegPositionPalette.BelPosReferenzListe[0].BelPosReferenzChListe[0].Menge = belegPositionPalette.MengeBasis;
            }
            else
            {
                for (int index = 0; index < this._aktuellePosition.ChargenListe.Count; ++index)
                {
                    if (restMengeBasis > new Decimal(0))
                    {
                        if (this._aktuellePosition.ChargenListe[index].Menge <= restMengeBasis)
                        {
                            belegPositionPalette.BelPosReferenzListe[0].BelPosReferenzChListe[index].Menge = this._aktuellePosition.ChargenListe[index].Menge;
                            restMengeBasis -= this._aktuellePosition.ChargenListe[index].Menge;
                        }
                        else if (this._aktuellePosition.ChargenListe[index].Menge > restMengeBasis)
                        {
                            // The partly used batch ends the loop, so batches after it keep their
                            // values and are not marked.
                            belegPositionPalette.BelPosReferenzListe[0].BelPosReferenzChListe[index].Menge = restMengeBasis;
                            restMengeBasis -= this._aktuellePosition.ChargenListe[index].Menge;
                            break;
                        }
                    }
                    // Once the quantity is exactly used up, all later batches are
                    // marked as not to be saved.
                    else if (index < this._aktuellePosition.ChargenListe.Count)
                        belegPositionPalette.BelPosReferenzListe[0].BelPosReferenzChListe[index].SaveZulassig = false;
                }
                // As with articles, a shortfall is added to the last batch entry in the list.
                if (restMengeBasis > new Decimal(0))
                {
                    int count = belegPositionPalette.BelPosReferenzListe[0].BelPosReferenzChListe.Count;
                    belegPositionPalette.BelPosReferenzListe[0].BelPosReferenzChListe[count - 1].Menge += restMengeBasis;
                }
            }
            this.copyValues(belegPositionPalette, referenzBelPosID);
        }

        private void txtScanFeld_KeyPress(object sender, EventArgs e)
        {
            // Enter moves focus to the other field, which is what makes the field being left run
            // its Validating handler.
            if ((byte)((KeyPressEventArgs)e).KeyChar != 13)
                return;
            this.txtScanFeld2.Focus();
        }

        private void txtScanFeld2_KeyPress(object sender, EventArgs e)
        {
            if ((byte)((KeyPressEventArgs)e).KeyChar != 13)
                return;
            this.txtScanFeld.Focus();
        }

        private void txtScanFeld_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // An empty field passes without a check, so the user can leave it.
            if (this.txtScanFeld.Text.Trim() == string.Empty)
                return;
            string text = this.txtScanFeld.Text.Trim();
            PositionReferenzZuordnung.RestPosition restPosition = this.belegSuche(text);
            if (restPosition == null)
            {
                // An unknown or fully booked reference number keeps focus in the field and shows
                // the message with the scanned text.
                e.Cancel = true;
                Messages.ZeigeMeldung(5297, text);
                this.txtScanFeld.SelectAll();
            }
            else
            {
                Decimal restmenge = restPosition.SollMenge - restPosition.IstMenge - restPosition.EingegebeneMenge;
                // The open quantity is suggested as the amount, so pressing Enter again books the
                // whole remainder.
                this.txtScanFeld2.Text = restmenge.ToString("G0");
                this.txtScanFeld2.Focus();
                this.txtScanFeld2.SelectAll();
            }
        }

        private void txtScanFeld2_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (this.txtScanFeld2.Text.Trim() == string.Empty)
                return;
            Decimal menge = new Decimal(0);
            try
            {
                // A value that does not parse as a decimal in the current culture keeps focus here
                // and shows message 407.
                menge = Decimal.Parse(this.txtScanFeld2.Text);
            }
            catch
            {
                e.Cancel = true;
                Messages.ZeigeMeldung(407);
                this.txtScanFeld2.SelectAll();
                return;
            }
            // Without a reference number the amount is accepted but not stored anywhere.
            if (this.txtScanFeld.Text.Trim() == string.Empty)
                return;
            this.setEingegebeneMenge(this.txtScanFeld.Text, menge);
            // Both fields are emptied and the list is reloaded, so the row's remaining quantity
            // and the total drop by the amount just booked.
            this.txtScanFeld.Text = "";
            this.txtScanFeld2.Text = "";
            this.txtScanFeld.Focus();
            this.loadListView();
        }

        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            bool mengeEingegeben = false;
            for (int index = 0; index < this._restPosition.Count; ++index)
            {
                if (this._restPosition[index].EingegebeneMenge > new Decimal(0))
                {
                    mengeEingegeben = true;
                    break;
                }
            }
            // With nothing entered, only a Yes to message 5298 closes the dialog with OK, and then
            // no position is changed; any other answer cancels.
            if (!mengeEingegeben)
            {
                DialogResult messageAusgeben = Messages.ZeigeMeldung(5298);
                if (messageAusgeben != DialogResult.Yes)
                {
                    this.DialogResult = DialogResult.Cancel;
                    return;
                }
            }
            Cursor.Current = Cursors.WaitCursor;
            this.erzeugePositionen();
            Cursor.Current = Cursors.Default;
            this.DialogResult = DialogResult.OK;
        }

        private void lstView_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only a single selection is read; the reference number from the third column goes
            // into the scan field, and it is checked when that field is left.
            if (this.lstView.SelectedIndices.Count > 1 || this.lstView.SelectedIndices.Count == 0)
                return;
            int selectedIndex = this.lstView.SelectedIndices[0];
            this.txtScanFeld.Text = this.lstView.Items[selectedIndex].SubItems[2].Text;
        }

        /// <summary>
        /// Working row for one reference position: the target quantity still open, the quantity
        /// already booked, and the amount entered in this dialog.
        /// </summary>
        private class RestPosition
        {
            public int Index;
            public int MdeBelPosID;
            public int ReferenzBelPosID;
            public string Referenznummer;
            public Decimal SollMenge;
            public Decimal IstMenge;
            public Decimal EingegebeneMenge;
            public int ReferenzBelPosStID;
            public string Charge;
        }
    }
}
