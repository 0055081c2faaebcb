/*
 * Turns scanned barcodes, scale readings and dialog results into the position quantity field
 * txtPosMenge and the colli count field txtPosMenge2, then copies the quantities into the
 * reference, batch and pallet structures of a document position. Most paths share three pieces of
 * state: the scan buffer _mengeBarCode, the current position _aktuelleBelegPosition and the open
 * document _session.aktuellerBeleg. SetGewichtAusBarCode sends a buffer either to the EAN39 or the
 * EAN128 handler, and both end in openPositionGewicht, which shows the weight dialog and then
 * replaces the buffer with a fresh empty one. Several paths, such as a cancelled colli dialog,
 * delete the current position and set _aktuelleBelegPosition to null, so callers must check it
 * again after these calls.
 */
#region Using Directives

using System;
using System.Collections;
using System.Data;
using System.Text;
using System.Windows.Forms;

using belnetor.MDE.Device.App;
using belnetor.MDE.Shared;
using belnetor.Waage.Core;

#endregion Using Directives

namespace belnetor.MDE.Device.App
{
    public partial class frmMain : Form
    {
        //11.03.2010
        private string getInfo2Log(BelegPosition pos)
        {
            var info = string.Empty;

            // The first assignment replaces the empty start value. Every entry begins with "\r\n",
            // so each value lands on its own line of the log text. Text values pass through
            // Tools.Str2Sql; numeric values use ToString.
            info = "\r\n txtPosLagerplatz.Text - " + Tools.Str2Sql(txtPosLagerplatz.Text);
            info += "\r\n txtPosArtikel.Text - " + Tools.Str2Sql(txtPosArtikel.Text);

            // The caption written into the log says lblPosBezeichnung, but the value is read from
            // lblPosInfo1.
            info += "\r\n lblPosBezeichnung.Text - " + Tools.Str2Sql(lblPosInfo1.Text);

            // A null position is logged as a marker instead of being dereferenced, so this method
            // can also run while no position is loaded.
            if (pos == null)
            {
                info += "\r\n Position - null";
            }
            else
            {
                info += "\r\n Position.Lagerplatz - " + pos.LagerplatzID.ToString();
                info += "\r\n Position.HerkunftsLPKennung - " + pos.HerkunftsLPKennung.ToString();

                info += "\r\n Position.Artikel - " + Tools.Str2Sql(pos.Artikelnummer);

                info += "\r\n Position.VE - " + pos.NVE.ToString();
                info += "\r\n Position.Bezeichnung1 - " + Tools.Str2Sql(pos.Bezeichnung1);

                info += "\r\n Position.Bezeichnung2 - " + Tools.Str2Sql(pos.Bezeichnung2);

                info += "\r\n Position.Menge - " + pos.Menge.ToString();
                // When pos is not null, this line needs BelPosSubPosListe to be non-null.
                info += "\r\n Position.BelPosSubPosListe.Count - " + pos.BelPosSubPosListe.Count.ToString();
            }

            info += "\r\n txtPosMenge.Text - " + Tools.Str2Sql(txtPosMenge.Text);

            // The three session checks exclude each other, so at most one session line is added:
            // session missing, document missing, or the document's position count.
            if (_session == null)
            {
                info += "\r\n _session - null ";
            }

            if ((_session != null) && (_session.aktuellerBeleg == null))
            {
                info += "\r\n _session.aktuellerBeleg - null ";
            }

            if ((_session != null) && (_session.aktuellerBeleg != null))
            {
                info += "\r\n _session.aktuellerBeleg.BelPosList.Count - " + _session.aktuellerBeleg.BelPosList.Count.ToString();
            }

            return info;
        }

        //13.8.2010
        private void RecalcMengeBasis2EKPosition(BelegPosition belPos)
        {
            //----------------------------------------------------
            //21.4.2010(Beschaffungsvorschlag/SollIstBeleg/MengeBasis)
            //11.5.2010

            //----------------------------------------------------
            //nur EK-Sollbeleg
            //
            //Menge:Basismenge
            //1000:1 = 60:0,06
            //3:0,003(Zahl im Feld muss rund normal runden)
            //
            // 60/1000   *  0,06/60   =   0,06 <- MengeBasis neu
            //
            //Wir setzen die Artikel-Umrechnung (USER_Umrechnung) wieder hilfsweise auf 1, dann haben wir das Ergebnis
            //dann über Umrechnung um

            //04.05.2010(EKOriginalbeleg)
            //----------------------------------------------------

            //--besonderer "Fall"
            if (!_session.aktuellerBeleg.Belegart.IstEKBeleg) return;
            // Only EK target documents that are not purchase-dispo documents and whose position
            // has a referenced target position are recalculated; every other case returns and
            // leaves MengeBasis unchanged.
            if (_session.aktuellerBeleg.Belegart.IstBestelldispo) return;
            if (!_session.aktuellerBeleg.Belegart.IstSollBeleg) return;
            if (belPos.ReferenzBelegPositionSoll == null) return;

            // slope is the base quantity per unit of the referenced target position. Example:
            // reference Menge 500 and MengeBasis 2 give 0.004; a position Menge of 120 then gives
            // 0.48, and rounding to one place (MengeBasisNKS = 1) gives 0.5.
            decimal slope;
            try
            {
                //letztes Ergebnis der Umrechnung zur Ist-Position
                //1000 / 1000  =  1
                //60 / 1000    =  0,06
                slope = belPos.ReferenzBelegPositionSoll.MengeBasis / belPos.ReferenzBelegPositionSoll.Menge;
            }
            catch
            {
                // A reference Menge of zero makes the decimal division throw, and the ratio falls
                // back to 1, so MengeBasis ends up equal to Menge.
                slope = 1;
            }

            try
            {
                //einfach mit Umrechnungswert multiplizieren
                belPos.MengeBasis = belPos.Menge * slope;
                // decimal.Round throws when the place count is negative or above 28. That
                // exception, or an overflow in the multiplication, leads to the catch below.
                belPos.MengeBasis = decimal.Round(belPos.MengeBasis, (int)belPos.ReferenzBelegPositionSoll.MengeBasisNKS);
            }
            catch
            {
                // On any failure the base quantity is set to the plain quantity, with no ratio and
                // no rounding.
                belPos.MengeBasis = belPos.Menge;
            }
        }

