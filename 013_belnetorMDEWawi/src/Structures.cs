/*
 * Value types that each group the inputs and outputs of one of the three price queries into a
 * single record, with fields named after that query's parameters.
 */
using System;

namespace belnetor.MDE.Wawi
{
    public class Structures
    {
       
        /// <summary>
        /// Record for the purchase price query. Article, variant, supplier number and quantity are
        /// inputs; price, discount rate and price unit are results.
        /// </summary>
        public struct ArtikelEKEinzelpreis
        {
            public String Artikelnummer;
            public Int32 Auspraegung;
            public String KreditiorNummer;
            public decimal Menge;
            public decimal Einzelpreis;
            public decimal Rabatsatz;
            public Int32 Preiseinheit;
        }

        /// <summary>
        /// Record for the selling price query; Einzelpreis, Preislisthandle, Wkz, Rabattfaeghig and
        /// Nachkommastellen hold results.
        /// </summary>
        public struct ArtikelVKEinzelpreis
        {
            public String Artikelnummer;
            public Int32 Auspraegung;
            public String Debitornummer;
            public DateTime Datum;
            public decimal Menge;
            public decimal Einzelpreis;
            public Int32 Preislisthandle;
            public String Wkz;
            public decimal Bruttopreise;
            public Boolean Rabattfaeghig;
            public Int16 Nachkommastellen;
        }

        /// <summary>
        /// Record for the selling discount query; Rabattsatz, PreislisteHandle and
        /// ExterneAusweisung hold results.
        /// </summary>
        public struct ArtikelVKRabattsatz
        {
            public String ArtikelNummer;
            public Int32 AuspraegungsHandle;
            public String DebitorenNummer;
            public DateTime Datum;
            public decimal Menge;
            public decimal Rabattsatz;
            public Int32 PreislisteHandle;
            public Boolean ExterneAusweisung;
        }

      
    }
}
