using Sagede.OfficeLine.Engine;
using Sagede.OfficeLine.Wawi.BelegEngine;
using Sagede.OfficeLine.Wawi.Tools;

namespace belnetor.Sage100.Wawi.Verfuegbarkeit.Tests.TestHelper
{
    public static class BelegHelper
    {
        /// <summary>
        /// Erstellt einen Beleg der angegebenen Erfassungsart, initialisiert ihn mit dem Belegkennzeichen und dem heutigen Datum und setzt das Konto
        /// </summary>
        internal static Beleg CreateAbfBeleg(Mandant man, Erfassungsart erfassungsart, string belegKz, string kto)
        {
            var beleg = new Beleg(man, erfassungsart);
            // The document date is today and the fiscal year is taken from today's year.
            beleg.Initialize(belegKz, System.DateTime.Today, (short)System.DateTime.Today.Year);
            // The caller checks afterwards that the account was really applied by comparing it
            // with the requested account.
            beleg.SetKonto(kto, false);
            return beleg;
        }
    }
}