        //11.03.2010
        //"8006" 8004 0000000000000006 1001 000 008804 00706
        private void SetGewichtAusBarCode()
        {
            // Runs only with a current position, on a document type with colli handling (MitColli
            // not 0), and with at least 10 buffered characters, so the Substring calls below
            // cannot go out of range.
            if (_aktuelleBelegPosition == null) return;
            if (_session.aktuellerBeleg.Belegart.MitColli == 0) return;
            if (_mengeBarCode.Length < 10) return;

            //"EAN128" auslesen 8006000000000000060010010088040070628.... 3102 0006107810851 28 2021 
            var barcode = _mengeBarCode.ToString();

            // A 22-character code that starts with "8006" is the form SetMengeAusWaage accepts. It
            // returns here with the buffer untouched so that the scale path can still read it.
            var ean = barcode.Substring(0, 4);
            if (ean == "8006" && (barcode.Length == 22))
            {
                //EZG "8006" 8004 0000000000000003 1001 000 006756 00694
                return;
            }

            // Codes that start with "31", "33" or "28" go to the EAN39 handler; every other code
            // is parsed as EAN128.
            ean = barcode.Substring(0, 2);
            if (ean == "31" || ean == "33" || ean == "28")//EAN39 "0003103870564702104"
            {
                SetGewichtAusBarCodeEAN39();
                return;
            }

            SetGewichtAusBarCodeEAN128();
        }

        //12.08.2010
        private void SetGewichtAusBarCodeEAN39()
        {
            // The guards repeat those of SetGewichtAusBarCode, so this handler also holds its own
            // preconditions when it is called directly.
            if (_session.aktuellerBeleg.Belegart.MitColli == 0) return;
            if (_aktuelleBelegPosition == null) return;
            if (_mengeBarCode.Length < 10) return;

            //"EAN128" auslesen 8006000000000000060010010088040070628.... 3102 0006107810851 28 2021 
            var readCode = _mengeBarCode.ToString();

            //EZG auf der Waage "8006" 8004 0000000000000001 1001 000 008276 00684
            //aktuell nicht unterstützt

            //len 22
            var ean = string.Empty;
            // As in the dispatcher, a 22-character "8006" code returns without clearing the
            // buffer.
            ean = readCode.Substring(0, 4);
            if (ean == "8006" && readCode.Length == 22)
            {
                return;
            }

            // Any other prefix discards the scan: the buffer is replaced by a new empty
            // StringBuilder, not cleared in place.
            ean = readCode.Substring(0, 2);
            if (ean != "31" && ean != "33" && ean != "28")
            {
                _mengeBarCode = null;
                _mengeBarCode = new System.Text.StringBuilder();
                return;
            }

            //wir führen die Bereichsabfrage beim Positionsbestätigen durch, ansonsten wird
            //beim Positionsaufruf(Editieren) und Zurückkommen die aufgerufenen Gewichtsform
            //wieder angezeigt, siehe _stack
            //In SetGewichtAusBarCodeEAN128() machen wir ebenso.
            //10.02.2011
            if (_session.aktuellerBeleg.Belegart.IstPositionAutoBestaetigen)
            {
                // On document types that confirm positions automatically, the scan is dropped and
                // no weight dialog opens here.
                _mengeBarCode = null;
                _mengeBarCode = new System.Text.StringBuilder();
                return;
            }

            /*
            0003103870564702104 <-- Beispiel
            0003322870683202021
            28 2310294 21216230235141
            28 2185774 18212849053083
            */

            string musterString = "";
            // ean was read from position 0, so IndexOf finds the prefix there and musterString
            // starts at the beginning of the code.
            if (ean == "31")
            {
                musterString = readCode.Substring(readCode.IndexOf("31"));
            }
            else if (ean == "33")
            {
                musterString = readCode.Substring(readCode.IndexOf("33"));
            }
            else if (ean == "28")
            {
                musterString = readCode.Substring(readCode.IndexOf("28"));
            }

            //"83101" <--Beispiel vom EAN39Code
            //ausgelesenen " 3102  006107  21702" <--Beispiel vom EAN128 Code
            //vom Lesegerät ausgelesen "0003103870564702104" <--Beispiel vom EAN39Code
            if (musterString.Length < 8)
            {
                // A pattern shorter than 8 characters discards the buffer without opening the
                // dialog.
                _mengeBarCode = null;
                _mengeBarCode = new System.Text.StringBuilder();
                return;
            }

            // The dialog consumes the buffer, and openPositionGewicht replaces it afterwards.
            openPositionGewicht();
        }

        //12.08.2010
        private void SetGewichtAusBarCodeEAN128()
        {
            // Parsing fills what BarCode.GetEan returns for each identifier below; the lookups
            // only see this scan after Parse has run.
            BarCode.Parse(_mengeBarCode);

            AiSchemaDetails ean28 = BarCode.GetEan("28"); //Gewicht
            AiSchemaDetails ean310 = BarCode.GetEan("310"); //Gewicht pro kg

            // The weight dialog opens only if element 28 or element 310 has non-empty content.
            // Otherwise the method returns and leaves the buffer as it is.
            var ianOk = false;
            if ((ean28 != null) && (!string.IsNullOrEmpty(ean28.Inhalt))) ianOk = true;
            if ((ean310 != null) && (!string.IsNullOrEmpty(ean310.Inhalt))) ianOk = true;

            if (!ianOk) return;

            openPositionGewicht();
        }

        //12.08.2010
        private void openPositionGewicht()
        {
            // The scan buffer is handed to the dialog along with session, document type, position
            // and tools.
            var frm = new frmPositionGewicht(_session, _session.aktuellerBeleg.Belegart, _aktuelleBelegPosition, _tools, _mengeBarCode);
            frm.ShowDialog();

            // The weight stays 0 unless a branch below assigns it.
            var gewicht = 0.000m;

            var dialResult = frm.DialogResult;
            // OK takes the dialog's total weight as the position quantity.
            if (dialResult == DialogResult.OK)
            {
                gewicht = frm.Gesamtgewicht;
                txtPosMenge.Text = gewicht.ToString("G0");
            }

            else if (dialResult == DialogResult.Cancel && _session.aktuellerBeleg.Belegart.MitColli == 2)
            {
                //Einzelkollis geht er anders los.
                //Archivfall 12855.
                //Da wir einen WMS Beleg einlesen, bei dem aber keine ColliInfo enthalten ist,
                //da muss der Lagerplatz weider 0 werden und die Position im MiniStack auf Filter0
                //gesetzt werden. Kann aber auch mit Gewicht gefüllt werden.
                if (_aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl() == 0)
                {
                    //positionsmenge ist 0
                    //gleich wieder raus
                    txtPosMenge.Text = "0";

                    //und entfernen da sonst  wieder das 00000003Dat von MHLDat anlegt und dann beim Export
                    //Dummereweise mengenmaeßigt doppelt ist
                    _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                    // The position was removed from the document, so the field is set to null to
                    // keep later steps from working on the deleted entry.
                    _aktuelleBelegPosition = null;
                }
                else if (_aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl() > 0)
                {
                    // With existing collis, the quantity shown is the sum held in the first
                    // reference's colli data.
                    gewicht = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliMenge();
                    txtPosMenge.Text = gewicht.ToString("G0");
                }
                else
                {
                    // This branch runs only when GetColliAnzahl returns a negative count; it shows
                    // the position's display quantity.
                    txtPosMenge.Text = _aktuelleBelegPosition.Menge2Display.ToString("G0");
                }
            }

            // Dispose and buffer reset run for every dialog result, so the next scan starts from
            // an empty buffer.
            frm.Dispose();
            frm = null;

            //Archivfall 12855
            _mengeBarCode = null;
            _mengeBarCode = new System.Text.StringBuilder();
        }

