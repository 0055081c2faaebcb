/*
 * Shows a list of palette positions and lets the user tick several of them before closing with OK
 * or Cancel. An item's check box is toggled by selecting it, by a key press, by the "..." column
 * header (which ticks or unticks every item), or by entering an article number or EAN in the text
 * box. On Enter the input is matched against the third column. If nothing matches and the
 * configuration is online, the buffered scan is parsed for its "01" content and a stored procedure
 * maps the EAN to an article number, which is matched again. Location and the previously active
 * form are shared through Konfigurator in the Activated and Deactivate handlers.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Data;
using System.Data.SqlClient;
using Microsoft.WindowsCE.Forms;

using belnetor.MDE.Shared;
using static belnetor.MDE.Device.App.Konfigurator;
using belnetor.Waage.Core;
using belnetor.MDE.Device.App.Properties;

namespace belnetor.MDE.Device.App
{
    public partial class frmPalettePositionenMultiAuswahl : Form
    {
        /// <summary>
        /// State of the select-all toggle; it starts false, so the first click on the "..." header
        /// ticks every item and the next one unticks them.
        /// </summary>
        private bool _checked;
        /// <summary>
        /// Holds the characters typed or scanned since the last reset, kept apart from the text box
        /// so the barcode parser sees the whole scan, including control code 29; cleared on
        /// backspace, on an exception, after parsing and after each Enter.
        /// </summary>
        private StringBuilder _barCode;
        /// <summary>
        /// Supplies the online flag, the Mandant value and stored procedure execution.
        /// </summary>
        private DBManager _dbManager;

        public frmPalettePositionenMultiAuswahl(DBManager dbManager)
        {
            InitializeComponent();
            // Must run after InitializeComponent, because it registers imgOK and imgAbbrechen,
            // which exist only afterwards.
            initPictureButtons();

            _barCode = new StringBuilder();
            _dbManager = dbManager;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.WindowsCE)
            {
                this.panel.Location = new Point(0, 0);
            }
            else if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // On Win32NT the panel is shifted two pixels left; every other platform keeps it
                // at the origin.
                this.panel.Location = new Point(-2, 0);
            }
            else
            {
                this.panel.Location = new Point(0, 0);
            }

            this.Location = Konfigurator.FormLocation;
            // Scaling runs before the size is set, so the final height is the configured height
            // plus 24 regardless of what the scaler produced.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            this.Size = new Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;

            // Matches the label height to the text box after scaling so both sit on one row.
            this.lblInfo.Height = this.txtEingabe.Size.Height;
        }

        /// <summary>
        /// Pressed and released images keyed by their picture box; both maps are filled together
        /// for each button.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        private void initPictureButtons()
        {
            // A working area wider than 300 pixels selects the VGA images, for example 480 gives
            // VGA and 240 gives QVGA.
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }
            // Every button starts with its released image.
            foreach (var pics in _upImages)
            {
                pics.Key.Image = pics.Value;
            }
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (var pics in _upImages)
                {
                    pics.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        private void initQVGAPictureButtons()
        {
            _upImages.Add(imgOK, QVGAResources.ok);
            _downImages.Add(imgOK, QVGAResources.ok_f);
            _upImages.Add(imgAbbrechen, QVGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, QVGAResources.abbrechen_f);
        }
        private void initVGAPictureButtons()
        {
            _upImages.Add(imgOK, VGAResources.ok);
            _downImages.Add(imgOK, VGAResources.ok_f);
            _upImages.Add(imgAbbrechen, VGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, VGAResources.abbrechen_f);
        }

        /// <summary>
        /// Swaps the sender's image for its pressed or released version; the dictionary indexer
        /// throws if the sender was never registered, and the null check only covers a null image
        /// entry.
        /// </summary>
        private void clickImage(object sender, bool down)
        {
            Image picImage = null;
            if (down)
            {
                picImage = _downImages[sender as PictureBox];
            }
            else
            {
                picImage = _upImages[sender as PictureBox];
            }

            if (picImage != null)
            {
                (sender as PictureBox).Image = picImage;
            }
        }

        private void btnAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        private void btnOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
        private void imgOK_Click(object sender, EventArgs e)
        {
            // DialogResult is set before Close so the Closing handler lets the form close.
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
        private void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }
        private void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }
        private void imgAbbrechen_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        private void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            clickImage(sender, true);
        }
        private void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            clickImage(sender, false);
        }

        private void lstView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Only the column titled "..." acts as the select-all toggle.
            if (lstView.Columns[e.Column].Text != "...")
            {
                return;
            }

            // With no items the toggle is left unchanged, so its state still matches the items on
            // the next click.
            if (this.lstView.Items.Count == 0)
            {
                return;
            }

            if (!_checked)
            {
                _checked = true;
            }
            else if (_checked)
            {
                _checked = false;
            }

            foreach (ListViewItem lv_item in this.lstView.Items)
            {
                lv_item.Checked = _checked;
            }
        }
        private void lstView_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selecting an item flips its check box; only the first selected index is used.
            if (lstView.SelectedIndices.Count == 0)
            {
                return;
            }

            int index = this.lstView.SelectedIndices[0];

            if (lstView.Items[index].Checked)
            {
                lstView.Items[index].Checked = false;
            }
            else
            {
                lstView.Items[index].Checked = true;
            }

            // Repaints so the changed check box shows at once.
            this.lstView.Refresh();
        }
        private void lstView_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Any key press flips the check box of the first selected item.
            if (lstView.SelectedIndices.Count == 0)
            {
                return;
            }

            int index = this.lstView.SelectedIndices[0];

            if (lstView.Items[index].Checked)
            {
                lstView.Items[index].Checked = false;
            }
            else
            {
                lstView.Items[index].Checked = true;
            }

            this.lstView.Refresh();
        }

        private void txtEingabe_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                // Backspace clears both the buffer and the text box, so it removes the whole entry
                // rather than one character.
                if ((byte)e.KeyChar == 8)
                {
                    _barCode = new StringBuilder();
                    this.txtEingabe.Text = String.Empty;
                    return;
                }

                // Printable characters 33 to 126 and control code 29 are buffered; the key is not
                // marked handled, so the text box still shows it, while space and other codes are
                // not buffered.
                if ((byte)e.KeyChar != 13
                    && ((byte)e.KeyChar >= 33 && (byte)e.KeyChar <= 126 || (byte)e.KeyChar == 29)
                    )
                {
                    _barCode.Append(e.KeyChar);
                    return;
                }
            }
            catch 
            {
                _barCode = new StringBuilder();
                this.txtEingabe.Text = String.Empty;
            }

            // Only Enter goes on to the search.
            if (e.KeyChar != 13)
            {
                return;
            }

            if (this.txtEingabe.Text == null)
            {
                return;
            }

            if (this.txtEingabe.Text == String.Empty)
            {
                return;
            }

            // Only spaces are trimmed, and only at the ends.
            string text = (this.txtEingabe.Text).TrimStart(' ');
            string eingabe = (text).TrimEnd(' ');

            if (String.IsNullOrEmpty(eingabe))
            {
                return;
            }

            // First tries the entry as shown in the text box against the list.
            bool erg = suchenPosition(eingabe);

            // parseBarCode may replace the text box with the "01" content, so the input is read
            // and trimmed again before the database lookup.
            if (!erg && _dbManager.Konfiguration.Settings.Online)
            {
                // Barcode-Text parsen
                this.parseBarCode();
                text = (this.txtEingabe.Text).TrimStart(' ');
                eingabe = (text).TrimEnd(' ');

                Cursor.Current = Cursors.WaitCursor;
                string artnr = this.sucheArtikelByEAN(eingabe);
                Cursor.Current = Cursors.Default;

                if (!string.IsNullOrEmpty(artnr))
                {
                    erg = this.suchenPosition(artnr);
                }
            }

            // Message 5066 reports the entry that matched nothing.
            if (!erg)
            {
                Messages.ZeigeMeldung(5066, eingabe);
            }

            // After each Enter the input is cleared and focus returns for the next scan.
            this.txtEingabe.Text = String.Empty;
            this.txtEingabe.Focus();

            _barCode = new StringBuilder();
        }

        /// <summary>
        /// Returns true for empty input or an empty list, so no "not found" message is shown then.
        /// Otherwise it clears all selection and focus, then marks the first item whose third
        /// column equals the input exactly (case-sensitive): it is selected, focused, checked and
        /// scrolled into view. Later matches are ignored.
        /// </summary>
        private bool suchenPosition(string eingabe)
        {
            if (String.IsNullOrEmpty(eingabe))
            {
                return true;
            }

            if (lstView.Items.Count == 0)
            {
                return true;
            }

            bool erg = false;

            for (int i = 0; i < lstView.Items.Count; i++)
            {
                lstView.Items[i].Selected = false;
                lstView.Items[i].Focused = false;
            }

            for (int i = 0; i < lstView.Items.Count; i++)
            {
                if (lstView.Items[i].SubItems[2].Text == eingabe)
                {
                    erg = true;
                }

                if (erg)
                {
                    lstView.Items[i].Selected = true;
                    lstView.Items[i].Focused = true;
                    lstView.Items[i].Checked = true;
                    lstView.EnsureVisible(i);
                    lstView.Focus();

                    break;
                }
            }

            return erg;
        }

        /// <summary>
        /// Needs at least two buffered characters; shorter buffers are left untouched.
        /// </summary>
        private void parseBarCode()
        {
            if (_barCode == null)
            {
                return;
            }

            if (_barCode.Length == 0)
            {
                return;
            }

            if (_barCode.Length < 2)
            {
                return;
            }

            // Barcodestring parsen
            BarCode.Parse(_barCode);
            AiSchemaDetails detail = null;

            // Bei Artikel immer AI "01" (= GTIN) verwenden
            detail = BarCode.GetEan("01");

            // The text box is changed only when "01" content was found; otherwise the typed text
            // stays for the EAN lookup.
            if (detail != null)
            {
                this.txtEingabe.Text = detail.Inhalt;
            }

            // Scan-String zuruecksetzen
            _barCode = new StringBuilder();
        }

        /// <summary>
        /// Returns an empty string for empty input, a null result or no rows. Otherwise it takes
        /// Artikelnummer from the first row of the first table, and appends a variant ID only when
        /// the second table has exactly one row with a nonzero AuspraegungID, for example "A100"
        /// and 7 give "A100:7".
        /// </summary>
        private string sucheArtikelByEAN(string ean)
        {
            if (string.IsNullOrEmpty(ean))
            {
                return string.Empty;
            }

            DataSet ds = null;

            List<SqlParameter> paramList = new List<SqlParameter>();
            SqlParameter param = new SqlParameter("@Mandant", SqlDbType.SmallInt) { Value = _dbManager.Konfiguration.Settings.Mandant };
            paramList.Add(param);
            param = new SqlParameter("@EANNummer", SqlDbType.VarChar) { Value = ean.Replace("'", "''") };
            paramList.Add(param);
            ds = _dbManager.ExecuteProcedure("abaMDEsp_getArtikelByEAN", paramList);

            if (ds == null)
            {
                return string.Empty;
            }

            if (ds.Tables[0].Rows.Count == 0)
            {
                return string.Empty;
            }

            string artnr = ds.Tables[0].Rows[0].IsNull("Artikelnummer") ? string.Empty : (string)ds.Tables[0].Rows[0]["Artikelnummer"];

            int auspraegungID = 0;

            if (ds.Tables[1].Rows.Count == 1)
            {
                auspraegungID = ds.Tables[1].Rows[0].IsNull("AuspraegungID") ? 0 : (int)ds.Tables[1].Rows[0]["AuspraegungID"];
            }

            if (auspraegungID != 0)
            {
                artnr = artnr + ":" + auspraegungID.ToString();
            }

            return artnr;
        }

        private void frmPalettePositionenMultiAuswahl_Load(object sender, EventArgs e)
        {
            this.txtEingabe.Text = String.Empty;
            this.txtEingabe.Focus();
        }

        private void frmPalettePositionenMultiAuswahl_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Any close without a DialogResult, such as through the title bar, is cancelled, so
            // only the OK and Cancel buttons end the dialog.
            if (this.DialogResult == DialogResult.None)
            {
                e.Cancel = true;
            }
        }

        private void frmPalettePositionenMultiAuswahl_Activated(object sender, EventArgs e)
        {
            // Takes the location that the last deactivated form stored.
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null)
                {
                    // On Win32NT the form recorded as FormParent is hidden unless it has this
                    // form's name, and the input is cleared.
                    if (Konfigurator.FormParent.Name != this.Name)
                    {
                        Konfigurator.FormParent.Visible = false;
                    }

                }

                this.txtEingabe.Text = String.Empty;
                this.txtEingabe.Focus();
            }
        }

        private void frmPalettePositionenMultiAuswahl_Deactivate(object sender, EventArgs e)
        {
            // Saves the location for the next form; on Win32NT it also records this form as
            // FormParent so the next form to activate can hide it.
            Konfigurator.FormLocation = this.Location;
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        private void frmPalettePositionenMultiAuswahl_Resize(object sender, EventArgs e)
        {
            // On Win32NT any resize snaps back to the configured form size.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                this.Size = Konfigurator.FormSize;
            }
        }
    }
}
