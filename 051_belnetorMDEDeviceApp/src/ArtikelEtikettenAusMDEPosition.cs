/*
 * Builds a follow-up document with one article position, used to print article labels for a
 * position of the current document. Init first looks up the follow-up document type named on the
 * current document's type. It then asks for the label count through openForm. Only after both
 * succeed does it create the new Beleg, with header data copied from the current document and one
 * position whose quantity is the label count. The Beleg is kept in a field until Save writes it,
 * so Save has an effect only after Init returned true.
 */
using System;
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    class ArtikelEtikettenAusMDEPosition
    {
      private DBManager _dbManager;
      private Beleg _neueBeleg;
      private MDEGeraet _mdeGeraet;
      /// <summary>
      /// Formats the timestamp that becomes MdeBelID in Init; a fixed culture means the digit
      /// string does not depend on the device's current culture.
      /// </summary>
      private IFormatProvider _dateFormat = new System.Globalization.CultureInfo("en-US", true);

      public ArtikelEtikettenAusMDEPosition(DBManager dbManager, MDEGeraet mdeGeraet)
      {

         _dbManager = dbManager;
         _mdeGeraet = mdeGeraet;
      }

      /// <summary>
      /// Shows the dialog with the article number and both descriptions and repeats it until the
      /// user cancels or enters a nonzero whole number. etikettenAnzahl is 0 whenever the result is
      /// not OK, because parsing a nonzero value also ends the loop.
      /// </summary>
      public DialogResult openForm(BelegPosition aktuelleBelegPosition, out int etikettenAnzahl)
      {
         DialogResult ergDR = DialogResult.None;
         frmInput2 frmEingabe = new frmInput2();
         frmEingabe.Text = "Artikel-Etiketten drucken";

         frmEingabe.label1.Visible = true;
         frmEingabe.label1.Text = aktuelleBelegPosition.Artikelnummer;

         frmEingabe.label2.Visible = true;
         frmEingabe.label2.Text = aktuelleBelegPosition.Bezeichnung1;

         frmEingabe.label3.Visible = true;
         frmEingabe.label3.Text = aktuelleBelegPosition.Bezeichnung2;

         frmEingabe.label5.Visible = true;
         frmEingabe.label5.Text = "Anzahl Etiketten";

         // A nonzero quantity is offered as the default, rounded with decimal.Round's to-even
         // rule: 2.5 becomes 2, 3.5 becomes 4. SelectAll lets the first keystroke replace it.
         if (aktuelleBelegPosition.Menge.CompareTo(0) != 0)
         {
            frmEingabe.txtEingabe.Text = decimal.Round(aktuelleBelegPosition.Menge, 0).ToString("G0");
            frmEingabe.txtEingabe.SelectAll();
         }

         int iRes = 0;
         bool err = false;
         string sRes;
         do
         {
            err = false;
            ergDR = frmEingabe.ShowDialog();

            if (ergDR != DialogResult.OK)
               break;

            sRes = frmEingabe.ReturnValue;

            // Each rejection shows message 407 and shows the same dialog instance again; continue
            // goes to the while test, which sees err true.
            if (sRes == String.Empty)
            {
               Messages.ZeigeMeldung(407);
               err = true;
               continue;
            }
            else
            {
               try
               {
                  // int.Parse throws on non-integer text and on values outside the int range, and
                  // both are handled by the catch. Only this case clears the field; zero is the
                  // only number rejected afterwards, so negative input is returned as is.
                  iRes = int.Parse(sRes);
               }
               catch
               {
                  Messages.ZeigeMeldung(407);
                  frmEingabe.txtEingabe.Text = "";
                  err = true;
                  continue;
               }

               if (iRes == 0)
               {
                  Messages.ZeigeMeldung(407);
                  err = true;
                  continue;
               }
            }

         } while (err == true);

         etikettenAnzahl = iRes;

         return ergDR;
      }


      /// <summary>
      /// Returns false without creating a Beleg if an argument is null, no follow-up type is named,
      /// the type cannot be resolved, or the dialog is cancelled or yields zero.
      /// </summary>
      public bool Init(Session session, BelegPosition aktuelleBelegPosition)
      {
         if (session == null)
            return false;

         if (aktuelleBelegPosition == null)
            return false;

         string statusnachfolgerBelegArt = session.aktuellerBeleg.Belegart.ArtikelEtikettenAusMDEPosition;
         if (statusnachfolgerBelegArt == String.Empty)
            return false;

         Belegart belegArt = null;
         // A lookup that throws is treated like one that finds nothing, so both end in message
         // 5056 with the configured name.
         try
         {
            belegArt = (Belegart)session.BelegArten.GetBelegart(statusnachfolgerBelegArt);
         }
         catch
         {
            belegArt = null;
         }
         if (belegArt == null)
         {
            Messages.ZeigeMeldung(5056, statusnachfolgerBelegArt);
            return false;
         }

         int etikettenanzahl = 0;
         DialogResult dialogResult = openForm(aktuelleBelegPosition, out etikettenanzahl);

         if (dialogResult != DialogResult.OK)
            return false;

         if (etikettenanzahl == 0)
            return false;

         _neueBeleg = new Beleg(session, _dbManager, session.Mandant, session.BelegArten, _mdeGeraet);

         #region Beleg initialisieren

         // Recipient, capturer, FaBelID, cost centre and cost unit come from the current document.
         // Type, marker, description and scan mode come from the resolved follow-up type, and
         // everything else is empty or zero.
         _neueBeleg.InitBeleg(
            session.SessionID,
            session.MachineID,
            0,
            belegArt,
            belegArt.StandardBelegartKennzeichen,
            belegArt.StandardBelegartBezeichnung,
            session.aktuellerBeleg.Empfaenger,
            0,
            session.aktuellerBeleg.MdeErfasser,
            false,
            false,
            string.Empty,
            string.Empty,
            0,
            String.Empty,
            String.Empty,
            String.Empty,
            new DateTime(0),
            String.Empty,
            String.Empty,
            new DateTime(0),
            session.aktuellerBeleg.FaBelID,
            session.aktuellerBeleg.Kostenstelle,
            session.aktuellerBeleg.Kostentraeger,
            false,
            String.Empty,
            0,
            String.Empty,
            0,
            String.Empty,
            belegArt.ScanModus
            );
         #endregion

         DateTime belegDatum = DateTime.Now;
         // The ID is the current time as a 15-digit number, from the two-digit year through the
         // milliseconds, which fits in a long.
         _neueBeleg.MdeBelID = long.Parse(belegDatum.ToString("yyMMddHHmmssfff", _dateFormat));

         //sonderfall batchcharge
         if (_neueBeleg.Belegart.IstAktiveCharge == true)
             _neueBeleg.IstBearbeitet = true; 

         //sonderfall WE-Retoure
         if (_neueBeleg.Belegart.IstChargenWareneinsatz == true)
             _neueBeleg.IstBearbeitet = true; 

         //sonderfall direktadresse ESD
         if (_neueBeleg.Belegart.StammdatenAendern != 0)
            _neueBeleg.IstVerarbeitet = true;

         #region Positionen-init

         BelegPosition status2BelegPos = _neueBeleg.InitBelegPosition(
            0,
            0,
            0,
            aktuelleBelegPosition.Artikelnummer,
            aktuelleBelegPosition.AuspraegungID,
            aktuelleBelegPosition.EANNummer,
            aktuelleBelegPosition.Matchcode,
            aktuelleBelegPosition.Bezeichnung1,
            aktuelleBelegPosition.Bezeichnung2,
            aktuelleBelegPosition.Mengeneinheit,
            aktuelleBelegPosition.MengeArt,
            0,
            aktuelleBelegPosition.LagerplatzID,
            aktuelleBelegPosition.HerkunftsLPKennung,
            aktuelleBelegPosition.ZielLPKennung,
            0,
            0, /*cAnzahl2_BelegGeneriertCL2*/
            aktuelleBelegPosition.RabattBetrag,
            0,
            aktuelleBelegPosition.Nachweispflicht,
            aktuelleBelegPosition.Chargenpflicht,
            0,
            0,
            0,
            1, //Menge dauerhaft erfassen?
            "",
            0,
            0,
            0,   //UserFeld als Kennzeichner, dass es sich hierbei um eine vom Benutzer bestätigte Setzen-Absicht handelt
            true);

         status2BelegPos.Artikel = aktuelleBelegPosition.Artikel;
         status2BelegPos.Typ = Enumerations.PositionTyp.Artikel;
         // The position and its reference both get the label count as quantity and base quantity,
         // whatever the source position's quantity was.
         status2BelegPos.Menge = etikettenanzahl;
         status2BelegPos.MengeBasis = etikettenanzahl;

         BelegPositionReferenz status2BelegPosRef = status2BelegPos.InitBelegPositionReferenz(
            0,
            0,
            0,
            0,
            0,
            "",
            "",
            0,
            "",
            "",
            0,
            true);

         status2BelegPosRef.Menge = etikettenanzahl;
         status2BelegPosRef.MengeBasis = etikettenanzahl;
         // Serial and batch lists are taken from the source position's first reference. Index 0 is
         // read without a check, so the source position needs at least one reference or the
         // exception escapes Init.
         status2BelegPosRef.BelPosReferenzSnListe = aktuelleBelegPosition.BelPosReferenzListe[0].BelPosReferenzSnListe;
         status2BelegPosRef.BelPosReferenzChListe = aktuelleBelegPosition.BelPosReferenzListe[0].BelPosReferenzChListe;

         #endregion

         #region UserFeldes aufrufen
         if (belegArt.MitDialogUserFields)
            _neueBeleg.UserFeldes.OpenUserFieldsForm();
         #endregion

         return true;
      }
      /// <summary>
      /// Does nothing until a successful Init has built the Beleg.
      /// </summary>
      public void Save()
      {
         if (_neueBeleg == null)
            return;

         _neueBeleg.SaveBeleg(null);
      }

    }
}