        private void openColliFormAutomatisch()
        {
            // Opens only for a visible colli field, a current position, an article with a colli
            // conversion and MitColli exactly 2.
            if (!txtPosMenge2.Visible) return;
            if (_session == null) return;
            if (_aktuelleBelegPosition == null) return;
            if (_aktuelleBelegPosition.Artikel.USER_ColliUmrechnung == 0) return;
            if (_session.aktuellerBeleg.Belegart.MitColli != 2) return;

            // A null buffer is passed, so the dialog starts without scan data.
            var frm = new frmPositionGewicht(_session, _session.aktuellerBeleg.Belegart, _aktuelleBelegPosition, _tools, null);
            frm.ShowDialog();
            // On OK both fields are filled: the weight from the dialog and the count from the
            // first reference's colli list.
            if (frm.DialogResult == DialogResult.OK)
            {
                decimal gewicht = frm.Gesamtgewicht;
                txtPosMenge.Text = gewicht.ToString("G0");

                var colliAnzahl = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl();
                txtPosMenge2.Text = colliAnzahl.ToString();

                // When a deviating count is allowed, the count stored on the position replaces the
                // counted one.
                if (_aktuelleBelegPosition.IstAbweichendeColliAnzahlZulassig)
                {
                    txtPosMenge2.Text = _aktuelleBelegPosition.USER_ColliAnzahl.ToString();
                }
            }
            else
            {
                //kann in hier bei ScanModeEvent bei Eingabe im Mengenfeld passieren!!!
                //die Position(e) sind aber noch nicht in der Liste. Bei return undClose Return
                //über ESC wird eine Position gelöscht.
                //08.11.2010
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                // Any result other than OK deletes the position and clears the reference, as
                // described in the comment above.
                _aktuelleBelegPosition = null;
            }

            //17.12.2010
            frm.Dispose();
            frm = null;
        }

        /// <summary>
        /// Returns DialogResult.None when no dialog was shown, so the caller can tell "not opened"
        /// apart from OK or Cancel. The total colli weight is written into the ref argument.
        /// </summary>
        private DialogResult setColliOpenGewichtForm(ref decimal gesamtColliGewicht)
        {
            if (!txtPosMenge2.Visible) return DialogResult.None;
            if (_session == null) return DialogResult.None;
            if (_aktuelleBelegPosition == null) return DialogResult.None;

            // Any MitColli other than 0 qualifies here, while openColliFormAutomatisch needs
            // exactly 2.
            if (_session.aktuellerBeleg.Belegart.MitColli == 0) return DialogResult.None;
            if (_aktuelleBelegPosition.Artikel.USER_ColliUmrechnung == 0) return DialogResult.None;

            var frm = new frmPositionGewicht(_session, _session.aktuellerBeleg.Belegart, _aktuelleBelegPosition, _tools, null);

            // The fields below are refreshed for every result, Cancel included.
            var dialogResult = frm.ShowDialog();

            // The weight comes from the colli data of the first reference after the dialog, not
            // from the dialog's Gesamtgewicht.
            var gewicht = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliMenge();
            gesamtColliGewicht = gewicht;
            txtPosMenge.Text = gewicht.ToString("G0");

            var colliAnzahl = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl();
            txtPosMenge2.Text = colliAnzahl.ToString();

            if (_aktuelleBelegPosition.IstAbweichendeColliAnzahlZulassig)
            {
                txtPosMenge2.Text = _aktuelleBelegPosition.USER_ColliAnzahl.ToString();
            }

            frm.Dispose();
            frm = null;

            // setColli uses a Cancel result to delete the position on MitColli 2 documents.
            return dialogResult;
        }

