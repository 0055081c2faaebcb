/*
 * Prepares the current document and its positions on the mobile device, as part of the main form.
 * The online picking routine loops a dialog for a target shipping unit and reads pallet
 * measurements. It checks the unit against the database, or against the publisher when online and
 * the local lookup finds nothing. It then builds a picking position with a pallet reference, which
 * a user exit may still reject. The set... routines each check a flag of the document type on
 * _session.aktuellerBeleg, open a dialog or lookup and store the result on the current document;
 * several clear _session.aktuellerBeleg on cancel or failure, leaving null as the only trace of
 * the abort. changeControlsFurBeleg resets the position screen and then layers type-specific
 * layouts over it, so the order of its checks decides what the user sees.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        #region Private Methods

        /// <summary>
        /// Returns a new picking position, or null when the user cancels, the unit can't be found
        /// or the user exit rejects it. The do-while repeats the dialog only while
        /// istAbfragenNochmal is set. Every continue jumps to the while test, so a continue with
        /// the flag still false leaves the loop with the position built so far.
        /// </summary>
        private BelegPosition initPositionOnlineKommissionierung()
        {
            String neuNVEStr = String.Empty;
            Int64 neuNVE = 0;
            BelegPosition neuBelPos = null;

            // Created once and reused on every pass of the loop; it is disposed on cancel and
            // after the loop ends.
            frmKommisionirungVE frmKomVE = new frmKommisionirungVE(_dbManager, _session);

            // Declared outside the loop, so a field left empty in a later pass keeps the value
            // parsed in an earlier pass; a value stays 0 only if it was never filled.
            decimal bruttogewicht = 0.0M;
            decimal nettogewicht = 0.0M;
            decimal taragewicht = 0.0M;
            decimal laenge = 0.0M;
            decimal breite = 0.0M;
            decimal hoehe = 0.0M;
            int anzahlLagen = 0;
            bool istAbfragenNochmal = false;
            
            do
            {
                // Reset at the start of each pass, so the dialog repeats only when a branch below
                // sets the flag again.
                istAbfragenNochmal = false;

                // Only the unit field is cleared; weight, dimension and layer fields still show
                // the previous input when the dialog opens again.
                frmKomVE.txtVE.Text = string.Empty;
                frmKomVE.ShowDialog();

                //Abfrage auf Abbruch
                if (frmKomVE.DialogResult == System.Windows.Forms.DialogResult.Cancel)
                {
                    frmKomVE.Dispose();
                    return neuBelPos;
                }

                // Trimmed, so input made only of spaces counts as empty.
                neuNVEStr = frmKomVE.txtVE.Text.Trim();

                //Abfrage auf leer
                if (neuNVEStr == string.Empty)
                {
                    //Wenn man explizit nur Kornis mit Ziel-NVE, und nicht Kornis 
                    //ohne Ziel-NVE akzeptiert, gibt es ein Problem:
                    //Denn, wird "leer" Abfrage mit "Ende" (auf dem MDE) bestätigt, kommt es zur 
                    //Bildung der "Ende-Position" ohne NVE, was auf der anderen Seite 
                    //ein Abort (wegen Zuordnungsfehler NVE <-> Position zu Folge) bewirkt.
                    //
                    //Abfragen nur in einer Kornih zulässig und dann direkt zur Prüfung von NVE
                    if (_session.aktuellerBeleg.Belegart.IstInVEEndeExistierendeNVEnotwendig)
                    {
                        // Checked first: when the document type needs an existing unit at picking
                        // end, empty input is refused whatever the pallet setting says.
                        Messages.ZeigeMeldung(5340);  //(Die Annahme einer Onlinekommissionierung ohne Ziel-VE ist bei diesem Belegart nicht erlaubt)
                        istAbfragenNochmal = true;
                        continue;
                    }

                    //Wenn es im Belegart ein Palettenverwendung "Pflichtig" ist kann
                    //die Eingabe nicht leer sein (Abfrage NVE ist nun mal Pflicht, 
                    //soll man dann was dafür buchen!
                    else if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungZielPaletteErforderlich == 1)
                    {
                        Messages.ZeigeMeldung(5217);    //(Leere Eingabe der Versandeinheit ist verboten, bitte korrigieren Sie den Eintrag, oder brechen Sie die Erfassung ab!)
                        istAbfragenNochmal = true;
                        continue;
                    }

                    //Bei Palettenverwendung "Möglich"
                    else if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungZielPaletteErforderlich == 2)
                    {
                        //Keine Ziel-VE Übergabe, ist aber zulässig
                        //Abfrage
                        System.Windows.Forms.DialogResult Ergebnis = Messages.ZeigeMeldung(5218); //(Kornikommisionierung ohne Angabe der Versandeinheit wird behandelt wie Ende-Meldung, wollen Sie die Kornikommisionierung ohne NVE trotzdem durchführen?)
                        //Nochmal reinspringen, weil keine Antwort
                        if (Ergebnis == System.Windows.Forms.DialogResult.No)
                        {
                            // A No answer repeats the dialog. Any other answer falls through with
                            // the empty unit, so one of the two end-position branches below builds
                            // the position. A pallet setting other than 1 or 2 accepts empty input
                            // without asking.
                            istAbfragenNochmal = true;
                            continue;
                        }
                    }
                }

                //Übernahme der Palettenmasse
                if (!string.IsNullOrEmpty(frmKomVE.txtBruttogewicht.Text))
                {
                    // Decimal.Parse uses the current culture; text it can't parse throws out of
                    // this method, because only the unit parse further down is wrapped in try.
                    bruttogewicht = Decimal.Parse(frmKomVE.txtBruttogewicht.Text);
                }

                if (!string.IsNullOrEmpty(frmKomVE.txtNettogewicht.Text))
                {
                    nettogewicht = Decimal.Parse(frmKomVE.txtNettogewicht.Text);
                }

                if (!string.IsNullOrEmpty(frmKomVE.txtTaragewicht.Text))
                {
                    taragewicht = Decimal.Parse(frmKomVE.txtTaragewicht.Text);
                }

                if (!string.IsNullOrEmpty(frmKomVE.txtLaenge.Text))
                {
                    laenge = Decimal.Parse(frmKomVE.txtLaenge.Text);
                }

                if (!string.IsNullOrEmpty(frmKomVE.txtBreite.Text))
                {
                    breite = Decimal.Parse(frmKomVE.txtBreite.Text);
                }

                if (!string.IsNullOrEmpty(frmKomVE.txtHoehe.Text))
                {
                    hoehe = Decimal.Parse(frmKomVE.txtHoehe.Text);
                }

                if (!string.IsNullOrEmpty(frmKomVE.txtAnzahlLagen.Text))
                {
                    // Parsed as an int, so "3" gives 3 while "3,5" throws.
                    anzahlLagen = int.Parse(frmKomVE.txtAnzahlLagen.Text);
                }

                //Richtige Art der Beleg-Positionen erzeugen
                if (neuNVEStr == string.Empty && _session.aktuellerBeleg.Belegart.AbfragePhysikGroessenVE == string.Empty)
                {
                    ////Endemeldung und keine Abfrage NVE, Physikalische Größen
                    neuBelPos = _session.aktuellerBeleg.InitBelegPosition();
                    // Unlike the branch with a unit, NVE is not assigned here; the check after the
                    // loop picks out positions whose NVE is 0 and runs the user exit for them. The
                    // document year comes from the client, not from a unit.
                    neuBelPos.PosType = Enumerations.MDEPositionsArt.mdeKornikommmisionierung;
                    neuBelPos.Artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
                    neuBelPos.BelegJahr = _mandant.BelegIahr;
                    //Position nicht beibehalten
                    neuBelPos.IstPositionNichtBeibehalten = true;
                    // Attaches a position reference with all keys zero and empty texts; nothing
                    // further is set on it in this branch.
                    BelegPositionReferenz refPos = neuBelPos.InitBelegPositionReferenz(0, 0, 0, 0, 0, string.Empty, string.Empty, 0, string.Empty, string.Empty, 0, true);
                    // The flag is still false here, so this continue ends the loop and the end
                    // position goes to the user exit after the loop.
                    continue;
                }

                // Same end position as above, chosen when the document type asks for physical
                // sizes: a pallet reference without a unit number is added and carries the
                // captured weights, dimensions and layer count.
                if (neuNVEStr == string.Empty && _session.aktuellerBeleg.Belegart.AbfragePhysikGroessenVE != string.Empty)
                {
                    //Endemeldung und keine Abfrage NVE, Physikalische Größen
                    neuBelPos = _session.aktuellerBeleg.InitBelegPosition();
                    neuBelPos.PosType = Enumerations.MDEPositionsArt.mdeKornikommmisionierung;
                    neuBelPos.Artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
                    neuBelPos.BelegJahr = _mandant.BelegIahr;
                    //Position nicht beibehalten
                    neuBelPos.IstPositionNichtBeibehalten = true;
                    BelegPositionReferenz refPos = neuBelPos.InitBelegPositionReferenz(0, 0, 0, 0, 0, string.Empty, string.Empty, 0, string.Empty, string.Empty, 0, true);
                    BelegPositionReferenzPal refPal = refPos.NewPaletteRefPos(0, 0, 0, 0, 0, 0, 0, true);
                    refPal.Bruttogewicht = bruttogewicht;
                    refPal.Nettogewicht = nettogewicht;
                    refPal.Taragewicht = taragewicht;
                    refPal.Laenge = laenge;
                    refPal.Breite = breite;
                    refPal.Hoehe = hoehe;
                    refPal.AnzahlLagen = anzahlLagen;

                    // Ends the loop the same way as the branch above.
                    continue;
                }

                //NVE wurde angegeben
                try
                {
                    // Non-numeric input sets neuNVE back to 0, so message 407 can be shown twice.
                    // The flag makes the dialog reappear.
                    neuNVE = Int64.Parse(neuNVEStr);
                }
                catch
                {
                    // Values beyond the Int64 range land here too, because Int64.Parse throws
                    // OverflowException for them.
                    neuNVE = 0;
                    Messages.ZeigeMeldung(407);
                    istAbfragenNochmal = true;
                }

                //VE existiert nicht bzw. ist null
                if (neuNVE == 0)
                {
                    // Input that parses to 0, such as "0", shows only this message. The flag stays
                    // false, so the loop ends, and at this point neuBelPos is null, which the
                    // method returns.
                    Messages.ZeigeMeldung(407); 
                }
                else
                {
                    short belegJahr = 0;
                    int usn = 0;
                    // getPaletteDaten supplies the unit's document year. When it reports false, no
                    // position is built, the flag stays false and the method returns null.
                    if (getPaletteDaten(neuNVE, out usn, out belegJahr))
                    {
                        //daten von VE holen
                        string sqlVE = "SELECT abaPaletten.Versandeinheit, abaPaletten.BelegJahr, abaPaletten.LagerplatzID" +
                            ", abaPalettenLadungstraeger.Ladungstraeger" +
                                        " FROM abaPaletten " +
                                        "LEFT JOIN abaPalettenLadungstraeger ON(" +
                                        "abaPaletten.Mandant = abaPalettenLadungstraeger.Mandant"+
                                        " AND abaPaletten.Versandeinheit = abaPalettenLadungstraeger.Versandeinheit" +
                                        " AND abaPaletten.BelegJahr = abaPalettenLadungstraeger.BelegJahr" +
                                        " AND Typ = 0" +
                                        ")" +
                                        " WHERE abaPaletten.Mandant = " + _mandant.MandantID.ToString() +
                                        " AND abaPaletten.Versandeinheit = " + neuNVE.ToString() +
                                        " AND abaPaletten.BelegJahr = " + belegJahr.ToString();
                        
                        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                        DataTable _dtData = _dbManager.GetDataTable(sqlVE, "abaPaletten");
                        Cursor.Current = System.Windows.Forms.Cursors.Default;

                        //wenn die DB Tabelle nichts hergibt
                        //bei PPS und EKonline mit Buchen ueber IBS, dann ziehe nochmal von dem Publisher
                        if (_konfigurator.Settings.Online && (_dtData != null) && (_dtData.Rows.Count == 0))
                        {
                            // Reached only when online and the local query returned a non-null
                            // table with no rows; a null table skips this fallback. The status
                            // text is saved so that it can be put back after the publisher call on
                            // both the success and the error path.
                            string sSt = lblPosStatustext.Text;
                            try
                            {
                                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                                // The publisher result replaces the local table; if it has no rows
                                // either, the checks below report the unit as not found.
                                _dtData = _dbManager.GetDataTableFromPublisher(sqlVE, "abaPaletten");
                                Cursor.Current = System.Windows.Forms.Cursors.Default;
                                lblPosStatustext.Text = sSt;
                            }
                            catch (Exception ExpMess)
                            {
                                Cursor.Current = System.Windows.Forms.Cursors.Default;
                                // After an error the empty local table stays in _dtData, so once
                                // this message closes, the unit is reported as not found and the
                                // method returns null.
                                string strMess = ExpMess.Message.ToString();
                                strMess += "\nHashCode-" + ExpMess.GetHashCode().ToString() + "\n";
                                //3056 "Dezimalschreibweise" oder "Trennzeichen" oder "Datumsschreibweise" aus der Arbeitsumgebung muss "invariant" beim Server gesetzt werden
                                strMess = Tools.ChangeKHKSeparotorSymbol(strMess);
                                // Any {0} left in the exception text is removed before the text is
                                // passed as the argument of message 5151.
                                strMess = strMess.Replace("{0}", "");
                                System.Windows.Forms.DialogResult Ergeb = Messages.ZeigeMeldung(5151, strMess);
                                // Yes clears _autoSync; setChargeWareneinsatz and
                                // setSeriennummernWareneinsatz use that flag to decide whether the
                                // production order is read.
                                if (Ergeb == System.Windows.Forms.DialogResult.Yes)
                                {
                                    _autoSync = false;
                                }

                                lblPosStatustext.Text = sSt;
                            }
                        }



                        // Both a null table and an empty one show message 5015 with the unit
                        // number and end the method with null, without showing the dialog again.
                        if (_dtData == null)
                        {
                            Messages.ZeigeMeldung(5015, neuNVE.ToString());
                            return null;
                        }

                        if ((_dtData != null) && (_dtData.Rows.Count == 0))
                        {
                            Messages.ZeigeMeldung(5015, neuNVE.ToString());
                            return null;
                        }

                        //Neue Position erzeugen
                        neuBelPos = _session.aktuellerBeleg.InitBelegPosition();
                        neuBelPos.PosType = Enumerations.MDEPositionsArt.mdeKornikommmisionierung;
                        neuBelPos.Artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
                        // The position takes the unit's own document year, not the client year
                        // used for end positions without a unit.
                        neuBelPos.BelegJahr = belegJahr;
                        neuBelPos.NVE = neuNVE;

                        //hat nur im Erfolgsfall Daten
                        if (_dtData != null && _dtData.Rows.Count > 0)
                        {
                            // The carrier may be DBNull because of the LEFT JOIN; it then becomes
                            // an empty string, and a DBNull storage location becomes 0. The (int)
                            // cast needs the column to hold an Int32.
                            string ladTraeger = _dtData.Rows[0].IsNull("Ladungstraeger") ? string.Empty : (string)_dtData.Rows[0]["Ladungstraeger"];

                            neuBelPos.Ladungstraeger = ladTraeger;

                            neuBelPos.LagerplatzID = _dtData.Rows[0].IsNull("LagerplatzID") ? 0 : (int)_dtData.Rows[0]["LagerplatzID"];

                            //Bezeichnung bestimmen
                            string _strWhFilter = " WHERE Aktiv = -1 AND Mandant = " + _mandant.MandantID.ToString() +
                                                        " AND Ladungstraeger = " + Tools.Str2Sql(ladTraeger);

                            // The description is looked up by carrier, filtered on Aktiv and the
                            // client; an empty carrier is looked up as an empty value.
                            neuBelPos.Bezeichnung1 = (string)_mandant.vntLookup("Bezeichnung", "jallaRex", _strWhFilter, "");
                        }



                        //Position erstellen
                        BelegPositionReferenz neuBelPosRefPos = neuBelPos.InitBelegPositionReferenz(0, 0, 0, 0, 0, string.Empty, string.Empty, 0, string.Empty, string.Empty, 0, true);
                        // This pallet reference carries the unit number. Its document year is
                        // replaced by the unit's year only when that year is positive.
                        BelegPositionReferenzPal neuBelPosRefPosPal = neuBelPosRefPos.AddPaletteRefPos(0, neuNVE, 0, 0, 0, 0, 0, true);
                        //hier wird die Palette in der neuBelPosRefPosPal angelegt
                        //Keine Palettenobjekt muessen erstellt werden, da diese komplett auf dem Server gemacht werden.

                        if (belegJahr > 0)
                        {
                            neuBelPosRefPosPal.BelegJahr = belegJahr;
                        }

                        //Physikalische Groessen Palette
                        neuBelPosRefPosPal.Bruttogewicht = bruttogewicht;
                        neuBelPosRefPosPal.Nettogewicht = nettogewicht;
                        neuBelPosRefPosPal.Taragewicht = taragewicht;
                        neuBelPosRefPosPal.Laenge = laenge;
                        neuBelPosRefPosPal.Breite = breite;
                        neuBelPosRefPosPal.Hoehe = hoehe;
                        neuBelPosRefPosPal.AnzahlLagen = anzahlLagen;

                        //User-Exit durchführen
                        bool usrExitOK = executeEvents2(neuBelPos, "initPositionOnlineKommissionierung", null);
                        // A rejecting user exit removes the position from the document again and
                        // repeats the dialog, so the user can enter another unit. Positions with a
                        // unit therefore pass their user exit inside the loop.
                        if (!usrExitOK && neuBelPos != null)
                        {
                            _session.aktuellerBeleg.DeleteBelegPosition(neuBelPos.Index);
                            neuBelPos = null;
                            istAbfragenNochmal = true;
                        }
                    }
                }
            }
            while (istAbfragenNochmal == true);

            // Released once the loop has ended.
            frmKomVE.Dispose();



            // User-Exit(s) Beleg-Position
            //Hier wird der initPositionEvent für alle BelegPositionen ausgeführt
            bool ExitOK;
            //simple Ende-Position
            if (neuBelPos != null && neuBelPos.NVE == 0)
            {
                //User-Exit durchführen
                ExitOK = executeEvents2(neuBelPos, "initPositionOnlineKommissionierung", null);
                // The user exit just above runs only for positions whose NVE is 0, because
                // positions with a unit already passed it inside the loop; each position is
                // checked once. A rejection here deletes the position and the method returns null
                // without asking again.
                if (!ExitOK && neuBelPos != null)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(neuBelPos.Index);
                    neuBelPos = null;
                }
            }
            return neuBelPos;
        }

        /// <summary>
        /// Decides whether the current document still needs a recipient. It gives false when the
        /// session, the document or its type is missing. With MitEmpfaenger it starts at true and
        /// the later rules can only turn it off; without the flag it starts at false and only an EK
        /// or VK target document with no recipient turns it on.
        /// </summary>
        private bool mitEmpfaenger()
        {
            bool returnValue = false;

            if (_session == null)
            {
                return returnValue;
            }

            if (_session.aktuellerBeleg == null)
            {
                return returnValue;
            }

            if (_session.aktuellerBeleg.Belegart == null)
            {
                return returnValue;
            }

            if (_session.aktuellerBeleg.Belegart.MitEmpfaenger)
            {
                returnValue = true;

                // A target document that already has a recipient, or failing that a production
                // order id, removes the need. For example, Empfaenger "" with FaBelID 12 gives
                // false, and a missing Sollbeleg leaves true.
                if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                {
                    if (_session.Sollbeleg != null)
                    {
                        if ((_session.Sollbeleg.Empfaenger != "") && (_session.Sollbeleg.Empfaenger != null))
                        {
                            returnValue = false;
                        }
                        else if (_session.Sollbeleg.FaBelID != 0)
                        {
                            returnValue = false;
                        }
                    }
                }

                // PPS types never need a recipient here, whatever the target document holds.
                if (_session.aktuellerBeleg.Belegart.IstPPS)
                {
                    returnValue = false;
                }

                // In any scan mode other than 0, a recipient already set on the document itself is
                // enough.
                if (_session.aktuellerBeleg.Belegart.ScanModus != 0)
                {
                    if (!String.IsNullOrEmpty(_session.aktuellerBeleg.Empfaenger))
                    {
                        returnValue = false;
                    }
                }
            }
            else
            {
                returnValue = false;

                // Without the type flag, EK and VK target documents still need a recipient when
                // the target document has none; a missing Sollbeleg or a non-target type leaves
                // false.
                if (_session.aktuellerBeleg.Belegart.IstEKBeleg)
                {
                    if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                    {
                        if (_session.Sollbeleg != null)
                        {
                            if ((_session.Sollbeleg.Empfaenger == "") || (_session.Sollbeleg.Empfaenger == null))
                            {
                                returnValue = true;
                            }
                        }
                    }
                }
                else if (_session.aktuellerBeleg.Belegart.IstVKBeleg)
                {
                    if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
                    {
                        if (_session.Sollbeleg != null)
                        {
                            if ((_session.Sollbeleg.Empfaenger == "") || (_session.Sollbeleg.Empfaenger == null))
                            {
                                returnValue = true;
                            }
                        }
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Settet die Transporteinheit beim Erstellen eines neuen Beleges.
        /// Wird dort verwendet wo die VE vor dem Anlegen der ersten Position eingegeben wird. Z.B. Retourenannahme.
        /// </summary>
        private bool setTRByBelegInit()
        {
            // Returns true unless the unit dialog is cancelled. Because && short-circuits,
            // setTransporteinheit is called only for Sammelbeleg withdrawal documents, and all
            // other types pass with true without a prompt.
            bool boolReturn = true;

            if (!_session.aktuellerBeleg.Belegart.MitTransporteinheit)
            {
                return boolReturn;
            }

            if (IsSammelBeleg() && IsEntnahme() && setTransporteinheit() == System.Windows.Forms.DialogResult.Cancel)
            {
                boolReturn = false;
            }

            return boolReturn;
        }

        /// <summary>
        /// Asks for a workstation for active-charge types. Cancel, or a workstation that didn't
        /// initialize, clears the current document; since the method returns nothing, that null is
        /// the only trace of the abort.
        /// </summary>
        private void setArbeitsplatz2ActiveCharge()
        {
            if (!_session.aktuellerBeleg.Belegart.IstAktiveCharge)
            {
                return;
            }

            Arbeitsplatz arbeitsplatz = new Arbeitsplatz(_dbManager, _tools, _mandant.MandantID);
            System.Windows.Forms.DialogResult dialogResult = arbeitsplatz.GetArbeitsplatzDialog(string.Empty);
            if (dialogResult == System.Windows.Forms.DialogResult.Cancel || !arbeitsplatz.IsInitialize)
            {
                _session.aktuellerBeleg = null;
                return;
            }

            _session.aktuellerBeleg.Arbeitsplatz = arbeitsplatz.Arbeitsplatznummer;
        }

        /// <summary>
        /// Setzen des Lagerplatzes aus usn der Transporteinheit.
        /// </summary>
        private void setLPFromTransporteinheit()
        {
            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.TransporteinheitLagerID == 0)
            {
                return;
            }

            // The two conditions differ only in IsLagerUmbuchung, so at most one of them runs, and
            // both do the same thing: copy the unit's storage location id into the location field
            // and validate it through pruefenLagerPlatz. A location id of 0 returned earlier.
            if (IsLagerUmbuchung() && IsSammelBeleg() && IsEntnahme())
            {
                // Startposition Lagerplatz setzen
                txtPosLagerplatz.Text = _session.aktuellerBeleg.TransporteinheitLagerID.ToString();
                pruefenLagerPlatz();
            }

            if (!IsLagerUmbuchung() && IsSammelBeleg() && IsEntnahme())
            {
                //Quell-Lagerplatz setzen
                txtPosLagerplatz.Text = _session.aktuellerBeleg.TransporteinheitLagerID.ToString();
                pruefenLagerPlatz();
            }
        }

        /// <summary>
        /// Setzen der VE.
        /// </summary>
        private System.Windows.Forms.DialogResult setTransporteinheit()
        {
            // Returns OK without a dialog when the type needs no unit or the document already has
            // one, so the user is asked at most once per document.
            if (!_session.aktuellerBeleg.Belegart.MitTransporteinheit)
            {
                return System.Windows.Forms.DialogResult.OK;
            }

            if (_session.aktuellerBeleg.Transporteinheit != string.Empty)
            {
                return System.Windows.Forms.DialogResult.OK;
            }

            string transporteinheit;
            int transporteinheitLagerID;

            System.Windows.Forms.DialogResult dialogResult = System.Windows.Forms.DialogResult.None;
            // A non-empty unit from the dialog is stored with its location id whatever button
            // closed the dialog; that button result is still returned at the end.
            dialogResult = GetTransportDialog(out transporteinheitLagerID, out transporteinheit);
            if (transporteinheit != string.Empty)
            {
                _session.aktuellerBeleg.Transporteinheit = transporteinheit;
                _session.aktuellerBeleg.TransporteinheitLagerID = transporteinheitLagerID;
            }
            else if (dialogResult != System.Windows.Forms.DialogResult.OK && transporteinheit == string.Empty)
            {
                // Anforderung ad768864, Nr.2, 12.08.2014
                Messages.ZeigeMeldung(407);
                // An empty unit with any result other than OK shows message 407 and returns
                // Cancel, which makes setTRByBelegInit return false. An empty unit with OK stores
                // nothing and goes on with OK.
                dialogResult = System.Windows.Forms.DialogResult.Cancel;
                return dialogResult;
            }

            // With no positions there is nothing to relocate.
            if (_session.aktuellerBeleg.BelPosList.Count == 0)
            {
                return dialogResult;
            }

            if (_session.aktuellerBeleg.Belegart.IstEKBeleg || _session.aktuellerBeleg.Belegart.IstVKBeleg || _session.aktuellerBeleg.Belegart.IstInventur)
            {
                // For EK, VK and inventory documents, existing positions take over the unit's
                // storage location when its id is positive; the -1 arguments and true are passed
                // as they are.
                if (transporteinheitLagerID > 0)
                {
                    aktualisierenLPBelPos(transporteinheitLagerID, -1, -1, true);
                }
            }

            return dialogResult;
        }

        /// <summary>
        /// Asks once for an order number on picking documents that don't have one yet. The dialog
        /// result is not checked, so ReturnValue is stored however the dialog was closed.
        /// </summary>
        private void setBestellnummer()
        {  
            if (!_session.aktuellerBeleg.Belegart.IstKommissionierung)
            {
                return;
            }

            if (_session.aktuellerBeleg.Bestellnummer != string.Empty)
            {
                return;
            }

            string bestellnummer;

            frmInput dialog = new frmInput();
            dialog.Text = "Bestellnummer";
            dialog.lblInfo.Text = "Bestellnummer";
            dialog.ShowDialog();
            bestellnummer = dialog.ReturnValue;
            dialog.Dispose();

            // Checked again after the dialog; a null document gets nothing.
            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            _session.aktuellerBeleg.Bestellnummer = bestellnummer;
        }

        /// <summary>
        /// Prepares charge capture for a production order. When _autoSync is set, the order is read
        /// and checked; otherwise only a missing id aborts. A charge linked to the order is then
        /// taken directly, picked in a dialog, or replaced by placeholder values. A workstation is
        /// asked for last.
        /// </summary>
        private void setChargeWareneinsatz()
        {
            int fertigungsauftrag = 0;
            string artikelnummer = string.Empty;

            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (!_session.aktuellerBeleg.Belegart.IstChargenWareneinsatz)
            {
                return;
            }

            fertigungsauftrag = _session.aktuellerBeleg.GetFertigungsauftragID();
            
            if (_autoSync)
            {
                //für die Anzeige Daten aus dem FA holen
                string artbez = "";
                int chargeauspraegung = 0;
                decimal menge = 0;
                decimal liefermenge = 0;
                int feldnummer = 0;
                // All values go in by ref and the order id is checked afterwards; 0 shows message
                // 5239 and clears the document. This call is the only place artikelnummer gets
                // filled.
                _session.aktuellerBeleg.GetFertigungsauftrag(ref fertigungsauftrag, ref artbez, ref artikelnummer, ref chargeauspraegung, ref menge, ref liefermenge, ref feldnummer);

                if (fertigungsauftrag == 0)
                {
                    Messages.ZeigeMeldung(5239);

                    _session.aktuellerBeleg = null;
                    return;
                }
            }
            else
            {
                // Kein Fertigungsauftrag angegeben
                if (fertigungsauftrag == 0)
                {
                    // Without sync the order isn't read, so only a missing id aborts and
                    // artikelnummer stays empty.
                    _session.aktuellerBeleg = null;
                    return;
                }
            }
            

            //Charge zum FA nachschauen
            System.Windows.Forms.DialogResult dialogResult;
            KHKCharge charge = new KHKCharge(_dbManager, _mandant);

            // Counts the charges of this client linked to the order through USER_FaBelID.
            string sqlstr = "SELECT USER_FaBelID FROM KHKChargen WHERE USER_FaBelID = " + fertigungsauftrag + " AND Mandant = " + _mandantId;
            if (_dbManager.GetDataTable(sqlstr, "KHKChargen").Rows.Count == 0)
            {
                //eine neue Position anlegen
                _session.aktuellerBeleg.ChargeWareneinsatz.Artikelnummer = artikelnummer == string.Empty ? "0" : artikelnummer;
                // No linked charge: the charge data gets placeholders. The article is "0" when the
                // order gave none, the charge is "0", and no charge dialog appears.
                _session.aktuellerBeleg.ChargeWareneinsatz.Charge = "0";
                _session.aktuellerBeleg.ChargeWareneinsatz.FABelID = fertigungsauftrag;
                _session.aktuellerBeleg.ChargeWareneinsatz.Arbeitsplatznummer = "";
            }
            else
            {
                // When the configuration wants the newest charge and the order has exactly one,
                // that charge is read without a dialog and counts as OK; two or more charges, or
                // none, open the charge dialog.
                if (_dbManager.Konfiguration.Chargenwareneinsatz.VerwendungNeuesteCharge == true)
                {
                    //Liste der bekannten Chargen abfragen und bei nur einer den Chargendialog nicht aufrufen
                    List<Structurs.ChargeWareneinsatzStructur> Charg_struct_list = charge.GetChargeWareneinsatz2FA(fertigungsauftrag);
                    if (Charg_struct_list.Count == 1)
                    {
                        //Chargenwerte in das charge Objekt und die Artikelnummer holen im FA-Snr-Datensatz übernehmen 
                        charge.ReadChargeFromDB(Charg_struct_list[0].Artikelnummer, Charg_struct_list[0].AuspraegungID, Charg_struct_list[0].Charge);
                        //Chargenbarcode ist 100% identisch zu den Stammdaten
                        //und: Aenderung an der Charge ist verboten denn nur 1 Charge dieses FA, daher MeisterChargen Standard ignorieren
                        dialogResult = System.Windows.Forms.DialogResult.OK;
                    }
                    else
                    {
                        //normaler Chargendialog.
                        dialogResult = charge.OpenChargeDialog2Fertigungsauftrag(fertigungsauftrag);
                    }
                }
                else
                {
                    dialogResult = charge.OpenChargeDialog2Fertigungsauftrag(fertigungsauftrag);
                }

                //Kein Fertigungsauftrag angegeben, oder Charge nicht gefunden
                if (dialogResult == System.Windows.Forms.DialogResult.Cancel || !charge.IsInitialize)
                {
                    // Cancel, or a charge that didn't initialize, clears the document and skips
                    // the workstation step.
                    _session.aktuellerBeleg = null;
                    return;
                }

                _session.aktuellerBeleg.ChargeWareneinsatz.Artikelnummer = charge.Artikel;
                _session.aktuellerBeleg.ChargeWareneinsatz.Charge = charge.Charge;
                _session.aktuellerBeleg.ChargeWareneinsatz.FABelID = charge.USER_FaBelID;
                _session.aktuellerBeleg.ChargeWareneinsatz.Arbeitsplatznummer = charge.USER_MaschinenNr;
            }

            System.Windows.Forms.DialogResult dlgResult;

            Arbeitsplatz arbeitsplatz = new Arbeitsplatz(_dbManager, _tools, _mandant.MandantID);
            // The workstation dialog is preselected with the charge's machine number.
            dlgResult = arbeitsplatz.GetArbeitsplatzDialog(charge.USER_MaschinenNr);

            // A number is taken when the dialog wasn't cancelled or the workstation initialized;
            // only Cancel together with no initialization leaves it empty.
            if (dlgResult != System.Windows.Forms.DialogResult.Cancel || arbeitsplatz.IsInitialize)
            {
                _session.aktuellerBeleg.ChargeWareneinsatz.Arbeitsplatznummer = arbeitsplatz.Arbeitsplatznummer;
            }
            else
                _session.aktuellerBeleg.ChargeWareneinsatz.Arbeitsplatznummer = string.Empty;

        }

        /// <summary>
        /// Prepares serial-number capture for a production order. The order id comes from the
        /// document when set, else from GetFertigungsauftragID. The abort rules match those for
        /// charges but use message 5227, and no dialog is shown; the serial-number data is reset
        /// with an empty serial number.
        /// </summary>
        private void setSeriennummernWareneinsatz()
        {
            int fertigungsauftrag = 0;
            string artikelnummer = string.Empty;

            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (_session.aktuellerBeleg.Belegart.SeriennummernWareneinsatzModus == 0)
            {
                return;
            }

            if (_session.aktuellerBeleg.FaBelID == 0)
            {
                fertigungsauftrag = _session.aktuellerBeleg.GetFertigungsauftragID();
            }
            else
            {
                fertigungsauftrag = _session.aktuellerBeleg.FaBelID;
            }

            if (_autoSync)
            {
                //für die Anzeige Daten aus dem FA holen
                string artbez = "";
                int chargeauspraegung = 0;
                decimal menge = 0;
                decimal liefermenge = 0;
                int feldnummer = 0;
                _session.aktuellerBeleg.GetFertigungsauftrag(ref fertigungsauftrag, ref artbez, ref artikelnummer, ref chargeauspraegung, ref menge, ref liefermenge, ref feldnummer);

                if (fertigungsauftrag == 0)
                {
                    // 5227 Fertigungsauftragsnummer {0} ist im System nicht angelegt!
                    Messages.ZeigeMeldung(5227, "0");

                    _session.aktuellerBeleg = null;
                    return;
                }
            }
            else
            {
                // Kein Fertigungsauftrag angegeben
                if (fertigungsauftrag == 0)
                {
                    _session.aktuellerBeleg = null;
                    return;
                }
            }



            //neue Position anlegen
            _session.aktuellerBeleg.SeriennummerWareneinsatz.Artikelnummer = artikelnummer == string.Empty ? "0" : artikelnummer;
            // artikelnummer is filled only by GetFertigungsauftrag, so without sync the article is
            // stored as "0".
            _session.aktuellerBeleg.SeriennummerWareneinsatz.Seriennummer = string.Empty;
            _session.aktuellerBeleg.SeriennummerWareneinsatz.FABelID = fertigungsauftrag;
            _session.aktuellerBeleg.SeriennummerWareneinsatz.Arbeitsplatznummer = "";
        }

        /// <summary>
        /// For IstSeon types, runs Kremation.Init with the current document and the form position;
        /// false clears the current document.
        /// </summary>
        private void setKremation()
        {
            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (!_session.aktuellerBeleg.Belegart.IstSeon)
            {
                return;
            }

            Kremation kre = new Kremation(_dbManager, _tools, _mandant, _session.aktuellerBeleg, this.Location);
            bool returnValue = kre.Init();
            if (returnValue == false)
            {
                _session.aktuellerBeleg = null;
                return;
            }
        }

        /// <summary>
        /// Opens the current position's user fields. It skips when there is no position, when the
        /// type has no user-field dialog, or for a mixed pallet in pallet mode.
        /// </summary>
        private void setUserfelder2AktuellePosition()
        {
            if (_aktuelleBelegPosition == null)
            {
                return;
            }

            if (!_session.aktuellerBeleg.Belegart.MitDialogUserFields)
            {
                return;
            }

            if (IsPalettenMode() && _aktuelleBelegPosition.Palette != null && _aktuelleBelegPosition.Palette.IstMischpalette())
            {
                return;
            }

            _aktuelleBelegPosition.UserFeldes.OpenUserFieldsForm();
        }

        /// <summary>
        /// Returns None when the dialog is skipped, that is with no document, no user-field dialog,
        /// or an IstSeon type; otherwise it returns the result of the user-field form.
        /// </summary>
        private System.Windows.Forms.DialogResult setUserfelder2Beleg()
        {
            if (_session.aktuellerBeleg == null)
            {
                return System.Windows.Forms.DialogResult.None;
            }

            if (!_session.aktuellerBeleg.Belegart.MitDialogUserFields)
            {
                return System.Windows.Forms.DialogResult.None;
            }

            if (_session.aktuellerBeleg.Belegart.IstSeon)
            {
                return System.Windows.Forms.DialogResult.None;
            }

            System.Windows.Forms.DialogResult dlgResult = _session.aktuellerBeleg.UserFeldes.OpenUserFieldsForm();

            return dlgResult;
        }

        private void setBelegUnterschrift()
        {
            //zuerst prüfen ob aktueller Beleg überhaupt mit Unterschrift erfasst wird
            //ist das nicht der Fall weiter mit nächstem Punkt im Ablauf

            if (_session == null)
            {
                return;
            }

            if (_session.aktuellerBeleg == null)
            {
                return;
            }

            if (!_session.aktuellerBeleg.Belegart.MitUnterschrift)
            {
                return;
            }

            frmUnterschrift unterschriftForm = new frmUnterschrift();
            unterschriftForm.ShowDialog();

            if (unterschriftForm.pictureBox.Image == null)
            {
                return;  //KEINE unterschrift drauf, return damit die ist null bleibt
            }

            // The picture box image is cast to Bitmap and the format is recorded as "bmp"; an
            // empty box returned above and left Unterschrift as it was.
            _session.aktuellerBeleg.Unterschrift = (Bitmap)unterschriftForm.pictureBox.Image;
            _session.aktuellerBeleg.UnterschriftFotmat = "bmp";
        }

        /// <summary>
        /// Resets the position screen, then applies type layouts in a fixed order; later steps
        /// override earlier ones. For example, if a picking type also counts as a stock movement
        /// with Bestandswirkung 1, the location label first gets text 14 and then text 15.
        /// </summary>
        private void changeControlsFurBeleg()
        {
            // In pallet mode the article field stands for the unit: the label shows the unit
            // caption, search is hidden and the field takes the size of txtVE_temp.
            if (IsPalettenMode())
            {
                lblPosArtikel.Text = this.bezeichnungVE;
                btnPosArtikelSuche.Visible = false;
                txtPosArtikel.Size = txtVE_temp.Size;
            }
            else
            {
                lblPosArtikel.Text = this.bezeichnungArtikel;
                txtPosArtikel.Size = txtPosLagerplatz.Size;
                btnPosArtikelSuche.Visible = true;
            }

            // The cached captions are cleared only after lblPosArtikel has taken its text from
            // them.
            this._bezeichnungArtikel = string.Empty;
            this._bezeichnungVE = string.Empty;
            this._bezeichnungFMArtikel = string.Empty;

            this._bezeichnungMAArtVE = string.Empty;
            lblPosStatustext.Text = "";
            lblPosStatustext.Tag = null;
            txtPosLagerplatz.Text = "";
            // The location entry is cleared and locked; only IstLagerplatzAenderbar below unlocks
            // it again.
            _aktuelleLagerplatzId = 0;


            btnPosNeu.Visible = true;
            btnPosBelegSpeichern.Visible = true;
            btnPosBelegSpeichern.Enabled = true;
            btnPosAbbrechen.Visible = true;

            txtPosMenge2.Enabled = false;
            txtPosMenge2.Visible = false;
            lblPosRestMenge.Visible = false;
            lblPosRestMengePos.Visible = false;

            lblPosRestColliPos.Visible = false;

            lblPosFreigabeartStatus.Visible = false;
            lblPosFreigabeart2.Visible = false;
            btnPosFreigegebeArt.Visible = false;
            btnPosSchliessen.Visible = false;

            btnPosPaletteEnde.Visible = false;
            btnPosAufloesenOnlineProduktion.Visible = false;
            btnPosBuchenOnlineProduktion.Visible = false;
            btnPosPaletteStart.Visible = false;
            btnPosPaletteEnde.Visible = false;

            txtPosLagerplatz.Enabled = false;
            btnPosLagerplatzauswahl.Enabled = false;
            // Default label text 11; picking, stock movement and transfer branches below replace
            // it.
            lblPosLagerplatz.Text = Strings.String("*", 11).String;

            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                changeControlsFurSollBeleg();
            }

            // Wenn Lagerplatz in Position änderbar ist...setze Schreibbar in den Control Lager Platz
            if (_session.aktuellerBeleg.Belegart.IstLagerplatzAenderbar)
            {
                txtPosLagerplatz.Enabled = true;
                btnPosLagerplatzauswahl.Enabled = true;
            }

            //Menge änderbar
            if (_session.aktuellerBeleg.Belegart.MengeAenderbarModus == 0)
            {
                // Mode 0 locks the quantity field; any other value unlocks it.
                txtPosMenge.Enabled = false;
            }
            else
            {
                txtPosMenge.Enabled = true;
            }

            // _session.aktuellerBeleg.Belegart.IstLagerBewegung kann man nicht verwenden, weil das auch für Kommissionierung gilt
            if (_session.aktuellerBeleg.Belegart.IstKommissionierung)
            {
                lblPosLagerplatz.Text = Strings.String("*", 14).String;
            }

            if (IsLagerBewegung())
            {
                if (!IsLagerUmbuchung())
                {
                    // For a stock movement that isn't a transfer, Bestandswirkung -1 picks text 14
                    // and any other value picks 15. A transfer always uses 14 and shows that no
                    // target location is set yet.
                    if (_session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                    {
                        lblPosLagerplatz.Text = Strings.String("*", 14).String;
                    }
                    else
                    {
                        lblPosLagerplatz.Text = Strings.String("*", 15).String;
                    }
                }
                else
                {
                    lblPosLagerplatz.Text = Strings.String("*", 14).String;
                    lblPosStatustext.Text = "Ziel-LP := <kein>";
                }
            }

            if (_session.aktuellerBeleg.Belegart.IstPalettenFreigabe)
            {
                changeControlsFurPalettenFreigabe();
            }

            if (_session.aktuellerBeleg.Belegart.IstAktiveCharge)
            {
                changeControlsFurAktiveCharge();
            }

            if (_session.aktuellerBeleg.Belegart.IstMDEBelegNichtSpeichern)
            {
                btnPosBelegSpeichern.Visible = false;
                // The close button takes over the cancel button's place, since neither saving nor
                // cancelling is offered.
                btnPosSchliessen.Location = btnPosAbbrechen.Location;
                btnPosAbbrechen.Visible = false;
                btnPosSchliessen.Visible = true;
            }
            if (_session.aktuellerBeleg.Belegart.IstChargenWareneinsatz)
            {
                changeControlsFurChargenWareneinsatz();
            }

            if (_session.aktuellerBeleg.Belegart.OnlineKommissionierungModus != 0)
            {
                // ZielbelegFortsetzenModus 0 picks the plain online picking layout; any other
                // value picks the layout that continues a target document.
                if (_session.aktuellerBeleg.Belegart.ZielbelegFortsetzenModus == 0)
                {
                    changeControlsFuerOnlineKommissionierung();
                }
                else
                {
                    changeControlsFuerOnlineKommissionierungMitZielbelegFortsetzen();
                }
            }

            //Farbe 
            setMandantFarbe2StatusTex();
        }

        /// <summary>
        /// Replaces save and cancel with the release and close buttons and moves the release labels
        /// into the rest-quantity label spots. Without a current position the release button is
        /// disabled and blank.
        /// </summary>
        private void changeControlsFurPalettenFreigabe()
        {
            if (!_session.aktuellerBeleg.Belegart.IstPalettenFreigabe)
            {
                return;
            }

            btnPosBelegSpeichern.Visible = false;
            btnPosAbbrechen.Visible = false;

            btnPosFreigegebeArt.Location = btnPosBelegSpeichern.Location;
            btnPosSchliessen.Location = btnPosAbbrechen.Location;
            lblPosFreigabeartStatus.Location = lblPosRestMenge.Location;
            lblPosFreigabeart2.Location = lblPosRestMengePos.Location;

            lblPosFreigabeartStatus.Visible = true;
            lblPosFreigabeart2.Visible = true;
            lblPosFreigabeart2.ForeColor = SystemColors.ControlText;
            btnPosFreigegebeArt.Visible = true;
            btnPosSchliessen.Visible = true;

            if (_aktuelleBelegPosition == null)
            {
                btnPosFreigegebeArt.Enabled = false;
                btnPosFreigegebeArt.Text = String.Empty;
                lblPosFreigabeart2.Text = "";
                return;
            }

            btnPosFreigegebeArt.Visible = true;
            // From here the position's Palette is read without a null check.
            btnPosFreigegebeArt.Text = Strings.String("*", 224).String;

            //933 Gesperrt
            if (_aktuelleBelegPosition.Palette.FreigabeStatus == Enumerations.FreigabeStatus.Gesperrt)
            {
                // Blocked pallets disable release and show the block reason; each status branch
                // returns, so only one applies.
                btnPosFreigegebeArt.Enabled = false;
                lblPosFreigabeart2.Text = _aktuelleBelegPosition.Palette.GetSpergrundBezeichnung();
                lblPosFreigabeart2.ForeColor = SystemColors.ActiveCaption;
                return;
            }

            //933 Freigegeben
            if (_aktuelleBelegPosition.Palette.FreigabeStatus == Enumerations.FreigabeStatus.Freigegeben)
            {
                // Released and special release show the same client property text; the property
                // ids are passed as they are.
                btnPosFreigegebeArt.Enabled = true;
                lblPosFreigabeart2.Text = _mandant.MandantEigenschaft(250203805, 0).Wert;
                lblPosFreigabeart2.ForeColor = SystemColors.ActiveCaption;
                return;
            }

            if (_aktuelleBelegPosition.Palette.FreigabeStatus == Enumerations.FreigabeStatus.Sonderfreigabe)
            {
                btnPosFreigegebeArt.Enabled = true;
                lblPosFreigabeart2.Text = _mandant.MandantEigenschaft(250203805, 0).Wert;
                lblPosFreigabeart2.ForeColor = SystemColors.ActiveCaption;
                return;
            }

            //934 Ungeprüft
            if (_aktuelleBelegPosition.Palette.FreigabeStatus == Enumerations.FreigabeStatus.Ungeprueft)
            {
                // Unchecked uses another client property; for any other status the enabled state
                // of the button isn't changed here.
                btnPosFreigegebeArt.Enabled = true;
                lblPosFreigabeart2.Text = _mandant.MandantEigenschaft(250203806, 0).Wert;
                lblPosFreigabeart2.ForeColor = SystemColors.ActiveCaption;
            }
        }

        /// <summary>
        /// Active-charge types hide save and cancel and get only a close button in the cancel
        /// button's place.
        /// </summary>
        private void changeControlsFurAktiveCharge()
        {
            btnPosBelegSpeichern.Visible = false;
            btnPosAbbrechen.Visible = false;

            btnPosSchliessen.Location = btnPosAbbrechen.Location;
            btnPosSchliessen.Visible = true;
        }





        #endregion

    }
}
