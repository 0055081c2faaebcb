/*
 * Declares a price lookup contract for one client (Mandant). A client is set up first, then
 * selling prices, purchase prices and selling discounts are queried per article, variant and
 * business partner, with results returned through ref parameters.
 */
using System;

namespace belnetor.MDE.Wawi
{
    public interface IPreise
    {
        void InitMandant(short Mandant, String Datenbank, String Benutzer, String Passwort);
        void GetVKEinzelpreis(String Artikelnummer, Int32 Auspraegung, String Debitornummer, DateTime datum, decimal Menge, ref decimal Einzelpreis, ref Int32 Preislisthandle, ref String Wkz, Boolean Bruttopreise, ref Boolean Rabattfaeghig, ref Int16 Nachkommastellen);
        void GetEKEinzelpreis(String Artikelnummer, Int32 Auspraegung, String KreditiorNummer, decimal Menge, ref decimal Einzelpreis,ref decimal Rabatsatz,ref Int32 Preiseinheit);
        void GetVKRabattsatz(String artikelNummer, Int32 auspraegungsHandle, String debitorenNummer, DateTime datum, decimal menge, ref decimal rabattsatz, ref Int32 preislisteHandle, ref Boolean externeAusweisung);  
    }
}