        /// <summary>
        /// Fills only txtPosMenge2. The count is taken from the first non-zero of four sources in a
        /// fixed order; nothing is stored on the position.
        /// </summary>
        private void colliBerechnen(decimal posMenge)
        {
            //wird bei Übernahmemenge augeführt. InitPosWerte nochmals prüfen
            //wir übergeben hier bewusst die Menge, siehe Methode InitPosWerte
            if (!txtPosMenge2.Visible) return;
            // Each guard returns without touching the field, so with no colli context the previous
            // text stays.
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;
            if (_session.aktuellerBeleg.Belegart.MitColli == 0) return;
            if (_aktuelleBelegPosition == null) return;
            if (_aktuelleBelegPosition.Artikel.USER_ColliUmrechnung == 0) return;

            //Via WaageEvent geht alles automatisch. Kommt da ein Event muß die Colli-Anzahl und die Menge ermittelt. 
            //Der Mitarbeiter hat nicht die Möglichkeit etwas händisch zu ändern.
            var colliAnzahlListe = 0;
            // Three candidate counts; 0 in each means "not available".
            var colliAnzahlPreselected = 0m;
            var colliAnzahlCalc = 0m;

            //ArchivService 12857 - Download 15.12.2010
            if (_aktuelleBelegPosition != null)
            {
                // Count from the colli list of the first reference; this needs BelPosReferenzListe
                // to have at least one entry.
                colliAnzahlListe = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl();
            }

            // Preselected count from the position's user field. The unboxing cast needs the stored
            // value to be a boxed decimal, or it throws InvalidCastException.
            if ((_aktuelleBelegPosition.Artikel.USER_ColliUmrechnung != 0) &&
                _aktuelleBelegPosition.UserFeldes.Contains("USER_ColliAnzahl"))
            {
                if (_aktuelleBelegPosition.UserFeldes.Contains("USER_ColliAnzahl") &&
                     _aktuelleBelegPosition.UserFeldes.GetValue("USER_ColliAnzahl", false).ToString() != "")
                {
                    colliAnzahlPreselected = (decimal)_aktuelleBelegPosition.UserFeldes.GetValue("USER_ColliAnzahl", false);
                }
                else
                {
                    colliAnzahlPreselected = 0;
                }

                // Rounded up to whole collis, for example 2.3 becomes 3.
                colliAnzahlPreselected = (decimal)Math.Ceiling(Convert.ToDouble(colliAnzahlPreselected));
            }

            // The calculation only runs when the position already has a quantity, but it divides
            // the posMenge argument. Example: posMenge 25 with a conversion of 10 gives 2.5, then
            // 3. The guard above rules out a zero divisor.
            if (_aktuelleBelegPosition.Menge != 0)
            {
                //dann sind wir wieder im Positioneditiermodus und wir brauchen die Menge für die Colli-Berechnung
                //teile die addierte Menge durch die Colli Umrechnung
                decimal con = _aktuelleBelegPosition.Artikel.USER_ColliUmrechnung;
                colliAnzahlCalc = posMenge / con;

                //rund auf
                colliAnzahlCalc = (decimal)Math.Ceiling(Convert.ToDouble(colliAnzahlCalc));
            }

            //Abweichende Colli-Anzahl zugelässig
            if (_aktuelleBelegPosition.IstAbweichendeColliAnzahlZulassig)
            {
                // Priority 1: when a deviating count is allowed, the stored USER_ColliAnzahl wins,
                // even if it is 0.
                txtPosMenge2.Text = _aktuelleBelegPosition.USER_ColliAnzahl.ToString();
                return;
            }

            // Priority 2 is the counted list, 3 the preselected user field, 4 the calculated
            // value, and the field falls back to "0".
            if (colliAnzahlListe != 0)
            {
                txtPosMenge2.Text = colliAnzahlListe.ToString();
                return;
            }

            if (colliAnzahlPreselected != 0)
            {
                txtPosMenge2.Text = colliAnzahlPreselected.ToString();
                return;
            }

            if (colliAnzahlCalc != 0)
            {
                txtPosMenge2.Text = colliAnzahlCalc.ToString();
                return;
            }

            txtPosMenge2.Text = "0";
        }

        /// <summary>
        /// Checks the typed colli count against the colli data, stores it on the position and may
        /// replace posMenge with the weight from the dialog. On MitColli 2 documents, a cancelled
        /// dialog deletes the position.
        /// </summary>
        private void setColli(ref decimal posMenge)
        {
            //ausschalten bei keinen Colli-Artikeln
            if (!txtPosMenge2.Visible) return;
            // Same guards as colliBerechnen: nothing happens without a colli context.
            if (_session == null) return;
            if (_session.aktuellerBeleg == null) return;
            if (_session.aktuellerBeleg.Belegart.MitColli == 0) return;
            if (_aktuelleBelegPosition == null) return;
            if (_aktuelleBelegPosition.Artikel.USER_ColliUmrechnung == 0) return;

            //bei Menge = 0 dann Colli auf 0 setzen
            if (posMenge == 0)
            {
                //dann setzen wir auch die Colli-Anzahl auf 0 und löschen die Positionsanzahl: BelegPositionReferenzPal
                _aktuelleBelegPosition.USER_ColliAnzahl = 0;
                // A quantity of 0 resets both the property and the user field, and empties the
                // colli list of the first pallet reference, if there is one.
                _aktuelleBelegPosition.UserFeldes.SetValue("USER_ColliAnzahl", 0);

                var bpRef = _aktuelleBelegPosition.BelPosReferenzListe[0];
                if (bpRef.BelPosReferenzPalettenList.Count > 0)
                {
                    var bpRefPal = bpRef.BelPosReferenzPalettenList[0];
                    bpRefPal.PalettenReferenzCollisList.Clear();
                }

                return;
            }

            //prüfen - Via Tastaturn kann hier auch falsche Eingaben übergeben werden
            //weil Abweichende Colli-Anzahl zulässig = true ist wird hier immer der Eingabewert geprüft
            var colliAnzahl_Unchecked = 0m;
            // An empty count field returns without storing anything, so the earlier values stay on
            // the position.
            string sColliAnzahl = txtPosMenge2.Text.Trim();
            if (System.String.IsNullOrEmpty(sColliAnzahl))
            {
                return;
            }

            // The separator is adjusted before conversion, so both a dot and a comma can be typed.
            // On a parse failure, message 407 is shown and the field is selected so it can be
            // typed again.
            try
            {
                //Umformatieren, Punkt, Komma
                colliAnzahl_Unchecked = Convert.ToDecimal(Tools.ChangeDecimalSeparator(sColliAnzahl));
            }
            catch (System.Exception)
            {
                Messages.ZeigeMeldung(407);
                txtPosMenge2.SelectAll();
                txtPosMenge2.Focus();
                return;
            }

            //Mit dieser Option(IstAbweichendeColliAnzahlZulassig) macht die 2.Spalte auch Sinn
            var istColliAnzahlGleich = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliAnzahl();
            DialogResult comebackColli = DialogResult.None;
            if (istColliAnzahlGleich != 0)
            {
                // Quantity held by the first reference's colli data, compared with the incoming
                // posMenge.
                decimal posMengeChecked = _aktuelleBelegPosition.BelPosReferenzListe[0].GetColliMenge();
                if (_aktuelleBelegPosition.IstAbweichendeColliAnzahlZulassig)
                {
                    _aktuelleBelegPosition.USER_ColliAnzahl = colliAnzahl_Unchecked;
                }
                else if ((colliAnzahl_Unchecked != istColliAnzahlGleich) || (posMenge != posMengeChecked))
                {
                    //Es muss jede eingegebene Colli-Anzahl geprüft werden. Entweder wird die eingegeben Anzahl stimmt mit dem 
                    //mathematisch erfassten Anzahl überein. Ansonsten kommt die Meldung. In dem Fall das die Anzahl überein-
                    //stimmt. muss im eine Warnmeldung angezeigt werden (würde bedeuten das alle Ctr-Positionen überprüft 
                    //werden müssen).
                    decimal di3 = 0m;

                    // A mismatch opens the weight dialog. Example: the list holds 4 collis but 5
                    // was typed, so the dialog runs, both fields are refreshed, and posMenge
                    // returns to the caller as the colli data's weight.
                    comebackColli = setColliOpenGewichtForm(ref di3);
                    posMenge = di3;
                }
                else
                {
                    txtPosMenge2.Text = colliAnzahl_Unchecked.ToString();
                }
            }
            else
            {
                txtPosMenge2.Text = colliAnzahl_Unchecked.ToString();
            }

            // With deviating counts allowed, the stored count (set just above when list data
            // exists) replaces the typed one.
            if (_aktuelleBelegPosition.IstAbweichendeColliAnzahlZulassig)
            {
                colliAnzahl_Unchecked = _aktuelleBelegPosition.USER_ColliAnzahl;
                txtPosMenge2.Text = colliAnzahl_Unchecked.ToString();
            }

            //weitere Aufgabe - Festsetzen zur Speicherung
            //bBela.Belegart.MitColli = 1 = Klassisch wie wir es benutzen
            //bBela.Belegart.MitColli = 2 = Quasi als einzelne Position, muss aber analog unsere klassischen Gewicht ermitteln
            //hier muss man denn CollianzahlAnzahl schon haben. Sonst kannst zwar die Menge sehr wohl ändern, die Positionsmenge bleibt aber trotzdem gleich.
            _aktuelleBelegPosition.USER_ColliAnzahl = colliAnzahl_Unchecked;
            _aktuelleBelegPosition.UserFeldes.SetValue("USER_ColliAnzahl", colliAnzahl_Unchecked);

            //bei abweichenden Colli-Anzahl (994) wird diese Position direkt beim Verlassen der Mengeform raus gelöscht.
            //Clear wird von MiniStackPositionData aufgerufen. Colli - 19.10.2010
            if ((_session.aktuellerBeleg.Belegart.MitColli == 2) && (comebackColli == DialogResult.Cancel))
            {
                // comebackColli can only be Cancel if the dialog path ran, so this deletion
                // happens only after a mismatch that was cancelled.
                _session.aktuellerBeleg.DeleteBelegPosition(_aktuelleBelegPosition.Index);
                _aktuelleBelegPosition = null;
            }
        }

