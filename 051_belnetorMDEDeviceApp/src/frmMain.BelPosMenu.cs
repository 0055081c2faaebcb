/*
 * Runs the menus and buttons of the position entry screen for the current document in _session.
 * These cover keeping the last position, cancelling, browsing, stock, batch, serial number, price
 * and EAN dialogs, settings, and production booking. Most handlers read the document type
 * (Belegart) of _session.aktuellerBeleg. They then choose between the entered position
 * _aktuelleBelegPosition and the target-document position _aktuelleBelegPositionSoll. The two
 * popup handlers recompute which menu items are enabled each time a menu opens, so item state
 * reflects that moment only. A scanned load-carrier code is looked up in the database, turned into
 * an online-picking position and passed on to the new-position button handler.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Net;
using System.Net.Sockets;
using System.Diagnostics;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using Microsoft.WindowsCE.Forms;

namespace belnetor.MDE.Device.App
{
  partial class frmMain
  {
  /// <summary>
  /// Position beibehalten: aktuellen Beleg speichern und die letzte Position in einen neuen Beleg übernehmen
  /// </summary>
    private void positionBeibehaltenUndBelegSpeichern()
    {
      if (_session == null)
        return;
      if (_session.aktuellerBeleg == null)
        return;
      // Only ordinary (non-target) documents whose type has keep-position mode 3 and at least one
      // position reach the save-and-carry-over logic; every other case returns silently.
      if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
        return;
      if (_session.aktuellerBeleg.Belegart.PositionBeibehaltenModus != 3)
        return;
      if (_session.aktuellerBeleg.BelPosList.Count == 0)
        return;
      try
      {
        // The recipient and the last position are read before saving, because after NeuerBeleg the
        // code treats _session.aktuellerBeleg as the new document.
        string empfaenger = _session.aktuellerBeleg.Empfaenger;
        int anzahlPositionen = _session.aktuellerBeleg.BelPosList.Count;
        BelegPosition letztePos = _session.aktuellerBeleg.BelPosList[anzahlPositionen - 1];
        // The header values of the current document are copied into a separate Beleg before Save,
        // so they can be applied to the new document afterwards.
        Beleg belegKopie = new Beleg(_session, _dbManager, _session.Mandant, _session.BelegArten, _mdeGeraet);
        _session.CopyValues(belegKopie, _session.aktuellerBeleg);
        _session.Save(null);
        // In online mode the saved data is sent right away, together with any signatures, under a
        // wait cursor.
        if (_dbManager.Konfiguration.Settings.Online)
        {
          Cursor.Current = Cursors.WaitCursor;
          _dbManager.SendSql();
          sendUnterschriften();
          Cursor.Current = Cursors.Default;
        }
        // neuen Beleg anlegen und die Werte des gespeicherten Belegs übernehmen
        _session.NeuerBeleg(0, empfaenger, _mdeGeraet);
        _session.CopyValues(_session.aktuellerBeleg, belegKopie);
        // The carried-over position is linked to the new document's ID, and its own position ID is
        // cleared so it no longer carries the ID from the saved document.
        letztePos.MdeBelID = _session.aktuellerBeleg.MdeBelID;
        letztePos.MdeBelPosID = 0;
        _session.aktuellerBeleg.BelPosList.Add(letztePos);
        _aktuelleBelegPosition = letztePos;
        _aktuelleBelegPosition.ParentBeleg = _session.aktuellerBeleg;
        // Both quantities are reset to zero, so the user must enter a fresh quantity for the
        // carried-over article in the focused quantity box.
        _aktuelleBelegPosition.Menge = 0;
        _aktuelleBelegPosition.MengeBasis = 0;
        showTab2BelegPos(_aktuelleBelegPosition);
        txtPosMenge.Focus();
        txtPosMenge.SelectAll();
      }
      catch (Exception ex)
      {
        // Any failure is both shown to the user and logged with its stack trace, under the method
        // name.
        MessageBox.Show("positionBeibehaltenUndBelegSpeichern" + "\n" + ex.Message);
        Log.Save("positionBeibehaltenUndBelegSpeichern" + "\n" + ex.Message + "\n" + ex.StackTrace);
      }
    }

  /// <summary>
  /// Position beibehalten: neue Position mit Artikel, Referenzgewicht und Chargen der letzten Position erzeugen
  /// </summary>
    private void positionBeibehaltenBeiPositionErfassen()
    {
      if (_session == null)
        return;
      if (_session.aktuellerBeleg == null)
        return;
      if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
        return;
      // Mode 2 keeps the last position's article in the same document by starting a new position,
      // instead of saving the document as mode 3 does.
      if (_session.aktuellerBeleg.Belegart.PositionBeibehaltenModus != 2)
        return;
      if (_session.aktuellerBeleg.BelPosList.Count == 0)
        return;
      try
      {
        // Palette mode is switched off before the IstPositionNichtBeibehalten check, so it stays
        // off even when that check ends the method early.
        _konfigurator.Settings.PalettenMode = false;
        int anzahlPositionen = _session.aktuellerBeleg.BelPosList.Count;
        BelegPosition letztePos = _session.aktuellerBeleg.BelPosList[anzahlPositionen - 1];
        if (letztePos.IstPositionNichtBeibehalten)
          return;
        Palette palette = new Palette(_mandant, _dbManager, _tools, _session);
        // A fresh Palette and NVEParser are handed over, so the new position takes the last
        // position's article and article number and nothing from any earlier palette scan.
        erzeugeBelegPosition(letztePos.Artikel, palette, null, new NVEParser(), letztePos.Artikelnummer);
        _aktuelleBelegPosition.Referenzgewicht = letztePos.Referenzgewicht;
        // Every batch of the last position is added to the first reference of the new position,
        // with zero quantities, no date and released status. For example, two batches "A" and "B"
        // give two batch entries there.
        List<Structurs.PositionCharge> chargen = letztePos.ChargenListe;
        for (int i = 0; i < chargen.Count; i++)
        {
          _aktuelleBelegPosition.BelPosReferenzListe[0].AddBelPosRefCh(0, 0, chargen[i].Charge, 0, default(DateTime), Enumerations.FreigabeStatus.Freigegeben, 0, true);
        }
        txtPosMenge.Focus();
        txtPosMenge.SelectAll();
      }
      catch (Exception ex)
      {
        MessageBox.Show("positionBeibehalten" + "\n " + ex.Message);
        Log.Save("positionBeibehalten" + "\n" + ex.Message + "\n" + ex.StackTrace);
      }
    }

  /// <summary>
  /// Position abbrechen
  /// </summary>
    private void btnPosAbbrechen_Click(object sender, EventArgs e)
    {
      // The normal cursor is restored and the position panel is enabled first, so the screen is
      // usable even if later steps fail.
      Cursor.Current = Cursors.Default;
      enablePanelBelegPosition();
      try
      {
        // Without an active position, any half-typed article number is cleared.
        if (_aktuelleBelegPosition == null)
          txtPosArtikel.Text = string.Empty;
        Cursor.Current = Cursors.WaitCursor;
        // leeren Beleg entfernen und zum Hauptbildschirm wechseln
        if (_session.EntferneLeerBeleg())
        {
          Cursor.Current = Cursors.Default;
          Application.DoEvents();
          zeige_Hauptbildschirm();
          return;
        }
        Cursor.Current = Cursors.Default;
        Application.DoEvents();
        // Otherwise the cancel dialog opens. Afterwards the quantity box gets focus again if the
        // details form was shown, or if it already holds a quantity other than empty or "0".
        openAbbrechenForm();
        if (_aktuelleBelegPosition != null)
        {
          if (txtPosMenge.Enabled && _aktuelleBelegPosition.ShowDetailsForm())
          {
            txtPosMenge.Focus();
          }
          else if (txtPosMenge.Enabled && txtPosMenge.Text != string.Empty && txtPosMenge.Text != "0")
          {
            txtPosMenge.Focus();
          }
        }
      }
      catch (Exception ex)
      {
        // Errors here are only logged and never shown to the user.
        Log.Save("btnPosAbbrechen_Click" + "\n" + ex.Message + "\n" + ex.StackTrace);
      }
    }

  /// <summary>
  /// Menü Belegdetails
  /// </summary>
    private void BelPosBelegdetails_Click(object sender, EventArgs e)
    {
      if (_session.aktuellerBeleg == null)
        return;
      _session.aktuellerBeleg.OpenBelegdetailsForm();
    }

  /// <summary>
  /// Menü Sollbelegdetails
  /// </summary>
    private void BelPosSollbelegDetails_Click(object sender, EventArgs e)
    {
      if (_session.Sollbeleg == null)
        return;
      _session.Sollbeleg.OpenBelegdetailsForm();
    }

  /// <summary>
  /// Menü Belegmemo
  /// </summary>
    private void BelPosMemo_Click(object sender, EventArgs e)
    {
      if (_session.aktuellerBeleg == null)
        return;
      _session.aktuellerBeleg.OpenMemoDialog();
    }

  /// <summary>
  /// liefert das fokussierte Steuerelement im Positionspanel
  /// </summary>
    private Control GetFocusedElement()
    {
      Control fokusElement = null;
      foreach (Control control in panelBelegPosition.Controls)
      {
        if (control.Focused)
          fokusElement = control;
      }
      return fokusElement;
    }

  /// <summary>
  /// Menü Blättern
  /// </summary>
    private void BelPosMenuBlattern_Click(object sender, EventArgs e)
    {
      try
      {
        // The focused control is remembered before focus moves to the cancel button, so it can be
        // restored when no empty field takes priority.
        Control fokusElement = GetFocusedElement();
        btnPosAbbrechen.Focus();
        // The browse index is compared before and after the browse form. If neither a target
        // document nor direct production mode 2 applies, no form opens and both values match.
        int blatternIndexVorher = _session.aktuellerBeleg.BlatternIndex;
        if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
          openFormBlatternPos2SollBelPos();
        else if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 2)
          openFormBlatternPos2DirektProduktion();
        int blatternIndexNachher = _session.aktuellerBeleg.BlatternIndex;
        // leere, automatisch angelegte Position beim Blättern entfernen
        if (_session.aktuellerBeleg.Belegart.IstSollBeleg
          && _session.aktuellerBeleg.Belegart.IstPositionAutoInit
          && blatternIndexVorher != blatternIndexNachher
          && _aktuelleBelegPosition != null
          && _aktuelleBelegPosition.Menge == 0)
        {
          _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
          _aktuelleBelegPosition = null;
          showTab2BelegPos(null);
        }
        // Focus goes to the first field that still needs input: storage place (inventory only),
        // then article, then a quantity that is empty or "0". Otherwise the control focused before
        // browsing gets it back.
        if (txtPosLagerplatz.Text.Equals("") && _session.aktuellerBeleg.Belegart.IstInventur)
          txtPosLagerplatz.Focus();
        else if (txtPosArtikel.Text.Equals(""))
          txtPosArtikel.Focus();
        else if (txtPosMenge.Text.Equals("") || txtPosMenge.Text.Equals("0"))
          txtPosMenge.Focus();
        else if (fokusElement != null)
          fokusElement.Focus();
        // After browsing, a new position is started automatically for the suggested target
        // position.
        if (_session.aktuellerBeleg.Belegart.IstSollBeleg && _session.aktuellerBeleg.Belegart.IstPositionAutoInit)
          positionAutoInitZuVorgeschlageneSollPosition(ref _aktuelleBelegPosition);
      }
      catch (Exception ex)
      {
        // Errors are only logged; the cursor is reset in case a wait cursor was left on.
        Cursor.Current = Cursors.Default;
        string msg = "frmmain.BelPosMenuBlattern_Click " + ex.Message + "\n Exception.StackTrace-" + ex.StackTrace;
        Log.Save(msg);
      }
    }

  /// <summary>
  /// Menü Popup
  /// </summary>
    private void BelPosMenu_Popup(object sender, EventArgs e)
    {
      // Opening the menu while a position is being entered sets _menge_validating_Cancel.
      if (_aktuelleBelegPosition != null)
        this._menge_validating_Cancel = true;

      if (_aktuelleBelegPosition == null)
        this.BelPosMenuLagerBestand.Enabled = false;
      else
        this.BelPosMenuLagerBestand.Enabled = true;

      // Save in the menu follows the visibility and enabled state of the save button on the
      // screen.
      if (btnPosBelegSpeichern.Visible && btnPosBelegSpeichern.Enabled)
        this.BelPosMenuSpeichern.Enabled = true;
      else
        this.BelPosMenuSpeichern.Enabled = false;

      // Save stays available even with the button unavailable when the document type uses online
      // picking (mode above 0) with auto-created positions.
      if (!this.BelPosMenuSpeichern.Enabled
        && _session.aktuellerBeleg.Belegart.OnlineKommissionierungModus > 0
        && _session.aktuellerBeleg.Belegart.IstPositionAutoInit)
        this.BelPosMenuSpeichern.Enabled = true;
    }
    
  /// <summary>
  /// Menü Lagerbestand 
  /// Lagerbestand anzeigen für die aktuelle Position
  /// </summary>   
    private void BelPosMenuLagerBestand_Click(object sender, EventArgs e)
    {
      BelegPosition pos = null;
      try
      {
        // For target documents the entered position is preferred, and the selected target position
        // is used when nothing is being entered. For other documents only the entered position is
        // used, which can be null.
        if (this._session.aktuellerBeleg.Belegart.IstSollBeleg == true)
        {
          if (this._aktuelleBelegPosition == null)
          {
            pos = this._aktuelleBelegPositionSoll;
          }
          else
          {
            pos = this._aktuelleBelegPosition;
          }
        }
        else
        {
          pos = this._aktuelleBelegPosition;
        }
        // Bestandanzeige    
        showArtikelBestandDialog(pos);
      }
      catch (Exception ex)
      {
        MessageBox.Show("BelPosMenuLagerBestand_Click" + "\n" + ex.Message, "belnetor MDE");
      }
    }

  /// <summary>
  /// menü aktuelles Mhd
  /// </summary>    
    private void BelPosMenuAltestesMHD_Click(object sender, EventArgs e)
    {
      BelegPosition pos = null;
      try
      {
        // Position choice works as in the stock menu, except that a null position ends the method
        // here.
        if (this._session.aktuellerBeleg.Belegart.IstSollBeleg == true)
        {
          if (this._aktuelleBelegPosition == null)
          {
            pos = this._aktuelleBelegPositionSoll;
          }
          else
          {
            pos = this._aktuelleBelegPosition;
          }
        }
        else
          if (this._session.aktuellerBeleg.Belegart.IstSollBeleg == false)
          {
            pos = this._aktuelleBelegPosition;
          }
        if (pos == null)
          return;
        // Artikel initialisieren wenn noch nicht geschehen
        bool artikelInit = false;
        if (pos.Artikel == null)
        {
          pos.Artikel = new Artikel(_dbManager, _tools, _mandantId, false);
          artikelInit = true;
        }
        else
          if (pos.Artikel.IsInitialize == false)
            artikelInit = true;
        if (artikelInit)
        {
          Cursor.Current = Cursors.WaitCursor;
          pos.Artikel.ReadArtikelKHKByArtikelNummer(pos.Artikelnummer);
          Cursor.Current = Cursors.Default;
        }
        if (!pos.Artikel.IsInitialize)
          return;
        // Prüfung auf Chargenpflicht vor der Verarbeitung
        if (pos.Artikel.Chargenpflicht == 0)
        {
          Messages.ZeigeMeldung(5132, pos.Artikel.Artikelnummer);
          return;
        }
        // The batch remaining-shelf-life data is prepared before either dialog opens. The document
        // type's setting then picks the article-batch stock dialog (non-zero) or the plain batch
        // stock dialog.
        initPositionArtikelChargeRestlaufzeit(pos);
        if (this._session.aktuellerBeleg.Belegart.IstLagerBestandAnzeigeDialog != 0)
        {
          showArtikelChargeBestandDialog(pos);
        }
        else
        {
          showChargeBestandDialog(pos.Artikel);
        }
      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message);
      }
    }

  /// <summary>
  /// Menü Seriennummern
  /// </summary>
    private void BelPosMenuSeriennummern_Click(object sender, EventArgs e)
    {
      // Nothing happens without a position or with an empty article number.
      if (this._aktuelleBelegPosition == null)
        return;
      if (this._aktuelleBelegPosition.Artikelnummer == "")
        return;
      try
      {
        // The serial-number stock is queried only when all four conditions hold: online, stock
        // check enabled, evidence type 3 and a stock effect of 0 or -1. The serial-number form
        // opens in every case that gets this far.
        if ((_dbManager.Konfiguration.Settings.Online == true)
          && (this._session.aktuellerBeleg.Belegart.IstLagerbestandPruefen > 0)
          && (this._aktuelleBelegPosition.Nachweispflicht == 3))
        {
          if ((this._session.aktuellerBeleg.Belegart.Bestandswirkung == 0) || (this._session.aktuellerBeleg.Belegart.Bestandswirkung == -1))
          {
            getArtikelLagerBestandSeriennummer2(this._aktuelleBelegPosition.Artikel);
          }
        }
        _aktuelleBelegPosition.OpenBelegpositionSeriennummerForm();
      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message);
      }
    }

  /// <summary>
  /// Menü Chargen
  /// </summary>
    private void BelPosMenuChargen_Click(object sender, EventArgs e)
    {
      // Same preconditions as the serial-number menu; the batch form is opened without any stock
      // query.
      if (this._aktuelleBelegPosition == null)
        return;
      if (this._aktuelleBelegPosition.Artikelnummer == "")
        return;
      try
      {
        _aktuelleBelegPosition.OpenBelegpositionChargeForm();
      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message);
      }
    }

  /// <summary>
  /// Menü VK-Preise
  /// </summary>
    private void BelPosMenuVKPreise_Click(object sender, EventArgs e)
    {
      if (this._aktuelleBelegPosition == null)
        return;
      if (_aktuelleBelegPosition.Artikelnummer == string.Empty || _aktuelleBelegPosition.Artikelnummer == null)
        return;
      // The status text is saved here and restored after the price query, on both success and
      // failure.
      string saveStr = lblPosStatustext.Text;

      // With automatic network handling, an already open connection is closed first, so the query
      // always runs on a newly opened one. If opening fails, the method returns before any query.
      if (_konfigurator.NetworkConnection.AutoNetworkConnection && _engine.IsNetworkConnectionOpen())
        _engine.CloseNetworkConnection();
      if (!_engine.OpenNetworkConnection())        
        return;

      try
      {
        Cursor.Current = Cursors.WaitCursor;
        Structurs.ArtikelVKEinzelpreis vkPreise = new Structurs.ArtikelVKEinzelpreis();
        Structurs.ArtikelVKRabattsatz vkRabatt = new Structurs.ArtikelVKRabattsatz();
        vkRabatt.Rabattsatz = 0;
        vkPreise = _aktuelleBelegPosition.VKPreisAnfordern();
        vkRabatt = _aktuelleBelegPosition.VKRabattsatzAnfordern();
        // The fetched discount rate is rounded to two decimals. For example, 3.456 becomes 3.46
        // before the dialog shows it and before the comparison below.
        vkRabatt.Rabattsatz = Math.Round(vkRabatt.Rabattsatz, 2);
        Cursor.Current = Cursors.Default;
        var dialogResult = _aktuelleBelegPosition.OpenBelegpositionVKPreise(this.Location, vkPreise, vkRabatt);
        // After OK, the price counts as manual if either the fetched unit price or the rounded
        // discount differs from the value now in the position.
        if (dialogResult == DialogResult.OK )
        {
          if (vkPreise.Einzelpreis != this._aktuelleBelegPosition.Einzelpreis)
            this._aktuelleBelegPosition.IstEinzelpreisManuell = true;
          if (vkRabatt.Rabattsatz != this._aktuelleBelegPosition.Rabatt)
            this._aktuelleBelegPosition.IstEinzelpreisManuell = true;
        }
      }
      catch (WebException we)
      {
        Cursor.Current = Cursors.Default;
        lblPosStatustext.Text = saveStr;

        // Web errors go through the separator conversion and are shown as message 5103; automatic
        // sync is then switched off.
        string msg = we.Message.ToString();
        msg = Tools.ChangeKHKSeparotorSymbol(msg);
        Messages.ZeigeMeldung(5103, msg);

        this._autoSync = false;
      }
      catch (Exception ex)
      {
        Cursor.Current = Cursors.Default;
        lblPosStatustext.Text = saveStr;
        System.Windows.Forms.MessageBox.Show(ex.Message,                                             "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
      }
      // Status text and connection are reset after the try block. This runs after success and
      // after either caught error, but not after the early return when opening failed.
      lblPosStatustext.Text = saveStr;
      _engine.CloseNetworkConnection();
    }

  /// <summary>
  /// Menü Sollbeleg-Position
  /// </summary>
    private void BelPosMenuSollpositionErsetzen_Click(object sender, EventArgs e)
    {
      if (_session == null)
        return;
      if (_session.Sollbeleg == null)
        return;

      // Replacement works on the selected target position. The target tab is then refilled with
      // null as its argument.
      if (_aktuelleBelegPositionSoll == null)
        return;
      _session.Sollbeleg.PositionErsetzen(_aktuelleBelegPositionSoll);
      fillBelPosTab2SollBeleg(null);
    }

  /// <summary>
  /// Menü Artikel-EAN-Anlegen
  /// </summary>
    private void BelPosMenuEanAnlegen_Click(object sender, EventArgs e)
    {
      string neueEan = string.Empty;
      // For target documents the EAN is added to the selected target position's article, otherwise
      // to the entered position's article. A missing position or article ends the method.
      if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
      {
        if (_aktuelleBelegPositionSoll == null)
          return;
        if (_aktuelleBelegPositionSoll.Artikel == null)
          return;
        neueEan = _aktuelleBelegPositionSoll.Artikel.OpenForm2EanAnlegen();
        speichernNeueArtikelEan(neueEan, _aktuelleBelegPositionSoll);
      }
      else
      {
        if (_aktuelleBelegPosition == null)
          return;
        if (_aktuelleBelegPosition.Artikel == null)
          return;
        neueEan = _aktuelleBelegPosition.Artikel.OpenForm2EanAnlegen();
        speichernNeueArtikelEan(neueEan, _aktuelleBelegPosition);
      }
    }

  /// <summary>
  /// Menü Positionen Popup
  /// </summary>
    private void BelPosMenuPosition_Popup(object sender, System.EventArgs e)
    {
      // Like the main menu popup, this sets _menge_validating_Cancel while a position is entered,
      // then rebuilds every item's enabled state from scratch.
      if (_aktuelleBelegPosition != null)
        this._menge_validating_Cancel = true;

      BelegPosition pos = null;
      if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
      {
        if (this._aktuelleBelegPosition == null)
        {
          pos = this._aktuelleBelegPositionSoll;
        }
        else
        {
          pos = this._aktuelleBelegPosition;
        }
      }
      else if (_session.aktuellerBeleg.Belegart.IstSollBeleg == false)
      {
        pos = this._aktuelleBelegPosition;
      }
      if (pos == null)
      {
        this.BelPosMenuLagerBestand.Enabled = false;
        this.BelPosMenuAltestesMHD.Enabled = false;
      }
      else
      {
        this.BelPosMenuLagerBestand.Enabled = true;
        this.BelPosMenuAltestesMHD.Enabled = true;
      }
      // Serial and batch items are also enabled when the article is not loaded yet. Only a loaded
      // article limits them to positions that actually need serial evidence or batch tracking.
      this.BelPosMenuSeriennummern.Enabled = false;
      this.BelPosMenuChargen.Enabled = false;
      if (_aktuelleBelegPosition != null)
      {
        if (_aktuelleBelegPosition.Artikel == null)
        {
          this.BelPosMenuSeriennummern.Enabled = true;
          this.BelPosMenuChargen.Enabled = true;
        }
        else if (!_aktuelleBelegPosition.Artikel.IsInitialize)
        {
          this.BelPosMenuSeriennummern.Enabled = true;
          this.BelPosMenuChargen.Enabled = true;
        }
        else
        {
          if (_aktuelleBelegPosition.Nachweispflicht != 0)
            this.BelPosMenuSeriennummern.Enabled = true;
          if (_aktuelleBelegPosition.Chargenpflicht != 0)
            this.BelPosMenuChargen.Enabled = true;
        }
      }
      // Sales prices are available only for sales documents whose type carries prices (MitPreis
      // non-zero).
      if (_session.aktuellerBeleg.Belegart.IstVKBeleg == true)
      {
        if (_session.aktuellerBeleg.Belegart.MitPreis != 0)
        {
          this.BelPosMenuVKPreise.Enabled = true;
        }
        else
        {
          this.BelPosMenuVKPreise.Enabled = false;
        }
      }
      else
      {
        this.BelPosMenuVKPreise.Enabled = false;
      }
      // Replacing the target position requires a target document with a selected target position
      // and no entered position. In production mode 1 it also requires that the target position
      // has no sub-positions.
      this.BelPosMenuSollpositionErsetzen.Enabled = true;
      if (this._session.aktuellerBeleg.Belegart.IstSollBeleg == true)
      {
        if (this._aktuelleBelegPositionSoll == null)
          this.BelPosMenuSollpositionErsetzen.Enabled = false;
        if (this._aktuelleBelegPosition != null)
          this.BelPosMenuSollpositionErsetzen.Enabled = false;
        if ((this._session.aktuellerBeleg.Belegart.OnlineProduktionModus == 1)
          && (this._aktuelleBelegPositionSoll != null)
          && (this._aktuelleBelegPositionSoll.BelPosSubPosListe != null)
          && (this._aktuelleBelegPositionSoll.BelPosSubPosListe.Count > 0))
          this.BelPosMenuSollpositionErsetzen.Enabled = false;
      }
      else
      {
        this.BelPosMenuSollpositionErsetzen.Enabled = false;
      }
      // The EAN setting is read from _session.Belegart, not from the current document's type. For
      // target documents it needs a target position with nothing entered; for others, an entered
      // position with a loaded article.
      this.BelPosMenuEanAnlegen.Enabled = false;
      if (_session.Belegart.IstEanAnlegen == true)
      {
        if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
        {
          if (this._aktuelleBelegPosition == null && this._aktuelleBelegPositionSoll != null)
            this.BelPosMenuEanAnlegen.Enabled = true;
        }
        else
        {
          if (_aktuelleBelegPosition != null)
          {
            if (_aktuelleBelegPosition.Artikel != null)
            {
              if (_aktuelleBelegPosition.Artikel.IsInitialize == true)
                this.BelPosMenuEanAnlegen.Enabled = true;
            }
          }
        }
      }
      if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true && _session.aktuellerBeleg.Belegart.MitMischpaletteErstellen)
      {
        if (_tools.Grundlage((int)Enumerations.Grundlage.Productions_Identifikation).Exist)
          this.BelPosMenuMischpaletteErstellen.Enabled = true;
        else
          this.BelPosMenuMischpaletteErstellen.Enabled = false;
      }
      else
        this.BelPosMenuMischpaletteErstellen.Enabled = false;

      // Pause is offered only when the relevant position has no pause start yet (default
      // DateTime). That position is the entered one, or the document's last position when nothing
      // is entered. An empty document disables it.
      this.BelPosMenuPause.Enabled = false;
      if (this._session.aktuellerBeleg.BelPosList.Count > 0)
      {
        if (_aktuelleBelegPosition != null)
        {
          if (_aktuelleBelegPosition.MdeErfassungPauseBeginn == default(DateTime))
            this.BelPosMenuPause.Enabled = true;
        }
        else
        {
          int aktuellePosNr = this._session.aktuellerBeleg.BelPosList.Count - 1;
          BelegPosition aktuellePos = this._session.aktuellerBeleg.BelPosList[aktuellePosNr];
          if (aktuellePos.MdeErfassungPauseBeginn == default(DateTime))
            this.BelPosMenuPause.Enabled = true;
        }
      }
      // Next-target-position and next-storage-place require a target document, non-manual
      // suggestions, online mode, a selected target position and no entered position.
      this.BelPosMenuNechsteSollPosition.Enabled = false;
      this.BelPosMenuNechsteLagerplatz.Enabled = false;
      if (_session.aktuellerBeleg.Belegart.IstSollBeleg){
        if (_session.aktuellerBeleg.Belegart.VorschlagSollPosition != (int)VorschlagSollPositionen.Manuell ){
          if (_konfigurator.Settings.Online){
            if (_aktuelleBelegPosition == null){
              if (_aktuelleBelegPositionSoll != null){
                this.BelPosMenuNechsteSollPosition.Enabled = true;
                this.BelPosMenuNechsteLagerplatz.Enabled = true;
              }
            }
          }
        }
      }

      this.BelPosMenuMemo.Enabled = false;
      // For target documents the memo item needs at least one of the two positions; for other
      // documents the entered position must carry the user field "USER_MdeMemo".
      if (_session.aktuellerBeleg.Belegart.MitDialogPositionMemo > 0 )
      {
        if (_session.aktuellerBeleg.Belegart.IstSollBeleg == true)
        {
          if (_aktuelleBelegPositionSoll != null && _aktuelleBelegPosition == null)
            this.BelPosMenuMemo.Enabled = true;
          else if (_aktuelleBelegPositionSoll != null && _aktuelleBelegPosition != null)
            this.BelPosMenuMemo.Enabled = true;
          else if (_aktuelleBelegPositionSoll == null && _aktuelleBelegPosition != null)
            this.BelPosMenuMemo.Enabled = true;
        }
        else
        {
          if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.UserFeldes.Contains(("USER_MdeMemo")))
            this.BelPosMenuMemo.Enabled = true;
        }

      }
      this.BelPosMenuAnzahlEtiketten.Enabled = false; 
      // The label-count item needs a non-empty label setting on the document type and at least one
      // of the two positions.
      if (_session.aktuellerBeleg.Belegart.ArtikelEtikettenAusMDEPosition != string.Empty)
      {
        if  (_aktuelleBelegPosition != null || _aktuelleBelegPositionSoll != null)
        this.BelPosMenuAnzahlEtiketten.Enabled = true; 
      }
    }

  /// <summary>
  /// Menü Einstellungen
  /// </summary>
    private void BelPosMenuEinstellungen_Click(object sender, EventArgs e)
    {
      if (_aktuelleBelegPosition != null)
        this._menge_validating_Cancel = true;
      // The search button is shown again after the options form unless palette mode is active.
      loadOptionForm();
      if (this.IsPalettenMode() == false)
      {
        this.btnPosArtikelSuche.Visible = true;
      }
      // The current login-screen values for database path, client and user are written into the
      // configuration. It is then saved locally and into the database.
      _konfigurator.DataBasePath = this.txtAnmeldungDBPath.Text.ToString();
      _konfigurator.Settings.Mandant = this.cboAnmeldungMandant.Text.ToString();
      _konfigurator.Settings.Erfasser = this.cboAnmeldungErfasser.Text.ToString();
      _konfigurator.Save();
      Cursor.Current = Cursors.WaitCursor;
      _dbManager.SaveConfigInDB();
      Cursor.Current = Cursors.Default;
    }

  /// <summary>
  /// Menü Position auflösen
  /// </summary>
    private void btnPosAufloesen_Click(object sender, EventArgs e)
    {
      // Clicks are ignored while a wait cursor is showing, so a resolve already running is not
      // started again.
      if (Cursor.Current == Cursors.WaitCursor)
        return;
      try
      {
        // The production mode selects the resolve variant. Modes other than 1, 2 or 3 do nothing.
        if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 1)
          positionAufloesenSollBeleg();
        else if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 2)
          positionAufloesenIstBelegMitRessourcenliste();
        else if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3)
          positionAufloesenIstBelegOhneRessourcenliste();
      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show("positionAufloesen" + "\n" + ex.Message, "belnetor MDE");
      }
    }

  /// <summary>
  /// Handling Position buchen bei Produktionsbelege
  /// abhängig vom OnlineProduktionModus
  /// </summary>
    private void btnPosBuchen_Click(object sender, EventArgs e)
    {
      try
      {
        // Same mode dispatch as resolving, but without the wait-cursor check.
        if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 1)
          positionBuchenSollebeleg();
        else if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 2)
          positionBuchenIstBelegMitRessourcenliste();
        else if (_session.aktuellerBeleg.Belegart.OnlineProduktionModus == 3)
          positionBuchenOhneRessourcenliste();
      }
      catch (Exception ex)
      {
        System.Windows.Forms.MessageBox.Show(ex.Message, "belnetor MDE");
      }
    }

  /// <summary>
  /// Ladungsträger einlagern per Barcode
  /// </summary>
    private bool initLadungstragerPositionAusBarCode(string eingabe)
    {
      bool istPositionInit = false;
      // The input must be longer than four characters and start with "8003"; the rest is the
      // load-carrier code. For example, "8003ABC" gives "ABC", while "8003" alone returns false.
      if (eingabe.Length <= 4)
        return istPositionInit;
      string kennung = eingabe.Substring(0, 4);
      if (kennung != "8003")
        return istPositionInit;
      // Ladungsträger 
      string ladungstraeger = eingabe.Substring(4);
      if (string.IsNullOrEmpty(ladungstraeger))
        return istPositionInit;
      // The description is read from active rows (Aktiv = -1) of the current client. A missing
      // table, no row or a null description counts as not found and returns false.
      string sql = 
        "SELECT Bezeichnung FROM jallaRex WHERE Aktiv = -1 AND Mandant = " + 
         _mandant.MandantID.ToString() + 
        " AND Ladungstraeger = " + Tools.Str2Sql(ladungstraeger);
      DataTable table = _dbManager.GetDataTable(sql, "jallaRex");
      string bezeichnung = string.Empty;
      if (table != null)
        if (table.Rows.Count > 0)
          bezeichnung = table.Rows[0].IsNull("Bezeichnung") == true ? string.Empty : (string)table.Rows[0]["Bezeichnung"];
      if (bezeichnung == string.Empty)
        return istPositionInit;
      // The first overload builds an empty online-picking position, and the second fills in the
      // carrier code and description.
      var pos = this.initPositionOnlineKommisionirungMitLadungstraegerAusBarCode();
      pos = this.initPositionOnlineKommisionirungMitLadungstraegerAusBarCode(pos, ladungstraeger, bezeichnung);
      // For target documents with target continuation enabled and no production mode, the target
      // document is continued first. Control adjustment errors are only logged, and data is sent
      // when online.
      if (this._session.aktuellerBeleg.Belegart.IstSollBeleg
        && this._session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus != (int)ZielbelegFortsetzenModusEnum.keinZielbelegFortsetzen
        && this._session.aktuellerBeleg.Belegart.OnlineProduktionModus == 0)
      {
        this.zielBelegFortsetzen();
        try
        {
          this.changeControlsFuerOnlineKommissionierungMitZielbelegFortsetzen();
        }
        catch (Exception exc)
        {
          Log.Save("frmMain.btnPosPalette_Click"
            + "\n " + exc.Message
            + "\n " + exc.StackTrace
            + Log.Method + "\n " + Log.Line);
        }
        if (_dbManager.Konfiguration.Settings.Online)
        {
          Cursor.Current = Cursors.WaitCursor;
          _dbManager.SendSql();
          Cursor.Current = Cursors.Default;
        }
      }
      // The new-position handler is then run as if its button had been clicked, and true signals
      // that the scan was handled.
      this.btnPosNeu_Click(this.btnPosNeu, null);
      return (istPositionInit = true);
    }

  /// <summary>
  /// initialiesiert die Position-Objekt, mit Ladungsträger
  /// </summary>
    private BelegPosition initPositionOnlineKommisionirungMitLadungstraegerAusBarCode()
    {
      BelegPosition pos = null;
      // Position im Vkundenbeleg erzeugen

      pos = this._session.aktuellerBeleg.InitBelegPosition();
      // The position is typed as online picking and gets a new, not yet loaded article. It gets
      // one reference holding one palette reference, with all values zero or empty.
      pos.PosType = (short)Belegartposition.Online_Kommissionierung;
      pos.Artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
      pos.BelegJahr = _mandant.BelegIahr;
      pos.BelegJahr = 0;
      pos.NVE = 0;
      BelegPositionReferenz refPos = pos.InitBelegPositionReferenz(0, 0, 0, 0, 0, string.Empty, string.Empty, 0, string.Empty, string.Empty, 0, true);
      refPos.AddPaletteRefPos(0, 0, 0, 0, 0, 0, 0, true);
      return pos;
    }

  /// <summary>
  /// Übernahme von Ladungsträger und Bezeichnung in das Position-Objekt
  /// </summary>
    private BelegPosition initPositionOnlineKommisionirungMitLadungstraegerAusBarCode(BelegPosition pos, string ladungstraeger, string bezeichnung)
    {
      // Without a current document the result is null. An empty carrier code leaves the position
      // unchanged; otherwise code, description and end time of capture (now) are set.
      if (_session.aktuellerBeleg == null)
        return null;
      if (ladungstraeger == string.Empty)
        return pos;

      if (ladungstraeger != string.Empty)
      {
        pos.Ladungstraeger = ladungstraeger;
        pos.Bezeichnung1 = bezeichnung;
        pos.MdeErfassungEnde = DateTime.Now;
      }
      return pos;
    }
  }
}
