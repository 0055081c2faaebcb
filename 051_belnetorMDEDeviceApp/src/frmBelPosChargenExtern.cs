/*
 * A modal Windows Forms dialog where the user enters charges for one document position reference:
 * a charge number, an external charge, a quantity and an MHD date. It lists the charges already
 * recorded on the reference, followed by stock rows from the article's charge stock table. Leaving
 * the charge field reads the charge into the shared _khkCharge and runs the checks. Leaving the
 * quantity or MHD field adds or updates the entry, and saves a new charge record when needed. OK
 * closes only when the recorded quantities add up to the position quantity. Cancel puts back a
 * copy of the charge list taken when the form opened.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using belnetor.Waage.Core;
using System.Data.SqlServerCe;
using Bitmap = System.Drawing.Bitmap;
using Microsoft.WindowsCE.Forms;

namespace belnetor.MDE.Device.App
{
    public class frmBelPosChargenExtern : Form
    {
        /// <summary>
        /// Article number of the parent position. Every charge lookup, save and selection dialog in
        /// this form uses it.
        /// </summary>
        string _artikelnummer = string.Empty;
        /// <summary>
        /// Variant id of the parent position. It is passed together with the article number to
        /// every charge read and save.
        /// </summary>
        int _auspraegungID = 0;
        /// <summary>
        /// The last charge that passed pruefenCharge. Checking the same text again returns true
        /// without repeating the checks or their prompts. A failed check clears it.
        /// </summary>
        string _letzteGepruefteCharge = string.Empty;
        /// <summary>
        /// Pressed-state image for each picture button. The VGA or QVGA init fills it, and
        /// clickImage reads it on MouseDown.
        /// </summary>
        Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        /// <summary>
        /// Normal-state image for each picture button. initPictureButtons shows these as the
        /// starting images, and clickImage restores them on MouseUp.
        /// </summary>
        Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();
        /// <summary>
        /// Working charge object shared by the whole form. It is reset and loaded for each typed or
        /// selected charge, then read by pruefenCharge, pruefenRestlaufzeit, addCharge and
        /// saveNeueCharge.
        /// </summary>
        KHKCharge _khkCharge;
        /// <summary>
        /// Article of the parent position. Its charge stock table adds list rows, and its USER_
        /// settings control automatic numbering, the MHD and whether an external charge is
        /// required.
        /// </summary>
        Artikel _artikel;
        /// <summary>
        /// Charge stock data set, read in chargeAuswahl in online mode for Chargenpflicht 3. While
        /// it is set, txtCharge_Validating uses it to look up a charge that the database read did
        /// not find.
        /// </summary>
        DataSet _khkChargenBestandDS;
        /// <summary>
        /// Session of the position's document. It gives access to the current document, its
        /// document type settings, and the remembered first-entry charge values shared between
        /// positions.
        /// </summary>
        Session _session;
        /// <summary>
        /// Holds the printable characters typed or scanned into txtCharge, for parseBarCode. It is
        /// replaced by an empty builder after each parse and whenever the prefix is not recognised.
        /// </summary>
        StringBuilder _barCode;

        /// <summary>
        /// Referenz auf Beleg Position
        /// </summary>
        BelegPosition _belPos;

        /// <summary>
        /// Referenz auf Beleg Position Referenzen
        /// </summary>
        BelegPositionReferenz _belPosRef;

        /// <summary>
        /// Referenz auf Collection Belegposition Referenzen CH
        /// </summary>
        List<BelegPositionReferenzCh> _belPosRefChListe;
        /// <summary>
        /// Clones of the entries taken in the constructor. Both cancel handlers put this list back
        /// on the reference, which discards every change made in the dialog.
        /// </summary>
        List<BelegPositionReferenzCh> _belPosRefChListeCopy;

        /// <summary>
        /// Referenz auf unser DBManager
        /// </summary>
        DBManager _dbManager;
        /// <summary>
        /// Client passed in. Its MandantID scopes Tools, KHKCharge and the shelf-life rules.
        /// </summary>
        Mandant _mandant;
        /// <summary>
        /// Helper bound to the database manager and client id. The static Tools members used below
        /// do not need this instance.
        /// </summary>
        Tools _tools;

        /// <summary>
        /// Variabel zur Unterscheidung von ist_Lagerbestand / ist_Lagerbestand_mit_Chargengenau (bei <> 2 hat es keine Funktion)
        /// </summary>
        bool _mitChargeLagerbestand = false;

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer component container, disposed in Dispose when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Hidden 52x10 button. Keyboard navigation in KeyPress_abfangen moves focus here after the
        /// last field, and its Click runs ok() just like imgOK.
        /// </summary>
        private System.Windows.Forms.Button btnOk;
        /// <summary>
        /// Magnifier picture button. Its Click opens the charge selection through
        /// btnChargeAuswahl_Click. The constructor sizes it to a square matching the scaled charge
        /// field height.
        /// </summary>
        public System.Windows.Forms.PictureBox imgChargeAuswahl;
        public System.Windows.Forms.PictureBox imgChargeLoeschen;
        public System.Windows.Forms.PictureBox imgOK;
        public System.Windows.Forms.PictureBox imgAbbrechen;
        /// <summary>
        /// One row per charge. The item Text holds the index into the reference's charge list, or
        /// -1 for a stock-only row, and the SubItems follow the column order set in initListView.
        /// </summary>
        public System.Windows.Forms.ListView lstView;
        /// <summary>
        /// Charge entry. KeyPress_abfangen handles Return navigation and buffers the keys for
        /// barcode parsing. Validating looks the charge up and checks it.
        /// </summary>
        private System.Windows.Forms.TextBox txtCharge;
        private System.Windows.Forms.Label lblStatusText;
        /// <summary>
        /// Quantity entry. Validating parses and rounds the value and, depending on the MHD field
        /// state, adds the entry.
        /// </summary>
        private System.Windows.Forms.TextBox txtMenge;
        private System.Windows.Forms.Label lblMenge;
        private System.Windows.Forms.Label lblMengeneinheit;
        private System.Windows.Forms.Label lblCharge;
        /// <summary>
        /// MHD entry, disabled in the designer. The constructor and txtCharge_Validating enable it
        /// for document types whose Bestandswirkung is neither 0 nor -1.
        /// </summary>
        private System.Windows.Forms.TextBox txtMHD;
        private System.Windows.Forms.Label lblMHD;
        private System.Windows.Forms.Label lblBasismengeneinheit;
        /// <summary>
        /// External charge entry. It has no Validating handler, so its text is read only when a
        /// charge is added, saved or remembered.
        /// </summary>
        private System.Windows.Forms.TextBox txtExtern;
        private System.Windows.Forms.Label lblChargeExtern;

        /// <summary>
        /// Disposes the designer components, then lets the base form dispose the controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout for a 240x294 client area. The constructor rescales and resizes it
        /// afterwards, so these coordinates are only the starting layout. The event wiring here
        /// connects the controls to the handlers at the end of the class.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmBelPosChargenExtern));
            this.btnOk = new System.Windows.Forms.Button();
            this.imgChargeAuswahl = new System.Windows.Forms.PictureBox();
            this.imgChargeLoeschen = new System.Windows.Forms.PictureBox();
            this.imgOK = new System.Windows.Forms.PictureBox();
            this.imgAbbrechen = new System.Windows.Forms.PictureBox();
            this.lstView = new System.Windows.Forms.ListView();
            this.txtCharge = new System.Windows.Forms.TextBox();
            this.lblStatusText = new System.Windows.Forms.Label();
            this.txtMenge = new System.Windows.Forms.TextBox();
            this.lblMenge = new System.Windows.Forms.Label();
            this.lblMengeneinheit = new System.Windows.Forms.Label();
            this.lblCharge = new System.Windows.Forms.Label();
            this.txtMHD = new System.Windows.Forms.TextBox();
            this.lblMHD = new System.Windows.Forms.Label();
            this.lblBasismengeneinheit = new System.Windows.Forms.Label();
            this.txtExtern = new System.Windows.Forms.TextBox();
            this.lblChargeExtern = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(4, 269);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(52, 10);
            this.btnOk.TabIndex = 25;
            this.btnOk.Text = "ok";
            this.btnOk.Visible = false;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // imgChargeAuswahl
            // 
            this.imgChargeAuswahl.BackColor = System.Drawing.Color.White;
            this.imgChargeAuswahl.Location = new System.Drawing.Point(212, 3);
            this.imgChargeAuswahl.Name = "imgChargeAuswahl";
            this.imgChargeAuswahl.Size = new System.Drawing.Size(23, 23);
            this.imgChargeAuswahl.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.imgChargeAuswahl.Tag = "";
            this.imgChargeAuswahl.Click += new System.EventHandler(this.btnChargeAuswahl_Click);
            this.imgChargeAuswahl.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgChargeAuswahl_MouseDown);
            this.imgChargeAuswahl.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgChargeAuswahl_MouseUp);
            // 
            // imgChargeLoeschen
            // 
            this.imgChargeLoeschen.BackColor = System.Drawing.Color.White;
            this.imgChargeLoeschen.Location = new System.Drawing.Point(3, 203);
            this.imgChargeLoeschen.Name = "imgChargeLoeschen";
            this.imgChargeLoeschen.Size = new System.Drawing.Size(114, 30);
            this.imgChargeLoeschen.Tag = "";
            this.imgChargeLoeschen.Click += new System.EventHandler(this.imgChargeLoeschen_Click);
            this.imgChargeLoeschen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgChargeLoeschen_MouseDown);
            this.imgChargeLoeschen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgChargeLoeschen_MouseUp);
            // 
            // imgOK
            // 
            this.imgOK.BackColor = System.Drawing.Color.White;
            this.imgOK.Location = new System.Drawing.Point(3, 236);
            this.imgOK.Name = "imgOK";
            this.imgOK.Size = new System.Drawing.Size(114, 30);
            this.imgOK.Tag = "";
            this.imgOK.Click += new System.EventHandler(this.imgOK_Click);
            this.imgOK.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseDown);
            this.imgOK.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgOK_MouseUp);
            // 
            // imgAbbrechen
            // 
            this.imgAbbrechen.Location = new System.Drawing.Point(121, 236);
            this.imgAbbrechen.Name = "imgAbbrechen";
            this.imgAbbrechen.Size = new System.Drawing.Size(114, 30);
            this.imgAbbrechen.Tag = "";
            this.imgAbbrechen.Click += new System.EventHandler(this.imgAbbrechen_Click);
            this.imgAbbrechen.MouseDown += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseDown);
            this.imgAbbrechen.MouseUp += new System.Windows.Forms.MouseEventHandler(this.imgAbbrechen_MouseUp);
            // 
            // lstView
            // 
            this.lstView.Location = new System.Drawing.Point(3, 91);
            this.lstView.Name = "lstView";
            this.lstView.Size = new System.Drawing.Size(232, 110);
            this.lstView.TabIndex = 23;
            this.lstView.View = System.Windows.Forms.View.Details;
            this.lstView.SelectedIndexChanged += new System.EventHandler(this.lstView_SelectedIndexChanged);
            this.lstView.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.lstView_KeyPress);
            // 
            // txtCharge
            // 
            this.txtCharge.Location = new System.Drawing.Point(69, 3);
            this.txtCharge.Name = "txtCharge";
            this.txtCharge.Size = new System.Drawing.Size(142, 21);
            this.txtCharge.TabIndex = 1;
            this.txtCharge.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            this.txtCharge.Validating += new System.ComponentModel.CancelEventHandler(this.txtCharge_Validating);
            // 
            // lblStatusText
            // 
            this.lblStatusText.ForeColor = System.Drawing.Color.Blue;
            this.lblStatusText.Location = new System.Drawing.Point(121, 207);
            this.lblStatusText.Name = "lblStatusText";
            this.lblStatusText.Size = new System.Drawing.Size(110, 14);
            this.lblStatusText.Text = "StatusText";
            // 
            // txtMenge
            // 
            this.txtMenge.Location = new System.Drawing.Point(69, 47);
            this.txtMenge.Name = "txtMenge";
            this.txtMenge.Size = new System.Drawing.Size(80, 21);
            this.txtMenge.TabIndex = 3;
            this.txtMenge.GotFocus += new System.EventHandler(this.txtMenge_GotFocus);
            this.txtMenge.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            this.txtMenge.Validating += new System.ComponentModel.CancelEventHandler(this.txtMenge_Validating);
            // 
            // lblMenge
            // 
            this.lblMenge.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblMenge.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblMenge.Location = new System.Drawing.Point(3, 47);
            this.lblMenge.Name = "lblMenge";
            this.lblMenge.Size = new System.Drawing.Size(65, 21);
            this.lblMenge.Text = "Menge";
            // 
            // lblMengeneinheit
            // 
            this.lblMengeneinheit.Location = new System.Drawing.Point(155, 50);
            this.lblMengeneinheit.Name = "lblMengeneinheit";
            this.lblMengeneinheit.Size = new System.Drawing.Size(78, 16);
            // 
            // lblCharge
            // 
            this.lblCharge.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblCharge.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblCharge.Location = new System.Drawing.Point(3, 3);
            this.lblCharge.Name = "lblCharge";
            this.lblCharge.Size = new System.Drawing.Size(65, 21);
            this.lblCharge.Text = "Charge";
            // 
            // txtMHD
            // 
            this.txtMHD.Enabled = false;
            this.txtMHD.Location = new System.Drawing.Point(69, 69);
            this.txtMHD.Name = "txtMHD";
            this.txtMHD.Size = new System.Drawing.Size(166, 21);
            this.txtMHD.TabIndex = 4;
            this.txtMHD.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            this.txtMHD.Validating += new System.ComponentModel.CancelEventHandler(this.txtMHD_Validating);
            // 
            // lblMHD
            // 
            this.lblMHD.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblMHD.Enabled = false;
            this.lblMHD.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblMHD.Location = new System.Drawing.Point(3, 69);
            this.lblMHD.Name = "lblMHD";
            this.lblMHD.Size = new System.Drawing.Size(65, 21);
            this.lblMHD.Text = "MHD";
            // 
            // lblBasismengeneinheit
            // 
            this.lblBasismengeneinheit.ForeColor = System.Drawing.Color.Blue;
            this.lblBasismengeneinheit.Location = new System.Drawing.Point(121, 220);
            this.lblBasismengeneinheit.Name = "lblBasismengeneinheit";
            this.lblBasismengeneinheit.Size = new System.Drawing.Size(110, 14);
            this.lblBasismengeneinheit.Text = "Basismengeneinheit";
            // 
            // txtExtern
            // 
            this.txtExtern.Location = new System.Drawing.Point(69, 25);
            this.txtExtern.Name = "txtExtern";
            this.txtExtern.Size = new System.Drawing.Size(142, 21);
            this.txtExtern.TabIndex = 2;
            this.txtExtern.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPress_abfangen);
            // 
            // lblChargeExtern
            // 
            this.lblChargeExtern.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblChargeExtern.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lblChargeExtern.Location = new System.Drawing.Point(3, 25);
            this.lblChargeExtern.Name = "lblChargeExtern";
            this.lblChargeExtern.Size = new System.Drawing.Size(65, 21);
            this.lblChargeExtern.Text = "Extern";
            // 
            // frmBelPosChargenExtern
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 294);
            this.Controls.Add(this.txtExtern);
            this.Controls.Add(this.lblChargeExtern);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.imgChargeAuswahl);
            this.Controls.Add(this.imgChargeLoeschen);
            this.Controls.Add(this.imgOK);
            this.Controls.Add(this.imgAbbrechen);
            this.Controls.Add(this.lstView);
            this.Controls.Add(this.txtCharge);
            this.Controls.Add(this.lblStatusText);
            this.Controls.Add(this.txtMenge);
            this.Controls.Add(this.lblMenge);
            this.Controls.Add(this.lblMengeneinheit);
            this.Controls.Add(this.lblCharge);
            this.Controls.Add(this.txtMHD);
            this.Controls.Add(this.lblMHD);
            this.Controls.Add(this.lblBasismengeneinheit);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmBelPosChargenExtern";
            this.Text = "frmBelPosChargenExtern";
            this.Deactivate += new System.EventHandler(this.frmBelPosChargenExtern_Deactivate);
            this.Activated += new System.EventHandler(this.frmBelPosChargenExtern_Activated);
            this.Resize += new System.EventHandler(this.frmBelPosChargenExtern_Resize);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Builds the dialog for one position reference. InitializeComponent has to run before
        /// captions and images touch the controls. The references and service objects have to be
        /// set before the list view is filled. The clone of the charge list has to exist before any
        /// edit, so cancel can restore it.
        /// </summary>
        public frmBelPosChargenExtern(BelegPositionReferenz belPosRef, DBManager dbManager, Mandant mandant)
        {
            InitializeComponent();
            captionsInit();
            initPictureButtons();
            // Provisional size and position. The configured form size replaces them after scaling
            // at the end of the constructor.
            Size = new Size(240, 320);
            Location = Konfigurator.FormLocation;

            //parameter werden übergeben
            _dbManager = dbManager;
            _mandant = mandant;

            // Tools and the working charge are bound to the same database manager and client as
            // the caller.
            _tools = new Tools(this._dbManager, this._mandant.MandantID);
            _khkCharge = new KHKCharge(this._dbManager, this._mandant);
            // Position, article, article number and variant all come from the reference's parent
            // position. The form edits the list obtained from BelPosReferenzChListe, and cancel
            // swaps the clone back in.
            _belPos = belPosRef.ParentPosition;
            _belPosRef = belPosRef;
            _belPosRefChListe = belPosRef.BelPosReferenzChListe;
            _artikel = belPosRef.ParentPosition.Artikel;
            _artikelnummer = belPosRef.ParentPosition.Artikelnummer;
            _auspraegungID = belPosRef.ParentPosition.AuspraegungID;

            // This empty list is replaced right away by the result of copyChargeList.
            _belPosRefChListeCopy = new List<BelegPositionReferenzCh>();
            // Each entry is copied with its Clone method, so the copy holds the state as the form
            // opened.
            _belPosRefChListeCopy = copyChargeList(belPosRef.BelPosReferenzChListe);

            // The property is named Sesion on the document. The session gives access to
            // aktuellerBeleg and its document type in all the checks below.
            _session = _belPos.ParentBeleg.Sesion;

            /***********************************************
             * Initialisierung
             ***********************************************/           
            initListView();
            // Fills the list from the reference's entries and the article's stock rows, then sets
            // the status label.
            loadChargenInListView();

            //Basiseinheit anzeigen
            lblMengeneinheit.Text = _belPosRef.ParentPosition.Artikel.Basismengeneinheit;

            this.initStatusInfo();

            _barCode = new StringBuilder();

            // Records whether the article already had a charge stock table when the form opened.
            // If it did not, chargeAuswahl clears the table after the selection dialog.
            if (_artikel.ArtikelLagerplatzbestaendeChargen != null)
            {
                _mitChargeLagerbestand = true;
            }

            #region cursor position im Formular

            // With an automatic charge number rule on a document type with Bestandswirkung 1, the
            // charge field gets the placeholder "<automatisch>" and the MHD gets the article's
            // automatic date. Later the placeholder is added to the list, but the validating
            // handlers do not save it as a charge.
            if (_artikel.USER_ChargennummerRegel > 0 && _session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
            {
                txtCharge.Text = "<automatisch>";

                DateTime mhd;

                mhd = new DateTime();

                try
                {
                    // AutovergabeMHD may throw. The message is shown and the default date is kept,
                    // which means no MHD is filled in.
                    mhd = _artikel.AutovergabeMHD();
                }
                catch (Exception ex)
                {
                    mhd = new DateTime();
                    MessageBox.Show(ex.Message);
                }

                // new DateTime() is DateTime.MinValue and stands for "no date" throughout. The
                // suggestion is written only into an empty field, in the fixed format dd/MM/yy.
                if (mhd != new DateTime() && string.IsNullOrEmpty(this.txtMHD.Text))
                {

                    txtMHD.Text = mhd.ToString("dd/MM/yy");
                }

            }
            else
            {
                // ChargeFormPositionCursor 0 selects the first list row when there is one,
                // otherwise the charge field. Value 1 and any other value always focus the charge
                // field.
                if (_session.aktuellerBeleg.Belegart.ChargeFormPositionCursor == 0)
                {
                    if (this.lstView.Items.Count > 0)
                    {
                        // With a row selected and the list focused, a single Return calls
                        // selectCharge for that row.
                        lstView.Items[0].Selected = true;
                        lstView.Focus();
                    }
                    else
                    {
                        txtCharge.Focus();
                    }
                }
                else if (_session.aktuellerBeleg.Belegart.ChargeFormPositionCursor == 1)
                {
                    txtCharge.Focus();
                }
                else
                {
                    txtCharge.Focus();
                }
            }
            #endregion

            //wenn Einstellung zur Erster Eingegebene Charge beibehalten

            if (_session.aktuellerBeleg.Belegart.IstErsteingabeChargeBeibehalten
                && !string.IsNullOrEmpty(_session.aktuellerBeleg.ErsteingabeCharge)
                && this.txtCharge.Enabled
                && string.IsNullOrEmpty(txtCharge.Text))
            {
                // Fills in the charge and MHD text remembered from the document's first entry.
                // This happens only when the setting is on, a value is remembered, and the charge
                // field is enabled and still empty, so the "<automatisch>" placeholder is never
                // overwritten.
                txtCharge.Text = _session.aktuellerBeleg.ErsteingabeCharge;
                txtMHD.Text = _session.aktuellerBeleg.ErsteingabeChargeMHD;
                txtCharge.SelectAll();
            }
            // Selecting a prefilled charge lets a scan or typed input replace it completely.
            if (txtCharge.Enabled && !string.IsNullOrEmpty(txtCharge.Text))
            {
                txtCharge.SelectAll();
            }

            // The remembered first external charge is filled in whatever the field holds, unlike
            // the charge above.
            if (_session.aktuellerBeleg.Belegart.IstErsteingabeExterneChargeBeibehalten
                && !string.IsNullOrEmpty(_session.aktuellerBeleg.ErsteingabeExterneCharge))
            {
                this.txtExtern.Text = _session.aktuellerBeleg.ErsteingabeExterneCharge;
            }

            //Charge MHD - Einstellung
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 0 || _session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
            {
                // Bestandswirkung 0 or -1 disables the MHD. Any other value enables it, including
                // the automatic-numbering case above.
                this.lblMHD.Enabled = false;
                this.txtMHD.Enabled = false;
            }
            else
            {
                this.lblMHD.Enabled = true;
                this.txtMHD.Enabled = true;
            }
            // FormScaler adapts control sizes to the screen. The selection button is then made
            // square, matching the scaled charge field height.
            FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);
            imgChargeAuswahl.Size = new System.Drawing.Size(txtCharge.Size.Height, txtCharge.Size.Height);
            // The final size is the configured form size plus 24 pixels of height.
            this.Size = new System.Drawing.Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height + 24);
            this.WindowState = Konfigurator.WindowState;
        }
        #region Picture Buttons
        /// <summary>
        /// Chooses the image set by the primary screen's working area width: more than 300 pixels
        /// uses VGA images, otherwise QVGA. It then shows the normal images. On the Win32NT desktop
        /// it stretches images in every box whose Tag is not "1", and all four designer boxes have
        /// Tag "".
        /// </summary>
        void initPictureButtons()
        {
            if (Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }

            // set normal image status
            foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
            {
                kvp.Key.Image = kvp.Value;
            }

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
                {
                    if (kvp.Key.Tag == null || kvp.Key.Tag.ToString() != "1")
                    {
                        kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                    }
                }
            }
        }

        /// <summary>
        /// Registers the normal and pressed QVGA images for the four picture boxes. Dictionary.Add
        /// throws on a repeated key, so this may run only once per form.
        /// </summary>
        void initQVGAPictureButtons()
        {
            _upImages.Add(imgOK, belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            _downImages.Add(imgOK, belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);
            _upImages.Add(imgAbbrechen, belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);
            _upImages.Add(imgChargeLoeschen, belnetor.MDE.Device.App.Properties.QVGAResources.papierkorb);
            _downImages.Add(imgChargeLoeschen, belnetor.MDE.Device.App.Properties.QVGAResources.papierkorb_f);
            _upImages.Add(imgChargeAuswahl, belnetor.MDE.Device.App.Properties.QVGAResources.lupe);
            _downImages.Add(imgChargeAuswahl, belnetor.MDE.Device.App.Properties.QVGAResources.lupe_f);
        }

        /// <summary>
        /// Same registration with the VGA images. It is the alternative to initQVGAPictureButtons,
        /// so at most one of the two runs.
        /// </summary>
        void initVGAPictureButtons()
        {
            _upImages.Add(imgOK, belnetor.MDE.Device.App.Properties.VGAResources.ok);
            _downImages.Add(imgOK, belnetor.MDE.Device.App.Properties.VGAResources.ok_f);
            _upImages.Add(imgAbbrechen, belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            _downImages.Add(imgAbbrechen, belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);
            _upImages.Add(imgChargeLoeschen, belnetor.MDE.Device.App.Properties.VGAResources.papierkorb);
            _downImages.Add(imgChargeLoeschen, belnetor.MDE.Device.App.Properties.VGAResources.papierkorb_f);
            _upImages.Add(imgChargeAuswahl, belnetor.MDE.Device.App.Properties.VGAResources.lupe);
            _downImages.Add(imgChargeAuswahl, belnetor.MDE.Device.App.Properties.VGAResources.lupe_f);
        }

        /// <summary>
        /// Shows the pressed or normal image for the sender. The sender must be a PictureBox
        /// registered in both dictionaries, because the dictionary indexer throws for an unknown
        /// key. Missing images (null) leave the current image in place.
        /// </summary>
        void clickImage(object sender, bool down)
        {
            Image img = null;
            if (down)
            {
                img = this._downImages[sender as PictureBox];
            }
            else
            {
                img = this._upImages[sender as PictureBox];
            }
            if (img != null)
            {
                (sender as PictureBox).Image = img;
            }
        }

        #endregion Picture Buttons

        /// <summary>
        /// Returns a new list with each entry's Clone in the same order. Changes to the new list's
        /// items or membership therefore do not affect the list that was passed in. An empty input
        /// gives an empty list.
        /// </summary>
        List<BelegPositionReferenzCh> copyChargeList(List<BelegPositionReferenzCh> belPosRefChListe)
        {
            List<BelegPositionReferenzCh> newList = new List<BelegPositionReferenzCh>();

            for (int i = 0; i < belPosRefChListe.Count; i++)
            {
                BelegPositionReferenzCh belPosRefCh = belPosRefChListe[i].Clone();

                newList.Add(belPosRefCh);
            }

            return newList;
        }

        /// <summary>
        /// Sets up seven columns whose order other methods rely on by index. 0 is the list index
        /// (item Text), 1 the charge, 2 the quantity, 3 the stock, 4 the MHD, 5 the release status
        /// and 6 the external charge. Columns 1, 2 and 4 use the same Strings entries as the
        /// charge, quantity and MHD labels.
        /// </summary>
        void initListView()
        {
            lstView.View = View.Details;
            lstView.CheckBoxes = false;
            lstView.FullRowSelect = true;

            // Add Columns
            ColumnHeader columnIndex = new ColumnHeader();
            columnIndex.Text = "Index";
            columnIndex.TextAlign = HorizontalAlignment.Left;
            // Width 0 hides the index column. chargeLoeschen reads the value from the item Text.
            columnIndex.Width = 0;
            lstView.Columns.Add(columnIndex);

            ColumnHeader col1 = new ColumnHeader();
            col1.Text = Strings.String("*", 116).String;
            col1.TextAlign = HorizontalAlignment.Left;
            // Width -2 makes the list view size the column automatically.
            col1.Width = -2;
            lstView.Columns.Add(col1);

            ColumnHeader col2 = new ColumnHeader();
            col2.Text = Strings.String("*", 117).String;
            col2.TextAlign = HorizontalAlignment.Left;
            col2.Width = -2;
            lstView.Columns.Add(col2);

            ColumnHeader col3 = new ColumnHeader();
            col3.Text = "Best.";
            col3.TextAlign = HorizontalAlignment.Left;
            col3.Width = -2;
            lstView.Columns.Add(col3);

            ColumnHeader col4 = new ColumnHeader();
            col4.Text = Strings.String("*", 118).String;
            col4.TextAlign = HorizontalAlignment.Left;
            col4.Width = -2;
            lstView.Columns.Add(col4);

            ColumnHeader col5 = new ColumnHeader();
            col5.Text = "abaFreigabeStatus";
            col5.TextAlign = HorizontalAlignment.Left;
            // Width 0 hides the status column. selectCharge reads it back to check the release
            // before taking a row over.
            col5.Width = 0;
            lstView.Columns.Add(col5);

            ColumnHeader col6 = new ColumnHeader();
            col6.Text = "ChargeExtern";
            col6.TextAlign = HorizontalAlignment.Left;
            col6.Width = -2;
            lstView.Columns.Add(col6);

        }

        /// <summary>
        /// Rebuilds every row. The reference's entries come first, newest first, with Text set to
        /// their list index. Stock rows follow for charges not yet on the reference at the relevant
        /// storage location, with Text -1. Example: entries A, B, C give rows C(2), B(1), A(0),
        /// then the stock rows (-1).
        /// </summary>
        void loadChargenInListView()
        {
            lstView.Items.Clear();

            BelegPositionReferenzCh belRefCH;

            ListViewItem lvItem;

            // Walking backwards keeps i equal to the entry's position in _belPosRefChListe, and
            // chargeLoeschen's RemoveAt depends on that index.
            for (int i = _belPosRefChListe.Count - 1; i > -1; i--)
            {
                belRefCH = _belPosRefChListe[i];
                lvItem = getItem2ListView(belRefCH);
                if (lvItem == null)
                {
                    continue;
                }

                lvItem.Text = i.ToString();

                lstView.Items.Add(lvItem);
            }

            #region Hinzufügen der Chargen mit gleichzeitiger Einstellung der Chargengenauen Lagerbestandsführung Regel 2267

            // An exception while adding stock rows is only logged. The rows already added stay,
            // and the status label is still refreshed.
            try
            {
                if (_artikel.ArtikelLagerplatzbestaendeChargen != null)
                {
                    DataTable dt = _artikel.ArtikelLagerplatzbestaendeChargen;

                    //nur wenn Lagerbestände zum Artikel gelesen wurden...

                    for (int i = 0; i < dt.Rows.Count; i++)
                    {
                        // A null or blank charge in a stock row skips that row.
                        string charge = dt.Rows[i].IsNull("Charge") ? string.Empty : (dt.Rows[i]["Charge"]).ToString().Trim();

                        if (charge == string.Empty)
                        {
                            continue;
                        }

                        // A charge the reference already reports through IsChargeExist is not
                        // shown a second time as a stock row.
                        if (_belPosRef.IsChargeExist(charge))
                        {
                            continue;
                        }

                        int platzID = 0;

                        // Stock-moving document types (IstLagerbewegung) compare against the
                        // source location HerkunftsLPKennung. All others compare against the
                        // position's LagerplatzID.
                        if (_belPosRef.ParentPosition.ParentBeleg.Belegart.IstLagerbewegung)
                        {
                            platzID = _belPosRef.ParentPosition.HerkunftsLPKennung;
                        }
                        else
                        {
                            platzID = _belPosRef.ParentPosition.LagerplatzID;
                        }
                        //Lagerbestände des Aktuellen Lagerplatzes wurden Chargenweise gelesen
                        if ((int)dt.Rows[i]["PlatzID"] == platzID)
                        {
                            // Rows of the matching location are built by the DataRow overload,
                            // which returns null for a blank charge.
                            lvItem = getItem2ListView(dt.Rows[i]);

                            if (lvItem == null)
                            {
                                continue;
                            }

                            // -1 marks a row with no entry in the charge list, so chargeLoeschen
                            // leaves it alone.
                            lvItem.Text = (-1).ToString();
                            lstView.Items.Add(lvItem);
                        }
                        else
                        {
                            //wird nicht mehr angezeigt da Lagerbestände zu unserem aktuellen und Herkunftsplatz nicht gefunden wurden
                            continue;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Save(ex.Message + " \n" + ex.StackTrace);
            }
            #endregion

            //Textbanner Gesamt
            initStatusInfo();
        }

        /// <summary>
        /// Gibt ein Item mit den Belegposition Referenzen CH- Wert zurück
        /// </summary>
        /// <param name="belPosCH"></param>
        /// <returns></returns>
        ListViewItem getItem2ListView(BelegPositionReferenzCh belPosCH)
        {
            // Builds a row for a recorded entry. Column 1 is the charge, column 2 the recorded
            // quantity, column 3 stays empty, then come the MHD, the numeric release status and
            // the external charge. This overload always returns an item.
            string charge = string.Empty;
            decimal menge = 0;
            DateTime verfallsdatum;

            ListViewItem item = new ListViewItem();

            charge = belPosCH.Charge;
            menge = belPosCH.Menge;

            #region Verfalldatum wenn Initialise über DB
            // new DateTime(0) equals new DateTime(), so a MinValue MHD means "not yet known". The
            // date is then read through the shared _khkCharge and stored on the entry, so later
            // rebuilds skip the database read. The read loads this charge into _khkCharge.
            if (belPosCH.Verfallsdatum == new DateTime(0))
            {
                _khkCharge.ReadChargeFromDB(_artikelnummer, _auspraegungID, charge);
                verfallsdatum = _khkCharge.Verfallsdatum;

                //_verfallsdatum eintragen für später 
                belPosCH.Verfallsdatum = _khkCharge.Verfallsdatum;
            }
            else verfallsdatum = belPosCH.Verfallsdatum; ;
            #endregion

            item.SubItems.Add(charge);

            // "G0" prints the decimal without padding, for example 3.50m shows as 3.50 and 5m as
            // 5.
            item.SubItems.Add(menge.ToString("G0"));
            // The stock column stays empty for recorded entries. Only stock rows fill it.
            item.SubItems.Add(""); // Lagerbestand
            if (verfallsdatum != new System.DateTime(0))
            {
                item.SubItems.Add(verfallsdatum.ToString(Tools.CurrentDateFormat));
            }
            else
            {
                item.SubItems.Add(string.Empty); // MHD
            }

            // Stored as an integer so that selectCharge can cast the text back to the enum.
            item.SubItems.Add(((int)belPosCH.Freigabestatus).ToString());
            item.SubItems.Add(belPosCH.ChargeExtern);

            // Blocked charges are grey. farbenSollCharge may still switch the row to green.
            if (belPosCH.Freigabestatus == Enumerations.FreigabeStatus.Gesperrt)
            {
                item.BackColor = System.Drawing.Color.LightGray;
            }
            this.farbenSollCharge(charge, item);
            return item;
        }

        /// <summary>
        /// Gibt ein Item mit den Belegposition Referenzen CH- Wert zurück
        /// </summary>
        /// <param name="drCh"></param>
        /// <returns></returns>
        ListViewItem getItem2ListView(DataRow drCh)
        {
            // Builds a row for a stock table row, or returns null when its charge is blank. The
            // quantity column always shows 0 because nothing of this charge is recorded yet. The
            // stock column shows the row's Menge when the table has that column.
            string charge = string.Empty;
            decimal menge = 0;
            int freigabestatus = 0;
            DateTime verfallsdatum;

            charge = drCh.IsNull("Charge") ? "" : drCh["Charge"].ToString().Trim();

            menge = 0;

            // The expiry column is named verfallsdatum. DBNull becomes the MinValue "no date"
            // marker, which shows as an empty MHD column.
            verfallsdatum = drCh.IsNull("verfallsdatum") == true ? new DateTime() : (DateTime)drCh["verfallsdatum"];

            if (charge == "")
            {
                return null;
            }

            ListViewItem item = new ListViewItem();

            item.SubItems.Add(charge);
            // The "0" here is what makes selectCharge propose the remaining quantity for a stock
            // row.
            item.SubItems.Add(menge.ToString("G0"));

            if (drCh.Table.Columns.Contains("Menge"))
            {
                decimal _menge = new decimal(0);

                if (!drCh.IsNull("Menge"))
                {
                    // The cast requires the Menge column to hold decimal values.
                    _menge = (decimal)drCh["Menge"];
                }

                item.SubItems.Add(_menge.ToString("G0"));
            }

            if (verfallsdatum == new DateTime())
            {
                item.SubItems.Add(string.Empty);
            }
            else
            {
                item.SubItems.Add(verfallsdatum.ToString(Tools.CurrentDateFormat));
            }

            //Freigabestatus
            if (drCh.Table.Columns.Contains("abaFreigabeStatus") && !drCh.IsNull("abaFreigabeStatus"))
            {
                // The cast requires abaFreigabeStatus to be an int column. A missing column or a
                // null value leaves status 0.
                freigabestatus = (int)drCh["abaFreigabeStatus"];
            }

            item.SubItems.Add(freigabestatus.ToString());

            //Externe Charge
            string _chargeExtern = string.Empty;

            if (drCh.Table.Columns.Contains("USER_ChargeExtern") && !drCh.IsNull("USER_ChargeExtern"))
            {
                // A missing or null USER_ChargeExtern column leaves an empty string in the
                // external charge column.
                _chargeExtern = (string)drCh["USER_ChargeExtern"];
            }

            item.SubItems.Add(_chargeExtern);


            // The article decides the background colour from the row. farbenSollCharge may then
            // override it with green.
            item.BackColor = _artikel.GetListViewItemColor2Charge(drCh, item);

            this.farbenSollCharge(charge, item);

            return item;
        }

        /// <summary>
        /// Colours the row light green when the charge appears among the selected charges of the
        /// linked target (Soll) position's article. Any missing link in that chain, or an empty
        /// selection, leaves the colour unchanged. The search stops at the first match.
        /// </summary>
        void farbenSollCharge(string charge, ListViewItem item)
        {
            #region Ist-Charge prüfen mit Soll-Charge auf Grün färben

            //wenn der Beleg keine Soll-Beleg ist, dann sind im SollArtikel die Soll-Chargen auch nicht vorhanden
            if (_belPosRef.ParentPosition.ReferenzBelegPositionSoll == null)
            {
                return;
            }

            if (_belPosRef.ParentPosition.ReferenzBelegPositionSoll.Artikel == null)
            {
                return;
            }

            if (_belPosRef.ParentPosition.ReferenzBelegPositionSoll.Artikel.SelectedChargen == null)
            {
                return;
            }

            if (_belPosRef.ParentPosition.ReferenzBelegPositionSoll.Artikel.SelectedChargen.Count == 0)
            {
                return;
            }

            Artikel _artikelSoll = _belPosRef.ParentPosition.ReferenzBelegPositionSoll.Artikel;

            for (int i = 0; i < _artikelSoll.SelectedChargen.Count; i++)
            {
                if (_artikelSoll.SelectedChargen[i].Charge == charge)
                {
                    item.BackColor = Color.LightGreen;
                    return;
                }
            }
            #endregion
        }

        /// <summary>
        /// Gibt aktuelle Ist- Menge zurück
        /// </summary>
        /// <returns></returns>
        decimal getIstMenge()
        {
            // Adds up the quantities of all recorded entries, giving 0 for an empty list. Example:
            // 2 and 3.5 give 5.5. ok() and the status label compare this sum with MengeBasis.
            decimal menge = 0;
            for (int i = 0; i < _belPosRefChListe.Count; i++)
            {
                menge = menge + _belPosRefChListe[i].Menge;
            }

            return menge;
        }

        List<string> getGesperteChargenList()
        {
            // Collects the charges of entries whose status is Gesperrt, in list order and
            // including repeats.
            List<string> list = new List<string>();

            foreach (BelegPositionReferenzCh belPosCh in _belPosRefChListe)
            {
                if (belPosCh.Freigabestatus == Enumerations.FreigabeStatus.Gesperrt)
                {
                    list.Add(belPosCh.Charge);
                }
            }

            return list;
        }

        void initStatusInfo()
        {
            // Sets the status label to "ist von soll". Example: entries of 2 and 3 with MengeBasis
            // 10 give "5 von 10".
            string txt = Strings.String("*", 122).String;

            decimal istMenge = this.getIstMenge();
            decimal belPosMenge = this._belPosRef.MengeBasis;

            txt = string.Format(txt, istMenge.ToString(), belPosMenge.ToString());

            this.lblStatusText.Text = this.getIstMenge().ToString("G0") + " von " + this._belPosRef.MengeBasis.ToString("G0");
        }

        decimal getRestMenge()
        {
            // Position quantity minus the recorded quantity. It becomes negative when more is
            // recorded, for example 10 − 12 = −2. The charge validation and selectCharge use it as
            // the default quantity.
            decimal restMenge = this._belPosRef.MengeBasis - this.getIstMenge();

            return restMenge;
        }

        bool validatingDate2TextBox(TextBox txtAny)
        {
            // An empty field is invalid when USER_MHDManuelleEingabe is -1 and valid when it is 0.
            // With any other value an empty field goes on to the date check below.
            if (txtAny.Text == string.Empty && _artikel.USER_MHDManuelleEingabe == -1)
            {
                return false;
            }

            if (txtAny.Text == string.Empty && _artikel.USER_MHDManuelleEingabe == 0)
            {
                return true;
            }

            if (Tools.IsDate(txtAny.Text))
            {

                // DateTime.Parse uses the current culture. A valid date before the year 2000 is
                // treated as invalid and the field is cleared.
                DateTime mhd = DateTime.Parse(txtAny.Text);
                if (mhd.Year < 2000)
                {
                    txtAny.Text = "";
                    return false;
                }

                // A valid date is written back in Tools.CurrentDateFormat, so the field always
                // holds one format for the later Convert.ToDateTime.
                txtAny.Text = mhd.ToString(Tools.CurrentDateFormat);
                return true;
            }
            else
            {
                // Text that is not a date is cleared, and false makes the caller show the MHD
                // error or cancel validation.
                txtAny.Text = "";
                return false;
            }
        }

        /// <summary>
        /// Creates a charge record with status Freigegeben and the external charge in the local
        /// database. It is committed only when Save reports success, otherwise it is rolled back.
        /// An empty charge returns before anything, including the first-entry updates.
        /// </summary>
        void saveNeueCharge(string Artikelnummer, int AuspraegungID, string Charge, string ChargeExtern, DateTime MHD)
        {
            SqlCeConnection conn = this._dbManager.LokaleVerbindung;

            if (Charge == string.Empty)
            {
                return;
            }

            // Updates the remembered first-entry MHD text only when the remembered charge is this
            // charge and not the placeholder. Rewriting the charge keeps the same value.
            if (_session.aktuellerBeleg.Belegart.IstErsteingabeChargeBeibehalten
                            && !string.IsNullOrEmpty(Charge)
                            && _session.aktuellerBeleg.ErsteingabeCharge == Charge
                && Charge != "<automatisch>" )
            {
                _session.aktuellerBeleg.ErsteingabeCharge = Charge;
                _session.aktuellerBeleg.ErsteingabeChargeMHD = txtMHD.Text;
            }

            // Only the first non-empty external charge of the document is remembered. Later ones
            // do not replace it.
            if (_session.aktuellerBeleg.Belegart.IstErsteingabeExterneChargeBeibehalten
                && string.IsNullOrEmpty(_session.aktuellerBeleg.ErsteingabeExterneCharge)
                && !string.IsNullOrEmpty(ChargeExtern))
            {
                _session.aktuellerBeleg.ErsteingabeExterneCharge = ChargeExtern;
            }

            // Loads the new charge into the shared _khkCharge before saving. The fields not passed
            // from the form are given empty or zero values.
            this._khkCharge.InitCharge(Artikelnummer, AuspraegungID, Charge, "", MHD, 0, Enumerations.FreigabeStatus.Freigegeben, "", 0, true);
            this._khkCharge.USER_ChargeExtern = ChargeExtern;

            // The using block disposes the transaction after Commit or Rollback, and also if Save
            // throws.
            using (SqlCeTransaction transaction = conn.BeginTransaction())
            {
                bool saved = this._khkCharge.Save(transaction);

                if (saved)
                {
                    transaction.Commit();
                }
                else
                {
                    transaction.Rollback();
                }
            }
        }

        /// <summary>
        /// Adds or updates an entry by exact charge text. An existing entry gets its external
        /// charge, quantity and MHD overwritten, so the quantity is replaced rather than added: A 5
        /// followed by A 3 leaves A 3. A missing charge creates a new entry, and freigabestatus
        /// only matters in that case. The list view is rebuilt either way, except for an empty
        /// charge.
        /// </summary>
        void addCharge2Collection(string charge, string chargeExtern, decimal menge, DateTime mhd, Enumerations.FreigabeStatus freigabestatus, bool istNeuCharge)
        {
            bool chargeExist = false;

            if (charge == string.Empty)
            {
                return;
            }

            //Charge exist
            foreach (BelegPositionReferenzCh belPosCh in _belPosRefChListe)
            {
                if (belPosCh.Charge == charge)
                {
                    chargeExist = true;
                    break;
                }
            }

            if (chargeExist)
            {
                // Every entry with this charge text is updated, not only the first one found
                // above.
                foreach (BelegPositionReferenzCh belPosCh in _belPosRefChListe)
                {
                    if (belPosCh.Charge == charge)
                    {
                        //Wert zurückschreiben in Property
                        belPosCh.ChargeExtern = chargeExtern;
                        belPosCh.Menge = menge;
                        belPosCh.Verfallsdatum = mhd;
                    }
                }

            }
            else
            {
                // Creates the entry through the reference. The lines below treat the last element
                // of the reference's list as the entry just created.
                _belPosRef.NewBelPosRefCh(0, 0, charge, chargeExtern, menge, mhd, freigabestatus, 0, true);

                if (istNeuCharge)
                {
                    if (_belPosRef.BelPosReferenzChListe.Count > 0)
                    {
                        BelegPositionReferenzCh _belPosRefCh = _belPosRef.BelPosReferenzChListe[_belPosRef.BelPosReferenzChListe.Count - 1];
                        _belPosRefCh.IstNeuCharge = true;
                    }
                }
            }

            // Rebuilding also recomputes the stock rows, so a charge that is now recorded no
            // longer appears as a -1 row.
            loadChargenInListView();
        }

        void initCharge(string charge, DateTime verfalsdatum, Enumerations.FreigabeStatus freigabestatus, short sperrgrund)
        {
            // An empty charge clears all input fields instead of touching _khkCharge.
            if (charge == string.Empty)
            {
                resetTextBoxes();
                return;
            }

            if (this.imgChargeAuswahl.Focused)
            {
                //Charge wurde in 'GetChargeDialog' eingestellt 
                //-> siehe 'chargeAuswahl()'
                return;
            }

            // Loads the row's values into _khkCharge without a database read. The false argument
            // differs from saveNeueCharge, which passes true.
            this._khkCharge.Reset();
            this._khkCharge.InitCharge(_artikelnummer, _auspraegungID, charge, "", verfalsdatum, 0, freigabestatus, "", sperrgrund, false);
        }

        void resetTextBoxes()
        {
            // Prepares for the next charge: all four fields are cleared, the charge field is
            // enabled and the MHD is disabled, until txtCharge_Validating enables it again.
            this.txtCharge.Enabled = true;

            this.txtCharge.Text = "";
            this.txtExtern.Text = "";
            this.txtMenge.Text = "";
            this.txtMHD.Text = "";

            this.txtMHD.Enabled = false;
            this.lblMHD.Enabled = false;
        }

        void captionsInit()
        {
            // Überschrift
            this.Text = Strings.String("*", 114).String;

            //Feldbeschriftung
            lblCharge.Text = Strings.String("*", 116).String;
            lblMenge.Text = Strings.String("*", 117).String;
            lblMHD.Text = Strings.String("*", 118).String;
            lblBasismengeneinheit.Text = Strings.String("*", 119).String;
        }

        bool pruefenFreigabeStatus(Enumerations.FreigabeStatus abaFreigabeStatus, string charge)
        {
            // Asks Tools.ValidateFreigabeStatus whether the status is allowed in the document
            // type's FreigabeStatusZulaessigModus. If it is not, message 5351 names the status and
            // the charge, and false is returned.
            bool allowed = true;

            if (Tools.ValidateFreigabeStatus(abaFreigabeStatus, this._belPosRef.ParentPosition.ParentBeleg.Belegart.FreigabeStatusZulaessigModus) == false)
            {
                allowed = false;

                string statusTxt = GetFreigabeStatusBezeichnung(abaFreigabeStatus);
                string msg = string.Empty;

                Messages.ZeigeMeldung(5351, new string[] { statusTxt, charge });
            }

            return allowed;
        }

        bool pruefenCharge(string charge)
        {
            // Runs the release, target-charge and shelf-life checks. The release check uses
            // _khkCharge's own status and charge, so _khkCharge must already hold this charge,
            // which txtCharge_Validating and selectCharge arrange. The result is cached in
            // _letzteGepruefteCharge.
            bool allowed = true;

            // Repeating a charge that already passed returns true without the prompts. This covers
            // the charge field being validated again on later focus changes.
            if (_letzteGepruefteCharge == charge)
            {
                return allowed;
            }

            allowed = pruefenFreigabeStatus(this._khkCharge.abaFreigabeStatus, this._khkCharge.Charge);

            // The target checks run only on Soll document types whose mode is not
            // keine_Eingabe_vorhanden, and only when a target position is linked.
            if (this._belPosRef.ParentPosition.ParentBeleg.Belegart.IstSollBeleg == true
                && this._belPosRef.ParentPosition.ParentBeleg.Belegart.SollChargenModus != (int)Sollbeleg.EnumSollChargenModus.keine_Eingabe_vorhanden
                && this._belPosRef.ParentPosition.ReferenzBelegPositionSoll != null)
            {
                //SollChargenModus = 1
                if (this._belPosRef.ParentPosition.ParentBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.komplette_Eingabe)
                {
                    // In komplette_Eingabe mode a charge missing from the target position is kept
                    // only if the user answers Yes.
                    if (this._belPosRef.ParentPosition.ReferenzBelegPositionSoll.IsChargeExist(charge) == false)
                    {
                        DialogResult dlgResult = Messages.ZeigeMeldung(5310, "'" + charge + "'");
                        if (dlgResult != DialogResult.Yes)
                        {
                            allowed = false;
                        }
                    }
                }
                //SollChargenModus = 2
                else if (this._belPosRef.ParentPosition.ParentBeleg.Belegart.SollChargenModus == (int)Sollbeleg.EnumSollChargenModus.verteilte_Eingabe)
                {
                    // In verteilte_Eingabe mode a charge missing from the target position is
                    // always rejected.
                    if (this._belPosRef.ParentPosition.ReferenzBelegPositionSoll.IsChargeExist(charge) == false)
                    {
                        Messages.ZeigeMeldung(5309, "'" + charge + "'");
                        allowed = false;
                    }
                }
                else if (this._belPosRef.ParentPosition.ParentBeleg.Belegart.SollChargenModus == 3)
                {
                    //5166		'{0}'  ist im Beleg nicht vorhanden.
                    if (this._belPosRef.ParentPosition.ReferenzBelegPositionSoll.IsChargeExist(charge) == false)
                    {
                        // Mode 3 only shows a notice, and allowed keeps its value.
                        Messages.ZeigeMeldung(5166, "'" + charge + "'");
                    }
                }
            }

            // Failing the shelf-life check can still be overridden with Yes, and any other answer
            // rejects the charge.
            if (pruefenRestlaufzeit() == false)
            {
                DialogResult dlgResult = Messages.ZeigeMeldung(5198, charge);
                if (dlgResult != DialogResult.Yes)
                {
                    allowed = false;
                }
            }

            // Only an accepted charge is cached. A rejection clears the cache, so the next attempt
            // runs all checks again.
            if (allowed)
            {
                _letzteGepruefteCharge = charge;
            }
            else
            {
                this._letzteGepruefteCharge = string.Empty;
            }

            return allowed;
        }

        bool pruefenReservierung()
        {
            // Reservation check called by ok() before the dialog closes. It returns true when
            // there is no position, when ReservierungPruefen is 0, or when both flags from
            // CheckReservierungenMengeChargen are true. Otherwise it reacts by mode: 1 asks, 2
            // blocks, 5 opens the causer dialog where Cancel blocks, and 6 opens it and always
            // blocks. A block removes the warned charges and returns false.
            bool ok = true;

            if (this._belPos == null)
            {
                return ok;
            }

            // This first test reads the position's document type. The later tests read the
            // session's current document type.
            if (this._belPos.ParentBeleg.Belegart.ReservierungPruefen == 0)
            {
                return ok;//weiter im Prozess
            }

            // Lets queued window messages run before the reservation work, which may take a while.
            Application.DoEvents();

            //Achtung: bei Neuerfassung von Positionen wird erst Feld der Artikelnummer verlassen -> nach Reservierungen
            //         wird geprüft. Beim InitBestand wird auch wieder der Artikel geprüft -> Referenz steht dann auch
            //         schon auf Artikel der aktuellen Belegposition.
            if (this._belPos.Reservirung == null)
            {
                // The reservation object is created once per position and gets the online flag
                // from the configuration.
                this._belPos.Reservirung = new Reservierung(_session, this._belPos, _dbManager.Konfiguration.Settings.Online);
            }

            if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 0)
            {
                return ok;
            }

            // InitBestand runs only once per reservation object, under a wait cursor.
            if (!this._belPos.Reservirung.IsInitialize)
            {
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                this._belPos.Reservirung.InitBestand();
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }

            List<string> warnungNachCharge = new List<string>();
            bool ok1 = true;
            bool ok2 = true;
            this._belPos.Reservirung.CheckReservierungenMengeChargen(out ok1, out ok2, out warnungNachCharge);
            if (ok1 == true && ok2 == true)
            {
                return ok;
            }

            bool interceptReservierungError = false;


            // The second flag takes precedence. Its messages name no charges. Only when it is true
            // does the first flag, together with a non-empty warning list, lead to the
            // charge-specific messages.
            if (!ok2)
            {
                if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 1)
                {
                    var res = Messages.ZeigeMeldung(5354);
                    if (res == DialogResult.No)
                    {
                        interceptReservierungError = true;
                    }
                }
                else if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 2)
                {
                    Messages.ZeigeMeldung(5355);
                    interceptReservierungError = true;
                }
                else if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 5)
                {
                    string message = Messages.MeldungString(5354);
                    if (this._belPos.Reservirung.OpenReservierungenVerursacherDialog(false, false, null, message) == DialogResult.Cancel)
                    {
                        interceptReservierungError = true;
                    }
                }
                else if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 6)
                {
                    string message = Messages.MeldungString(5355);
                    this._belPos.Reservirung.OpenReservierungenVerursacherDialog(false, true, null, message);
                    interceptReservierungError = true;
                }
            }
            else if (!ok1 && warnungNachCharge.Count > 0)
            {
                string message = string.Empty;
                //aufgezeigte Chargen in String wandeln
                for (int i = 0; i < warnungNachCharge.Count; i++)
                {
                    // Joins the warned charges with commas, for example A and B give "A,B", for
                    // the message text.
                    if (message == string.Empty)
                    {
                        message = warnungNachCharge[i];
                    }
                    else
                    {
                        message = message + "," + warnungNachCharge[i];
                    }
                }

                if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 1)
                {
                    //5278 Artikel {0} ist laut Reservierungen in Chargen nicht mehr zukaufbar \n\nErfassung der Menge wirklich fortsetzen?
                    if (Messages.ZeigeMeldung(5278, message) == DialogResult.No)
                    {
                        interceptReservierungError = true;
                    }
                }
                else if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 2)
                {
                    //5279 Artikel {0} ist laut Reservierungen in Chargen nicht mehr zukaufbar!
                    Messages.ZeigeMeldung(5279, message);
                    interceptReservierungError = true;
                }
                else if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 5)
                {
                    string text2 = Messages.MeldungString(5263);
                    if (this._belPos.Reservirung.OpenReservierungenVerursacherDialog(false, false, warnungNachCharge, text2) == DialogResult.Cancel)
                    {
                        interceptReservierungError = true;
                    }
                }
                else if (this._session.aktuellerBeleg.Belegart.ReservierungPruefen == 6)
                {
                    string text2 = Messages.MeldungString(5264);
                    this._belPos.Reservirung.OpenReservierungenVerursacherDialog(false, true, warnungNachCharge, text2);
                    interceptReservierungError = true;
                }
            }

            if (interceptReservierungError)
            {
                // Entries whose charge is in the warning list are taken out with RemoveAt. The
                // list view is then rebuilt and the method returns false.
                for (int j = 0; j < warnungNachCharge.Count; j++)
                {
                    for (int i = 0; i < this._belPosRefChListe.Count; i++)
                    {
                        if (warnungNachCharge[j] == this._belPosRefChListe[i].Charge)
                        {
                            this._belPosRefChListe.RemoveAt(i);
                            i = 0;//Reset der internen Schleifen
                        }
                    }
                }

                this.loadChargenInListView();
                ok = false;
            }

            // Marks the position's reservation as handled on every path that got past the early
            // returns, including a false result.
            this._belPos.Reservirung.PositionNichtPruefen = true;
            return ok;
        }

        bool pruefenRestlaufzeit()
        {
            // Returns true when RestlaufzeitPruefen is 0 or _khkCharge holds no charge. Otherwise
            // it asks the article's ArtikelRestlaufzeit whether _khkCharge.Charge passes. That
            // object is created and read once per article object and reused for every later
            // charge.
            bool allowed = true;

            if (this._session.aktuellerBeleg.Belegart.RestlaufzeitPruefen == 0)
            {
                return allowed;
            }

            if (this._khkCharge.IsInitialize == false)
            {
                return allowed;
            }

            //RestlaufzeitPruefen: 0=nein; 1=speziell; 2=berechnen; 4=generell; 6=Debitor + spezielle VKDaten Restlaufzeit; 8=Debitor + Generelle VKDaten Restlaufzeit
            //Empfängerinfos müssen gesetzt sein, denn Filiale ist Gruppe und Kunde ist Kto, abhängig vom RestlaufzeitPrüfen Setting 
            if (this._belPos.Artikel.ArtikelRestlaufzeit == null)
            {
                // With an initialised recipient, the rules are read for its group and account.
                // Without one, the wildcards "*" and "*" are used.
                if (this._session.aktuellerBeleg.MdeEmpfaenger != null && this._session.aktuellerBeleg.MdeEmpfaenger.IsInitialize == true)
                {
                    this._belPos.Artikel.ArtikelRestlaufzeit = new ArtikelRestlaufzeit(_dbManager, _mandant.MandantID, this._session.aktuellerBeleg.Belegart.RestlaufzeitPruefen);
                    this._belPos.Artikel.ArtikelRestlaufzeit.Read(this._belPos.Artikel.Artikelnummer, this._session.aktuellerBeleg.MdeEmpfaenger.Gruppe, this._session.aktuellerBeleg.MdeEmpfaenger.Kto);
                }
                else
                {
                    this._belPos.Artikel.ArtikelRestlaufzeit = new ArtikelRestlaufzeit(_dbManager, _mandant.MandantID, this._session.aktuellerBeleg.Belegart.RestlaufzeitPruefen);
                    this._belPos.Artikel.ArtikelRestlaufzeit.Read(this._belPos.Artikel.Artikelnummer, "*", "*");
                }
            }

            allowed = this._belPos.Artikel.ArtikelRestlaufzeit.CheckChargeRestlaufzeit(this._khkCharge.Charge);
            return allowed;
        }

        bool pruefenChargeLagerBestand(string charge, decimal menge, out decimal newMenge)
        {
            // Stock check for charge-managed stock articles (Chargenpflicht 3). It runs online,
            // when IstLagerbestandPruefen is not 0 and Bestandswirkung is not 1. Any precondition
            // that is not met returns true with newMenge 0. newMenge is non-zero only when the
            // user accepts a reduced quantity.
            bool allowed = true;
            newMenge = 0;

            //Einstellungen verifizieren
            if (_dbManager.Konfiguration.Settings.Online == false)
            {
                return allowed;
            }

            if (this._session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 0)
            {
                return allowed;
            }

            //Bei Neuerfassung pürft man gegen den Herkunftlagerplatz, dieser muss vorhanden sein
            if (this._belPos == null)
            {
                return allowed;
            }
            else if (this._belPos.Artikel == null)
            {
                return allowed;
            }
            else if (this._belPos.Artikel.IsInitialize == false)
            {
                return allowed;
            }
            else if (this._belPos.Artikel.Lagerfuehrung == false)
            {
                return allowed;
            }
            else if (this._belPos.Artikel.Chargenpflicht != 3)
            {
                return allowed;
            }

            // Without a storage location or a source location there is nothing to check against.
            if (this._belPos.LagerplatzID == 0 && this._belPos.HerkunftsLPKennung == 0)
            {
                return allowed;
            }
            if (this._session.aktuellerBeleg.Belegart.Bestandswirkung == 1)
            {
                return allowed;
            }
            // A zero quantity needs no stock check.
            if (menge == 0)
            {
                return allowed;
            }

            DataTable dt;
            decimal menge1 = 0;

            //Artikel muss initialisiert sein
            if (this._belPos.Artikel.ArtikelLagerplatzbestaendeChargen == null)
            {
                //Lagerplatz einstellen für chargenweise Lagerbestanddaten lesen
                int lkenn = 0;
                // Reads from LagerplatzID when it is positive, otherwise from HerkunftsLPKennung,
                // since both being 0 has already returned above.
                if (_belPos.LagerplatzID > 0)
                {
                    lkenn = _belPos.LagerplatzID;
                }
                else if (_belPos.HerkunftsLPKennung >= 0)
                {
                    lkenn = _belPos.HerkunftsLPKennung;
                }

                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                //Chargenweise aktuellen Lagerbestand holen
                this._belPos.Artikel.GetLagerBestandChargen(lkenn);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }

            // If no stock table exists even after the read, the charge is allowed.
            if (this._belPos.Artikel.ArtikelLagerplatzbestaendeChargen == null)
            {
                return allowed;
            }

            dt = this._belPos.Artikel.ArtikelLagerplatzbestaendeChargen;
            menge1 = 0;
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                DataRow dr = dt.Rows[i];
                // DBNull turns into an empty string here, so such rows never match a non-empty
                // charge.
                string chargeFromRow = dr["Charge"].ToString().Trim();

                chargeFromRow = chargeFromRow.Trim();

                if (chargeFromRow != charge)
                {
                    continue;
                }

                // Adds up every row for the charge, because the table may hold several rows for
                // it. The cast requires the Menge values to be non-null decimals.
                menge1 = menge1 + (decimal)dr["Menge"];
            }

            if (this._session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 1)
            {
                // Mode 1 with no stock at all: Yes continues with the typed quantity, and any
                // other answer rejects.
                if (menge1 <= 0)
                {
                    //5176: Artikel im Lagerplatz nicht vorhanden/ausreichend!\n (1) weiter oder (2) abbrechen
                    DialogResult dlgResult = Messages.ZeigeMeldung(5176, new string[] { menge1.ToString("G0"), menge.ToString("G0") });
                    if (dlgResult != DialogResult.Yes)
                    {
                        allowed = false;
                    }
                }
                else
                {
                    // Mode 1 with too little stock: Yes proposes the stock minus what is already
                    // recorded for this charge. Example: stock 10, 4 recorded, 8 requested gives
                    // newMenge 6. No keeps the typed quantity and still allows it.
                    if (menge > menge1)
                    {
                        //5175: Menge geändert!\nLagerbestand nicht ausreichend! \n(Soll: {0} ME)
                        DialogResult dlgResult = Messages.ZeigeMeldung(5175, menge1.ToString("G0"));
                        if (dlgResult == DialogResult.Yes)
                        {
                            decimal chargenmenge = this.getChargemenge(charge);

                            newMenge = menge1 - chargenmenge;
                        }
                    }
                }
            }
            if (this._session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 3)
            {
                // Mode 3 rejects without asking when stock is missing or smaller than the
                // quantity.
                if (menge1 <= 0 || menge > menge1)
                {
                    //5183: Artikel im Lagerplatz nicht vorhanden/ausreichend!
                    Messages.ZeigeMeldung(5183);
                    allowed = false;
                }
            }

            if (allowed)
            {
                // Only a positive proposal is converted through Tools.MengeUmrechnen with the
                // position's MengeUmrechnung. A negative or zero result leaves the typed quantity
                // in place in addCharge.
                if (newMenge > 0)
                {
                    decimal belPosMenge = _belPos.MengeUmrechnung;

                    newMenge = Tools.MengeUmrechnen(newMenge, belPosMenge, 4, true);
                }
            }

            return allowed;
        }

        /// <summary>
        /// Bestimmt die Menge der eingescannten Charge
        /// </summary>
        /// <param name="charge"></param>
        /// <returns></returns>
        decimal getChargemenge(string charge)
        {
            // Adds up the recorded quantity of every entry whose charge text matches exactly, and
            // returns 0 when none does. pruefenChargeLagerBestand subtracts it from the stock.
            decimal bestand = 0;

            for (int i = 0; i < this._belPosRefChListe.Count; i++)
            {
                if (this._belPosRefChListe[i].Charge == charge)
                {
                    bestand = bestand + this._belPosRefChListe[i].Menge;
                }
            }

            return bestand;
        }

        void ok()
        {
            // Final gate for OK. Charges reported by GetNotAllowedChargen block with a message
            // that lists them. Otherwise the reservation check runs, and the recorded sum must
            // equal the parent position's MengeBasis exactly. Only then is the position marked
            // IstSollChargenInChargeFormGeprueft and the dialog closed with OK.
            List<string> gesperrteChargen = this._belPosRef.GetNotAllowedChargen();

            if (gesperrteChargen.Count > 0)
            {
                string message = string.Empty;

                if (gesperrteChargen.Count == 1)
                {
                    message = "Die Charge '{0}' ist gesperrt oder nicht beprobt und darf nicht genommen werden!";
                }
                else
                {
                    message = "Die Chargen '{0}' sind gesperrt oder nicht beprobt und dürfen nicht genommen werden!";
                }

                string cl = string.Empty;
                // Joins the charges with commas, for example A and B give "A,B", and the singular
                // or plural text is chosen above by count.
                for (int i = 0; i < gesperrteChargen.Count; i++)
                {
                    if (cl == string.Empty)
                    {
                        cl = gesperrteChargen[i];
                    }
                    else
                    {
                        cl = cl + "," + gesperrteChargen[i];
                    }
                }

                message = string.Format(message, cl);
                MessageBox.Show(message, "belnetor MDE");
                txtCharge.Focus();

            }
            else
            {
                if (this.pruefenReservierung() == false)
                {
                    this.txtCharge.Focus();
                    return;
                }

                // The comparison is exact, so 9.999 against 10 fails and shows message 5062
                // instead of closing.
                if (this.getIstMenge() == this._belPosRef.ParentPosition.MengeBasis)
                {
                    _belPos.IstSollChargenInChargeFormGeprueft = true;
                    this.DialogResult = DialogResult.OK;
                    this.Close();
                }
                else
                {
                    //5062 Summe der Chargenmengen muss der Belegmenge entsprechen! \n Buchung wirklich ohne Chargenmenge durchführen?
                    Messages.ZeigeMeldung(5062);
                    txtCharge.Focus();
                }
            }
        }

        /// <summary>
        /// Chargennummer, Chargenmenge und MHD in die Collection 'BelegPositionReferenzCh' übernehmen
        /// </summary>
        void addCharge()
        {
            // Adds the field values as an entry after the checks. It needs a charge and a quantity
            // text. The quantity is parsed after separator normalisation, rounded and written
            // back. A failed check clears only the charge field. Its only caller is
            // txtMenge_Validating, after it has parsed the same text successfully.
            decimal menge;
            string menge1;

            string charge = txtCharge.Text.Trim();
            string chargeExtern = txtExtern.Text.Trim();

            if (charge == string.Empty)
            {
                return;
            }

            if (txtMenge.Text == string.Empty)
            {
                return;
            }

            menge1 = txtMenge.Text;
            menge = System.Convert.ToDecimal(Tools.ChangeDecimalSeparator(menge1));
            // Decimal.Round rounds half to even, so 2.345 with DezimalstellenBasis 2 becomes 2.34.
            menge = Decimal.Round(menge, this._belPos.Artikel.DezimalstellenBasis);

            txtMenge.Text = menge.ToString("G0");

            //Prüfen
            if (pruefenCharge(charge) == false)
            {
                txtCharge.Text = "";
                return;
            }

            decimal menge_; //konvertieren in Basiseinheit
            
            if (!pruefenChargeLagerBestand(charge, menge, out menge_))
            {
                txtCharge.Text = "";
                return;
            }

            // A quantity reduced by the stock check replaces the typed one in both the field and
            // the entry.
            if (menge_ != 0)
            {
                txtMenge.Text = menge_.ToString("G0");
                menge = menge_;
            }

            DateTime mhd = new DateTime(0);
            if (txtMHD.Text != string.Empty)
            {
                string _tmp = txtMHD.Text.TrimStart(new Char[] { ' ' });
                _ = _tmp.TrimEnd(new Char[] { ' ' });
                try
                {
                    // Convert.ToDateTime reads the field text as it is. Unparsable text leaves the
                    // MinValue "no date".
                    mhd = System.Convert.ToDateTime(txtMHD.Text);
                }
                catch
                {
                    mhd = new DateTime(0);
                }
            }

            addCharge(charge, chargeExtern, menge, mhd);
            initStatusInfo();
        }
        
        void addCharge(string charge, string chargeExtern, decimal menge, DateTime mhd)
        {
            // Chooses the data source by the init flags. A known charge takes its MHD and status
            // from _khkCharge and is not flagged new. An unknown charge on an initialised article
            // takes the typed MHD, Freigegeben and the new flag. When neither is initialised it
            // gets no MHD and Freigegeben. A known charge on an uninitialised article adds
            // nothing, and the fields stay as they are.
            if (charge == string.Empty)
            {
                return;
            }

            if (menge == 0)
            {
                return;
            }

            if (this._khkCharge.IsInitialize && this._artikel.IsInitialize)
            {
                addCharge2Collection(charge, chargeExtern, menge, this._khkCharge.Verfallsdatum, this._khkCharge.abaFreigabeStatus, false);
                resetTextBoxes();
            }
            else if (this._khkCharge.IsInitialize == false && this._artikel.IsInitialize == true)
            {
                this.addCharge2Collection(charge, chargeExtern, menge, mhd, Enumerations.FreigabeStatus.Freigegeben, true);
                resetTextBoxes();
            }
            else if (this._khkCharge.IsInitialize == false && this._artikel.IsInitialize == false)
            {
                addCharge2Collection(charge, chargeExtern, menge, new DateTime(0), Enumerations.FreigabeStatus.Freigegeben, false);
                resetTextBoxes();
            }
        }

        void chargeLoeschen()
        {
            int idx;
            // Only the first selected row is used. Nothing happens without a selection.
            if (lstView.SelectedIndices.Count == 0)
            {
                return;
            }

            idx = lstView.SelectedIndices[0];

            int i = -1;
            ListViewItem item;
            item = lstView.Items[idx];

            //Ausgewähltes Item auslesen und zugehörige Indize aus der Collection löschen            
            i = int.Parse(item.Text);

            // The hidden index came from loadChargenInListView. -1 marks a stock-only row, which
            // has no entry to remove.
            if(i == -1)
            {
                return;
            }

            // After the removal the list is rebuilt, so the indices held by the rows match the
            // list again.
            _belPosRefChListe.RemoveAt(i);

            loadChargenInListView();

            resetTextBoxes();
        }

        void chargeAuswahl()
        {
            //Wenn ist_Lagerbestand bzw ist_Lagerbestand_mit_Chargengenau aktiv    
            if (this._dbManager.Konfiguration.Settings.Online == true)
            {
                // The stock data set is read only once. A null result shows message 5098, and the
                // next click reads it again.
                if (this._artikel.Chargenpflicht == 3 && this._khkChargenBestandDS == null)
                {
                    //Wir lesen mit dem Lesen der Chargen-Auswahlliste gleich auch den aktuellen Lagerblatzbestand für den Artikel
                    int lagerplatzID = 0;
                    // Takes the location from LagerplatzID, otherwise from a non-zero
                    // HerkunftsLPKennung, otherwise 0.
                    if (_belPos.LagerplatzID != 0)
                    {
                        lagerplatzID = _belPos.LagerplatzID;
                    }
                    else if (_belPos.LagerplatzID == 0 && _belPos.HerkunftsLPKennung != 0)
                    {
                        lagerplatzID = _belPos.HerkunftsLPKennung;
                    }
                    else
                    {
                        lagerplatzID = 0;
                    }

                    Cursor.Current = Cursors.WaitCursor;
                    this._khkCharge.KhkChargenBestandDS = _artikel.GetLagerBestandChargen(lagerplatzID);
                    Cursor.Current = Cursors.Default;

                    // Kept on the form so that txtCharge_Validating can fall back to
                    // ReadChargeFromDS.
                    this._khkChargenBestandDS = this._khkCharge.KhkChargenBestandDS;

                    //Es sind keine Chargen vorhanden
                    if (this._khkChargenBestandDS == null)
                    {
                        //5098		Es stehen keine Chargen zur Verfügung!	
                        Messages.ZeigeMeldung(5098, "");
                    }
                }
            }

            // Opens the selection dialog for this article and variant. The user's choice ends up
            // in _khkCharge.
            this._khkCharge.GetChargeDialog(_artikelnummer, _auspraegungID);

            //Chargenpflicht=Pflicht mit verwaltung
            if (this._mitChargeLagerbestand == false)
            {
                //besonderheit für die Charge, bei Chargenpflicht = Pflicht mit verwaltung,
                //die Daten im Package liegen im Artikel und in der Collection _chargenbestandDS
                this._artikel.ClearArtikelLagerplatzbestaendeChargen();
            }

            // When _khkCharge reports itself initialised after the dialog, its charge is placed in
            // the field and selected. Leaving the field then validates it.
            if (this._khkCharge.IsInitialize)
            {

                this.txtCharge.Enabled = true;
                this.txtCharge.Text = this._khkCharge.Charge;
                this.txtCharge.SelectAll();

            }
        }

        void parseBarCode()
        {
            // Works only when EAN128 input is allowed in the charge field. The first two
            // characters of the field decide whether the keystroke buffer is parsed. The buffer is
            // always emptied afterwards, or when the prefix is not one of the listed identifiers.
            if (!_dbManager.Konfiguration.Settings.InChargeFeldEAN128Erlauben)
            {
                return;
            }

            string keyValue = this.txtCharge.Text.Trim();
            keyValue = keyValue.TrimStart(new Char[] { ' ' });
            keyValue = keyValue.TrimEnd(new Char[] { ' ' });

            if (string.IsNullOrEmpty(keyValue))
            {
                return;
            }
            if (keyValue.Length < 2)
            {
                return;
            }

            // The prefix is compared as text. For example "10ABC" gives "10" and is parsed, while
            // "AB12" empties the buffer and leaves the field as typed.
            string ean = keyValue.Substring(0, 2);

            if (ean != "00" && ean != "01" && ean != "02" && ean != "10" && ean != "15" && ean != "37")
            {
                this._barCode = new StringBuilder();
                return;
            }

            if (this._barCode == null)
            {
                return;
            }
            if (this._barCode.Length == 0)
            {
                return;
            }

            // Parses the buffered keystrokes rather than the field text, so the ASCII 29
            // separators kept by KeyPress_abfangen reach the parser.
            BarCode.Parse(this._barCode);

            //Chargennummer
            AiSchemaDetails ac = BarCode.GetEan("10");
            if (ac != null)
            {
                if (!string.IsNullOrEmpty(ac.Inhalt))
                {
                    this.txtCharge.Text = ac.Inhalt;
                }
            }

            AiSchemaDetails mhd = BarCode.GetEan("15");
            //Mindesthaltbarkeitsdatum
            if (mhd != null)
            {
                if (!string.IsNullOrEmpty(mhd.Inhalt))
                {
                    // BarCode.ExactDate converts the identifier's content according to its format
                    // into the text put into the MHD field.
                    this.txtMHD.Text = BarCode.ExactDate(mhd.Inhalt, mhd.Format);
                }
            }

            this._barCode = new StringBuilder();
        }

        void parseSonderBarcodeBarCode(string barcode)
        {

            // '@@Art.Listennummer;F;8;10
            //13	Materialnummer
            //19	Chargennummer
            //27	Länge bis inkl. Chargennummer.
            //29	KB-Nummer
            //37	techn.Parameter1 (hier wird Länge der KB-Nummer definiert) 
            //41	Länge des Materialbarcodes

            if (!_dbManager.Konfiguration.Settings.InArtikelFeldSonderBarcodeErlauben)
            {
                // Works only when the special barcode is allowed in the article field. A text
                // shorter than 27 characters is not of this layout and is left alone.
                return;
            }

            if (barcode.Length < 27)
            {
                return;
            }

            DateTime mhd;
            mhd = new DateTime();

            string monthYear = string.Empty;
            try
            {
                monthYear = barcode.Substring(15, 4);
                // Characters 15 to 18 are read as MMyy and moved to the last day of that month.
                // Example: "0325" gives 1 March 2025, plus one month and minus one day, which is
                // 31 March 2025.
                mhd = DateTime.ParseExact(monthYear, "MMyy", null);
                mhd = mhd.AddMonths(1);
                mhd = mhd.AddDays(-1);
            }
            catch
            {
                mhd = new DateTime();
            }

            // The eight characters from index 19 are the charge. The length check above guarantees
            // they exist.
            string charge = barcode.Substring(19, 8);

            if (charge != string.Empty)
            {
                // Both fields are written only when the date parsed, so a bad date leaves the
                // scanned text unchanged.
                if (mhd != new DateTime())
                {
                    this.txtCharge.Text = charge;
                    this.txtMHD.Text = mhd.ToString(Tools.CurrentDateFormat);
                }
            }
        }

        void selectCharge()
        {
            // Takes over exactly one selected row.
            if (lstView.SelectedIndices.Count > 1)
            {
                return;
            }
            if (lstView.SelectedIndices.Count == 0)
            {
                return;
            }

            int row = lstView.SelectedIndices[0];

            string charge = lstView.Items[row].SubItems[1].Text;
            string menge = lstView.Items[row].SubItems[2].Text;
            string _mhd = lstView.Items[row].SubItems[4].Text;

            // An empty status column defaults to Ungeprueft, which pruefenFreigabeStatus then
            // judges.
            Enumerations.FreigabeStatus freigabestatus = Enumerations.FreigabeStatus.Ungeprueft;
            if (lstView.Items[row].SubItems[5].Text != string.Empty)
            {
                // The numeric status written by getItem2ListView is cast back to the enum.
                freigabestatus = (Enumerations.FreigabeStatus)System.Convert.ToInt16(lstView.Items[row].SubItems[5].Text);
            }

            DateTime verfallsdatum;
            string vdatum = _mhd;
            try
            {
                // Converts the displayed MHD text. Empty or unparsable text becomes the MinValue
                // "no date".
                verfallsdatum = Convert.ToDateTime(vdatum);
            }
            catch
            {
                verfallsdatum = new DateTime();
            }

            string chargeExtern = lstView.Items[row].SubItems[6].Text;

            // A status that is not allowed shows 5351 inside the check and then 5277, and no field
            // is changed.
            bool statusOK = pruefenFreigabeStatus(freigabestatus, charge);
            if (statusOK == false)
            {
                Messages.ZeigeMeldung(5277);
                return;
            }

            this.txtCharge.Text = charge;
            this.txtExtern.Text = chargeExtern;
            // A "0" quantity, which every stock row has, becomes the remaining quantity. Example:
            // 10 − 4 gives "6".
            if (menge == "0")
            {
                this.txtMenge.Text = this.getRestMenge().ToString("G0");
            }
            else
            {
                this.txtMenge.Text = menge;
            }

            if (_mhd == string.Empty)
            {
                this.txtMHD.Text = string.Empty;
                // An empty MHD disables the field. A non-empty one keeps the field's current
                // enabled state.
                this.txtMHD.Enabled = false;
            }
            else
            {
                this.txtMHD.Text = _mhd;
            }

            // Loads the row's values into _khkCharge without a database read, so the checks and
            // addCharge see this charge.
            this.initCharge(charge, verfallsdatum, freigabestatus, 0);

            //Schnellauswahl mit Menge verwenden
            //user tippt 3,5 Return und schon ist die Chargenmenge mit 3,5 immer im Feld
            txtMenge.SelectAll();
            txtMenge.Focus();
        }

        string GetFreigabeStatusBezeichnung(Enumerations.FreigabeStatus abaFreigabeStatus)
        {
            // Text for the four known release states, used in message 5351. Any other value gives
            // an empty string.
            string status = string.Empty;

            if (abaFreigabeStatus == Enumerations.FreigabeStatus.Gesperrt)
            {
                return status = "Gesperrt";
            }

            if (abaFreigabeStatus == Enumerations.FreigabeStatus.Ungeprueft)
            {
                return status = "Ungeprueft";
            }

            if (abaFreigabeStatus == Enumerations.FreigabeStatus.Freigegeben)
            {
                return status = "Freigegeben";
            }

            if (abaFreigabeStatus == Enumerations.FreigabeStatus.Sonderfreigabe)
            {
                return status = "Sonderfreigabe";
            }

            return status;
        }

        bool pruefenExternCharge()
        {
            // Returns false only when the external field is enabled and blank after trimming, and
            // true otherwise.
            bool ok = true;

            if (this.txtExtern.Enabled)
            {


                string txtExtern = this.txtExtern.Text.Trim();

                if (string.IsNullOrEmpty(txtExtern))
                {
                    ok = false;
                }

                return ok;
            }

            return ok;
        }



        void btnOk_Click(object sender, EventArgs e)
        {
            // Same path as imgOK: all checks in ok() run before closing.
            this.ok();
        }

        void btnAbbrechen_Click(object sender, EventArgs e)
        {
            // Cancels without asking: the clone replaces the edited list, so every change is
            // discarded.
            this._belPosRef.BelPosReferenzChListe = this._belPosRefChListeCopy;
            this.Close();

            this.DialogResult = DialogResult.Cancel;
        }

        void btnChargeAuswahl_Click(object sender, EventArgs e)
        {
            // Focus goes back to the charge field, and leaving it validates the charge that was
            // chosen.
            chargeAuswahl();
            this.txtCharge.Focus();
        }

        void btnChargeLoeschen_Click(object sender, EventArgs e)
        {
            // Removes the selected entry. Stock-only rows are ignored by chargeLoeschen.
            chargeLoeschen();
        }

        void KeyPress_abfangen(object sender, KeyPressEventArgs e)
        {
            // Shared key handler for the four text boxes that implements Return navigation. In the
            // charge field, printable ASCII 33 to 126 and ASCII 29 (group separator) are buffered
            // for parseBarCode, and the handler returns at once. Other keys, and Return, fall
            // through.
            if (sender == this.txtCharge)
            {
                try
                {
                    if (e.KeyChar != 13)
                    {
                        if ((e.KeyChar >= 33 && e.KeyChar <= 126) || (e.KeyChar == 29))
                        {
                            _barCode.Append(e.KeyChar);
                            return;
                        }
                    }
                }
                catch
                {
                    this.txtCharge.Text = "";
                    _barCode = new StringBuilder();
                }
            }

            // Keys other than Return (13) end here and are handled by the text box as usual.
            if (e.KeyChar != 13)
            {
                return;
            }
            //Enter (=Return) wurde gedrückt
            else
            {
                // Return in the charge field moves focus to the quantity by default. The rules
                // below may move it back to the charge field or to the external field.
                if (sender == this.txtCharge)
                {
                    //Direkt Chargenmenge eingeben (standard MDE-Verhalten)
                    txtMenge.Focus();
                }
            }

            if (sender == this.txtCharge && string.IsNullOrEmpty(this.txtCharge.Text.Trim()))
            {
                this.txtCharge.Focus();
            }
            else if (sender == this.txtCharge && this.txtExtern.Enabled && string.IsNullOrEmpty(this.txtExtern.Text.Trim()) && _artikel.USER_IstExterneChargeNotwendig)
            {
                this.txtExtern.Focus();
            }
            else if (sender == this.txtCharge)
            {
                this.txtMenge.Focus();
            }

            // Return in the external field continues to the quantity when it has text. A blank
            // field that the article requires shows 5319 and keeps focus there.
            if (sender == this.txtExtern && this.txtExtern.Enabled && string.IsNullOrEmpty(this.txtExtern.Text.Trim()) == false)
            {
                txtMenge.Focus();
            }
            else if (sender == this.txtExtern && this.txtExtern.Enabled && string.IsNullOrEmpty(this.txtExtern.Text.Trim()) && _artikel.USER_IstExterneChargeNotwendig)
            {
                Messages.ZeigeMeldung(5319);
                return;
            }

            // Return in the quantity goes to the MHD field when it is enabled. Otherwise the
            // required external charge is enforced, txtMenge_Validating runs directly, and focus
            // moves on depending on the result.
            if (sender == this.txtMenge)
            {
                if (this.txtMHD.Enabled == true)
                {
                    this.txtMHD.Focus();
                }
                else
                {
                    if (this._artikel.IsInitialize && this._artikel.USER_IstExterneChargeNotwendig && string.IsNullOrEmpty(this.txtExtern.Text.Trim()) && !string.IsNullOrEmpty(this.txtCharge.Text.Trim()))
                    {
                        Messages.ZeigeMeldung(5319);
                        this.txtExtern.Focus();
                        return;
                    }

                    // A fresh CancelEventArgs is passed, so a cancel requested by the validation
                    // has no effect here. When the validation added the charge the fields are
                    // already cleared, and the Validating raised by the next focus change sees an
                    // empty quantity and returns early.
                    CancelEventArgs ce = new CancelEventArgs();
                    this.txtMenge_Validating(txtMenge, ce);

                    // The MHD may only now be enabled. The caret is placed after any MHD already
                    // suggested.
                    if (this.txtMHD.Enabled == true)
                    {
                        this.txtMHD.Focus();
                        if (string.IsNullOrEmpty(this.txtMHD.Text) == false)
                        {
                            this.txtMHD.Select(this.txtMHD.Text.Length, 0);
                        }
                    }
                    else if (this.getIstMenge() != this._belPosRef.MengeBasis
                        && this._artikel.ArtikelLagerplatzbestaendeChargen != null && this._artikel.ArtikelLagerplatzbestaendeChargen.Rows.Count > 0)
                    {
                        lstView.Items[0].Selected = true;
                        this.lstView.Focus();
                    }
                    else
                    {
                        this.btnOk.Focus();
                    }
                }
            }

            // Return in the MHD field enforces the external charge, validates the date, and then
            // runs txtMHD_Validating directly to add the entry.
            if (sender == this.txtMHD)
            {
                if (this._artikel.IsInitialize && this._artikel.USER_IstExterneChargeNotwendig && string.IsNullOrEmpty(this.txtExtern.Text.Trim()) && !string.IsNullOrEmpty(this.txtCharge.Text.Trim()))
                {
                    Messages.ZeigeMeldung(5319);
                    this.txtExtern.Focus();
                    return;
                }

                if (this.validatingDate2TextBox(txtMHD))
                {
                    CancelEventArgs ce = new CancelEventArgs();
                    this.txtMHD_Validating(txtMHD, ce);

                    this.imgOK.Focus();
                    this.btnOk.Focus();

                    // After adding, OK is focused once the parent position's quantity is reached
                    // or exceeded. Otherwise focus returns to the charge field for the next
                    // charge.
                    if (this.getIstMenge() >= this._belPosRef.ParentPosition.MengeBasis)
                    {
                        this.btnOk.Focus();
                    }
                    else
                    {
                        this.txtCharge.Focus();
                    }
                }
                else
                {//5070	Das Mindesthaltbarkeitsdatum ist ungültig!
                    // An invalid date is reported and the field keeps focus.
                    // validatingDate2TextBox has already cleared it.
                    Messages.ZeigeMeldung(5070);
                    this.txtMHD.Focus();
                }
            }
        }

        void txtMHD_Validating(object sender, CancelEventArgs e)
        {
            // Adds the entry when the MHD field is left. Both MHD and external text are trimmed
            // first. When the MHD and the quantity are both empty, nothing happens. A required but
            // missing external charge shows 5319 and returns without cancelling. An invalid date
            // cancels, so the MHD field keeps focus.
            decimal menge = 0;
            string menge1;
            DateTime mhd;

            mhd = new DateTime();

            this.txtMHD.Text = this.txtMHD.Text.TrimStart(new Char[] { ' ' });
            this.txtMHD.Text = this.txtMHD.Text.TrimEnd(new Char[] { ' ' });

            this.txtExtern.Text = this.txtExtern.Text.TrimStart(new Char[] { ' ' });
            this.txtExtern.Text = this.txtExtern.Text.TrimEnd(new Char[] { ' ' });

            if (string.IsNullOrEmpty(this.txtMHD.Text) && string.IsNullOrEmpty(this.txtMenge.Text))
            {
                return;
            }

            string _externCharge = this.txtExtern.Text;

            if (_artikel.USER_IstExterneChargeNotwendig && this.txtExtern.Enabled)
            {
                if (string.IsNullOrEmpty(_externCharge))
                {
                    Messages.ZeigeMeldung(5319);
                    return;
                }

            }

            if (this.validatingDate2TextBox(this.txtMHD))
            {
                // validatingDate2TextBox has already reformatted the text, so this conversion uses
                // Tools.CurrentDateFormat. An empty field leaves MinValue.
                if (this.txtMHD.Text != string.Empty)
                {
                    mhd = Convert.ToDateTime(this.txtMHD.Text);
                }

                try
                {
                    menge1 = this.txtMenge.Text;
                    menge = System.Convert.ToDecimal(Tools.ChangeDecimalSeparator(menge1));
                }
                catch
                {
                    // An unparsable quantity clears the field, and menge stays 0 for the entry
                    // added below.
                    this.txtMenge.Text = "";
                }

                string charge = txtCharge.Text.Trim();

                bool saveCharge = true;
                // The "<automatisch>" placeholder with an automatic numbering rule is added to the
                // list but not saved as a charge record.
                if (_artikel.USER_ChargennummerRegel > 0 && charge == "<automatisch>")
                {
                    saveCharge = false;
                }

                // The first external charge of the document is remembered only while none is
                // remembered yet.
                if (_session.aktuellerBeleg.Belegart.IstErsteingabeExterneChargeBeibehalten
                    && string.IsNullOrEmpty(_session.aktuellerBeleg.ErsteingabeExterneCharge)
                    && !string.IsNullOrEmpty(_externCharge))
                {
                    _session.aktuellerBeleg.ErsteingabeExterneCharge = _externCharge;
                }

                if (saveCharge)
                {

                    _externCharge = txtExtern.Text.Trim();

                    //Speichern der neue Charge in KHKCharge
                    this.saveNeueCharge(this._artikelnummer, this._auspraegungID, charge, _externCharge, mhd);
                }
                // Added or updated with status Freigegeben and the new flag. An existing entry
                // with the same text is overwritten.
                this.addCharge2Collection(charge, _externCharge, menge, mhd, Enumerations.FreigabeStatus.Freigegeben, true);

                resetTextBoxes();
            }
            else
            {
                // Cancelling keeps focus in the MHD field until a valid date or an allowed empty
                // value is entered.
                e.Cancel = true;
            }
            this.initStatusInfo();
        }

        void txtCharge_Validating(object sender, CancelEventArgs e)
        {
            // Central lookup when the charge field is left. The special layout is tried first,
            // then the EAN128 buffer. Either may rewrite the field, so the charge text is read
            // only after both.
            parseSonderBarcodeBarCode(this.txtCharge.Text.Trim());
            parseBarCode();

            string charge = this.txtCharge.Text.Trim();
            charge = charge.TrimStart(new Char[] { ' ' });
            charge = charge.TrimEnd(new Char[] { ' ' });
            // An empty charge clears all fields and does not touch _khkCharge.
            if (charge == string.Empty)
            {
                this.resetTextBoxes();
                return;
            }

            if (this.imgChargeAuswahl.Focused)
            {
                //Charge wurde in 'GetChargeDialog' eingestellt 
                //-> siehe 'chargeAuswahl()'
                return;
            }

            // Reset first so that a failed read leaves _khkCharge uninitialised rather than
            // holding the previous charge.
            this._khkCharge.Reset();
            this._khkCharge.ReadChargeFromDB(_artikelnummer, _auspraegungID, charge);

            //hier kein else if -> bei Pflicht mit Verwaltung wird beides ausgeführt
            if (this._khkCharge.IsInitialize == false && this._khkChargenBestandDS != null)
            {
                // The stock data set from chargeAuswahl serves as a second source when the
                // database read found nothing.
                this._khkCharge.ReadChargeFromDS(charge);
            }

            // A rejected charge clears the field and cancels, so focus stays in the charge field.
            if (this.pruefenCharge(charge) == false)
            {
                this.txtCharge.Text = "";
                e.Cancel = true;
                return;
            }

            #region markanter Bereich
            //Standardmenge in diese Textbox einstellen
            if (txtMenge.Text == string.Empty || txtMenge.Text == "0")
            {
                // An empty or "0" quantity is replaced by the remaining quantity. Example:
                // MengeBasis 10 with 4 recorded gives "6".
                this.txtMenge.Text = this.getRestMenge().ToString("G0");
            }

            //Auto Chargennummerkreis (ohne MHD) buchen?
            if (this._artikel.IsInitialize)
            {
                // Unknown charge on an article without a numbering rule: a new charge is created
                // after confirmation, unless stock rules on outgoing document types forbid it.
                if (this._khkCharge.IsInitialize == false && this._artikel.USER_ChargennummerRegel == 0)
                {
                    // Bestandswirkung = Einbuchung oder Umbuchung, Bestand wird geprüft und dann von der Prüfroutine verworfen
                    if ((this._dbManager.Konfiguration.Settings.Online && this._session.aktuellerBeleg.Belegart.IstLagerbestandPruefen > 0) && this._belPos.Chargenpflicht == 3)
                    {
                        // Only Bestandswirkung 0 or -1 reach these stock prompts. Mode 1 asks,
                        // mode 3 rejects. Any rejection clears the charge, disables the MHD and
                        // cancels.
                        if (this._session.aktuellerBeleg.Belegart.Bestandswirkung == 0 || this._session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                        {
                            if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 1)
                            {
                                //5176: Artikel im Lagerplatz nicht vorhanden/ausreichend!\n (1) weiter oder (2) abbrechen
                                if (Messages.ZeigeMeldung(5176, new string[] { "0", txtCharge.Text.ToString() }) != DialogResult.Yes)
                                {
                                    e.Cancel = true;
                                    this.txtCharge.Text = string.Empty;
                                    this.txtCharge.Focus();
                                    this.txtMHD.Enabled = false;
                                    return;
                                }
                            }
                            else if (_session.aktuellerBeleg.Belegart.IstLagerbestandPruefen == 3)
                            {
                                Messages.ZeigeMeldung(5183);
                                e.Cancel = true;
                                this.txtCharge.Text = string.Empty;
                                this.txtCharge.Focus();
                                this.txtMHD.Enabled = false;
                                return;
                            }
                        }
                    }

                    DialogResult _dlgRes = DialogResult.Yes;
                    bool neueChargeAnlegen = true;

                    // The document's remembered first charge needs no 5069 confirmation. Its
                    // remembered MHD text is filled in instead, if there is one.
                    if (this._session.aktuellerBeleg.ErsteingabeCharge == charge)
                    {
                        neueChargeAnlegen = false;
                    }

                    if (neueChargeAnlegen)
                    {
                        //5069	'{0}' ist nicht vorhanden! \nDiese Charge wird für Artikel '{1}' neu angelegt.
                        _dlgRes = Messages.ZeigeMeldung(5069, new string[] { charge, this._artikelnummer });
                    }

                    if (_dlgRes == DialogResult.Yes && this._session.aktuellerBeleg.ErsteingabeCharge == charge)
                    {
                        if (string.IsNullOrEmpty(this._session.aktuellerBeleg.ErsteingabeChargeMHD) == false)
                        {
                            this.txtMHD.Text = this._session.aktuellerBeleg.ErsteingabeChargeMHD;
                        }
                    }

                    if (_dlgRes == DialogResult.Yes)
                    {
                        // As in the constructor, the MHD is editable only when Bestandswirkung is
                        // neither 0 nor -1.
                        if (this._session.aktuellerBeleg.Belegart.Bestandswirkung == 0 || this._session.aktuellerBeleg.Belegart.Bestandswirkung == -1) // Bestandswirkung = Einbuchung oder Umbuchung
                        {
                            this.lblMHD.Enabled = false;
                            this.txtMHD.Enabled = false;
                        }
                        else
                        {
                            this.lblMHD.Enabled = true;
                            this.txtMHD.Enabled = true;
                        }

                        // The next field is the external charge when it is enabled, otherwise the
                        // quantity.
                        if (this.txtExtern.Enabled == true)
                        {
                            this.txtExtern.Focus();
                        }
                        else
                        {
                            this.txtMenge.Focus();
                        }

                        //In NeuanlageCharge per Settings vergebener Wert als MHD Vorschlag verwenden falls für den Artikel keine Einstellung vorhanden ist.


                        DateTime mhd;
                        mhd = new DateTime();

                        try
                        {
                            // A failure in AutovergabeMHD is shown and leaves no suggestion.
                            mhd = _artikel.AutovergabeMHD();
                        }
                        catch (Exception ex)
                        {
                            mhd = new DateTime();
                            MessageBox.Show(ex.Message);
                        }

                        if (this.txtMHD.Enabled == true)
                        {
                            // Here the suggestion fills only an empty MHD. The numbering-rule
                            // branch below overwrites existing text.
                            if (mhd != new DateTime() && string.IsNullOrEmpty(this.txtMHD.Text))
                            {
                                this.txtMHD.Text = mhd.ToString("dd/MM/yy");
                            }
                        }
                    }
                    else
                    {
                        // Declining the new charge clears all four fields, cancels, and keeps
                        // focus on the charge field.
                        e.Cancel = true;
                        this.txtCharge.Text = string.Empty;
                        this.txtExtern.Text = string.Empty;
                        this.txtMenge.Text = string.Empty;
                        this.txtMHD.Text = string.Empty;
                        this.txtCharge.Focus();
                        return;
                    }
                }
                else if (this._khkCharge.IsInitialize == false && this._artikel.USER_ChargennummerRegel > 0)
                {
                    // Unknown charge on an article with a numbering rule: it is taken without
                    // confirmation, and the MHD is enabled by Bestandswirkung.
                    if (this._session.aktuellerBeleg.Belegart.Bestandswirkung == 0 || this._session.aktuellerBeleg.Belegart.Bestandswirkung == -1) // Bestandswirkung = Einbuchung oder Umbuchung
                    {
                        this.lblMHD.Enabled = false;
                        this.txtMHD.Enabled = false;
                    }
                    else
                    {
                        this.lblMHD.Enabled = true;
                        this.txtMHD.Enabled = true;
                    }

                    if (this.txtExtern.Enabled == true)
                    {
                        this.txtExtern.Focus();
                    }
                    else
                    {
                        this.txtMenge.Focus();
                    }

                    //MHD mit globalem Wert verwenden
                    if (this._artikel.USER_MHD > 0 || string.IsNullOrEmpty(this._artikel.USER_MHDSonderregel) == false || this._artikel.USER_IstChargeOhneMHD == false)
                    {
                        this.txtMHD.Enabled = true;
                    }
                    else
                    {
                        this.txtMHD.Enabled = true;
                    }

                    DateTime mhd;
                    mhd = new DateTime();

                    try
                    {
                        mhd = _artikel.AutovergabeMHD();
                    }
                    catch (Exception ex)
                    {
                        mhd = new DateTime();
                        MessageBox.Show(ex.Message);
                    }


                    if (this.txtMHD.Enabled == true)
                    {
                        // Any existing MHD text is replaced by the automatic date when one is
                        // produced.
                        if (mhd != new DateTime())
                        {
                            this.txtMHD.Text = mhd.ToString("dd/MM/yy");
                        }
                    }
                }
                else
                {
                    // Known charge: the MHD is fixed from the record and cannot be edited, and the
                    // external charge is taken from the record too.
                    this.txtMHD.Enabled = false;
                    this.txtExtern.Text = _khkCharge.USER_ChargeExtern;

                    if (this._khkCharge.Verfallsdatum != new DateTime())
                    {
                        this.txtMHD.Text = this._khkCharge.Verfallsdatum.ToString(Tools.CurrentDateFormat);
                    }
                    else
                    {
                        this.txtMHD.Text = string.Empty;
                    }
                }
            }
            else
            {
                // An uninitialised article gets no MHD input.
                this.txtMHD.Enabled = false;
            }
            #endregion
        }

        void txtMenge_GotFocus(object sender, EventArgs e)
        {
            // Selecting on focus lets typing replace the proposed remaining quantity.
            this.txtMenge.SelectAll();
        }

        void txtMenge_Validating(object sender, CancelEventArgs e)
        {
            // Parses the quantity on leave, clearing it and cancelling when it is invalid. It
            // remembers the first charge and external charge for the document. Then the MHD field
            // state decides: if the MHD is disabled the entry is added at once, with or without a
            // new charge record. If the MHD is enabled and empty for an unknown charge, only an
            // MHD is suggested and the entry waits for txtMHD_Validating.
            var menge2 = this.txtMenge.Text;
            if (string.IsNullOrEmpty(menge2))
            {
                return;
            }

            decimal menge;
            try
            {
                menge = System.Convert.ToDecimal(Tools.ChangeDecimalSeparator(menge2));
                // Rounded to the article's base decimal places, half to even, and written back
                // with G0.
                menge = Decimal.Round(menge, this._belPos.Artikel.DezimalstellenBasis);
                this.txtMenge.Text = menge.ToString("G0");
            }
            catch
            {
                this.txtMenge.Text = "";
                e.Cancel = true;
                return;
            }
            string charge = txtCharge.Text;
            charge = charge.TrimStart(new Char[] { ' ' });
            charge = charge.TrimEnd(new Char[] { ' ' });

            string externCharge = txtExtern.Text;
            externCharge = externCharge.TrimStart(new Char[] { ' ' });
            externCharge = externCharge.TrimEnd(new Char[] { ' ' });

            // The first charge is remembered only while none is remembered yet, and never as the
            // placeholder.
            if (_session.aktuellerBeleg.Belegart.IstErsteingabeChargeBeibehalten && string.IsNullOrEmpty(_session.aktuellerBeleg.ErsteingabeCharge) && !string.IsNullOrEmpty(charge) && charge != "<automatisch>")
            {
                _session.aktuellerBeleg.ErsteingabeCharge = charge;
            }

            if (_session.aktuellerBeleg.Belegart.IstErsteingabeExterneChargeBeibehalten && string.IsNullOrEmpty(_session.aktuellerBeleg.ErsteingabeExterneCharge) && !string.IsNullOrEmpty(externCharge))
            {
                _session.aktuellerBeleg.ErsteingabeExterneCharge = externCharge;
            }

            if (!this.txtMHD.Enabled && !string.IsNullOrEmpty(charge) && this._khkCharge.IsInitialize)
            {
                // Known charge without MHD input: addCharge repeats the checks and the stock test
                // before adding.
                this.addCharge();
                resetTextBoxes();
            }
            else if (!this.txtMHD.Enabled && !string.IsNullOrEmpty(charge) && !this._khkCharge.IsInitialize)
            // Neuanlage Charge ohne MHD
            {
                Cursor.Current = Cursors.WaitCursor;

                // Unknown charge without MHD input is saved without a date, except the placeholder
                // of an automatic numbering rule.
                bool save = true;
                if (_artikel.USER_ChargennummerRegel > 0 && charge == "<automatisch>")
                {
                    save = false;
                }

                if (save)
                {
                    //Speichern der neue Charge in KHKCharge
                    this.saveNeueCharge(this._artikelnummer, this._auspraegungID, charge, externCharge, new DateTime());
                }

                Cursor.Current = Cursors.Default;

                // Added with status Freigegeben and the new flag, whether or not a record was
                // saved above.
                this.addCharge2Collection(charge, externCharge, menge, new DateTime(), Enumerations.FreigabeStatus.Freigegeben, true);
                resetTextBoxes();
            }
            else if (this.txtMHD.Enabled && string.IsNullOrEmpty(this.txtMHD.Text) && !string.IsNullOrEmpty(charge) && !this._khkCharge.IsInitialize)
            {
                DateTime mhd;

                mhd = new DateTime();

                try
                {
                    mhd = _artikel.AutovergabeMHD();
                }
                catch (Exception ex)
                {
                    mhd = new DateTime();
                    MessageBox.Show(ex.Message);
                }

                // Only a produced date is written. The entry itself is added later by
                // txtMHD_Validating.
                if (mhd != new DateTime())
                {
                    this.txtMHD.Text = mhd.ToString("dd/MM/yy");
                }
            }
        }

        void menu_OK_Click(object sender, EventArgs e)
        {
            // Passes nulls, which btnOk_Click does not read.
            this.btnOk_Click(null, null);
        }

        void lstView_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        void frmBelPosChargen_Deactivate(object sender, EventArgs e)
        {
            // Stores the position in the shared configuration so the next form opens at the same
            // place. On the desktop this form also becomes FormParent.
            Konfigurator.FormLocation = this.Location;

            //nur beim Desktop verstecken, ansonsten werden Popups, die in diesem Form aufgerufen werden bereits hier versteckt
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        void frmBelPosChargen_Activated(object sender, EventArgs e)
        {
            // Restores the shared position. On the desktop it hides a registered parent form that
            // has a different Name.
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
                {
                    Konfigurator.FormParent.Visible = false;
                }
            }
        }

        void lstView_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Return in the list takes the selected row over into the input fields.
            if (e.KeyChar != 13)
            {
                return; //nur Return soll gefangen werden
            }

            this.selectCharge();
        }

        void frmBelPosChargen_Resize(object sender, EventArgs e)
        {
            // On the desktop any resize is undone to the configured size. Other platforms keep
            // their size.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }

            this.Size = Konfigurator.FormSize;
        }

        void imgOK_Click(object sender, EventArgs e)
        {
            // Runs all the checks in ok(). The dialog closes only when every check passes.
            ok();
        }

        void imgOK_MouseDown(object sender, MouseEventArgs e)
        {
            // Shows the pressed image while the button is held down.
            clickImage(sender, true);
        }

        void imgOK_MouseUp(object sender, MouseEventArgs e)
        {
            // Restores the normal image when the button is released.
            clickImage(sender, false);
        }

        void imgAbbrechen_Click(object sender, EventArgs e)
        {
            // Cancels only after confirmation 5352 is answered Yes. The clone list then replaces
            // the edited one, and the dialog result is Cancel.
            DialogResult promptAbbrechen = Messages.ZeigeMeldung(5352);
            if (promptAbbrechen != DialogResult.Yes)
            {
                return;
            }

            this._belPosRef.BelPosReferenzChListe = this._belPosRefChListeCopy;
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        void imgAbbrechen_MouseDown(object sender, MouseEventArgs e)
        {
            // Pressed image for the cancel button.
            clickImage(sender, true);
        }

        void imgAbbrechen_MouseUp(object sender, MouseEventArgs e)
        {
            // Normal image for the cancel button.
            clickImage(sender, false);
        }

        void imgChargeLoeschen_Click(object sender, EventArgs e)
        {
            // With a row selected, its entry is removed. Without one, the input fields are cleared
            // and the charge field gets focus.
            if (lstView.SelectedIndices.Count > 0)
            {
                chargeLoeschen();
            }
            else
            {
                this.resetTextBoxes();
                txtCharge.Focus();
            }
        }

        void imgChargeLoeschen_MouseDown(object sender, MouseEventArgs e)
        {
            // Pressed image for the delete button.
            clickImage(sender, true);
        }

        void imgChargeLoeschen_MouseUp(object sender, MouseEventArgs e)
        {
            // Normal image for the delete button.
            clickImage(sender, false);
        }

        void imgChargeAuswahl_Click(object sender, EventArgs e)
        {
            // Same steps as btnChargeAuswahl_Click: opens the selection, then returns focus to the
            // charge field.
            chargeAuswahl();
            this.txtCharge.Focus();
        }

        void imgChargeAuswahl_MouseDown(object sender, MouseEventArgs e)
        {
            // Pressed image for the selection button.
            clickImage(sender, true);
        }

        void imgChargeAuswahl_MouseUp(object sender, MouseEventArgs e)
        {
            // Normal image for the selection button.
            clickImage(sender, false);
        }

        void frmBelPosChargenExtern_Activated(object sender, EventArgs e)
        {
            // Wired to Activated in the designer. Unlike frmBelPosChargen_Activated it also
            // restores the configured size. On the desktop it hides a registered parent form that
            // has a different Name.
            this.Size = Konfigurator.FormSize;
            this.Location = Konfigurator.FormLocation;
            this.Visible = true;

            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                if (Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
                {
                    Konfigurator.FormParent.Visible = false;
                }
            }
        }

        void frmBelPosChargenExtern_Deactivate(object sender, EventArgs e)
        {
            // Wired to Deactivate in the designer. It stores the position for the next form and,
            // on the desktop, registers this form as FormParent.
            Konfigurator.FormLocation = this.Location;

            //beim Desktop screen verstecken, ansonsten werden Popups, die in diesem Form aufgerufen werden bereits hier versteckt
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                Konfigurator.FormParent = this;
            }
        }

        void frmBelPosChargenExtern_Resize(object sender, EventArgs e)
        {
            // Wired to Resize in the designer. On the desktop it pins the form to the configured
            // size.
            if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
            {
                return;
            }

            this.Size = Konfigurator.FormSize;
        }

    }
}