        //27.12.2007
        private void pruefenSonderNVEnummer(ref string eingabe)
        {
            //empty
            if (String.IsNullOrEmpty(eingabe)) return;

            //nur 18-stellige NVE-Nummern werden geprüft
            if (eingabe.Length != 18) return;

            //unterstützte Kennnung
            var ean128 = eingabe.Substring(0, 2);
            // Only 18-character input that starts with "34" is looked at; everything else leaves
            // the ref argument unchanged.
            if (ean128 != "34") return;

            var sb = new StringBuilder(eingabe);

            // The input is parsed from a copy, so a scan buffer is not involved.
            BarCode.Parse(sb);

            var ean34 = BarCode.GetEan("34"); //NVE-Nummer
            if (ean34 == null) return;

            // If element 34 is recognised, "00" is put in front, so the caller's string grows to
            // 20 characters.
            eingabe = "00" + eingabe;
        }

        //11.03.2010
        private void SetMengeAusBarCode()
        {
            // The whole barcode-to-quantity step can be switched off in the configurator settings.
            if (!_konfigurator.Settings.InMengeFeldEAN128Erlauben) return;

            if (_mengeBarCode == null) return;
            if (_mengeBarCode.Length == 0) return;
            // This length check also covers the empty case above: fewer than 4 characters are
            // ignored.
            if (_mengeBarCode.Length < 4) return;

            // z stays 0 when no element gives a value, and a 0 leaves the quantity field
            // untouched.
            var z = new decimal(0.00);

            BarCodeParser bcparser = new BarCodeParser(_tools);
            bcparser.ParseBarCode(_mengeBarCode);

            // The lookups below use BarCode, so they read the result of this Parse call.
            BarCode.Parse(_mengeBarCode);

            /*
            01.02.2011
            Hier wird eigentlich immer die aktuelle(n) Einstsellung(en) vom Konfigurator gelesen. Dieser ist immer
            die Konfiguration von Anfang da. Via Setup wird die aktuell gültige Konfigurator überschrieben!

            Weil alle Menüpunkt (==Displayfelder) eigentlich einzelne Funktionen darstellen, wird immer der aktuelle
            Boolean - Wert gelesen.
            */
            AiSchemaDetails ai30 = null;
            AiSchemaDetails ai37 = null;
            AiSchemaDetails ai28 = null;
            ai30 = BarCode.GetEan("30");//Gewicht
            ai37 = BarCode.GetEan("37");//gew.Inhalt d. Einheit
            ai28 = BarCode.GetEan("28");//Bedarfung

            // Only one branch is tried: element 30 if allowed, else element 37 if allowed, else
            // element 28 with no setting. If a chosen branch fails to parse, the later elements
            // are not tried.
            if ((_konfigurator.Settings.InMengeFeldAI30Erlauben) && (ai30 != null))
            {
                try
                {
                    // The content is turned into decimal text with the element's Platzhalter; any
                    // parse error is swallowed and z stays 0.
                    string aInhalt = BarCode.ExactDecimal(ai30.Inhalt, ai30.Platzhalter);
                    z = decimal.Parse(aInhalt);
                }
                catch
                {
                }
            }

            else if ((_konfigurator.Settings.InMengeFeldAI37Erlauben) && (ai37 != null))
            {
                try
                {
                    string aInhalt = BarCode.ExactDecimal(ai37.Inhalt, ai37.Platzhalter);
                    z = decimal.Parse(aInhalt);
                }
                catch
                {
                }
            }
            else if (ai28 != null)
            {
                //XLLLLRRRRRM - 12345 12345 6 <--Beispiel
                try
                {
                    // Element 28 needs exactly 11 characters. Example: "12345678906" gives the
                    // five characters "67890" at offset 5, a separator goes in after two digits to
                    // give "67,890" under a comma culture, and this parses to 67.890.
                    var aInhalt = ai28.Inhalt;
                    if (aInhalt != string.Empty && aInhalt.Length == 11)
                    {
                        string cf = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator;
                        aInhalt = aInhalt.Substring(5, 5);
                        aInhalt = aInhalt.Insert(2, cf);

                        z = decimal.Parse(aInhalt);
                    }
                }
                catch
                {
                }
            }

            // The buffer is not reset here, so a later handler in the same pass can still read the
            // scan.
            if (z != 0)
            {
                txtPosMenge.Text = z.ToString("G0");
            }
        }

