using System;
using belnetor.MDE.Shared;
namespace belnetor.MDE.Device.App
{
    public class NVEParser
    {

        internal string sIdentifikatorSSCC;
        internal string sIdentifikatorVollePalette;
        internal string sLandesKennzahl;
        internal string sBetriebsNummer;
        internal string sPalettenID;
        internal string sPruefziffer;
        internal string sNVE;
        internal bool IsNVE;
        /// <summary>
        /// Constructor for Parser with Parampassing
        /// </summary>
        /// <param name="Eingabe"></param>
        public NVEParser(string Eingabe)
        {
            this.ParseNVE(Eingabe);
        }

        /// <summary>
        /// Constructor default import
        /// </summary>
        public NVEParser()
        {
            this.defaultInit();
        }


        #region Public Methods

        /// <summary>
        /// Method Checks to See if the given input is Numeric
        /// </summary>
        /// <param name="sEingabe">string</param>
        /// <returns>bool</returns>
        public bool IsTotalNumeric(string sEingabe)
        {
            bool iNumeric = true;

            if (sEingabe.Equals(""))
            {
                iNumeric = false;
            }

            // Stops at the first non-digit; an empty string is already false so the loop body is
            // skipped.
            for (short i = 0; i <= sEingabe.Length - 1 && iNumeric != false; i++)   //für jedes Zeichen wird es geprüft ob es numeric ist solange diese Bedingung true ist
            {
                try
                {
                    // short.Parse on one character accepts only 0 to 9, since a lone sign
                    // character fails.
                    short.Parse(sEingabe.Substring(i, 1).ToString());
                }
                catch //Wirft Exeption wenn Parse fehlschlägt
                {
                    iNumeric = false;
                }
            }
            return iNumeric;
        }

        /// <summary>
        /// Parse String checks if it is a valide String
        /// </summary>
        /// <param name="NVE">string</param>
        public void ParseNVE(string NVE)
        {
            // Input longer than 20 characters is cut to 20, so trailing data after the code is
            // ignored.
            if (NVE.Length > 20) { NVE = NVE.Substring(0, 20); }

            if (this.IsTotalNumeric(NVE))
            {
                // A numeric input shorter than 20 is reset by bValidateNVE; a valid length is then
                // split by Parcer.
                if (this.bValidateNVE(NVE))
                {
                    this.Parcer(NVE);
                }
            }
            else
            {
                this.defaultInit();
            }

        }


        #endregion

        #region Private Methods

        /// <summary>
        /// Methode Parcer parst den übergebenen bicode wenn NVE
        /// Prüfungen können also nach dem Parsen direkt auf der Class gemacht werden, müssen aber nicht verwendet werden. 
        /// das zerlegen des bicodes ist nicht teil der Überprüfung.
        /// </summary>
        /// <param name="NVE"></param>
        private void Parcer(string NVE)
        {
            //NVE wird geparsed.
            if (NVE.Substring(0, 2) == "00") //wenn Erste 2 Stellen "00" dann ist es NVE
            {
                // Layout of the 20 digits: 2 identifier, 1 pallet flag, 2 country, 5 company, 9
                // pallet ID, 1 check digit; sNVE is the 18 digits after the identifier.
                this.sIdentifikatorSSCC = NVE.Substring(0, 2);
                this.sIdentifikatorVollePalette = NVE.Substring(2, 1);
                this.sLandesKennzahl = NVE.Substring(3, 2);
                this.sBetriebsNummer = NVE.Substring(5, 5);
                this.sPalettenID = NVE.Substring(10, 9);
                // The check digit is only stored, never verified.
                this.sPruefziffer = NVE.Substring(19, 1);
                this.sNVE = NVE.Substring(2, 18);
                this.IsNVE = true;
            }
            else
            {
                this.defaultInit();
            }


        }

        /// <summary>
        /// Only the length is tested; the input is assumed already cut to at most 20 numeric
        /// characters.
        /// </summary>
        private bool bValidateNVE(string NVE)
        {
            bool returnWert = true;

            /*Prüfen ob Länge 20*/
            if (NVE.Length < 20)
            {
                returnWert = false;
                this.defaultInit();

            }

            return returnWert;
        }

        private void defaultInit()
        {
            this.sIdentifikatorSSCC = "";
            this.sIdentifikatorVollePalette = "";
            this.sLandesKennzahl = "";
            this.sBetriebsNummer = "";
            this.sPalettenID = "";
            this.sPruefziffer = "";
            this.sNVE = "";
            this.IsNVE = false;
        }


        #endregion
    }
}
