/*
 * Loads a pricing library at run time, creates its price object, sets it up for one client, then
 * prints an article's unit sale price and discount rate.
 */
using System;
using System.Reflection;

namespace belnetor.MDE.Wawi.TestConsole
{
    class Program
    {
        static void Main(string[] args)
        {
            // The first argument, when given, names the library to load in place of the installed copy.
            Assembly assembly = Assembly.LoadFrom(args.Length > 0 ? args[0] : @"C:\Program Files\Sage\Office Line\5.1\Shared\belnetor.MDE.Wawi.dll");

            // CreateInstance returns null when the type name is not found, so the next call would
            // then throw.
            Preise myClass = (Preise)assembly.CreateInstance("belnetor.MDE.Wawi.Preise");
            myClass.InitMandant(88, "OLDemoFood51", "Sage", "");
            decimal decVKEinzelpreis = 0;
            int iPreisdokuart =0;
            string sPreisdokunr = "";
            bool bHatPromotion=false;
            short iMinutenVorNull = 0;
            // Results come back through the ref arguments; each keeps its starting value if the
            // call leaves it unset.
            myClass.GetVKEinzelpreis("00100041", 0, "D100000", DateTime.Now, 1, ref decVKEinzelpreis, ref iPreisdokuart, ref sPreisdokunr, false, ref bHatPromotion, ref iMinutenVorNull);
            Console.Write("Artikel 17129901 Preis - " + decVKEinzelpreis.ToString());

            decimal decVKRabattsatz = 0;
            bool bValid = true;
            // iPreisdokuart goes in holding whatever the price lookup left in it.
            myClass.GetVKRabattsatz("00100041", 0, "D100000", DateTime.Now, 1, ref decVKRabattsatz, ref iPreisdokuart, ref bValid);
            Console.WriteLine("\nArtikel 17129901 Rabat - " + decVKRabattsatz.ToString());
            // Keeps the console window open until a key is pressed.
            Console.ReadKey();
        }
    }
}