        //11.3.2010
        private void SetMengeAusWaage(System.ComponentModel.CancelEventArgs e)
        {
            //19.8.2010
            if (_aktuelleBelegPosition == null) return;

            //"EAN128" auslesen 8006000000000000060010010088040070628
            var sWaage = _mengeBarCode.ToString().Trim();//Eingabe über Tastatur/ScanModeEvent

            // Only a trimmed 22-character code that starts with "8006" is sent to the scale; any
            // other input returns and leaves both field and buffer unchanged.
            if (sWaage.Length != 22) return;

            var ean128 = sWaage.Substring(0, 4);
            if (ean128 != "8006") return;

            var waageResult = string.Empty;

            int waageProtokollId = 0;

            var charge = string.Empty;

            // All batch numbers of the position are joined with commas, for example "A1,B2", for
            // the protocol text.
            for (int i = 0; i < _aktuelleBelegPosition.ChargenListe.Count; i++)
            {
                if (charge == string.Empty)
                    charge = _aktuelleBelegPosition.ChargenListe[i].Charge;
                else
                    charge = charge + "," + _aktuelleBelegPosition.ChargenListe[i].Charge;
            }

            try
            {
                //21.02.2011
                string artikelnummer = string.Empty;
                string bezeichnung1 = string.Empty;

                // Article number and description come from the referenced target document first;
                // when both are empty, the current position's own values are used.
                getArtikelnummerUndBezeichnung(ref artikelnummer, ref bezeichnung1);

                var waageManager = new WaageManager(_dbManager, _aktuelleBelegPosition);

                //ArtikelKurzinfo
                if (artikelnummer == string.Empty && bezeichnung1 == string.Empty)
                {
                    artikelnummer = _aktuelleBelegPosition.Artikelnummer;
                    bezeichnung1 = _aktuelleBelegPosition.Bezeichnung1;
                }

                string waageString = string.Empty;
                // The protocol text is filled only if the document type asks to store the article
                // in the scale protocol; otherwise an empty string is sent.
                if (_session.aktuellerBeleg.Belegart.SpeichernArtikelInWaageProtokoll)
                {
                    if (charge == string.Empty)
                        waageString = string.Format("{0} {1}", artikelnummer, bezeichnung1);
                    else
                        waageString = string.Format("{0} {1} \nCharge:{2}", artikelnummer, bezeichnung1, charge);
                }

                // The returned string becomes the quantity. An exception is logged, and
                // waageResult stays empty and the protocol id 0.
                waageResult = waageManager.SendCommand(sWaage, _konfigurator.MachineID,
                                                    _aktuelleBelegPosition.MdeBelID, _aktuelleBelegPosition.MdeBelPosID, waageString);

                //Protokollanzeige
                waageProtokollId = waageManager.ProtokolId;
                Log.Save("frmMain.SetMengeAusWaage.ProtoemackolId-" + waageProtokollId.ToString());
            }
            catch (Exception ex)
            {
                Log.Save("frmMain.SetMengeAusWaage() " + ex.Message);
            }

            //22.02.2011
            if ((_aktuelleBelegPosition.UserFeldes.Contains("USER_WaageProtokollID")) && (waageProtokollId > 0))
            {
                _aktuelleBelegPosition.UserFeldes.SetValue("USER_WaageProtokollID", waageProtokollId);
            }

            Log.Save("frmMain.SetMengeAusWaage Value-" + Tools.Str2Sql(waageResult));

            // The field is set even to an empty result; the checks below then decide whether
            // validation is cancelled.
            this.txtPosMenge.Text = waageResult.ToString();

            // The buffer is replaced after every scale request, whether it succeeded or failed.
            _mengeBarCode = null;
            _mengeBarCode = new System.Text.StringBuilder("");

            //fehlerhafte EZG auslesen
            if ((e != null) && (waageResult == string.Empty))
            {
                // With event arguments from a Validating handler, an empty result cancels
                // validation, which keeps focus in the quantity field, and the text is cleared.
                e.Cancel = true;
                this.txtPosMenge.Text = string.Empty;

                return;
            }

            if ((e != null) && (waageResult == "0"))
            {
                // A result of "0" is handled the same way. With null arguments neither check runs,
                // and the text stays as the scale returned it.
                e.Cancel = true;
                this.txtPosMenge.Text = string.Empty;
            }
        }

        //21.2.2011
        private void getArtikelnummerUndBezeichnung(ref string artikelnummer, ref string bezeichnung1)
        {
            // Both outputs are cleared first, so every early return hands empty strings back to
            // the caller.
            artikelnummer = string.Empty;
            bezeichnung1 = string.Empty;

            //Soll = Ist
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg == false) return;
            if (_aktuelleBelegPosition == null) return;
            if (_aktuelleBelegPosition.ReferenzBelegPositionSoll == null) return;
            if (_aktuelleBelegPosition.ReferenzBelegPositionSoll.BelPosReferenzListe == null) return;

            if (_aktuelleBelegPosition.ReferenzBelegPositionSoll.BelPosReferenzListe.Count == 0) return;
            if (_aktuelleBelegPosition.ReferenzBelegPositionSoll.BelPosReferenzListe.Count > 1) return;
            if (_aktuelleBelegPosition.ReferenzBelegPositionSoll.BelPosReferenzListe[0].ReferenzBelPosStID == 0) return;

            int referenzBelPosStId = _aktuelleBelegPosition.ReferenzBelegPositionSoll.BelPosReferenzListe[0].ReferenzBelPosStID;

