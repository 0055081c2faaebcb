/*
 * Runs the login screen: the user picks an .sdf database, then a Mandant and an Erfasser, and
 * enters a password. Login is checked either against the localized admin entry, using the settings
 * password, or against the user/password table the engine returns. Every step works on the
 * engine's shared _konfigurator and _dbManager. Most handlers first copy the current text box and
 * combo values into the configurator and save them, and only then act. The combos are refilled
 * from the database by loadErfasserAndMandanten whenever the path, the language or the sent data
 * change. Window position and size are kept in static Konfigurator members, so consecutive forms
 * appear at one place.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using StringCodes = belnetor.MDE.Interface.StringCodes;

namespace belnetor.MDE.Device.App
{
  /// <summary>
  /// Zusammenfassung für anmeldungsbildschirm.
  /// </summary>
  public class frmAnmelden : System.Windows.Forms.Form
  {
    #region Designer

    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Label lblVersion;
    private System.Windows.Forms.Button btnAnmeldungOpenFileDialog;
    private System.Windows.Forms.MainMenu anmeldungsMenu;
    private System.Windows.Forms.MenuItem anmeldungsMenuAnmelden;
    private System.Windows.Forms.MenuItem anmeldungsMenuEnstellungen;
    private System.Windows.Forms.MenuItem anmeldungsMenuDatenSenden;
    private System.Windows.Forms.MenuItem anmeldungsMenuBeenden;
    public System.Windows.Forms.Label lblAnmeldungDBPath;
    public System.Windows.Forms.Label lblAnmeldungMandant;
    public System.Windows.Forms.Label lblAnmeldungErfasser;
    public System.Windows.Forms.Label lblAnmeldungPasswort;
    public System.Windows.Forms.Button btnAnmeldungAnmelden;
    public System.Windows.Forms.Button btnBeenden;
    public System.Windows.Forms.TextBox txtAnmeldungPasswort;
    public System.Windows.Forms.ComboBox cboAnmeldungErfasser;
    public System.Windows.Forms.ComboBox cboAnmeldungMandant;
    public System.Windows.Forms.TextBox txtAnmeldungDBPath;

    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
        components.Dispose();
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAnmelden));
      this.lblVersion = new System.Windows.Forms.Label();
      this.lblAnmeldungDBPath = new System.Windows.Forms.Label();
      this.btnAnmeldungOpenFileDialog = new System.Windows.Forms.Button();
      this.lblAnmeldungMandant = new System.Windows.Forms.Label();
      this.lblAnmeldungErfasser = new System.Windows.Forms.Label();
      this.lblAnmeldungPasswort = new System.Windows.Forms.Label();
      this.btnAnmeldungAnmelden = new System.Windows.Forms.Button();
      this.btnBeenden = new System.Windows.Forms.Button();
      this.txtAnmeldungPasswort = new System.Windows.Forms.TextBox();
      this.cboAnmeldungErfasser = new System.Windows.Forms.ComboBox();
      this.cboAnmeldungMandant = new System.Windows.Forms.ComboBox();
      this.txtAnmeldungDBPath = new System.Windows.Forms.TextBox();
      this.anmeldungsMenu = new System.Windows.Forms.MainMenu();
      this.anmeldungsMenuAnmelden = new System.Windows.Forms.MenuItem();
      this.anmeldungsMenuEnstellungen = new System.Windows.Forms.MenuItem();
      this.anmeldungsMenuDatenSenden = new System.Windows.Forms.MenuItem();
      this.anmeldungsMenuBeenden = new System.Windows.Forms.MenuItem();
      this.SuspendLayout();
      // 
      // lblVersion
      // 
      this.lblVersion.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
      this.lblVersion.Location = new System.Drawing.Point(8, 231);
      this.lblVersion.Name = "lblVersion";
      this.lblVersion.Size = new System.Drawing.Size(226, 16);
      this.lblVersion.Text = "Version";
      this.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter;
      // 
      // lblAnmeldungDBPath
      // 
      this.lblAnmeldungDBPath.Location = new System.Drawing.Point(7, 25);
      this.lblAnmeldungDBPath.Name = "lblAnmeldungDBPath";
      this.lblAnmeldungDBPath.Size = new System.Drawing.Size(76, 16);
      this.lblAnmeldungDBPath.Tag = "176";
      this.lblAnmeldungDBPath.Text = "Datenbank";
      // 
      // btnAnmeldungOpenFileDialog
      // 
      this.btnAnmeldungOpenFileDialog.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular);
      this.btnAnmeldungOpenFileDialog.Location = new System.Drawing.Point(205, 22);
      this.btnAnmeldungOpenFileDialog.Name = "btnAnmeldungOpenFileDialog";
      this.btnAnmeldungOpenFileDialog.Size = new System.Drawing.Size(27, 20);
      this.btnAnmeldungOpenFileDialog.TabIndex = 16;
      this.btnAnmeldungOpenFileDialog.Text = "...";
      this.btnAnmeldungOpenFileDialog.Click += new System.EventHandler(this.btnAnmeldungOpenFileDialog_Click);
      // 
      // lblAnmeldungMandant
      // 
      this.lblAnmeldungMandant.Location = new System.Drawing.Point(7, 49);
      this.lblAnmeldungMandant.Name = "lblAnmeldungMandant";
      this.lblAnmeldungMandant.Size = new System.Drawing.Size(76, 16);
      this.lblAnmeldungMandant.Tag = "177";
      this.lblAnmeldungMandant.Text = "Mandant";
      // 
      // lblAnmeldungErfasser
      // 
      this.lblAnmeldungErfasser.Location = new System.Drawing.Point(7, 73);
      this.lblAnmeldungErfasser.Name = "lblAnmeldungErfasser";
      this.lblAnmeldungErfasser.Size = new System.Drawing.Size(76, 16);
      this.lblAnmeldungErfasser.Tag = "178";
      this.lblAnmeldungErfasser.Text = "Benutzer";
      // 
      // lblAnmeldungPasswort
      // 
      this.lblAnmeldungPasswort.Location = new System.Drawing.Point(7, 98);
      this.lblAnmeldungPasswort.Name = "lblAnmeldungPasswort";
      this.lblAnmeldungPasswort.Size = new System.Drawing.Size(76, 16);
      this.lblAnmeldungPasswort.Tag = "180";
      this.lblAnmeldungPasswort.Text = "Passwort";
      // 
      // btnAnmeldungAnmelden
      // 
      this.btnAnmeldungAnmelden.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold);
      this.btnAnmeldungAnmelden.Location = new System.Drawing.Point(7, 135);
      this.btnAnmeldungAnmelden.Name = "btnAnmeldungAnmelden";
      this.btnAnmeldungAnmelden.Size = new System.Drawing.Size(226, 40);
      this.btnAnmeldungAnmelden.TabIndex = 21;
      this.btnAnmeldungAnmelden.Tag = "183";
      this.btnAnmeldungAnmelden.Text = "Anmelden";
      this.btnAnmeldungAnmelden.Click += new System.EventHandler(this.btnAnmelden_Click);
      // 
      // btnBeenden
      // 
      this.btnBeenden.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold);
      this.btnBeenden.Location = new System.Drawing.Point(7, 186);
      this.btnBeenden.Name = "btnBeenden";
      this.btnBeenden.Size = new System.Drawing.Size(226, 40);
      this.btnBeenden.TabIndex = 22;
      this.btnBeenden.Tag = "205";
      this.btnBeenden.Text = "Beenden";
      this.btnBeenden.Click += new System.EventHandler(this.btnBeenden_Click);
      // 
      // txtAnmeldungPasswort
      // 
      this.txtAnmeldungPasswort.Location = new System.Drawing.Point(87, 94);
      this.txtAnmeldungPasswort.Name = "txtAnmeldungPasswort";
      this.txtAnmeldungPasswort.PasswordChar = '*';
      this.txtAnmeldungPasswort.Size = new System.Drawing.Size(146, 21);
      this.txtAnmeldungPasswort.TabIndex = 23;
      this.txtAnmeldungPasswort.GotFocus += new System.EventHandler(this.anmeldungsbildschirm_Passwort_GotFocus);
      this.txtAnmeldungPasswort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtAnmeldungPasswort_KeyPress);
      // 
      // cboAnmeldungErfasser
      // 
      this.cboAnmeldungErfasser.Location = new System.Drawing.Point(87, 69);
      this.cboAnmeldungErfasser.Name = "cboAnmeldungErfasser";
      this.cboAnmeldungErfasser.Size = new System.Drawing.Size(146, 22);
      this.cboAnmeldungErfasser.TabIndex = 24;
      // 
      // cboAnmeldungMandant
      // 
      this.cboAnmeldungMandant.Location = new System.Drawing.Point(87, 45);
      this.cboAnmeldungMandant.Name = "cboAnmeldungMandant";
      this.cboAnmeldungMandant.Size = new System.Drawing.Size(146, 22);
      this.cboAnmeldungMandant.TabIndex = 25;
      // 
      // txtAnmeldungDBPath
      // 
      this.txtAnmeldungDBPath.Enabled = false;
      this.txtAnmeldungDBPath.Location = new System.Drawing.Point(87, 22);
      this.txtAnmeldungDBPath.Name = "txtAnmeldungDBPath";
      this.txtAnmeldungDBPath.Size = new System.Drawing.Size(114, 21);
      this.txtAnmeldungDBPath.TabIndex = 26;
      // 
      // anmeldungsMenu
      // 
      this.anmeldungsMenu.MenuItems.Add(this.anmeldungsMenuAnmelden);
      this.anmeldungsMenu.MenuItems.Add(this.anmeldungsMenuBeenden);
      // 
      // anmeldungsMenuAnmelden
      // 
      this.anmeldungsMenuAnmelden.MenuItems.Add(this.anmeldungsMenuEnstellungen);
      this.anmeldungsMenuAnmelden.MenuItems.Add(this.anmeldungsMenuDatenSenden);
      this.anmeldungsMenuAnmelden.Text = "Menu";
      // 
      // anmeldungsMenuEnstellungen
      // 
      this.anmeldungsMenuEnstellungen.Text = "Einstellungen";
      this.anmeldungsMenuEnstellungen.Click += new System.EventHandler(this.anmeldungsMenuEnstellungen_Click);
      // 
      // anmeldungsMenuDatenSenden
      // 
      this.anmeldungsMenuDatenSenden.Text = "Daten senden";
      this.anmeldungsMenuDatenSenden.Click += new System.EventHandler(this.anmeldungsMenuDatenSenden_Click);
      // 
      // anmeldungsMenuBeenden
      // 
      this.anmeldungsMenuBeenden.Text = "Beenden";
      this.anmeldungsMenuBeenden.Click += new System.EventHandler(this.btnBeenden_Click);
      // 
      // frmAnmelden
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.BackColor = System.Drawing.Color.White;
      this.ClientSize = new System.Drawing.Size(240, 300);
      this.Controls.Add(this.lblVersion);
      this.Controls.Add(this.lblAnmeldungDBPath);
      this.Controls.Add(this.btnAnmeldungOpenFileDialog);
      this.Controls.Add(this.lblAnmeldungMandant);
      this.Controls.Add(this.lblAnmeldungErfasser);
      this.Controls.Add(this.lblAnmeldungPasswort);
      this.Controls.Add(this.btnAnmeldungAnmelden);
      this.Controls.Add(this.btnBeenden);
      this.Controls.Add(this.txtAnmeldungPasswort);
      this.Controls.Add(this.cboAnmeldungErfasser);
      this.Controls.Add(this.cboAnmeldungMandant);
      this.Controls.Add(this.txtAnmeldungDBPath);
      this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
      this.Menu = this.anmeldungsMenu;
      this.MinimizeBox = false;
      this.Name = "frmAnmelden";
      this.Text = "MDE Belege";
      this.Deactivate += new System.EventHandler(this.frmAnmelden_Deactivate);
      this.Activated += new System.EventHandler(this.frmAnmelden_Activated);
      this.Resize += new System.EventHandler(this.frmAnmelden_Resize);
      this.ResumeLayout(false);
    }
    #endregion

    private Engine _engine;
    private DBManager _dbManager;
    private System.Drawing.Point? _defPos;
    public frmAnmelden(Engine engine)
    {
      // InitializeComponent must run first because the scaler works on the created controls. The
      // stored FormSize is assigned after scaling, so it overrides the scaled size.
      InitializeComponent();
      _engine = engine;
      _defPos = Konfigurator.FormLocation;
      FormScaler.Instance.ResizeForm(this, 10);
      FormScaler.Instance.ScaleForm(this);
      this.Size = Konfigurator.FormSize;
      this.WindowState = Konfigurator.WindowState;
    }

    /// <summary>
    /// Rebuilds both combos from scratch, so any current selection is lost; callers that want the
    /// saved choice back must call loadLastDeviceSettings afterwards.
    /// </summary>
    private void loadErfasserAndMandanten()
    {
      cboAnmeldungMandant.Items.Clear();
      cboAnmeldungErfasser.Items.Clear();

      Cursor.Current = Cursors.WaitCursor;
      if (!(txtAnmeldungDBPath.Text.Equals("")))
        _engine._konfigurator.DataBasePath = txtAnmeldungDBPath.Text;

      // With an empty path no database lookups happen, and the Erfasser combo ends up holding only
      // the admin entry.
      if (!(txtAnmeldungDBPath.Text.Equals("")))
      {
        // Mandanten an die Combobox geben
        System.Collections.Generic.List<short> Mandanten = _engine.GetMandantenList();

        short i = 0;
        for (i = 0; i <= Mandanten.Count - 1; i++)
          cboAnmeldungMandant.Items.Add(Mandanten[i]);

        System.Collections.Generic.List<string> Benutzersliste = _engine.GetBenutzersList();
        for (int ii = 0; ii <= (Benutzersliste.Count - 1); ii++)
          cboAnmeldungErfasser.Items.Add(Benutzersliste[ii]);
      }

      // AdminEintrag "*" anfhngen
      cboAnmeldungErfasser.Items.Add(Strings.String("*", StringCodes.ADMIN).String);

      // The admin entry is appended after the users, so index 0 selects the first real user when
      // one exists and the admin entry only when the list is otherwise empty.
      if (cboAnmeldungMandant.Items.Count > 0)
        cboAnmeldungMandant.SelectedIndex = 0;

      if (cboAnmeldungErfasser.Items.Count > 0)
        cboAnmeldungErfasser.SelectedIndex = 0;

      Cursor.Current = Cursors.Default;
    }

    /// <summary>
    /// Die ersten Einstellungen
    /// </summary>
    private void loadLastDeviceSettings()
    {
      // Selects the combo items whose ToString matches the stored Mandant and Erfasser; if no item
      // matches, the index-0 selection from loadErfasserAndMandanten stays.
      string s_Mandant = _engine._konfigurator.Settings.Mandant;
      string s_Erfasser = _engine._konfigurator.Settings.Erfasser;

      for (int i = 0; i < cboAnmeldungMandant.Items.Count; i++)
      {
        if (cboAnmeldungMandant.Items[i].ToString() == s_Mandant)
        {
          cboAnmeldungMandant.SelectedIndex = i;
          break;
        }
      }
      for (int i = 0; i < cboAnmeldungErfasser.Items.Count; i++)
      {
        if (cboAnmeldungErfasser.Items[i].ToString() == s_Erfasser)
        {
          cboAnmeldungErfasser.SelectedIndex = i;
          break;
        }
      }
    }

    private void openFileDialog()
    {
      string[] extention = new string[1];
      frmMyOpenFileDialog dialog = new frmMyOpenFileDialog();
      extention[0] = "*.sdf";
      dialog.Filter = extention;
      dialog.ShowDialog();
      // FileName is taken whatever the dialog returned, so an empty name clears the path and the
      // combos are reloaded with only the admin entry.
      txtAnmeldungDBPath.Text = dialog.FileName;

      if (txtAnmeldungDBPath.Text != string.Empty)
      {
        // The connection is closed and reopened so that later queries and LoadConfigFromDB read
        // the newly chosen file.
        _engine._konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
        _engine._dbManager.CloseConnection();
        _engine._dbManager.OpenConnectionCE();
        _engine._dbManager.LoadConfigFromDB();
      }

      loadErfasserAndMandanten();
    }

    private void openEinstellungen()
    {
      loadOptionForm();

      // These values are saved even when loadOptionForm returned early after a cancelled or wrong
      // password.
      _engine._konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
      _engine._konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;

      //Save all changes in xmL and sql
      Cursor.Current = Cursors.WaitCursor;
      _engine._konfigurator.Save();
      _engine._dbManager.SaveConfigInDB();
      Cursor.Current = Cursors.Default;
    }

    private void openAdminForm()
    {
      //Load data from DB and init forms...
      Cursor.Current = Cursors.WaitCursor;
      // Building the manager loads data from the database, hence the wait cursor around it. The
      // form is then opened at this form's location.
      KonfiguratorManager k = new KonfiguratorManager(_engine._konfigurator, _engine._dbManager);
      Cursor.Current = Cursors.Default;
      k.OpenKonfiguratorForm(this.Location);
    }

    private void openBelegarten()
    {
      frmBelegarten frm = new frmBelegarten();
      frm.ShowDialog();
    }

    private void loadOptionForm()
    {
      // An empty settings password means the settings dialog opens without any prompt.
      if (_engine._konfigurator.Settings.PasswortZuEinstellungen != "")
      {
        frmInputBox frmInfoPasswort = new frmInputBox();
        frmInfoPasswort.lblInfo.Text = Strings.String("*", StringCodes.KENNWORT).String;
        // "*"[0] is simply the char '*'.
        frmInfoPasswort.txtEingabe.PasswordChar = "*"[0];
        frmInfoPasswort.ShowDialog();

        if (frmInfoPasswort.DialogResult != DialogResult.OK)
          return;

        if (frmInfoPasswort.txtEingabe.Text != _engine._konfigurator.Settings.PasswortZuEinstellungen)
        {
          Messages.ZeigeMeldung(StringCodes.PASSWORT_UNGUELTIG);
          return;
        }
      }

      // The language is captured before the dialog so a change made inside it can be detected.
      string _Language = _engine._konfigurator.ProgrammSprache.Language;

      Cursor.Current = Cursors.WaitCursor;
      //form
      frmEnstellungen frm = new frmEnstellungen(_engine._konfigurator, _engine._dbManager);
      Cursor.Current = Cursors.Default;
      frm.ShowDialog();

      if (_Language != _engine._konfigurator.ProgrammSprache.Language)
      {
        // The admin entry text is localized, so the combos are rebuilt and the saved selection
        // restored after the captions change.
        captionsInit();
        loadErfasserAndMandanten();
        loadLastDeviceSettings();
      }
    }

    private void captionsInit()
    {
      // German returns at once, leaving the designer's German texts in place; every other language
      // replaces them through Strings.String.
      if (_engine._konfigurator.ProgrammSprache.Language == "Deutsch")
        return;

      // Form
      this.Text = Strings.String("*", StringCodes.BELEGSERFASSUNG).String;
      anmeldungsMenuDatenSenden.Text = Strings.String("*", StringCodes.DATEN_SENDEN_AENDERUNG).String;
      // Labels
      lblAnmeldungDBPath.Text = Strings.String("*", StringCodes.DATENBANK).String;
      lblAnmeldungMandant.Text = Strings.String("*", StringCodes.MANDANT).String;
      lblAnmeldungErfasser.Text = Strings.String("*", StringCodes.BENUTZER).String;
      lblAnmeldungPasswort.Text = Strings.String("*", StringCodes.PASSWORT).String;
      // Button
      btnAnmeldungAnmelden.Text = Strings.String("*", StringCodes.ANMELDEN).String;
      btnBeenden.Text = Strings.String("*", StringCodes.BEENDEN).String;
      // Menuitem
      anmeldungsMenuAnmelden.Text = Strings.String("*", StringCodes.MENU).String;
      anmeldungsMenuEnstellungen.Text = Strings.String("*", StringCodes.EINSTELLUNGEN).String;
      anmeldungsMenuBeenden.Text = Strings.String("*", StringCodes.BEENDEN).String;
    }

    private void beenden()
    {
      // Only an explicit No cancels; any other dialog result continues the shutdown.
      if (Messages.ZeigeMeldung(StringCodes.BEENDEN_ABFRAGE) == DialogResult.No)
        return;

      setLastDeviceSettings();

      _engine._konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
      _engine._konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
      _engine._konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
      _engine._konfigurator.Save();

      Cursor.Current = Cursors.WaitCursor;
      // The configuration is written into the database before the connection is closed, because
      // SaveConfigInDB needs it open.
      _engine._dbManager.SaveConfigInDB();
      Cursor.Current = Cursors.Default;
      _engine._dbManager.CloseConnection();

      //Ton tschu.wav
      playSoundTschus();
      Application.Exit();
    }

    private void playSoundTschus()
    {
      // The sound file name is fixed; for example InstallDir "\Programs\MDE" gives
      // "\Programs\MDE\4.wav".
      string resFile = Constanten.InstallDir + @"\" + 4 + ".wav";
      Tools.Sound.Play(resFile);
    }

    private void setLastDeviceSettings()
    {
      //hier das Setting das zuletzt eingetragen wurde
      _engine._konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
      _engine._konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
      _engine._konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
    }

    /// <summary>
    /// Prüft Anmeldedaten.  Anschliessend in die Belegsliste, oder den
    /// Administratorenbereich
    /// </summary>
    private void anmeldung()
    {
      // The wait cursor is reset at the end, on the success path and again after both branches.
      Cursor.Current = Cursors.WaitCursor;

      string s_Benutzer = cboAnmeldungErfasser.Text;
      int i = 0;
      short iMandant = 0;

      if (cboAnmeldungMandant.Items.Count > 0)
      {
        i = cboAnmeldungMandant.Text.IndexOf(" ");
        // Convert.ToInt16 needs the Mandant text to be a plain number such as "3"; text like "3
        // Filiale" would throw FormatException.
        iMandant = Convert.ToInt16(cboAnmeldungMandant.Text);
      }
      else
      {
        // Without any Mandant in the combo, only the admin entry may continue.
        if (!s_Benutzer.Equals(Strings.String("*", StringCodes.ADMIN).String))
        {
          Messages.ZeigeMeldung(StringCodes.MANDANT_NICHT_ERKANNT);
          return;
        }
      }

      // A configurator that is not yet initialized is set up with defaults when no database is
      // chosen, otherwise from the database.
      if (!_engine._konfigurator.IsInitialize)
      {
        if (txtAnmeldungDBPath.Text.Equals(""))
          _engine._konfigurator.Init(null);
        else
          _engine._dbManager.LoadConfigFromDB();
      }

      if (isShowAdminForm(s_Benutzer))
      {
        // The admin password is the settings password, so if that is empty an empty password field
        // grants access.
        if (txtAnmeldungPasswort.Text.Equals(_engine._konfigurator.Settings.PasswortZuEinstellungen))
        {
          openAdminForm();
          // The admin form may change DataBasePath, so the text box takes the new value when the
          // file exists and the combos are rebuilt from it.
          if (System.IO.File.Exists(_engine._konfigurator.DataBasePath))
            txtAnmeldungDBPath.Text = _engine._konfigurator.DataBasePath;
          loadErfasserAndMandanten();
        }
        else
        {
          Messages.ZeigeMeldung(StringCodes.KENNWORT_FALSCH);
          txtAnmeldungPasswort.Focus();
        }
      }
      else
      {
        //Benutzer pruefen
        Hashtable users = _engine.GetBenutzers();
        string sPass = "";
        // The hashtable maps user names to passwords; an unknown user or a null password both fail
        // the check.
        bool benutzerBekannt = users.Contains(cboAnmeldungErfasser.Text);
        if (benutzerBekannt)
        {
          sPass = (string)users[cboAnmeldungErfasser.Text];
        }

        if (benutzerBekannt && sPass != null && txtAnmeldungPasswort.Text.Equals(sPass))
        {
          setLastDeviceSettings();
          // A successful login leaves a new MDEGeraet on the engine and stores the chosen
          // settings; the form itself stays open.
          _engine._mdeGeraet = new MDEGeraet(_engine._dbManager);

          Cursor.Current = Cursors.Default;
        }
        else
        {
          Messages.ZeigeMeldung(StringCodes.KENNWORT_FALSCH);
          txtAnmeldungPasswort.Focus();
        }
      }
      Cursor.Current = Cursors.Default;
    }

    /// <summary>
    /// Compares against the localized admin string, so the result depends on the current program
    /// language.
    /// </summary>
    private bool isShowAdminForm(string benutzer)
    {
      bool show = false;

      if (benutzer.Equals(Strings.String("*", StringCodes.ADMIN).String))
        show = true;

      return show;
    }

    private void datenSenden()
    {
      if (txtAnmeldungDBPath.Text == null || txtAnmeldungDBPath.Text == string.Empty)
        return;

      // The configuration is reloaded before sending. Convert.ToInt16 turns a null SelectedItem
      // into 0.
      _engine._dbManager.LoadConfigFromDB();
      _engine.DatenSenden(Convert.ToInt16(cboAnmeldungMandant.SelectedItem));
      // The combos are rebuilt afterwards because sending may change the database contents.
      loadErfasserAndMandanten();
    }

    /// <summary>Verlässt die Belegsliste über das Menu Beenden
    /// </summary>
    private void btnBeenden_Click(object sender, System.EventArgs e)
    {
      beenden();
    }

    /// <summary>
    /// Passwort-Textbox-Textfeld in der Form wird markiert
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void anmeldungsbildschirm_Passwort_GotFocus(object sender, System.EventArgs e)
    {
      txtAnmeldungPasswort.SelectAll();
    }

    /// <summary>
    /// Beim Drücken der Enter-Taste im Passwortfeld wird die Login-Prozedur
    /// gestartet
    /// </summary>
    private void txtAnmeldungPasswort_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
    {
      // Only Return starts login. Other keys pass through untouched.
      if (e.KeyChar != (char)Keys.Return)
        return;

      _engine._konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
      _engine._konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
      _engine._konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
      _engine._konfigurator.Save();

      Cursor.Current = Cursors.WaitCursor;
      // Unlike btnAnmelden_Click, the Enter path also writes the configuration into the database
      // before logging in.
      _engine._dbManager.SaveConfigInDB();
      Cursor.Current = Cursors.Default;

      anmeldung();
    }

    //'************************************************************************
    //' Anmeldungsmenu
    //'************************************************************************

    /// <summary>
    /// Einstellungen
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void anmeldungsMenuEnstellungen_Click(object sender, System.EventArgs e)
    {
      openEinstellungen();
    }

    private void anmeldungsMenuDatenSenden_Click(object sender, System.EventArgs e)
    {
      datenSenden();
    }

    private void anmeldungsMenuAnmelden_Popup(object sender, System.EventArgs e)
    {
      if (this.txtAnmeldungDBPath.Text == null || this.txtAnmeldungDBPath.Text == string.Empty)
      {
        this.anmeldungsMenuDatenSenden.Enabled = false;
        return;
      }

      string currentfile = this.txtAnmeldungDBPath.Text;
      if (!System.IO.File.Exists(currentfile))
      {
        this.anmeldungsMenuDatenSenden.Enabled = false;
        return;
      }

      this.anmeldungsMenuDatenSenden.Enabled = true;
    }

    private void anmeldungsMenuBeenden_Click(object sender, System.EventArgs e)
    {
      beenden();
    }

    private void btnAnmeldungOpenFileDialog_Click(object sender, System.EventArgs e)
    {
      openFileDialog();
    }

    private void btnAnmelden_Click(object sender, System.EventArgs e)
    {
      // Selections are saved to the configurator before anmeldung runs, whether or not the login
      // then succeeds.
      _engine._konfigurator.DataBasePath = txtAnmeldungDBPath.Text;
      _engine._konfigurator.Settings.Mandant = cboAnmeldungMandant.Text;
      _engine._konfigurator.Settings.Erfasser = cboAnmeldungErfasser.Text;
      _engine._konfigurator.Save();
      anmeldung();
    }

    private void frmAnmelden_Deactivate(object sender, System.EventArgs e)
    {
      // The position goes into a static shared by the forms, so the next activated form opens at
      // the same place.
      Konfigurator.FormLocation = this.Location;
      if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
        Konfigurator.FormParent = this;
    }

    private void frmAnmelden_Activated(object sender, System.EventArgs e)
    {
      // Every activation moves the form to the shared position and makes it visible.
      this.Location = Konfigurator.FormLocation;
      this.Visible = true;

      if (Konfigurator.PlatformDetector.GetPlatform() == Konfigurator.Platform.Win32NT)
      {
        // On desktop Windows the previously active form is hidden if its Name differs from this
        // one, so only one form shows at a time.
        if (Konfigurator.FormParent != null && Konfigurator.FormParent.Name != this.Name)
          Konfigurator.FormParent.Visible = false;
      }
    }

    private void frmAnmelden_Resize(object sender, System.EventArgs e)
    {
      if (Konfigurator.PlatformDetector.GetPlatform() != Konfigurator.Platform.Win32NT)
        return;

      // On desktop Windows any resize is undone by forcing the stored size; other platforms keep
      // their own size.
      this.Size = Konfigurator.FormSize;
    }
  }
}
