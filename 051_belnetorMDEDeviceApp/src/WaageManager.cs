/*
 * Turns a 22-character scanned code into a scale operation and returns the result as text for the
 * caller. SendCommand slices the code into a scale id, an operation code, control bits and a
 * nine-digit value. It gets a scale object through initWaage, then dispatches to the weighing,
 * counting, reference-count, status-dialog or tara handlers. These handlers share the control-bit
 * rule (bit 1 tara, bit 2 ask for a memo), report failures by sound, log or message box, and
 * return an empty string. The static WaageId carries a scale preselected by operation 000 into the
 * next call of any instance, and the position given to the constructor links reference counts to
 * later counting.
 */
using System;
using System.Windows.Forms;
using System.Media;
using System.Threading;
using belnetor.MDE.Device.App;

namespace belnetor.MDE.Device.App
{
	class WaageManager
	{
    /// <summary>
    /// Reset to 0 at the start of every SendCommand and set only by operations 001 and 008, so
    /// after any other operation it reads 0.
    /// </summary>
    public int ProtokolId = 0;
    private DBManager _dbManager;
    /// <summary>
    /// Parsed once in the constructor; a Mandant setting that is not numeric or is outside Int16
    /// range throws there.
    /// </summary>
    private Int16 _mandantID;
    private int _waageid;
    /// <summary>
    /// Replaced on every SendCommand; every handler uses this instance, so handlers run only after
    /// initWaage returned non-null.
    /// </summary>
    private belnetor.Waage.Core.Waage _waage;
    /// <summary>
    /// Static, so a preselection made by operation 000 is shared by all instances and consumed by
    /// the next SendCommand that resolves a non-zero id.
    /// </summary>
    private static int WaageId = 0;
    /// <summary>
    /// May be null; counting and reference handlers then skip reading or storing the reference
    /// weight.
    /// </summary>
    BelegPosition _pos;

    public WaageManager(DBManager dbManager, BelegPosition pos)
    {
      _dbManager = dbManager;
      _mandantID = Int16.Parse(_dbManager.Konfiguration.Settings.Mandant);
      _pos = pos;
    }