            string sqlString = "";
            // One command with two SELECT statements returns two tables: the first reaches the
            // article through KHKVKBelegeStuecklisten and KHKVKBelegePositionen, the second
            // through abaMdeBelegePositionen. Both filter on the reference id, the client number
            // and IstSollBeleg = -1.
            sqlString = @"SELECT     KHKVKBelegePositionen.Artikelnummer AS Artikelnummer,  KHKVKBelegePositionen.Bezeichnung1
                        FROM         abaMdeBelegePositionenReferenz INNER JOIN
                                              KHKVKBelegeStuecklisten ON abaMdeBelegePositionenReferenz.Mandant = KHKVKBelegeStuecklisten.Mandant AND 
                                              abaMdeBelegePositionenReferenz.ReferenzBelPosStID = KHKVKBelegeStuecklisten.BelPosStID INNER JOIN
                                              KHKVKBelegePositionen ON KHKVKBelegeStuecklisten.Mandant = KHKVKBelegePositionen.Mandant AND 
                                              KHKVKBelegeStuecklisten.BelPosID = KHKVKBelegePositionen.BelPosID INNER JOIN
                                              abaMdeBelege ON (abaMdeBelege.Mandant = abaMdeBelegePositionenReferenz.Mandant AND 
                                              abaMdeBelege.MachineID = abaMdeBelegePositionenReferenz.MachineID AND 
                                              abaMdeBelege.SessionID = abaMdeBelegePositionenReferenz.SessionID AND 
                                              abaMdeBelege.MdeBelID = abaMdeBelegePositionenReferenz.MdeBelID)
                        WHERE     (abaMdeBelegePositionenReferenz.ReferenzBelPosStID = " + referenzBelPosStId.ToString() + ") "
                        + "			AND (abaMdeBelegePositionenReferenz.Mandant = " + _mandant.MandantID.ToString() + ") "
                        + "			AND (abaMdeBelege.IstSollBeleg = -1) "
                        + "SELECT     abaMdeBelegePositionen.Artikelnummer, abaMdeBelegePositionen.Bezeichnung1\n"
                        + "FROM         abaMdeBelegePositionenReferenz INNER JOIN\n"
                        + "                      abaMdeBelegePositionen ON abaMdeBelegePositionenReferenz.Mandant = abaMdeBelegePositionen.Mandant AND \n"
                        + "                      abaMdeBelegePositionenReferenz.MachineID = abaMdeBelegePositionen.MachineID AND \n"
                        + "                      abaMdeBelegePositionenReferenz.SessionID = abaMdeBelegePositionen.SessionID AND \n"
                        + "                      abaMdeBelegePositionenReferenz.MdeBelID = abaMdeBelegePositionen.MdeBelID AND \n"
                        + "                      abaMdeBelegePositionenReferenz.MdeBelPosID = abaMdeBelegePositionen.MdeBelPosID INNER JOIN\n"
                        + "                      abaMdeBelege ON (abaMdeBelege.Mandant = abaMdeBelegePositionenReferenz.Mandant AND \n"
                        + "                      abaMdeBelege.MachineID = abaMdeBelegePositionenReferenz.MachineID AND \n"
                        + "                      abaMdeBelege.SessionID = abaMdeBelegePositionenReferenz.SessionID AND \n"
                        + "                      abaMdeBelege.MdeBelID = abaMdeBelegePositionenReferenz.MdeBelID)\n"
                        + "WHERE     (abaMdeBelegePositionenReferenz.ReferenzBelPosStID = " + referenzBelPosStId.ToString() + ") \n"
                        + "			AND (abaMdeBelegePositionenReferenz.Mandant = " + _mandant.MandantID.ToString() + ")\n"
                        + "			AND (abaMdeBelege.IstSollBeleg = -1)";

            // A null dataset leaves both outputs empty.
            DataSet ds = _dbManager.GetDataSetFromPublisher(sqlString, "table");
            if (ds == null) return;

            // The first table wins; the second is read only if the first has no rows. Only the
            // first row is used, and DBNull becomes an empty string.
            if (ds.Tables[0].Rows.Count > 0)
            {
                artikelnummer = ds.Tables[0].Rows[0].IsNull("Artikelnummer") ? string.Empty : (string)ds.Tables[0].Rows[0]["Artikelnummer"];
                bezeichnung1 = ds.Tables[0].Rows[0].IsNull("Bezeichnung1") ? string.Empty : (string)ds.Tables[0].Rows[0]["Bezeichnung1"];
            }
            else if (ds.Tables[1].Rows.Count > 0)
            {
                artikelnummer = ds.Tables[1].Rows[0].IsNull("Artikelnummer") ? string.Empty : (string)ds.Tables[1].Rows[0]["Artikelnummer"];
                bezeichnung1 = ds.Tables[1].Rows[0].IsNull("Bezeichnung1") ? string.Empty : (string)ds.Tables[1].Rows[0]["Bezeichnung1"];
            }
        }

        //11.3.2010
        private void SetGRAIausBarCode()
        {
            //19.8.2010
            if (_aktuelleBelegPosition == null) return;

            //EAN128 auslesen 8200 8003 0000000000000000 33
            //barcode enthält: 008003530 0005 0556 295 16 55329 80036002 3010130063977182112263340006000

            if (!_session.aktuellerBeleg.Belegart.MitGRAI) return;
            // Needs a document type with GRAI handling, pallet mode and at least 18 buffered
            // characters before the prefix is read.
            if (!IsPalettenMode()) return;
            if (_mengeBarCode.Length < 18) return;

            //"EAN128" auslesen 8200 8003 0000000000000000 33
            //008003530 0005 0556 295 16 55329 80036002 3010130063977182112263340006000
            var barcode = _mengeBarCode.ToString();

            var ean = barcode.Substring(0, 4);
            // Any prefix other than "8003" discards the scan by replacing the buffer.
            if (ean != "8003")
            {
                _mengeBarCode = null;
                _mengeBarCode = new System.Text.StringBuilder();
                return;
            }

            // The buffer is passed on as it is and is not reset here.
            openGraiForm(_mengeBarCode, _aktuelleBelegPosition);
        }

        //10.8.2010
        private void openGraiForm(System.Text.StringBuilder mengebarCode, BelegPosition pos)
        {
            // The Grai object receives the buffer and the position, and serves whichever dialog is
            // chosen below.
            var grai = new Grai(_tools, mengebarCode, pos);
            DialogResult result = DialogResult.None;

            //31.05.2010
            if (_session.aktuellerBeleg.Belegart.IstSollBeleg)
            {
                //SOLL wurde gescannt, dann im besondern Debitoren
                //wurde IST wurden ausgewählt

                //Position - jetzt den SollBeleg somit auch Sollposition holen,
                //die Position ist eine Sollbelegposition, die Position kann auch eine Ist-Position sein.
                decimal restmenge = 0m;

                try
                {
                    // The remaining quantity is read from the label; text that does not parse
                    // leaves it at 0.
                    restmenge = decimal.Parse(lblPosRestMengePos.Text.Trim());
                }
                catch
                {
                }

                // On target documents: no referenced target position means the Ist form opens, a
                // positive remainder opens the Soll form with that remainder, and a remainder of 0
                // opens the Ist form. A negative remainder opens nothing, and result stays None.
                if (pos.ReferenzBelegPositionSoll == null)
                {
                    //dann sind wir bei einem Prozessfluss wo wir die Soll-Position haben können, wie es auch sein soll
                    //Ist-Beleg: EZG->Warenausgang(Anlagenbuchung)
                    result = grai.OpenForm2IstPosition();
                }
                else if ((pos.ReferenzBelegPositionSoll != null) && restmenge > 0)
                {
                    //dann sind wir bei einem Prozessfluss wo wir eine Soll-Position stehen haben
                    //Ist-Beleg: In den Debitoren ausgewählt wurde
                    result = grai.OpenForm2SollPosition(restmenge);
                }
                else if ((pos.ReferenzBelegPositionSoll != null) && restmenge == 0)
                {
                    result = grai.OpenForm2IstPosition();
                }

            }
            else
            {
                //IST wurde gescannt und wurde in den Debitoren ausgewählt
                result = grai.OpenForm2IstPosition();
            }

            // Only OK writes the GRAI collis into the pallet reference and takes their quantity as
            // the position quantity.
            if (result == DialogResult.OK)
            {
                grai.InitPalettePosRefCollis();

                decimal eMenge = grai.GetGraiMenge();
                txtPosMenge.Text = eMenge.ToString("G0");
            }
        }

