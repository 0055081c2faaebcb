/*
 * Scans RFID tags and turns the hex id of each one into an EAN-style article number and a serial
 * number. NordicRFID.ScanStart runs NordicMhl inventories in a loop that keeps the UI responsive
 * through Application.DoEvents. It gathers distinct hex strings into Sgtins and can show them live
 * in frmSgtins. Tags parses Sgtins lazily through Bin.Conversion.HexToBin and SGITIN_69.
 * InitArtikelList looks up an Artikel for each EAN and joins the EANs that were not found into one
 * error message.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;


namespace belnetor.MDE.Device.App
{

    namespace RFID
    {

        internal class SGITIN_69
        {
            public static string GetEanNummer(String binary)
            {
                // Bits 14 to 37 (24 bits) become a 7-digit number and bits 38 to 57 (20 bits) a
                // 5-digit number, each padded with leading zeros. PadLeft never shortens, so a
                // 24-bit value above 9999999 gives 8 digits. Example: 1234567 and 89 give
                // "123456700089", and a check digit is appended.
                String binEanNumber = binary.Substring(14, 24);
                String binItemNumber = binary.Substring(38, 20);
                Int32 dezEanNumber = Convert.ToInt32(binEanNumber, 2);
                binEanNumber = dezEanNumber.ToString().PadLeft(7, '0');
                binItemNumber = Convert.ToInt32(binItemNumber, 2).ToString().PadLeft(5, '0');
                binItemNumber = String.Format("{0}{1}", binEanNumber, binItemNumber);
                binItemNumber = binItemNumber + calcCheckDigit(binItemNumber);
                return binItemNumber;
            }

            public static string GetSerialNumber(String binary)
            {
                // Everything from bit 58 to the end is read as base-2. Convert.ToInt32 throws when
                // that part has more than 32 digits.
                String binSerialNumber = binary.Substring(58);
                return Convert.ToInt32(binSerialNumber, 2).ToString();
            }

            private static string calcCheckDigit(string ean)
            {
                // Prüfziffer berechnen.  
                int checksum = 0;
                int i;
                int digit;

                // Digits at even 1-based positions are weighted by 3, and the others by 1. The
                // check digit is (10 - last digit of the sum) mod 10. Example: "123456789012"
                // gives 26 + 3*22 = 92, whose last digit is 2, so the check digit is 8.
                for (i = 0; i < ean.Length; i++)
                {
                    digit = int.Parse(ean[i].ToString());
                    // Falls die Position gerade ist, mit 3 multiplizieren.  
                    if (((i + 1) & 1) == 0)
                    {
                        checksum += digit * 3;
                    }
                    else
                    {
                        checksum += digit;
                    }
                }
                string checkstring = checksum.ToString().Substring(checksum.ToString().Length - 1);
                int check = (10 - int.Parse(checkstring)) % 10;
                return check.ToString();
            }

        }

        internal class NordicRFID
        {
            /// <summary>
            /// Holds one tag's raw hex and binary forms together with the serial number and EAN
            /// derived from them.
            /// </summary>
            public struct Tag
            {
                public string TagBin;
                public string TagHex;
                public string Seriennummer;
                public string Eannummer;
            }

            Boolean _scanRepeat;
            NordicMhl _nordicMhl;
            frmSgtins _frmSgtins;
            public List<string> Sgtins;
            public Engine _engine;
            Boolean _withWindow;
            List<Tag> _tags;

            public List<Tag> Tags
            {
                get
                {
                    // With no scan data, a new empty list replaces the cache.
                    if (Sgtins == null)
                        return _tags = new List<Tag>();

                    if (Sgtins.Count == 0)
                        return _tags = new List<Tag>();

                    // The parsed list is cached. While it is non-empty it is returned even if
                    // Sgtins was replaced by a newer scan result.
                    if (_tags != null && _tags.Count > 0)
                        return _tags;

                    _tags = new List<Tag>();

                    for (int i = 0; i < Sgtins.Count; i++)
                    {
                        string bin = Sgtins[i];
                        Tag tag = new Tag();
                        bin = Bin.Conversion.HexToBin(bin);
                        tag.TagHex = Sgtins[i];
                        tag.TagBin = bin;
                        tag.Seriennummer = SGITIN_69.GetSerialNumber(bin);
                        tag.Eannummer = SGITIN_69.GetEanNummer(bin);
                        _tags.Add(tag);
                    }

                    return _tags;
                }
            }

            /// <summary>
            /// Counts how many scanned tags share the given EAN. Comparison is exact string
            /// equality, check digit included.
            /// </summary>
            public int GetEannummerCount(string eannummer)
            {
                int result = 0 ;
                var liste = Tags;

                for (int i = 0; i < liste.Count; i++)
                {
                    if (liste[i].Eannummer == eannummer)
                        result++;
                }

                return result;
            }


            public List<Tag> GetTagsListByEAN(string ean)
            {
                List<Tag> result = new List<Tag>();
                var liste = Tags;

                for (int i = 0; i < liste.Count; i++)
                {
                    if (liste[i].Eannummer == ean)
                        result.Add(liste[i]);
                }

                return result;
            }

            public NordicRFID(Engine engine)
            {
                // Pumps pending window messages before the engine is stored.
                Application.DoEvents();
                _engine = engine;
            }


            /// <summary>
            /// Blocks until the scan loop ends, either through ScanEnd from a UI event handled
            /// during DoEvents or through the window closing with No. An exception shows a message
            /// box and stops repeating.
            /// </summary>
            public void ScanStart(Boolean withWindow)
            {
                _scanRepeat = true;
                _withWindow = withWindow;
                if (_withWindow)
                {
                    _frmSgtins = new frmSgtins();
                    _frmSgtins.Show();
                }
                try
                {
                    scan();
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message.ToString());
                    _scanRepeat = false;
                }
            }

            public void ScanEnd()
            {
                _scanRepeat = false;
            }


            private void scan()
            {
                List<string> SGTINS = new List<string>();
                List<string> SGTINS_DISPLAYED = new List<string>();
                // The reader wrapper is created once and kept between scans, but End closes its
                // driver handle at the end of every scan.
                if (_nordicMhl == null)
                {
                    _nordicMhl = new NordicMhl();
                }
                do
                {

                    Application.DoEvents();
                    // One inventory per pass. New serials are merged into SGTINS, which keeps
                    // growing for the whole scan, and Sgtins is published after each pass.
                    _nordicMhl.Begin();

                    for (int i = 0; i < _nordicMhl.SGTINS.Count; i++)
                    {
                        if (!SGTINS.Contains(_nordicMhl.SGTINS[i]))
                            SGTINS.Add(_nordicMhl.SGTINS[i]);
                    }
                    Sgtins = SGTINS;
                    Application.DoEvents();

                    for (int i = 0; i < SGTINS.Count; i++)
                    {

                        // SGTINS_DISPLAYED makes sure each serial goes to the list box once,
                        // numbered by its 1-based position in the accumulated list.
                        if (!SGTINS_DISPLAYED.Contains(SGTINS[i]))
                        {
                            SGTINS_DISPLAYED.Add(SGTINS[i]);
                            if (_withWindow)
                            {
                                // A break here leaves only the display loop; the check after
                                // scrolling then leaves the do-while.
                                if (_frmSgtins.DialogResult == DialogResult.No)
                                {
                                    _scanRepeat = false;
                                    break;
                                }
                                _frmSgtins.listBox.Items.Add((i + 1).ToString() + "  " + SGTINS[i]);
                            }
                            Application.DoEvents();
                        }
                    }

                    //SCROLL TO END OF SGTINLIST
                    if(_withWindow)
                        if (_frmSgtins != null && _frmSgtins.DialogResult != DialogResult.No && _frmSgtins.listBox.Items.Count > 0)
                            _frmSgtins.listBox.SelectedIndex = _frmSgtins.listBox.Items.Count - 1;   

                    if (_withWindow)
                        if (_frmSgtins.DialogResult == DialogResult.No)
                        {
                            _scanRepeat = false;
                            break;
                        }

                    Application.DoEvents();
                }

                while (_scanRepeat);


                // Runs on every normal exit, but not when scan throws.
                _nordicMhl.End();

                Sgtins = SGTINS;
                Application.DoEvents();
            }

            /// <summary>
            /// Returns one Artikel per input string, in input order, including articles that were
            /// not found. EANs that were not found are joined with commas and formatted into
            /// message 5139. An exception shows a message box and returns the articles built so
            /// far.
            /// </summary>
            public List<Artikel> InitArtikelList(List<string> sgitins, out string errorMessage)
            {
                List<Artikel> resultList = new List<Artikel>();
                errorMessage = string.Empty;
                string NotFoundEans = string.Empty;

                try
                {

                    for (int i = 0; i < sgitins.Count; i++)
                    {
                        string Eannummer = string.Empty;
                        Eannummer = sgitins[i];
                        Eannummer = Bin.Conversion.HexToBin(Eannummer);
                        Eannummer = SGITIN_69.GetEanNummer(Eannummer);
                        // The client is parsed from the configuration's Mandant setting as a
                        // short, so a non-numeric setting throws and ends the loop through the
                        // catch below.
                        Artikel artikel = new Artikel(_engine._dbManager, _engine._tools, short.Parse(_engine._konfigurator.Settings.Mandant), false);
                        artikel.SuchenArtikel(Eannummer);
                        if (!artikel.IsInitialize)
                        {
                            if (NotFoundEans != string.Empty)
                            {
                                NotFoundEans = NotFoundEans + "," + Eannummer;
                            }
                            else
                            {
                                NotFoundEans = Eannummer;
                            }
                        }
                        resultList.Add(artikel);
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "belnetor MDE");
                }

                if (NotFoundEans != string.Empty)
                {
                    string Meldung = Messages.MeldungString(5139);
                    errorMessage = String.Format(Meldung, NotFoundEans, string.Empty);
                }
                return resultList;
            }
        }
    }
}
