using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
	/// <summary>
	/// frmReservierungenVerursacher ist eine Windows-Form, die dazu dient, das Speichern einer Menge
	/// trotz betroffener Reservierungen zu bestätigen.
	/// </summary>
	public partial class frmReservierungenVerursacher : Form
	{
		/// <summary>
        /// Enthält das Bild für den Zustand "gedrückt" für einen PictureBox.
        /// </summary>
        private Dictionary<PictureBox, Image> _downImages = new Dictionary<PictureBox, Image>();
        /// <summary>
        /// Enthält das Bild für den Zustand "nicht gedrückt" für einen PictureBox.
        /// </summary>
        private Dictionary<PictureBox, Image> _upImages = new Dictionary<PictureBox, Image>();

        /// <summary>
        /// Initialisiert die Instanz.
        /// </summary>
		public frmReservierungenVerursacher()
		{
			//
			// Erforderlich für die Windows Form-Designerunterstützung
			//
			InitializeComponent();

            //
            // Lädt die für den jeweiligen Bildschirm benötigten Bilder in Abhängigkeit von der Bildschirmauflösung.
            //
            initPictureButtons();

            //
            // Position des Bildschirms im Konfigurator
            //
            this.Location = Konfigurator.FormLocation;

			// Both long buttons take the short OK button's position and are hidden by the
			// designer. Whichever one is shown sits where the short button row begins. This runs
			// before the scaling calls below.
			this.imgOKLang.Location = this.imgOK.Location;                // Button Annehmen in langer Version gleiche Pos. wie in kurzer Version
			this.imgAbbrechenLang.Location = this.imgOK.Location;        // Button Abbruch in langer Version gleiche Pos. wie Button Annehmen in kurzer Version

            //
            // Anpassen der Größe des Formulars
            // 
			FormScaler.Instance.ResizeForm(this, 10);
            FormScaler.Instance.ScaleForm(this);

            //
            // Größe des Formulars (Konfigurator)
            //
            this.Size = new System.Drawing.Size(Konfigurator.FormSize.Width, Konfigurator.FormSize.Height+24);

            //
            // Letzter Zustand des Formulars (Konfigurator)
            //
            this.WindowState = Konfigurator.WindowState;
		}
		
		/// <summary>
		/// Lädt die Bilder der PictureButtons abhängig von der Bildschirmauflösung.
        /// </summary>
        private void initPictureButtons()
        {
            // Working area width in pixels picks the image set. For example, a 480-pixel-wide
            // screen gets the VGA images and a 240-pixel-wide one gets the QVGA images.
            if (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width > 300)
            {
                // Each init method calls Dictionary.Add once per button, and Add throws on a
                // duplicate key. This method must therefore run only once per instance.
                initVGAPictureButtons();
            }
            else
            {
                initQVGAPictureButtons();
            }

            // Every button starts in its unpressed image. The pressed image appears only while a
            // MouseDown is active.
            foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
            {
                kvp.Key.Image = kvp.Value;
            }

            // Auf Win32NT-Systemen werden die Bilder gestreckt dargestellt.
            if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
            {
                // Only Win32NT stretches the images to the box size. Other platforms keep the
                // designer's default size mode.
                foreach (KeyValuePair<PictureBox, Image> kvp in _upImages)
                {
                    kvp.Key.SizeMode = PictureBoxSizeMode.StretchImage;
                }
            }
        }

        /// <summary>
        /// Initialisieren der PictureBoxen mit den Images (für QVGA). Verwendet die Ressourcendatei
        /// QVGA\QVGAResources.    
        /// </summary>
        private void initQVGAPictureButtons()
        {
            // Every button must be in both dictionaries. clickImage uses the indexer, which throws
            // for a PictureBox not registered here.
            _upImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok);
            _downImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok_f);
            _upImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen);
            _downImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen_f);
            _upImages.Add(this.imgOKLang, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok2);
            _downImages.Add(this.imgOKLang, global::belnetor.MDE.Device.App.Properties.QVGAResources.ok2_f);
            _upImages.Add(this.imgAbbrechenLang, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen2);
            _downImages.Add(this.imgAbbrechenLang, global::belnetor.MDE.Device.App.Properties.QVGAResources.abbrechen2_f);
        }

        /// <summary>
        /// Initialisieren der PictureBoxen mit den Images (für VGA). Verwendet die Ressourcendatei
        /// VGA\VGAResources.
        /// </summary>
        private void initVGAPictureButtons()
        {
            // Same keys as the QVGA set, so clickImage behaves identically whichever set was
            // loaded.
            _upImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok);
            _downImages.Add(this.imgOK, global::belnetor.MDE.Device.App.Properties.VGAResources.ok_f);
            _upImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen);
            _downImages.Add(this.imgAbbrechen, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen_f);
            _upImages.Add(this.imgOKLang, global::belnetor.MDE.Device.App.Properties.VGAResources.ok2);
            _downImages.Add(this.imgOKLang, global::belnetor.MDE.Device.App.Properties.VGAResources.ok2_f);
            _upImages.Add(this.imgAbbrechenLang, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen2);
            _downImages.Add(this.imgAbbrechenLang, global::belnetor.MDE.Device.App.Properties.VGAResources.abbrechen2_f);
        }

        /// <summary>
        /// Klicksimulation für die PictureButtons, bei der die zugeordneten Bilder herangezogen werden.
        /// </summary>
        /// <param name="sender">Der PictureBox-Provider.</param>
        /// <param name="down">Gibt an, ob geklickt bzw. losgelassen worden ist.</param>
        private void clickImage(object sender, bool down)
        {
            Image image = null;

            if (down)
            {
                // The handlers are wired only to the four registered PictureBoxes. Any other
                // sender gives a null or unknown key, and the indexer throws.
                image = _downImages[sender as PictureBox];
            }
            else
            {
                image = _upImages[sender as PictureBox];
            }

            // If a stored image is null, the box keeps its current image instead of going blank.
            if (image != null)
            {
                (sender as PictureBox).Image = image;
            }
        }
		#region Eventhandler

		/// <summary>
		/// User will die Position trotzdem speichern.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void imgOK_Click(object sender, System.EventArgs e)
		{
			// The caller reads OK as "save the position despite the affected reservations."
			this.DialogResult = DialogResult.OK;            
			this.Close();
        }

        /// <summary>
        /// PictureBox Ok wird nach unten geklickt.
       /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseDown-Event.</param>
        private void imgOK_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Shows the pressed image. The matching MouseUp restores the unpressed one.
            clickImage(sender, true);
        }

        /// <summary>
        /// PictureBox Ok wird losgelassen.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseUp-Event.</param>
        private void imgOK_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Restores the unpressed image registered for this box.
            clickImage(sender, false);
        }

		/// <summary>
		/// User will die Menge anpassen.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void imgAbbrechen_Click(object sender, System.EventArgs e)
		{
			// The caller reads Cancel as "go back and change the quantity."
			this.DialogResult = DialogResult.Cancel;
			this.Close();
        }

        /// <summary>
        /// PictureBox Abbrechen wird nach unten geklickt.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseDown-Event.</param>
        private void imgAbbrechen_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Shows the pressed image. The matching MouseUp restores the unpressed one.
            clickImage(sender, true);
        }

        /// <summary>
        /// PictureBox Abbrechen wird losgelassen.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseUp-Event.</param>
        private void imgAbbrechen_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            clickImage(sender, false);
        }

		/// <summary>
		/// User will die Menge anpassen.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void imgAbbrechenLang_Click(object sender, System.EventArgs e)
		{
			// The long cancel button returns the same result as the short one.
			this.DialogResult = DialogResult.Cancel;
			this.Close();
        }

        /// <summary>
        /// Image PictureBox imgAbbrechenLang wird nach unten geklickt.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseDown-Event.</param>
        private void imgAbbrechenLang_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Shows the pressed image. The matching MouseUp restores the unpressed one.
            clickImage(sender, true);
        }

        /// <summary>
        /// Image PictureBox imgAbbrechenLang wird losgelassen.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseUp-Event.</param>
        private void imgAbbrechenLang_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            clickImage(sender, false);
        }

		/// <summary>
		/// User will die Position trotzdem speichern.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void imgOKLang_Click(object sender, System.EventArgs e)
		{
			// The long OK button returns the same result as the short one.
			this.DialogResult = DialogResult.OK;
			this.Close();
        }

        /// <summary>
        /// Image PictureBox imgOKLang wird nach unten geklickt.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseDown-Event.</param>
        private void imgOKLang_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Shows the pressed image. The matching MouseUp restores the unpressed one.
            clickImage(sender, true);
        }

        /// <summary>
        /// Image PictureBox imgOKLang wird losgelassen.
        /// </summary>
        /// <param name="sender">Der Absender.</param>
        /// <param name="e">Das EventArgs-Objekt für das MouseUp-Event.</param>
        private void imgOKLang_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            clickImage(sender, false);
        }
		#endregion
    }
}