        //13.5.2010
        private void SetMenge2PositionReferenzPalette(BelegPosition belPos)
        {
            // A null position or one without reference entries changes nothing.
            if (belPos == null) return; //Position kann null sein
            if (belPos.BelPosReferenzListe.Count == 0) return;

            BelegPositionReferenz posRef = null;
            // The first reference entry takes over the position's quantity and base quantity.
            posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[0];
            posRef.Menge = belPos.Menge;
            posRef.MengeBasis = belPos.MengeBasis;

            decimal menge = belPos.Menge;
            decimal mengeBasis = belPos.MengeBasis;

            //trägt die Werte zur Artikelchargenstruktur ein
            //dann aber nur, wenn die Position nur eine Charge hat, denn die aufrufende Routine baut die Felder auf
            if (belPos.Artikel.Chargenpflicht != 0)
            {
                posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[0];
                if (posRef.BelPosReferenzChListe.Count == 1)
                {
                    BelegPositionReferenzCh posRefCh = posRef.BelPosReferenzChListe[0];
                    posRef.Menge = menge;
                    posRef.MengeBasis = mengeBasis;

                    posRefCh.Menge = mengeBasis;

                    posRefCh = null;
                }
            }

            //nachher
            if (belPos.BelPosReferenzListe.Count > 0)
            {
                posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[0];
                if (posRef.BelPosReferenzPalettenList.Count > 0)
                {
                    // The first pallet reference copies the reference quantities, which at this
                    // point are the position's values.
                    BelegPositionReferenzPal posRefPal = posRef.BelPosReferenzPalettenList[0];
                    posRefPal.Menge = posRef.Menge;
                    posRefPal.MengeBasis = posRef.MengeBasis;
                }
            }

            //zeigt die Chargenstrukutr an, wenn die Position noch nicht im Stack ist
            //Das Detailform zeigen und die Eingaben holen
            if (belPos.ShowDetailsForm(menge, mengeBasis))
            {
                loadBelegPosDetailsForm();
            }
        }

        //ArchivService 12857 - Download 15.12.2010
        private void SetMenge2PositionReferenzArtikel(BelegPosition belPos)
        {
            // Same preconditions as SetMenge2PositionReferenzPalette.
            if (belPos == null) return; //Position kann null sein
            if (belPos.BelPosReferenzListe.Count == 0) return;

            BelegPositionReferenz posRef = null;

            //re-init Menge und MengeBasis in BelpPosReferenz
            decimal menge = belPos.Menge;
            decimal mengeBasis = belPos.MengeBasis;
            posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[0];
            posRef.Menge = belPos.Menge;
            posRef.MengeBasis = belPos.MengeBasis;

            //Menge MengeBasis in MHD eintragen
            if (posRef.BelPosReferenzChListe.Count == 1)
            {
                BelegPositionReferenzCh posRefCh = posRef.BelPosReferenzChListe[0];
                posRefCh.Menge = posRef.MengeBasis;
            }

            //zeigt die Chargenstrukutr an, wenn die Position noch nicht im Stack ist
            //Das Detailform zeigen und die Eingaben holen
            if (belPos.ShowDetailsForm(menge, mengeBasis))
            {
                loadBelegPosDetailsForm();
            }
        }

        //14.8.2010
        private void setMenge2OnlineEttiketierungPosition(BelegPosition belPos)
        {
            // Online labelling runs only for article positions on document types where
            // OnlineEtikettierung is not 0.
            if (belPos == null) return;
            if (_session.aktuellerBeleg.Belegart.OnlineEtikettierung == 0) return;
            if (belPos.Typ != Enumerations.PositionTyp.Artikel) return;

            OnlineEtikettierung onlineEtik = new OnlineEtikettierung(_session, _mandant, _dbManager, _tools);

            //automatisch
            if (_session.aktuellerBeleg.Belegart.OnlineEtikettierung == 1)
            {
                // Mode 1 works without a dialog: InitPosition builds a second position and
                // SetValuesDefault fills it from belPos.
                BelegPosition pos = null;
                pos = onlineEtik.InitPosition(belPos);
                onlineEtik.SetValuesDefault(belPos, pos);
            }

            //mit Dialog
            else if (_session.aktuellerBeleg.Belegart.OnlineEtikettierung == 2)
            {
                // Mode 2 opens the labelling dialog at the main form's location. Any other value
                // does nothing.
                onlineEtik.OpenForm(belPos, this.Location);
            }
        }

        //23.8.2010
        private void SetMenge2PpsRessourcenliste(BelegPosition belPos)
        {
            if (belPos == null) return; //Position kann null sein
            if (belPos.BelPosReferenzListe.Count == 0) return;

            BelegPositionReferenz posRef = null;

            //re-init Menge und MengeBasis in BelpPosReferenz
            //Belegart.Nichts + InventurUngeplant + InventurGeplant
            decimal m = belPos.Menge;
            decimal mB = belPos.MengeBasis;
            posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[0];
            posRef.Menge = belPos.Menge;
            posRef.MengeBasis = belPos.MengeBasis;

            //Baugruppe + Arbeitsschritte
            posRef = (BelegPositionReferenz)belPos.BelPosReferenzListe[0];
            // With exactly one batch entry, the reference's base quantity is recalculated from m
            // with GetBasisMenge instead of being copied, and the batch entry takes that value.
            if (posRef.BelPosReferenzChListe.Count == 1)
            {
                BelegPositionReferenzCh posRefCh = posRef.BelPosReferenzChListe[0];
                posRef.Menge = m;
                posRef.MengeBasis = belPos.GetBasisMenge(m);
                posRefCh.Menge = posRef.MengeBasis;
                posRefCh = null;
            }

            //zeigt die Chargenstrukutr an, wenn die Position noch nicht im Stack ist
            //Das Detailform zeigen und die Eingaben holen
            if (belPos.ShowDetailsForm(m, mB))
            {
                loadBelegPosDetailsForm();
            }
        }
    }
}