    public string SendCommand(string ean, string machineID, Int64 mdeBelID, int mdeBelPosID, string memoPrefix)
    {
      string controlZiffer;
      string art;
      string vol;
      string speicherplatz;
      Int32 protokolId = 0;
      Int32 parameter = 0;
      Int32 dezimal = 0;

      ProtokolId = 0;

      // Any other length returns empty with no sound or message, and ProtokolId stays 0.
      if (ean.Length != 22)
      {
        return string.Empty;
      }

      // Characters 0-3 are ignored, 4-6 give the scale id, 7-9 the operation, 10-12 the control
      // bits and 13-21 the value; for "0000012001003000000042" this yields scale 12, operation
      // 001, parameter 3 and value 42.
      vol = ean.Substring(4 ,3);
      art = ean.Substring(7, 3);
      controlZiffer = ean.Substring(10, 3);
      speicherplatz = ean.Substring(13, 9);

      // If either field is not numeric, the catch sets the id to 0 and leaves any pending
      // preselection untouched.
      try
      {
        _waageid = Int16.Parse(vol);
        parameter = Int32.Parse(controlZiffer);

        // A pending preselection overrides the scanned id and is cleared right after, so it
        // applies to one call only; for example, after 000 selected scale 5, a code naming scale
        // 12 goes to scale 5, and the next code naming 12 goes to 12.
        if (WaageId != 0) _waageid = WaageId;
        if (_waageid != 0) WaageId = 0;
      }
      catch { _waageid = 0; }

      
      // The scale is resolved even for operation 000, so a preselection is stored only for an id
      // that initWaage could open.
      _waage = this.initWaage();
      if (_waage == null)
      {
        playErrorSound();
        Messages.ZeigeMeldung(5291, _waageid.ToString());
        return string.Empty;
      }

      // art {000|001|002|003|007|008}
      // 000: Vorwahl Wägezelle
      // 001: Bruttowert lesen
      // 002: Restmengenberechnung [als Rest ALT und Waegung NEU]
      // 003: Zählen
      // 007: Referenzgewicht als Variable übergeben
      // 008: Statusdialog
      // 09x: hard coded tara mit x nachfolgenden Nullen

      string retval = string.Empty;

      // With a three-character field, each three-digit test amounts to an exact match, and the
      // first test that matches wins.
      if (art.IndexOf("000") != -1)
      {
        retval = "";
        WaageId = _waageid;
      }
      else if (art.IndexOf("001") != -1)
      {
        // The value field must be numeric here; a parse failure is not caught and leaves
        // SendCommand as an exception, as it does for operation 008.
        protokolId = Int32.Parse(speicherplatz);
        ProtokolId = protokolId;

        retval = this.wiegen(parameter, protokolId, machineID, mdeBelID, mdeBelPosID, memoPrefix);
      }
      else if (art.IndexOf("002") != -1)
      {
        retval = this.zuwiegen();
      }
      else if (art.IndexOf("003") != -1)
      {
        retval = this.zaehlen(parameter, machineID, mdeBelID, mdeBelPosID);
      }
      else if (art.IndexOf("007") != -1)
      {
        retval = this.referenzAnzahl(parameter, speicherplatz, ean);
      }
      else if (art.IndexOf("008") != -1)
      {
        protokolId = Int32.Parse(speicherplatz);
        ProtokolId = protokolId;

        retval = this.openWaageStatusForm(parameter, protokolId, machineID, mdeBelID, mdeBelPosID, memoPrefix);
      }
      else if (art.IndexOf("09") != -1)
      {
        decimal taraWert = 0;
        // The third character gives the number of decimal places, for example "092" with value
        // "000001250" gives 1250 / 10^2 = 12.50. A non-digit there throws, while an unreadable or
        // zero value clears the tara. This branch returns an empty string.
        dezimal = Int32.Parse(art.Substring(2));
        try
        {
          taraWert = Decimal.Parse(speicherplatz);
          if (dezimal > 0)
            taraWert = Decimal.Divide(taraWert, (Decimal)System.Math.Pow(10, dezimal));
        }
        catch { taraWert = 0; }

        if (taraWert == 0)
        {
          this.taraLoeschen();
        }
        else
        {
          this.handTara(taraWert);
        }
      }
      return retval;
    }

    /// <summary>
    /// Returns null without asking the factory when the connection is missing or not open.
    /// Otherwise it requests the scale for the current mandant and _waageid, then closes the
    /// connection whether or not that request succeeded.
    /// </summary>
    private belnetor.Waage.Core.Waage initWaage()
    {
      belnetor.Waage.Core.Waage waage = null;
      System.Data.SqlClient.SqlConnection verbindung = _dbManager.GetSqlConnection();
      
      if (verbindung == null)
      {
        return null;
      }

      if (verbindung.State != System.Data.ConnectionState.Open)
      {
        return null;
      }
      try
      {
        waage = belnetor.Waage.Core.WaageProviderFactory.GetWaage(_dbManager.Konfiguration.Settings.Erfasser, verbindung, _mandantID, _waageid);
      }
      catch (Exception ex)
      {
        waage = null;
        Log.Save("WaageManager.SendCommand() " + ex.Message);
        playErrorSound();
      }
      finally
      {
        if (verbindung != null && verbindung.State == System.Data.ConnectionState.Open)
          verbindung.Close();
      }
      return waage;
    }

