/*
 * Implements the price contract by keeping one open Office Line session and client object, and
 * forwarding each price query to the static Office Line Wawi price routines with that client.
 * InitMandant has to run before any query, since every query passes the stored client. Repeated
 * calls with the same user, client number and database reuse the open client instead of logging in
 * again.
 */
using System;
using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Shared;
using Sagede.Shared.Tools;

namespace belnetor.MDE.Wawi
{
    public class Preise : IPreise
    {
        /// <summary>
        /// Client passed to every query; null until InitMandant has created one.
        /// </summary>
        private Sagede.OfficeLine.Engine.Mandant _mandant;
        private Session _session;
        /// <summary>
        /// Database of the last created session. It stays empty until then, so the database
        /// comparison in InitMandant is skipped on the first call.
        /// </summary>
        private String _datenbank = String.Empty;

        public Preise() { }

        public void InitMandant(short Mandant, String Datenbank, String Benutzer, String Passwort)
        {
            // Any change of user, client number or database drops the cached client. For example,
            // with client 1 open, a call for client 2 disposes it and opens a new session for
            // client 2.
            if (_mandant != null && _mandant.Benutzer.Name != Benutzer)
            {
                _mandant.Dispose();
                _mandant = null;
            }

            if (_mandant != null && _mandant.Id != Mandant)
            {
                _mandant.Dispose();
                _mandant = null;
            }

            if (_mandant != null && _datenbank != String.Empty && _datenbank != Datenbank)
            {
                _mandant.Dispose();
                _mandant = null;
            }

            if (_mandant != null)
            {
                return;
            }

            // Logs in with name and password and requests a database integrity check when the
            // session opens.
            Session Sitzung = ApplicationEngine.CreateSession(Datenbank, ApplicationToken.Abf, null, new NamePasswordCredential(Benutzer, Passwort), SessionBehavior.CheckDatabaseIntegrity);
            _datenbank = Datenbank;
            _session = Sitzung;

            _mandant = Sitzung.CreateMandant(Mandant);
        }
            
        
        public void GetVKEinzelpreis(String Artikelnummer, Int32 Auspraegung, String Debitornummer, DateTime datum, decimal Menge, ref decimal Einzelpreis, ref Int32 Preislisthandle, ref String Wkz, Boolean Bruttopreise, ref Boolean Rabattfaeghig, ref Int16 Nachkommastellen)
        {
            Sagede.OfficeLine.Wawi.Basic.Preise.GetVKEinzelpreis(_mandant, Artikelnummer, Auspraegung, Debitornummer, datum, Menge, ref Einzelpreis, ref Preislisthandle, ref Wkz, Bruttopreise, ref Rabattfaeghig, ref Nachkommastellen);
        }
        
         public void GetEKEinzelpreis(String Artikelnummer, Int32 Auspraegung, String KreditiorNummer, decimal Menge, ref decimal Einzelpreis, ref decimal Rabatsatz, ref Int32 Preiseinheit)
         {
             Sagede.OfficeLine.Wawi.Basic.Preise.GetEKEinzelpreis(_mandant, Artikelnummer, Auspraegung, KreditiorNummer, Menge, ref Einzelpreis, ref Rabatsatz, ref Preiseinheit);
         }
         
         
         
         public void GetVKRabattsatz(String artikelNummer, Int32 auspraegungsHandle, String debitorenNummer, DateTime datum, decimal menge, ref decimal rabattsatz, ref Int32 preislisteHandle, ref Boolean externeAusweisung)
         {
             Sagede.OfficeLine.Wawi.Basic.Preise.GetVKRabattsatz(_mandant, artikelNummer, auspraegungsHandle, debitorenNummer, datum, menge, ref rabattsatz, ref preislisteHandle, ref externeAusweisung);
         }

    }
}
