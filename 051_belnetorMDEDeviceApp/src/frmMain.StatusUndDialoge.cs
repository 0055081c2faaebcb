/*
 * Handles the working screen of the main form: it loads the login lists, turns a typed storage
 * place into a stored place ID, writes the status line for each kind of document, asks for a
 * target place in a dialog until that place passes every check, validates typed values and
 * positions, and carries out the answer chosen in the cancel dialog. Most methods read the
 * document type through _session.aktuellerBeleg.Belegart, so they need an open document. Together
 * they share the current position (_aktuelleBelegPosition), the current place ID
 * (_aktuelleLagerplatzId), the Cash place cache and lblPosStatustext, whose Text and Tag several
 * status methods overwrite in turn. Storage places are always read through new Lager objects,
 * which are built with the document type's search column.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using belnetor.MDE.Interface;
using belnetor.MDE.Shared;

using System.Data.SqlClient;
using System.Drawing;

using Ionic.Zip;

using System.Data.SqlServerCe;


namespace belnetor.MDE.Device.App
{
    public partial class frmMain : Form
    {
        /// <summary>
        /// Refills the Mandant and Erfasser combo boxes. Both are cleared first, so calling this
        /// again does not duplicate entries. The engine is asked for the lists only when
        /// txtAnmeldungDBPath holds text. The global placeholder entry is added to the Erfasser
        /// list in every case, so that list always has at least one item. With no path entered, the
        /// placeholder is the only Erfasser entry, and the Mandant box stays empty.
        /// </summary>
        private void loadErfasserAndMandanten()
        {
            this.cboAnmeldungMandant.Items.Clear();
            this.cboAnmeldungErfasser.Items.Clear();

            Cursor.Current = Cursors.WaitCursor;
            // With an empty box, the DataBasePath set earlier is kept. The lists below are skipped
            // in that case as well.
            if (!this.txtAnmeldungDBPath.Text.Equals(""))
            {
                _konfigurator.DataBasePath = this.txtAnmeldungDBPath.Text;
            }

            if (!this.txtAnmeldungDBPath.Text.Equals(""))
            {
                List<short> mandanten = _engine.GetMandantenList();
                for (int i = 0; i < mandanten.Count; i++)
                {
                    this.cboAnmeldungMandant.Items.Add(mandanten[i]);
                }

                List<string> benutzers = _engine.GetBenutzersList();
                for (int i = 0; i < benutzers.Count; i++)
                {
                    this.cboAnmeldungErfasser.Items.Add(benutzers[i]);
                }
            }
            // The placeholder is added after the users from the database. When users exist, index
            // 0 below selects the first real user rather than the placeholder.
            this.cboAnmeldungErfasser.Items.Add(Lookup.Sonstige.Mitarbeiter_Globaler_Platzhalter);

            // The Mandant list can be empty when no path was given, so the selection is guarded to
            // avoid setting index 0 on an empty box.
            if (this.cboAnmeldungMandant.Items.Count > 0)
            {
                this.cboAnmeldungMandant.SelectedIndex = 0;
            }
            if (this.cboAnmeldungErfasser.Items.Count > 0)
            {
                this.cboAnmeldungErfasser.SelectedIndex = 0;
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Turns the text in txtPosLagerplatz into a storage place. Numeric input is taken as a
        /// place ID: 0 clears the field, and any other ID is looked up in Cash before the database
        /// is read. Other text is searched as a place name. If that finds nothing, it is searched
        /// again as a wildcard pattern. When more than one place matches, a selection dialog opens.
        /// On success, the field shows the place's Kurzbezeichnung and _aktuelleLagerplatzId takes
        /// its PlatzID. On failure, message 5001 names the input and the field is cleared.
        /// </summary>
        private void pruefenLagerPlatz()
        {
            Lager lagerplatz = null;
            string lagerPlatzEingabe = string.Empty;
            int lagerPlatzId = -1;
            bool isLagerplatzNumber = false;

            lagerPlatzEingabe = txtPosLagerplatz.Text.Trim();
            if (lagerPlatzEingabe == null)
            {
                return;
            }
            if (lagerPlatzEingabe == string.Empty)
            {
                return;
            }

            // IsNumber picks the route, but Convert.ToInt32 can still fail. An example is
            // "99999999999", which is larger than Int32. In that case isLagerplatzNumber becomes
            // false and the input is searched as text in the else branch below.
            isLagerplatzNumber = Tools.IsNumber(lagerPlatzEingabe);
            if (isLagerplatzNumber)
            {
                try
                {
                    lagerPlatzId = Convert.ToInt32(lagerPlatzEingabe);
                    isLagerplatzNumber = true;
                }
                catch
                {
                    lagerPlatzId = -1;
                    isLagerplatzNumber = false;
                }
            }
            else
            {
                lagerPlatzId = -1;
            }

            if (isLagerplatzNumber)
            {
                // ID 0 counts as "no place": the field and the stored ID are reset, and nothing is
                // looked up.
                if (lagerPlatzId == 0)
                {
                    this.txtPosLagerplatz.Text = "";
                    _aktuelleLagerplatzId        = 0;
                    return;
                }

                // A cache hit skips the database read. Only a miss builds a new Lager and reads it
                // by the raw input string.
                lagerplatz = Cash.GetLager(lagerPlatzId);

                if (lagerplatz == null)
                {
                    lagerplatz = new Lager(_dbManager, _tools, _mandantId, _session.aktuellerBeleg.Belegart.LagerplatzSucheSpalte);
                    Cursor.Current = Cursors.WaitCursor;
                    lagerplatz.ReadLagerPlatzID(lagerPlatzEingabe);
                    Cursor.Current = Cursors.Default;

                    DialogResult dr = DialogResult.OK;
                    // Anzahl above 1 means several matches, and the user picks one. With zero or
                    // one match, dr stays OK and no dialog opens.
                    if (lagerplatz.Anzahl > 1)
                    {
                        dr = lagerplatz.OpenAuswahlDialog();
                    }
                    // Cancel clears the field and the ID but does not return. The IsInitialize
                    // checks that follow still decide the final result.
                    if (dr == DialogResult.Cancel)
                    {
                        this.txtPosLagerplatz.Text = "";
                        _aktuelleLagerplatzId = 0;
                        txtPosLagerplatz.Focus();
                    }
                    // Only a place that was initialized is cached. The next numeric entry of the
                    // same ID can then skip the database.
                    if (lagerplatz.IsInitialize)
                    {
                        // LagerPlatz im Cash speichern
                        Cash.SetLager = lagerplatz;
                    }
                }

                // This check runs both for a cache hit and for a fresh read, so an entry from Cash
                // that is not initialized is also rejected with message 5001.
                if (!lagerplatz.IsInitialize)
                {
                    Messages.ZeigeMeldung(5001, lagerPlatzEingabe);
                    this.txtPosLagerplatz.Text = "";
                    _aktuelleLagerplatzId = 0;
                    txtPosLagerplatz.Focus();
                }
            }
            else
            {
                // Text input bypasses Cash, because the lookup there takes a place ID.
                Cursor.Current = Cursors.WaitCursor;
                lagerplatz = new Lager(_dbManager, _tools, _mandantId, _session.aktuellerBeleg.Belegart.LagerplatzSucheSpalte);
                lagerplatz.ReadLager(lagerPlatzEingabe);
                if (lagerplatz.Lagerplaetze.Count == 0)
                {
                    // Runs only when the plain search found no place. Each '*' is replaced by '%',
                    // so input "A1*" is searched again as "A1%".
                    lagerplatz.ReadLager(lagerPlatzEingabe.Replace("*", "%"), null);
                }
                Cursor.Current = Cursors.Default;

                DialogResult dr = DialogResult.OK;
                if (lagerplatz.Anzahl > 1)
                {
                    dr = lagerplatz.OpenAuswahlDialog();
                }
                if (dr == DialogResult.Cancel)
                {
                    this.txtPosLagerplatz.Text = "";
                    _aktuelleLagerplatzId = 0;
                    txtPosLagerplatz.Focus();
                }
                if (lagerplatz.IsInitialize)
                {
                    // LagerPlatz im Cash speichern
                    Cash.SetLager = lagerplatz;
                }
                else
                {
                    Messages.ZeigeMeldung(5001, lagerPlatzEingabe);
                    this.txtPosLagerplatz.Text = "";
                    _aktuelleLagerplatzId = 0;
                    txtPosLagerplatz.Focus();
                }
            }
            // This is the final step for a resolved place. The typed text is replaced by the
            // place's Kurzbezeichnung, and its PlatzID becomes the current place ID.
            if (lagerplatz != null)
            {
                if (lagerplatz.IsInitialize)
                {
                    this.txtPosLagerplatz.Text = lagerplatz.Kurzbezeichnung;
                    _aktuelleLagerplatzId        = lagerplatz.PlatzID;

                    // Passing false disables the place box and its selection button. This applies
                    // only to Sammelbeleg stock movements with Bestandswirkung -1 when pallet mode
                    // is off (see DisableLP).
                    DisableLP(false);
                    // This reads _aktuelleLagerplatzId, so it has to run after the ID is assigned
                    // above.
                    setStatusText2Inventur();

                    prufeLagerKennungFurInventur();
                    prufeLagerKennungFurInventurIvBeleg();
                }
            }
        }

        /// <summary>
        /// Acts only for documents whose type runs OnlineProduktionModus AbBDEBelegtyp. The label
        /// shows the resource position's article number, with ":" and AuspraegungID added when that
        /// ID is not 0, then two spaces and the Matchcode. Example: article "4711", AuspraegungID 3
        /// and Matchcode "M" give "FM-Artikel: 4711:3  M"; with ID 0 the text is "FM-Artikel: 4711
        /// M". With no resource position, the label is cleared. setStatusText calls this last, so
        /// this text replaces any earlier one.
        /// </summary>
        private void setStatusTextFuerOnlineProduktion(){
            if (this._session   == null) { return; }
            if (this._session.aktuellerBeleg == null) { return; }
            if (this._session.aktuellerBeleg.Belegart.OnlineProduktionModus != Enumerations.OnlineProduktionsModus.AbBDEBelegtyp ) { return; }

            if (_session.aktuellerBeleg.ResourcePosition == null)
            {
                this.lblPosStatustext.Text = string.Empty;
                return;
            }

            string txtStatus = string.Empty;
            if (_session.aktuellerBeleg.ResourcePosition.AuspraegungID == 0)
            {
                txtStatus = "FM-Artikel: " + _session.aktuellerBeleg.ResourcePosition.Artikelnummer + "  " + _session.aktuellerBeleg.ResourcePosition.Matchcode;
            }
            else
            {
                txtStatus = "FM-Artikel: " + _session.aktuellerBeleg.ResourcePosition.Artikelnummer + ":" + _session.aktuellerBeleg.ResourcePosition.AuspraegungID.ToString() + "  " + _session.aktuellerBeleg.ResourcePosition.Matchcode;
            }
            this.lblPosStatustext.Text = txtStatus;
        }

        /// <summary>
        /// Acts only for inventory documents. For a current place other than 0, the label shows
        /// message text 5111 followed by the place's Lagerkennung. ID 0 clears the label. On a
        /// cache miss, a new Lager with an empty search column is put into Cash. ReadLagerPlatzID
        /// is then called whether or not the cache held the place, so the Lagerkennung is read
        /// again on every call.
        /// </summary>
        private void setStatusText2Inventur()
        {
            if (_session.aktuellerBeleg.Belegart.IstInventur)
            {
                if (_aktuelleLagerplatzId != 0)
                {
                    string lk = string.Empty;
                    Lager lp = Cash.GetLager(_aktuelleLagerplatzId);
                    if (lp == null)
                    {
                        lp = new Lager(_dbManager, _tools, _mandant.MandantID, string.Empty);
                        Cash.SetLager = lp;
                    }
                    lp.ReadLagerPlatzID(_aktuelleLagerplatzId.ToString());
                    lk = lp.Lagerkennung;
                    this.lblPosStatustext.Text = Messages.MeldungString(5111) + " " + lk;
                }
                else
                {
                    this.lblPosStatustext.Text = "";
                }
            }
        }

        /// <summary>
        /// The order of the calls matters. Each helper writes lblPosStatustext only when its own
        /// conditions hold, so a later helper overwrites an earlier one. The Sollbeleg text and the
        /// Ist text exclude each other, because the Ist and PPS helpers both return for Soll types.
        /// </summary>
        private void setStatusText(){
            setStatusText2Sollbeleg();
            setStatusText2IstBeleg();
            setStatusText2PPS();

            setStatusTextFuerOnlineProduktion();
        }

        /// <summary>
        /// Shows the Soll document's Referenznummer, two spaces, then its Matchcode. In a
        /// Sammelbeleg whose current Soll position points to exactly one reference, only that
        /// reference's number is shown. With zero or several references, the text for the whole
        /// document stays.
        /// </summary>
        private void setStatusText2Sollbeleg()
        {
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg) { return; }

            string txtStatus;

            string sReferenznummer = _session.Sollbeleg.Referenznummer;

            txtStatus = _session.Sollbeleg.Matchcode;

            this.lblPosStatustext.Text = sReferenznummer + "  " + txtStatus;

            if (this._session.aktuellerBeleg.Belegart.IstSammelbeleg && _aktuelleBelegPositionSoll != null)
            {
                if (this._aktuelleBelegPositionSoll.BelPosReferenzListe.Count == 1)
                {
                    sReferenznummer = _aktuelleBelegPositionSoll.BelPosReferenzListe[0].Referenznummer;
                    this.lblPosStatustext.Text = sReferenznummer;
                }
            }
        }

        /// <summary>
        /// Applies only to documents that are neither Soll nor stock movement and whose type has a
        /// receiver with a non-empty account. The label shows the account, two spaces and the
        /// receiver's Matchcode. Example: Kto "10001" with Matchcode "M" gives "10001  M". In every
        /// other case the label is left as it was.
        /// </summary>
        private void setStatusText2IstBeleg()
        {
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)      { return; }
            if (_session.aktuellerBeleg.Belegart.IstLagerbewegung)  { return; }
            if (!_session.aktuellerBeleg.Belegart.MitEmpfaenger)    { return; }
            if (_session.aktuellerBeleg.MdeEmpfaenger == null)      { return; }
            if (_session.aktuellerBeleg.MdeEmpfaenger.Kto == string.Empty) { return; }

            string sKonto;
            string txtStatus;

            sKonto = _session.aktuellerBeleg.MdeEmpfaenger.Kto;
            txtStatus  = _session.aktuellerBeleg.MdeEmpfaenger.Matchcode;

            this.lblPosStatustext.Text = sKonto + "  " + txtStatus;
        }

        /// <summary>
        /// A Form_Farbe of 0 means the default look: blue text on white. Any other value is split
        /// into red, green and blue by Tools.ParseRgb, used as the background and paired with black
        /// text. openAbbrechenForm colours its dialog by the same rule.
        /// </summary>
        private void setMandantFarbe2StatusTex()
        {
            if (_konfigurator.Settings.Form_Farbe == 0)
            {
                this.lblPosStatustext.BackColor = Color.White;
                this.lblPosStatustext.ForeColor = Color.Blue;
            }
            else
            {
                int rvalue, gvalue, bvalue;
                Tools.ParseRgb(_konfigurator.Settings.Form_Farbe, out rvalue, out gvalue, out bvalue);
                this.lblPosStatustext.BackColor = Color.FromArgb(rvalue, gvalue, bvalue);
                this.lblPosStatustext.ForeColor = Color.Black;
            }
        }

        /// <summary>
        /// Applies only when the device is online, and only for PPS documents that are not Soll and
        /// have a FaBelID other than 0. The label's Tag keeps the first text built here. Once Tag
        /// is set, later calls restore the text from Tag without calling GetFertigungsauftrag
        /// again. This method never clears Tag.
        /// </summary>
        private void setStatusText2PPS()
        {
            if (!_konfigurator.Settings.Online)                 { return; }
            if (!_session.aktuellerBeleg.Belegart.IstPPS)       { return; }

            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)  { return; }

            if (_session.aktuellerBeleg.FaBelID == 0)   { return; }

            if (this.lblPosStatustext.Tag != null && this.lblPosStatustext.Tag.ToString() != string.Empty)
            {
                this.lblPosStatustext.Text = this.lblPosStatustext.Tag.ToString();
                return;
            }

            int faAuftragsId = _session.aktuellerBeleg.FaBelID;
            string artikelErzeugnis     = "";
            string matchcodeErzeugnis   = "";
            int artikelArt              = 0;

            decimal menge = 0;
            decimal hergestellt = 0;
            int anzahlFa = 0;

            // The order is fetched through ref parameters, and faAuftragsId starts as FaBelID. If
            // it comes back 0, the label falls back to the FaBelID alone. Otherwise, for example
            // ID 12 with product "E-1", the label becomes "<caption>: 12  E-1".
            _session.aktuellerBeleg.GetFertigungsauftrag(ref faAuftragsId, ref artikelErzeugnis, ref matchcodeErzeugnis, ref artikelArt, ref menge, ref hergestellt, ref anzahlFa);

            string fPPS = Lookup.Column.PPS_FertigungsauftragCaption;
            if (faAuftragsId == 0)
            {
                this.lblPosStatustext.Text = fPPS + ": " + _session.aktuellerBeleg.FaBelID.ToString();
            }
            else
            {
                this.lblPosStatustext.Text = fPPS + ": " + faAuftragsId.ToString() + "  " + artikelErzeugnis;
            }
            
            // This is stored so that the early return above can reuse the text on the next call.
            this.lblPosStatustext.Tag = this.lblPosStatustext.Text;
        }

        /// <summary>
        /// Despite its name, the argument sets Enabled on the place box and its selection button.
        /// The change applies only to Sammelbeleg stock movements with Bestandswirkung -1, which
        /// IsEntnahme treats as a withdrawal, and only when pallet mode is off. For any other
        /// document the call does nothing.
        /// </summary>
        private void DisableLP(bool enabled)
        {
            if (!_session.aktuellerBeleg.Belegart.IstSammelbeleg) { return; }
            if (!_session.aktuellerBeleg.Belegart.IstLagerbewegung) { return; }
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung != -1) { return; }
            if (IsPalettenMode()) { return; }

            this.txtPosLagerplatz.Enabled       = enabled;
            this.btnPosLagerplatzauswahl.Enabled = enabled;
        }

        /// <summary>
        /// This and the helpers that follow test single flags of the current document type. All of
        /// them except IsPalettenMode read _session.aktuellerBeleg without a null check. IsZugang
        /// tests Bestandswirkung 1 and IsEntnahme tests -1, so a value such as 0 counts as neither.
        /// </summary>
        private bool IsLagerBewegung()
        {
            if (_session.aktuellerBeleg.Belegart.IstLagerbewegung) { return true; }
            return false;
        }

        private bool IsSammelBeleg()
        {
            if (_session.aktuellerBeleg.Belegart.IstSammelbeleg) { return true; }
            return false;
        }

        private bool IsLagerUmbuchung()
        {
            return _session.aktuellerBeleg.Belegart.IstLagerUmbuchung;
        }

        private bool IsPalettenMode()
        {
            return _konfigurator.Settings.PalettenMode;
        }

        private bool IsZugang()
        {
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == 1) { return true; }
            return false;
        }

        private bool IsEntnahme()
        {
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1) { return true; }
            return false;
        }

        private bool IsLagerplatzAenderbar()
        {
            if (_session.aktuellerBeleg.Belegart.IstLagerplatzAenderbar) { return true; }
            return false;
        }

        /// <summary>
        /// Moves the focus to the next input. First it tries the quantity box if enabled; if not,
        /// and an article is entered, it tries the online-production button when that and the Neu
        /// button are visible, otherwise the Neu button. The method then goes on to the checks
        /// below, whose Focus calls override that first choice whenever they apply. Example:
        /// quantity is enabled but the place is empty, and the type has no VorschlagLagerplatz, so
        /// the focus ends in the place box. Types with VorschlagLagerplatz never send the focus to
        /// the place box.
        /// </summary>
        private void ArtikelFocused()
        {
            if (this.txtPosMenge.Enabled)
            {
                this.txtPosMenge.Focus();
            }
            else if (!this.txtPosArtikel.Text.Trim().Equals(""))
            {
                if ((btnPosNeu.Visible) && (this.btnPosAufloesenOnlineProduktion.Visible))
                {
                    this.btnPosAufloesenOnlineProduktion.Focus();
                }
                else if (btnPosNeu.Visible)
                {
                    this.btnPosNeu.Focus();
                }
            }

            if (this._session == null || this._session.aktuellerBeleg == null)
            {
                if (this.txtPosLagerplatz.Text.Trim() == string.Empty)
                {
                    this.txtPosLagerplatz.Focus();
                    return;
                }
                if (this.txtPosArtikel.Text.Trim() == string.Empty)
                {
                    this.txtPosArtikel.Focus();
                    return;
                }
                return;
            }

            if (this._session.aktuellerBeleg.Belegart.VorschlagLagerplatz)
            {
                if (this.txtPosArtikel.Text.Trim() == string.Empty) { this.txtPosArtikel.Focus(); return; }
            }
            else
            {
                if (this.txtPosLagerplatz.Text.Trim() == string.Empty) { this.txtPosLagerplatz.Focus(); return; }
                if (this.txtPosArtikel.Text.Trim() == string.Empty) { this.txtPosArtikel.Focus(); return; }
            }
        }

        /// <summary>
        /// Finishing the quantity entry acts like pressing Neu. The EventArgs passed are null, so
        /// btnPosNeu_Click must not read its second argument on this path.
        /// </summary>
        private void Menge2KeyPress()
        {
            btnPosNeu_Click(btnPosNeu, null);
        }

        /// <summary>
        /// Builds a session from the form's database manager, Mandant, document types and tools. It
        /// starts the session with 0 as the first argument, the given document type and Erfasser,
        /// and the machine ID from the configuration. The caller is responsible for storing the
        /// result.
        /// </summary>
        internal Session neueSession(Belegart belegart, string mdeErfasser)
        {
            Session session = new Session(this._dbManager, this._mandant, this._belegarten, _tools);
            session.InitSession(0, belegart, mdeErfasser, this._dbManager.Konfiguration.MachineID);

            return session;
        }

        /// <summary>
        /// Asks for a target place and returns its ID and NVE through the out parameters. The
        /// dialog is prefilled with the place suggested for the document type. It opens again, with
        /// the same suggestion, while any check fails: main place versus target place, a blocked
        /// place, a forbidden location or the pallet place check. Any answer other than OK returns
        /// at once. After acceptance, a place with an NVE other than 0 is refused unless the
        /// document type allows VE in the target form. In that case message 407 is shown, both out
        /// values are reset to 0 and the result is Cancel.
        /// </summary>
        private DialogResult GetZielLagerDialog(out int lagerID, out long nve)
        {
            lagerID = 0;
            nve = 0;

            // This is the current position or, if there is none, the last position of the
            // document. It is read only for the pallet shipping text below.
            BelegPosition this_position = null;
            if (null == _aktuelleBelegPosition)
            {
                if (this._session.aktuellerBeleg.BelPosList.Count > 0)
                {
                    this_position = this._session.aktuellerBeleg.GetBelegPosition(_session.aktuellerBeleg.BelPosList.Count - 1);
                }
                else
                {
                    this_position = null;
                }
            }
            else
            {
                this_position = _aktuelleBelegPosition;
            }

            string lpInit = string.Empty;
            Lager l = new Lager(_dbManager, _tools, _mandantId, _session.aktuellerBeleg.Belegart.LagerplatzSucheSpalte);
            l.LagerplatzVorschlag(this._session.aktuellerBeleg.Belegart, _aktuelleBelegPosition, this.IsPalettenMode());
            lpInit = l.Kurzbezeichnung;

            string palBez = string.Empty;
            string palVsandBez = string.Empty;
            // The shipping text appears only for non-Sammelbeleg documents with _autoSync set, on
            // an Abschreibung position whose pallet is initialized. A non-empty result is prefixed
            // with the VsandartBez label, for example "<label> - X".
            if (!_session.aktuellerBeleg.IstSammelbeleg && this._autoSync && this_position != null)
            {
                if (this_position.Typ == Enumerations.BelegTyp.Abschreibung)
                {
                    if (this_position.Palette != null)
                    {
                        if (this_position.Palette.IsInitialize)
                        {
                            this_position.Palette.GetVersandartBezeichnungByBelPosIdVk(out palBez, out palVsandBez);
                            if(palVsandBez != string.Empty)
                            {
                                palVsandBez = Lookup.LabelTextBox.VsandartBez + " - " + palVsandBez;
                            }
                        }
                    }
                }
            }

            string caption = Lookup.Sonstige.Ziellagerplatz;
            string hauptLP = "";
            string hauptLpText = "";
            // Shows the hint for the article's main place only when the document type asks for it,
            // the document is not a Sammelbeleg and the article is initialized. If the place has
            // no Kurzbezeichnung, a single line such as "Haupt LP: 17" is shown. Otherwise the ID
            // goes into hauptLpText ("Haupt LP:17") and the short name, indented by a tab, goes
            // into hauptLP.
            if (_session.aktuellerBeleg.Belegart.IstArtikelHauptLPInZielLPAnzeigen)
            {
                if (!this._session.aktuellerBeleg.Belegart.IstSammelbeleg)
                {
                    if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.Artikel != null)
                    {
                        if (_aktuelleBelegPosition.Artikel.IsInitialize)
                        {
                            Lager lp = new Lager(_dbManager, _tools, _mandantId, _session.aktuellerBeleg.Belegart.LagerplatzSucheSpalte);
                            lp.ReadLagerPlatzID(_aktuelleBelegPosition.Artikel.HauptlagerplatzID.ToString());
                            string lpHaupt = lp.Kurzbezeichnung;
                            if (string.IsNullOrEmpty(lpHaupt))
                            {
                                hauptLP = "Haupt LP: " + _aktuelleBelegPosition.Artikel.HauptlagerplatzID.ToString();
                            }
                            else
                            {
                                hauptLpText = "Haupt LP:" + _aktuelleBelegPosition.Artikel.HauptlagerplatzID.ToString();
                                hauptLP = "\t  " + lpHaupt;
                            }
                        }
                    }
                }
            }
            

            bool mit_pruefung_neu = false;
            DialogResult dr = DialogResult.None;
            do
            {
                mit_pruefung_neu = false;

                dr = l.OpenLagerEingabeDialog(caption, hauptLP, hauptLpText, palVsandBez, palBez, lpInit);
                if (dr != DialogResult.OK)
                {
                    return dr;
                }

                // The values are taken after each OK, before any check. A rejected place therefore
                // stays in the out values only until the next pass through the dialog.
                lagerID = l.PlatzID;
                nve     = l.NVE;

                bool prufe_fur_haupt_lp_nocheinmal = false;
                // Applies only when the article's main place is set and differs from the chosen
                // place. With NeinBleibtOfen, message 5303 is shown and the dialog opens again.
                // With Nachfragen, message 5304 asks and the dialog opens again only on No. Any
                // other mode except Nein shows 5303 but accepts the place.
                if (this._session.aktuellerBeleg.Belegart.MitHauptlagerGegenZiellagerPruefen != Enumerations.HauptlagerGegenZiellagerPruefen.Nein)
                {
                    if (!this._session.aktuellerBeleg.Belegart.IstSammelbeleg)
                    {
                        if (_aktuelleBelegPosition != null)
                        {
                            int hauptLagerPlatzID = 0;
                            if (_aktuelleBelegPosition.Artikel != null)
                            {
                                if (_aktuelleBelegPosition.Artikel.IsInitialize)
                                {
                                    if (_aktuelleBelegPosition.Artikel.HauptlagerplatzID != 0)
                                    {
                                        hauptLagerPlatzID = _aktuelleBelegPosition.Artikel.HauptlagerplatzID;
                                    }
                                }
                            }
                            if (hauptLagerPlatzID != 0 && hauptLagerPlatzID != l.PlatzID)
                            {
                                if(this._session.aktuellerBeleg.Belegart.MitHauptlagerGegenZiellagerPruefen == Enumerations.HauptlagerGegenZiellagerPruefen.NeinBleibtOfen)
                                {
                                    Messages.ZeigeMeldung(Meldung.s5303);
                                    prufe_fur_haupt_lp_nocheinmal = true;
                                }
                                else if (this._session.aktuellerBeleg.Belegart.MitHauptlagerGegenZiellagerPruefen == Enumerations.HauptlagerGegenZiellagerPruefen.Nachfragen)
                                {
                                    DialogResult drHauptLP = Messages.ZeigeMeldung(Meldung.s5304);
                                    if (drHauptLP == DialogResult.No)
                                    {
                                        prufe_fur_haupt_lp_nocheinmal = true;
                                    }
                                }
                                else
                                {
                                    Messages.ZeigeMeldung(Meldung.s5303);
                                    prufe_fur_haupt_lp_nocheinmal = false;
                                }
                            }
                        }
                    }
                }
                // A blocked place always sends the user back to the dialog.
                if (istLagerGesperrt(lagerID))
                {
                    prufe_fur_haupt_lp_nocheinmal = true;
                }
                // The list of forbidden target locations comes from the document type. It is
                // checked only when it is not an empty string.
                if (this._session.aktuellerBeleg.Belegart.VerboteneZilelLagerorte != string.Empty)
                {
                    if (istLagerortVerboten(this._session.aktuellerBeleg.Belegart.VerboteneZilelLagerorte, lagerID))
                    {
                        prufe_fur_haupt_lp_nocheinmal = true;
                    }
                }
            
                // The pallet place check uses a separate method for Sammelbeleg documents.
                if (this._session.aktuellerBeleg.Belegart.MitPalettenlagerInZiellLagerPruefen != Enumerations.PalettenlagerInZielPruefung.Nein) 
                {
                    if (this._session.aktuellerBeleg.Belegart.IstSammelbeleg)
                    {
                        if (!istPalettenLagerInSammelBelegOK(lagerID))
                        {
                            prufe_fur_haupt_lp_nocheinmal = true;
                        }
                    }
                    else
                    {
                        if (!istPalettenLagerOK(lagerID))
                        {
                            prufe_fur_haupt_lp_nocheinmal = true;
                        }
                    }
                }
                // If any check failed, the loop runs again.
                mit_pruefung_neu = prufe_fur_haupt_lp_nocheinmal;
            } while (mit_pruefung_neu);

            if (!this._session.aktuellerBeleg.Belegart.IstVeInZiellagerplatzFormZulassieg)
            {
                if (l.NVE != 0)
                {
                    Messages.ZeigeMeldung(Meldung.s407);
                    lagerID = 0;
                    nve = 0;
                    dr = DialogResult.Cancel;
                    return dr;
                }
            }
            return dr;
        }

        /// <summary>
        /// Opens the transport form at this form's Location. The target place ID and the transport
        /// unit are copied from the form whatever the result, so the caller must check the returned
        /// DialogResult before using them.
        /// </summary>
        private DialogResult GetTransportDialog(out int zielPlatzId, out string transporteinheit)
        {
            zielPlatzId = 0;
            transporteinheit = "";
            Transport form = new Transport(this._mandantId, _dbManager);
            DialogResult dr = form.OpenTransportDialog(this.Location);
            zielPlatzId = form.ZielLagerplatzID;
            transporteinheit = form.Transporteinheit;
            return dr;
        }

        /// <summary>
        /// Returns true when sValue parses as the named type ("Int16", "Int32", "Int64" or
        /// "Decimal"). A failed parse, including null input, returns false and shows message 5231
        /// with sCaption if mitMeldung is set. Any other type name matches no case, so it returns
        /// false without a message. Examples: ("12", c, "Int16", true) gives true; ("abc", c,
        /// "Int32", true) shows 5231 and gives false. decimal.Parse uses the current culture's
        /// number format.
        /// </summary>
        private bool validateImput(string sValue, string sCaption, string sDatenType, bool mitMeldung)
        {
            bool bolRetValue = true;
            try
            {
                switch (sDatenType)
                {
                    case "Int16": Int16.Parse(sValue); bolRetValue = false; break;
                    case "Int32": Int32.Parse(sValue); bolRetValue = false; break;
                    case "Int64": Int64.Parse(sValue); bolRetValue = false; break;
                    case "Decimal": decimal.Parse(sValue); bolRetValue = false; break;
                }
            }
            catch
            {
                if (mitMeldung)
                {
                    Messages.ZeigeMeldung(Meldung.s5231, sCaption);
                }
                bolRetValue = true;
            }
            return !bolRetValue;
        }

        /// <summary>
        /// Checks the current position and returns false if any check fails. All checks run without
        /// stopping early, so fehlerText can collect several error texts through ref. With no
        /// current position, or for the LIVEUnterschrift and LIVEVeOrganisation position types, it
        /// returns true without checking. The Nachweispflicht quantity check runs only outside
        /// pallet mode. The check that a place is already taken runs only in pallet mode, and only
        /// when the document type includes the LagerplatzBelegt check.
        /// </summary>
        private bool pruefenBelegPos(ref string fehlerText, int positionIndex)
        {
            bool bOk = true;
            string fehlerGes;

            // Log.Line is built up step by step, so that an exception can save how far the checks
            // got. It is cleared after a normal run.
            Log.Line = "if (_aktuelleBelegPosition == null) return ok;";

            try
            {
                if (this._aktuelleBelegPosition == null)
                {
                    return bOk;
                }
                if (this._aktuelleBelegPosition.PosType == Enumerations.StammTyp.LIVEUnterschrift)
                {
                    return bOk;
                }
                if (this._aktuelleBelegPosition.PosType == Enumerations.StammTyp.LIVEVeOrganisation)
                {
                    return bOk; 
                }
               
                Log.Line += "\nif (!this.IsPalettenMode()) ";
                if (!this.IsPalettenMode())
                {
                    Log.Line += "\nif (!_aktuelleBelegPosition.Validiere_Pflicht_BelegPos(ref fehlerText, positionIndex)) ";
                    if(!this._aktuelleBelegPosition.PruefenNachweispflichtMenge(ref fehlerText, positionIndex))
                    {
                        bOk = false;
                    }
                }
                Log.Line += "\nif (!_aktuelleBelegPosition.ValidateLagerPlatzInPos(ref fehlerText, positionIndex)) ";
                if (!this._aktuelleBelegPosition.PruefenLagerPlatzInPos(ref fehlerText, positionIndex))
                {
                   bOk = false; 
                }
                Log.Line += "\nif (!_aktuelleBelegPosition.ValidateLagerPlatzInPosFuerInventur(_session.aktuellerBeleg, ref fehlerText, this._tools)) ";
                if (!this._aktuelleBelegPosition.PruefenLagerPlatzInPosFuerInventur(_session.aktuellerBeleg, ref fehlerText, this._tools))
                {
                    bOk = false;
                }

                Log.Line += "\nif (this.IsPalettenMode()) ";
                if (this.IsPalettenMode())
                {
                    Log.Line += "\nif (_session.aktuellerBeleg.Belegart.Pruefungen.Pruefung(Constanten.Pruefung_LagerPlatzBelegt).Exist) ";
                    if (this._session.aktuellerBeleg.Belegart.Pruefungen.Pruefung(Enumerations.Pruefungen.LagerplatzBelegt).Exist)
                    {
                        Log.Line += "\nif (_aktuelleBelegPosition.IstLagerPlatzBelegt(_aktuelleLagerplatzId, ref fehlerText)) ";
                        if (this._aktuelleBelegPosition.IstLagerPlatzBelegt(_aktuelleLagerplatzId, ref fehlerText))
                        {
                            bOk = false;
                        }
                    }
                }
                Log.Line = "";
            }
            catch (Exception ex)
            {
                bOk = false;
                fehlerText = fehlerText + "\nfrmMain.validateBelegPos() \n" + ex.Message;
                fehlerGes = "frmMain.validateBelegPos() \n" + ex.Message + " \n" + ex.StackTrace + " \n" + Log.Line;
                Log.Save(fehlerGes);
            }
            Log.Line = "";
            return bOk;
        }
         
        /// <summary>
        /// Handles the four answers of the cancel dialog: Yes deletes the document, No discards the
        /// current position, Cancel returns to input, and OK saves the document. Any exception here
        /// is logged and shown to the operator.
        /// </summary>
        private void openAbbrechenForm()
        {
            int iIndex = 0;
            try
            {
                frmAbbrechen2 form = new frmAbbrechen2();
                // This follows the same colour rule as the status label: 0 keeps the dialog's
                // default background.
                if (_dbManager.Konfiguration.Settings.Form_Farbe != 0)
                {
                    int rvalue;
                    int gvalue;
                    int bvalue;
                    Tools.ParseRgb(_dbManager.Konfiguration.Settings.Form_Farbe, out rvalue, out gvalue, out bvalue);
                    form.BackColor = Color.FromArgb(rvalue, gvalue, bvalue);
                }

                form.ShowDialog();

                // Lets the screen repaint after the dialog closes, before the longer work that
                // follows.
                Application.DoEvents();

                if (form.DialogResult == DialogResult.Yes)
                {
                    ((Component)form).Dispose();
                    Cursor.Current = Cursors.WaitCursor;
                    // If the document could not be removed, the method returns and the current
                    // screen stays open.
                    bool bolIstBelegGeloescht = _session.EntferneAktuellerBeleg();
                    Cursor.Current = Cursors.Default;
                    if (!bolIstBelegGeloescht)
                    {
                        return;
                    }
                    else
                    {
                        zeige_Hauptbildschirm();
                        return;
                    }
                }
                else if (form.DialogResult == DialogResult.No)
                {
                    _istPositionAutoInitCancel = true;
                    if (_aktuelleBelegPosition != null)
                    {
                        // These two position types decide which online Kommissionierung controls
                        // appear next: the save control for LIVEUnterschrift, and the VE-end
                        // control for LIVEVeOrganisation.
                        if (_aktuelleBelegPosition.PosType == Enumerations.StammTyp.LIVEUnterschrift)
                        {
                            _showControllOnlineKommissionierung = Enumerations.ShowControllOnlineKommissionierung.ShowSpeichern;
                        }
                        else if (_aktuelleBelegPosition.PosType == Enumerations.StammTyp.LIVEVeOrganisation)
                        {
                            _showControllOnlineKommissionierung = Enumerations.ShowControllOnlineKommissionierung.ShowVEEnde;
                        }
                    }

                    ((Component)form).Dispose();
                    Cursor.Current = Cursors.WaitCursor;

                    // Runs only online for Soll documents set to PositionImmerSperren. It releases
                    // the lock on the referenced Soll position. The position is identified by the
                    // Soll document's machine, session and document ID, together with the position
                    // and sub-position IDs.
                    if (_dbManager.Konfiguration.Settings.Online)
                    {
                        if (this._session.aktuellerBeleg.Belegart.IstSollBeleg)
                        {
                            if (this._session.aktuellerBeleg.Belegart.SollbelegSperrModus == Enumerations.SollbelegSperrArt.PositionImmerSperren)
                            {
                                if (this._aktuelleBelegPosition != null)
                                {
                                    if (this._aktuelleBelegPosition.ReferenzBelegPositionSoll != null)
                                    {
                                        this._session.Sollbeleg.PositionEntschperren(_konfigurator.MachineID,
                                                                                     _mandant.MandantID,
                                                                                     this._session.Sollbeleg.MachineID,
                                                                                     this._session.Sollbeleg.SessionID,
                                                                                     this._session.Sollbeleg.MdeBelID,
                                                                                     this._aktuelleBelegPosition.ReferenzBelegPositionSoll.MdeBelPosID,
                                                                                     this._aktuelleBelegPosition.ReferenzBelegPositionSoll.MdeBelPosStID);
                                    }
                                }
                            }
                        }
                    }

                    // In Scan2Go mode the live position is deleted first. When the device is
                    // online, the queued SQL is sent immediately.
                    if (_session.aktuellerBeleg.Belegart.ScanModus == (int)Enumerations.ScanModus.Scan2Go)
                    {
                        if (_aktuelleBelegPosition != null)
                        {
                            _aktuelleBelegPosition.DeleteLiveBelegPosition();
                            if (this._dbManager.Konfiguration.Settings.Online)
                            {
                                Cursor.Current = Cursors.WaitCursor;
                                this._dbManager.SendSql();
                                Cursor.Current = Cursors.Default;
                            }
                        }
                    }

                    if (this._aktuelleBelegPosition != null)
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        // The index is saved before the position is removed, so that the preceding
                        // position (iIndex - 1) can be shown afterwards.
                        iIndex = this._aktuelleBelegPosition.Index;

                        this._session.aktuellerBeleg.DeleteBelegPositionen(this._aktuelleBelegPosition.Index);
                        this._aktuelleBelegPosition = null;
                        // In Scan2Go, the queued SQL is sent once more after the local delete.
                        if (this._session.aktuellerBeleg.Belegart.ScanModus == (int)Enumerations.ScanModus.Scan2Go)
                        {
                            this._dbManager.SendSql();
                        }
                        Cursor.Current = Cursors.Default;
                    }
                    Cursor.Current = Cursors.Default;


                    // The flag was set at the start of the No branch, so an empty position form is
                    // shown here.
                    if (this._istPositionAutoInitCancel)
                    {
                        this.showTab2BelegPos(null);
                    }
                    else if (!this._istPositionAutoInitCancel && this._session.aktuellerBeleg.BelPosList.Count > 0)
                    {
                        if (this._aktuelleBelegPosition == null)
                        {
                            if (iIndex > 0)
                            {
                                this._aktuelleBelegPosition = this._session.aktuellerBeleg.BelPosList[iIndex - 1];
                                this.showTab2BelegPos(this._aktuelleBelegPosition);

                            }
                            else
                            {
                                this.showTab2BelegPos(null);
                            }
                        }
                        else
                        {
                            if (iIndex > 0)
                            {
                                this._aktuelleBelegPosition = this._session.aktuellerBeleg.BelPosList[iIndex - 1];
                                this.showTab2BelegPos(this._aktuelleBelegPosition);
                            }
                            else
                            {
                                this.showTab2BelegPos(null);
                            }
                        }
                    }
                    else
                    {
                        this.showTab2BelegPos(null);
                    }
                    return;
                }
                else if (form.DialogResult == DialogResult.Cancel)
                {
                    ((Component)form).Dispose();
                    // Cancel returns to the first empty field. The place box comes first, but only
                    // for inventory. Next comes the article box, then the quantity box when it is
                    // empty or "0".
                    if (this.txtPosLagerplatz.Text.Equals("") && this._session.aktuellerBeleg.Belegart.IstInventur)
                    {
                        this.txtPosLagerplatz.Focus();
                    }
                    else if (this.txtPosArtikel.Text.Equals(""))
                    {
                        this.txtPosArtikel.Focus();
                    }
                    else if (this.txtPosMenge.Text.Equals("") || this.txtPosMenge.Text.Equals("0"))
                    {
                        this.txtPosMenge.Focus();
                    }
                    return;
                }
                else if (form.DialogResult == DialogResult.OK)
                {
                    ((Component)form).Dispose();
                    // These checks run only when there is a current position. Without one, the
                    // method goes straight to the save confirmation.
                    if (this._aktuelleBelegPosition != null)
                    {
                        if (this.txtPosMenge.Enabled)
                        {
                            // If the quantity box is still open and the details form reports true,
                            // saving stops with message 5232.
                            if (this._aktuelleBelegPosition.ShowDetailsForm())
                            {
                                Messages.ZeigeMeldung(Meldung.s5232);
                                this.txtPosMenge.Focus();
                                return;
                            }
                        }

                        // Positions without a confirmed quantity are removed. If any were removed,
                        // the last remaining position becomes current; if none remain, the current
                        // position is set to null.
                        bool bolIstBelGeloescht = this._session.aktuellerBeleg.DeletePositionMitNichtBestatigteMenge();
                        if (bolIstBelGeloescht && this._session.aktuellerBeleg.BelPosList.Count > 0)
                        {
                            this._aktuelleBelegPosition = this._session.aktuellerBeleg.BelPosList[this._session.aktuellerBeleg.BelPosList.Count - 1];
                            this.showTab2BelegPos(this._aktuelleBelegPosition);
                        }
                        else if (bolIstBelGeloescht && this._session.aktuellerBeleg.BelPosList.Count == 0)
                        {
                            this._aktuelleBelegPosition = null;
                        }

                        // The checks run in this order: a quantity was entered, no zero quantity
                        // is left in the document, and a place was entered. Each failure returns
                        // to the matching box.
                        if (this.istMengeZuPositionEingegeben() == false)
                        {
                            Messages.ZeigeMeldung(Meldung.s5230);
                            this.txtPosMenge.Text = "";
                            this.txtPosMenge.Focus();
                            return;
                        }
                        if (this.istNullMengeInBelegExist())
                        {
                            return;
                        }
                        if (this.istLagerplatzZuPositionEingegeben() == false)
                        {
                            Messages.ZeigeMeldung(Meldung.s5012);
                            this.txtPosLagerplatz.Text = "";
                            this.txtPosLagerplatz.Focus();
                            return;
                        }

                        // A quantity that is still typed in the open box blocks saving.
                        if (this.txtPosMenge.Enabled && this.txtPosMenge.Text != string.Empty && this.txtPosMenge.Text != "0")
                        {
                            Messages.ZeigeMeldung(Meldung.s5232);
                            this.txtPosMenge.Focus();
                            return;
                        }
                    }
                    // Only a Yes to the confirmation message 5079 goes on to save.
                    if (Messages.ZeigeMeldung(Meldung.s5079) != DialogResult.Yes) { return; }

                    // After a successful save, the main screen is shown first. Signatures are sent
                    // afterwards, and only when the device is online.
                    if (speichere_Beleg(null, null))
                    {
                        zeige_Hauptbildschirm();

                        Application.DoEvents();

                        if (this._konfigurator.Settings.Online)
                        {
                            Cursor.Current = Cursors.WaitCursor;
                            this.sendUnterschriften();
                            Cursor.Current = Cursors.Default;
                        }
                    }
                    return;
                }
            }
            catch (Exception ex)
            {
                // Resets the cursor, logs the error with its stack trace, and shows the message to
                // the operator.
                Cursor.Current = Cursors.Default;
                Log.Save("frmMain.openAbbrechenForm() \n" + ex.Message + " \n" + ex.StackTrace);
                MessageBox.Show("frmMain.openAbbrechenForm() \n" + ex.Message);
            }
        }

        
    }
}