    /// <summary>
    /// Sets tara to 0; a failure is shown in a plain message box and is not logged.
    /// </summary>
    private void taraLoeschen()
    {
            try
            {
                _waage.Tara((decimal)0);
            }
            catch (Exception ex)
            {
                playErrorSound();
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

    /// <summary>
    /// Passes the computed tara to the scale; failures are handled the same way as in taraLoeschen.
    /// </summary>
    private void handTara(decimal taraWert)
        {
            try
            {
                _waage.Tara((decimal)taraWert);
            }
            catch (Exception ex)
            {
                playErrorSound();
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

    /// <summary>
    /// Returns the absolute net weight, so a negative reading comes back without its sign, and
    /// returns empty on any failure. Parameter 3 sets both bits, tara and memo prompt, while
    /// parameter 1 sets only tara.
    /// </summary>
    private string wiegen(Int32 parameter, Int32 protokolId, string machineID, Int64 mdeBelID, Int32 mdeBelPosID, string memoprefix )
    {
      Boolean tara = false;
      Boolean speichereWiegung = false;

      // steuerbits prüfen
      if ((parameter & 0x0001) == 0x0001) { // 1. Bit -> Tara
        tara = true;
      }
      if ((parameter & 0x0002) == 0x0002)
      { // 2. Bit -> Speicherliste
        speichereWiegung = true;
      }

      //håndle memomæssigt
      string memo = string.Empty;
      if (speichereWiegung)
      {
        memo = this.getMemoDialog();
      }
      // The prefix always reaches the scale; dialog text is appended on a new line, and a
      // cancelled or empty memo leaves only the prefix.
      if (!String.IsNullOrEmpty(memo))
      {
        memo = string.Format("{0}\n{1}", memoprefix, memo);
      }
      else
      {
        memo = memoprefix;
      }

      belnetor.Waage.Core.GewichtLesenReply waageReply = null;

      try
      {
        waageReply = _waage.Wiegen(tara, protokolId, memo, machineID, mdeBelID, mdeBelPosID).GewichtLesenReply;
      }
      catch (System.Data.SqlClient.SqlException ex)
      {
        this.playErrorSound();
        waageReply = null;
        Log.Save("WaageManager.wiegen \n" + ex.Message);
        MessageBox.Show(ex.Message, "Waage");
      }
      catch (Exception ex)
      {
        this.playErrorSound();
        waageReply = null;
        Log.Save("WaageManager.wiegen \n" + ex.Message);
        MessageBox.Show(ex.Message, "Waage");
      }

      if (waageReply == null)
      {
        this.playErrorSound();
        return string.Empty;
      }

      return System.Math.Abs(waageReply.Nettogewicht).ToString();
    }

    /// <summary>
    /// Returns the piece count as text or empty; unlike wiegen, the memo is sent without the
    /// prefix.
    /// </summary>
    private string zaehlen(Int32 parameter, string machineID, Int64 mdeBelID, int mdeBelPosID)
    {
      string referenzGewicht = artikelUndChargeZusammenfassen();

      //hvis på en poslinie, der er et referenzgewicht, så tager vi det som udgangspunkt
      if (_pos != null && _pos.Referenzgewicht != string.Empty)
      {
        referenzGewicht = _pos.Referenzgewicht;
      }
      else if (referenzGewicht == string.Empty)
      {
        referenzGewicht = this.getZaehlenDialog();
      }

      if (referenzGewicht == string.Empty)
      {
        return string.Empty;
      }

      Boolean tara = false;
      Boolean speichereWiegung = false;

      // steuerbits prüfen
      if ((parameter & 0x0001) == 0x0001)
      { // 1. Bit -> Tara
        tara = true;
      }
      if ((parameter & 0x0002) == 0x0002)
      { // 2. Bit -> Speicherliste
        speichereWiegung = true;
      }

      //håndle memomæssigt
      string memo = string.Empty;
      if (speichereWiegung)
      {
        memo = this.getMemoDialog();
      }

      belnetor.Waage.Core.WaageReply waageReply = null;

      try
      {
        waageReply = _waage.Zaehlen(referenzGewicht, tara, memo, machineID, mdeBelID, mdeBelPosID);
      }
      catch (System.Data.SqlClient.SqlException ex)
      {
          playErrorSound();
          waageReply = null;
          Log.Save("WaageManager.zaehlen \n" + ex.Message);
          MessageBox.Show(ex.Message, "Waage");
      }
      catch (Exception ex)
      {
          playErrorSound();
          waageReply = null;
          Log.Save("WaageManager.zaehlen \n" + ex.Message);
          MessageBox.Show(ex.Message, "Waage");
      }
      if (waageReply == null)
      {
          playErrorSound();
      }

      // An error reply is shown, but the count is still returned if the reply carries a weight
      // reading.
      if (waageReply != null && waageReply.MessageType == belnetor.Waage.Core.MessageType.Error)
      { // zwar wieder der Sicherheit halber!
          playErrorSound();
          Log.Save("WaageManager.zaehlen Error\n" + waageReply.Message);
          MessageBox.Show(waageReply.Message, "Waage");
      }
      string retVal = string.Empty;
      if (waageReply != null && waageReply.GewichtLesenReply != null)
      {
        retVal = waageReply.GewichtLesenReply.Anzahl.ToString();
      }
      return retVal;
    }

    /// <summary>
    /// Sets the reference for counting: the count comes from the value field or, when that is zero
    /// or unreadable, from a dialog, and a zero count aborts. It always returns an empty string;
    /// its effect is the scale call and the values stored on the position.
    /// </summary>
    private string referenzAnzahl(Int32 parameter, string wert, string barcode)
    {
      decimal referenzAnzahl = 0;
      try
      {
        referenzAnzahl = Decimal.Parse(wert);
      }
      catch
      {
      }

      if (referenzAnzahl == 0)
      {
        referenzAnzahl = this.getAnzahlDialog();
      }

      if (referenzAnzahl == 0)
      {
        return string.Empty;
      }

      // nun kann gewogen werden
      string referenzGewicht = artikelUndChargeZusammenfassen();
      if (referenzGewicht == string.Empty)
      {
        referenzGewicht = this.getZaehlenDialog();
      }
      if (referenzGewicht == string.Empty)
      {
        return string.Empty;
      }

      // Storing the reference weight and the scanned code on the position makes a later operation
      // 003 for the same position use this reference first.
      if (_pos != null)
      {
        _pos.Referenzgewicht = referenzGewicht;
        _pos.ReferenzgewichtBarCode = barcode;
      }

      Boolean tara = false;
      Boolean speichereWiegung = false;

      // steuerbits prüfen
      if ((parameter & 0x0001) == 0x0001)
      { // 1. Bit -> Tara
        tara = true;
      }
      if ((parameter & 0x0002) == 0x0002)
      { // 2. Bit -> Speicherliste
        speichereWiegung = true;
      }

      //håndle memomæssigt
      string memo = string.Empty;
      if (speichereWiegung)
      {
        memo = this.getMemoDialog();
      }

      belnetor.Waage.Core.WaageReply waageReply = null;

      try
      {
        waageReply = this._waage.ReferenzAnzahl(referenzAnzahl, referenzGewicht, tara);
      }
      catch (System.Data.SqlClient.SqlException ex)
      {
        this.playErrorSound();
        waageReply = null;
        Log.Save("WaageManager.referenzAnzahl \n" + ex.Message);
        MessageBox.Show(ex.Message, "Waage");
      }
      catch (Exception ex)
      {
        this.playErrorSound();
        waageReply = null;
        Log.Save("WaageManager.referenzAnzahl \n" + ex.Message);
        MessageBox.Show(ex.Message, "Waage");
      }
      if (waageReply == null)
      {
        this.playErrorSound();
      }

      return string.Empty;
    }

    /// <summary>
    /// For example, article "A100" with MdeBelID 7 gives "A1007"; returns empty when there is no
    /// position or no article number.
    /// </summary>
    private string artikelUndChargeZusammenfassen()
    {
      string infoString = string.Empty;
      if (_pos == null)
      {
        return infoString;
      }
      if (_pos.Artikelnummer == string.Empty)
      {
        return infoString;
      }

      infoString = _pos.Artikelnummer + _pos.MdeBelID;

      return infoString;
    }

    /// <summary>
    /// Only an OK result from the status dialog leads to a weighing, with the same arguments as
    /// operation 001.
    /// </summary>
    private string openWaageStatusForm(Int32 parameter, Int32 protokolId, string machineID, Int64 mdeBelID, Int32 mdeBelPosID, string memoprefix )
    {
      belnetor.MDE.Device.App.frmWaageStatus frmStatus = new frmWaageStatus(this._waage);
      frmStatus.ShowDialog();
      if (frmStatus.DialogResult != DialogResult.OK)
      {
        return string.Empty;
      }

      string retval = wiegen(parameter, protokolId, machineID, mdeBelID, mdeBelPosID, memoprefix);
      return retval;
    }

    /// <summary>
    /// Sends fixed neutral arguments and returns the signed net weight, unlike the absolute value
    /// returned by wiegen.
    /// </summary>
    private string zuwiegen()
    {
      belnetor.Waage.Core.GewichtLesenReply waageReply = null;
      try
      {
        waageReply = _waage.Zuwiegen(false, 0,"","",0,0).GewichtLesenReply;
      }
      catch (Exception ex)
      {
          playErrorSound();
          waageReply = null;
          MessageBox.Show(ex.Message);
      }

      if (waageReply == null)
      {
        playErrorSound();
        return string.Empty;
      }

      return waageReply.Nettogewicht.ToString();
    }

    private string getMemoDialog()
    {
      frmMemo fm = new frmMemo();
      fm.lblInfo.Text = "";
      fm.imgOK.Visible = true;
      fm.ShowDialog();
      // Any result other than Cancel takes the trimmed text, which may be empty.
      if (fm.DialogResult == DialogResult.Cancel)
      { // Aktion wird an dieser Stelle abgebrochen
        return string.Empty;
      }
      return fm.txtMemo.Text.Trim();
    }

    private string getZaehlenDialog()
    {
      frmInput2 f = new frmInput2();
      f.Text = "Waage";
      f.label5.Text = "Referenzgewicht";
      f.imgOK.Visible = true;
      bool showAgain = false;
      string retVal = string.Empty;

      // The same form is shown again after message 407 until non-empty text is entered; Cancel
      // returns the empty string.
      do
      {
        showAgain = false;
        f.ShowDialog();

        if (f.DialogResult == DialogResult.Cancel)
        {
          break; // Aktion wird an dieser Stelle abgebrochen
        }

        retVal = f.txtEingabe.Text.Trim();

        if (retVal == string.Empty)
        {
          Messages.ZeigeMeldung(407);
          showAgain = true;
        }
      } while (showAgain);

      return retVal;
    }

    private decimal getAnzahlDialog()
    {
      frmInput2 f = new frmInput2();
      f.Text = "Waage";
      f.label5.Text = "Anzahl";
      f.imgOK.Visible = true;
      decimal retVal = 0;
      bool mustRetry = false;

      // Repeats until the input parses as a decimal; Cancel yields 0, and an entered 0 is also
      // returned, which callers treat the same as cancelling.
      do
      {
        mustRetry = false;
        retVal = 0;
        f.ShowDialog();

        if (f.DialogResult == DialogResult.Cancel)
        {
          break; // Aktion wird an dieser Stelle abgebrochen
        }

        try
        {
          retVal = Decimal.Parse(f.txtEingabe.Text.Trim());
        }
        catch
        {
          Messages.ZeigeMeldung(407);
          mustRetry = true;
        }
      } while (mustRetry);

      return retVal;
    }

    /// <summary>
    /// Blocks the calling thread for about 2.7 seconds (three sounds, 900 ms apart); some failure
    /// paths call it more than once in a row.
    /// </summary>
    private void playErrorSound()
    {
      for(int i=0;i<3;i++)
      {
        SystemSounds.Exclamation.Play();
        Thread.Sleep(900);
      }
    }

	}
}
