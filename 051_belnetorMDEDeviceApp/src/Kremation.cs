/*
 * Asks the operator, one dialog after another, for the extra fields that a cremation receipt lists
 * in UserFeldes.FieldsList2Dialog. Each answer is written back into the receipt's user fields. The
 * order is fixed: workplace, weight, chip id, post barcode, shipping flag, then vet and owner
 * flags. The vet and owner prompts depend on the shipping answer given earlier in the same call.
 * Most prompts repeat until the input is valid, and only cancelling the workplace dialog aborts
 * with false.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    class Kremation
    {
        Beleg _beleg;
        DBManager _dbManager;
        Tools _tools;
        Mandant _mandant;
        Point _location;

        /// <summary>
        /// Only stores the collaborators; no dialog appears until Init is called.
        /// </summary>
        public Kremation(DBManager dbManager, Tools tools, Mandant mandant, Beleg beleg, Point location)
        {
            _dbManager = dbManager;
            _beleg = beleg;
            _tools = tools;
            _mandant = mandant;
            _location = location;
        }

        /// <summary>
        /// Returns false when the receipt has no user fields or no dialog list, or when the
        /// workplace dialog is cancelled; in every other case it returns true after filling the
        /// requested fields.
        /// </summary>
        public Boolean Init()
        {
            Boolean result = true;

            if (_beleg.UserFeldes == null)
                return false;

            if (_beleg.UserFeldes.FieldsList2Dialog == null)
                return false;

            DialogResult dlgResult;

            if (_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_Arbeitsplatznummer"))
            {
                Arbeitsplatz arbeitsplatz = new Arbeitsplatz(_dbManager, _tools, _mandant.MandantID);
                Boolean Cont = true;

                // Shows the workplace dialog until it reports an initialized workplace. Cancel is
                // the only way out without a value.
                while (Cont)
                {
                    dlgResult = arbeitsplatz.GetArbeitsplatzDialog(string.Empty);

                    if (dlgResult == DialogResult.Cancel)
                    {
                        result = false;
                        return result;
                    }

                    if (arbeitsplatz.IsInitialize)
                    {
                        Cont = false;
                        break;
                    }
                }

                // Reached only after a workplace was found, so the stored number comes from a
                // successful lookup.
                _beleg.UserFeldes.SetValue("USER_Arbeitsplatznummer", arbeitsplatz.Arbeitsplatznummer);
            }

            if (_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_Gewicht"))
            {
                frmInput frmInput = new frmInput();
                frmInput.Text = "Gewicht";
                frmInput.lblInfo.Text = "Gewicht";
                Decimal dezGewicht = 0;
                Boolean Cont = true;
                // Cont is reset to false on each pass and set again only on a parse error. Cancel
                // is still handled even though its button is hidden: it ends the loop with
                // dezGewicht still 0, and 0 is stored.
                while(Cont)
                {
                    Cont = false;
                    frmInput.txtEingabe.Text = "";
                    frmInput.imgAbbrechen.Visible = false;
                    frmInput.ShowDialog();
                    if (frmInput.DialogResult != DialogResult.Cancel)
                    {
                        string currencyString = frmInput.ReturnValue;
                        try
                        {
                            // The text goes through Tools.ChangeDecimalSeparator before
                            // Decimal.Parse, which uses the current culture. Any parse failure
                            // shows message 407 and asks again.
                            currencyString = Tools.ChangeDecimalSeparator(currencyString);
                            dezGewicht = Decimal.Parse(currencyString);
                            
                        }
                        catch
                        {
                            Messages.ZeigeMeldung(407);
                            Cont = true;
                        }
                    }
                }

                _beleg.UserFeldes.SetValue("USER_Gewicht", dezGewicht);
            }

            if (_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_ChipIDIst"))
            {
                //Nur zur Überprüfung bei Einzelkremation
                Object USER_Einzelkremation = _beleg.UserFeldes.GetValue("USER_Einzelkremation", false);
                // The direct (Int32) cast needs the stored value to be a boxed Int32; any other
                // boxed type throws InvalidCastException. A value of -1 means any entered chip id
                // is accepted.
                Int32 SollChipID = (Int32)_beleg.UserFeldes.GetValue("USER_ChipIDSoll", false);
                Int32 IstChipID = 0;
                String returnValue = String.Empty;
                // The chip id is asked for only when USER_Einzelkremation parses to a non-zero
                // Int16. Otherwise the target id is copied into the actual id in the else branch.
                if (Int16.Parse(USER_Einzelkremation.ToString()) != 0)
                {
                    frmInput frmInput = new frmInput();
                    frmInput.Text = "ChipID";
                    frmInput.lblInfo.Text = "ChipID";
                    frmInput.imgAbbrechen.Visible = false;

                    // At most three tries. If all fail, the last id that parsed (or 0) is still
                    // stored. Example with target 42 and inputs "41", "", "40": 41 does not match,
                    // the empty try is skipped, 40 does not match, and 40 is stored.
                    for (int i = 0; i < 3; i++)
                    {
                        frmInput.txtEingabe.Text = "";
                        frmInput.ShowDialog();
                        // Reads txtEingabe.Text directly, unlike the other prompts, which read
                        // ReturnValue.
                        returnValue = frmInput.txtEingabe.Text;
                        if (returnValue == String.Empty)
                        {
                            Messages.ZeigeMeldung(407);
                            continue;
                        }

                        try
                        {
                            IstChipID = Int32.Parse(returnValue);
                        }
                        catch
                        {
                            Messages.ZeigeMeldung(407);
                            continue;
                        }

                        //Prüfung nur bei Einzelkremation oder SollChipID = -1
                        if (SollChipID == -1 || IstChipID == SollChipID)
                            break;

                        Messages.ZeigeMeldung(407);
                    }

                    _beleg.UserFeldes.SetValue("USER_ChipIDIst", IstChipID);
                }
                else
                {
                    // The copy happens only when both fields exist, so receipts without chip
                    // fields are left unchanged.
                    if (_beleg.UserFeldes.Contains("USER_ChipIDSoll") && _beleg.UserFeldes.Contains("USER_ChipIDIst"))
                        _beleg.UserFeldes.SetValue("USER_ChipIDIst", _beleg.UserFeldes.GetValue("USER_ChipIDSoll", false));
                }
            }
            else
            {
                // If the chip id is not part of the dialog list, the actual id is set from the
                // target id, provided both fields exist.
                if (_beleg.UserFeldes.Contains("USER_ChipIDSoll") && _beleg.UserFeldes.Contains("USER_ChipIDIst"))
                    _beleg.UserFeldes.SetValue("USER_ChipIDIst", _beleg.UserFeldes.GetValue("USER_ChipIDSoll", false));
            }

            if(_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_PostBarcode"))
            {
                frmInput frmInput = new frmInput();
                frmInput.Text = "Postbarcode";
                frmInput.lblInfo.Text = "Postbarcode";
                frmInput.imgAbbrechen.Visible = false;
                String returnValue = String.Empty;
                Boolean Cont = true;
                // Repeats until ReturnValue is non-empty. No format check is made on the barcode.
                while (Cont)
                {
                    Cont = false;
                    frmInput.txtEingabe.Text ="";
                    frmInput.ShowDialog();
                    returnValue = frmInput.ReturnValue;
                    if (returnValue == String.Empty)
                    {
                        Messages.ZeigeMeldung(407);
                        Cont = true;
                    }
                }
                _beleg.UserFeldes.SetValue("USER_PostBarcode", returnValue);
            }

            // Set to true only by the "yes" choice below. It decides whether the vet and owner
            // prompts are shown at all.
            Boolean istVersandbeleg = false;
            if (_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_IstVersandBeleg"))
            {
                frmInput frmInput = new frmInput();
                frmInput.Text = "Versand Beleg";
                frmInput.lblInfo.Text = "Versand Ja/Nein";
                frmInput.imgAbbrechen.Visible = false;
                frmInput.txtEingabe.Visible = false;
                frmInput.cbo0.Visible = true;
                Boolean Cont = true;
                while (Cont)
                {
                    Cont = false;
                    // Index 0 is a placeholder and is rejected with message 407. Index 1 stores -1
                    // and marks a shipping receipt. Index 2 stores 0. Any other index ends the
                    // loop with nothing stored.
                    frmInput.cbo0.SelectedIndex = 0;
                    frmInput.ShowDialog();
                    
                    if (frmInput.cbo0.SelectedIndex == 0){
                        Messages.ZeigeMeldung(407);
                        Cont = true;
                    }else if(frmInput.cbo0.SelectedIndex == 1){
                     
                        _beleg.UserFeldes.SetValue("USER_IstVersandBeleg", -1);
                        istVersandbeleg = true;
                        Cont = false;
                        break;
                    }else if(frmInput.cbo0.SelectedIndex == 2){

                        _beleg.UserFeldes.SetValue("USER_IstVersandBeleg", 0);
                        Cont = false;
                        break;
                    }
                }
            }

            if (_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_Tierarzt"))
            {
                // The vet question is asked only for shipping receipts. If USER_IstVersandBeleg is
                // not in the dialog list, istVersandbeleg stays false and this block is skipped.
                if (istVersandbeleg)
                {
                    frmInput frmInput = new frmInput();
                    frmInput.Text = "Tierarzt";
                    frmInput.lblInfo.Text = "Tierarzt Ja/Nein";
                    frmInput.imgAbbrechen.Visible = false;
                    frmInput.txtEingabe.Visible = false;
                    frmInput.cbo0.Visible = true;
                    Boolean Cont = true;
                    while (Cont)
                    {
                        Cont = false;
                        // Same three-way combo scheme as the shipping prompt: 0 is rejected, 1
                        // stores -1, 2 stores 0.
                        frmInput.cbo0.SelectedIndex = 0;
                        frmInput.ShowDialog();

                        if (frmInput.cbo0.SelectedIndex == 0)
                        {
                            Messages.ZeigeMeldung(407);
                            Cont = true;
                        }
                        else if (frmInput.cbo0.SelectedIndex == 1)
                        {
                            _beleg.UserFeldes.SetValue("USER_Tierarzt", -1);
                            istVersandbeleg = true;
                            Cont = false;
                            break;
                        }
                        else if (frmInput.cbo0.SelectedIndex == 2)
                        {
                            _beleg.UserFeldes.SetValue("USER_Tierarzt", 0);
                            Cont = false;
                            break;
                        }
                    }
                }
            }
            if (_beleg.UserFeldes.FieldsList2Dialog.Contains("USER_Tierhalter"))
            {
                // Like the vet prompt, this one is shown only when the shipping answer was yes;
                // its combo choices map the same way.
                if (istVersandbeleg)
                {
                    frmInput frmInput = new frmInput();
                    frmInput.Text = "Tierhalter";
                    frmInput.lblInfo.Text = "Tierhalter Ja/Nein";
                    frmInput.imgAbbrechen.Visible = false;
                    frmInput.txtEingabe.Visible = false;
                    frmInput.cbo0.Visible = true;
                    Boolean Cont = true;
                    while (Cont)
                    {
                        Cont = false;
                        frmInput.cbo0.SelectedIndex = 0;
                        frmInput.ShowDialog();

                        if (frmInput.cbo0.SelectedIndex == 0)
                        {
                            Messages.ZeigeMeldung(407);
                            Cont = true;
                        }
                        else if (frmInput.cbo0.SelectedIndex == 1)
                        {
                            _beleg.UserFeldes.SetValue("USER_Tierhalter", -1);
                            istVersandbeleg = true;
                            Cont = false;
                            break;
                        }
                        else if (frmInput.cbo0.SelectedIndex == 2)
                        {
                            _beleg.UserFeldes.SetValue("USER_Tierhalter", 0);
                            Cont = false;
                            break;
                        }
                    }
                }
            }

            // Still true here, because the only early exits return false before this point.
            return result;
        }
    }
}
