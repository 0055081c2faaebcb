/*
 * Loads one applicator pallet from a DataSet holding a pallet table and a label-job table into a
 * header object and a nested position object. InitPalette(DataSet) checks the tables, fills the
 * header from the first pallet row, and then passes that row and the first job row to the
 * position. The position reads its article, units and conversion factors, and then RecalcMenge
 * derives its quantities. Errors from the inner steps carry an inner exception, which tells the
 * outer catch blocks to pass their message on unchanged.
 */
using System;
using System.Linq;
using System.Data;
using System.Data.SqlServerCe;


namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Header fields stay at their defaults until InitPalette(DataSet) succeeds; IsInitialize marks
    /// that.
    /// </summary>
    public class PaletteApplikator
    {
        public short Mandant;
        public Int64 Versandeinheit;
        public Int32 PlatzID;
        public int ProdAuftragNr;
        public string Ladungstraeger;
        public bool IsInitialize;

        public PaletteApplikatorPos PalettePosition;
        private DBManager _dbManager;
        private Tools _tools;
        private IFormatProvider _dateFormat;

        public PaletteApplikator(DBManager dbManager, Tools tools, Int16 mandant)
        {
            _dbManager = dbManager;
            _tools = tools;
            Mandant = mandant;

            // The position object is created here, so PalettePosition is never null, even before
            // InitPalette runs.
            PalettePosition = new PaletteApplikatorPos(_dbManager, _tools, Mandant);
            // en-US culture, created with user overrides allowed.
            _dateFormat = new System.Globalization.CultureInfo("en-US", true);

        }

        /// <summary>
        /// Returns silently if the DataSet is null or fails CheckPaletteApplikatorDataset, so
        /// callers must check IsInitialize afterwards.
        /// </summary>
        public void InitPalette(DataSet dsPaletteApplikator)
        {
            if (dsPaletteApplikator == null)
                return;

            if (!this.CheckPaletteApplikatorDataset(dsPaletteApplikator))
                return;

            DataTable oDTPalEtiApplikatorPaletten = dsPaletteApplikator.Tables["abaPalEtiApplikatorPaletten"];
            DataTable oDTPalEtiJobs = dsPaletteApplikator.Tables["abaPalettenEtikettenJobs"];
            DataRow oDRPalEtiApplikatorPaletten, oDRPalEtiJobs;

            // Exactly one pallet row is accepted; with two or more, message 5018 is shown with the
            // first row's Versandeinheit, nothing is initialized and no exception is thrown.
            if (oDTPalEtiApplikatorPaletten.Rows.Count >= 2)
            {
                Int64 versandeinheit = (Int64)oDTPalEtiApplikatorPaletten.Rows[0]["Versandeinheit"];
                Messages.ZeigeMeldung(5018, versandeinheit.ToString());
                return;
            }

            try
            {
                oDRPalEtiApplikatorPaletten = oDTPalEtiApplikatorPaletten.Rows[0];
                // Only the first job row is used; any further job rows are ignored.
                oDRPalEtiJobs = oDTPalEtiJobs.Rows[0];

                // The header is filled before the position. If it throws, the position is never
                // initialized.
                InitPalette(oDRPalEtiApplikatorPaletten);
                PalettePosition.InitPaletteApplikatorPos(oDRPalEtiApplikatorPaletten, oDRPalEtiJobs);
            }
            catch (Exception e)
            {
                string sMessage;
                // Both private init methods throw with an inner exception, so their already
                // formatted message is passed on as is instead of being wrapped a second time.
                if (e.InnerException != null)
                {
                    sMessage = e.Message;
                }
                else
                {
                    sMessage = "Initalisierung der Palette fehlgeschlagen!";
                    sMessage += "\nFunktion \n'InitPalette(DataSet dsPaletteApplikator)' - " + e.Message;
                    sMessage = Tools.ChangeKHKSeparotorSymbol(sMessage);
                }
                // The rethrown exception has no inner exception and does not keep the original
                // stack trace.
                throw new Exception(sMessage);
            }
        }

        /// <summary>
        /// The row values are unboxed directly, so each column must hold exactly the type cast to
        /// (Int64, Int32, string); anything else throws InvalidCastException, which is wrapped
        /// below. Null optional columns become 0 or "".
        /// </summary>
        private void InitPalette(DataRow drPalEtiApplikatorPalette)
        {
            if (drPalEtiApplikatorPalette == null)
                return;
            try
            {
                Versandeinheit = (Int64)drPalEtiApplikatorPalette["Versandeinheit"];
                PlatzID = drPalEtiApplikatorPalette.IsNull("PlatzID") ? 0 : (Int32)drPalEtiApplikatorPalette["PlatzID"];
                ProdAuftragNr = drPalEtiApplikatorPalette.IsNull("ProdAuftragNr") ? 0 : (int)drPalEtiApplikatorPalette["ProdAuftragNr"];
                Ladungstraeger = drPalEtiApplikatorPalette.IsNull("Ladungstraeger") ? "" : (string)drPalEtiApplikatorPalette["Ladungstraeger"];
                
                // Set only after every field has been read, so a failure part way through leaves
                // IsInitialize false.
                IsInitialize = true;
            }
            catch (Exception e)
            {
                string sMessage;
                if (e.InnerException != null)
                {
                    sMessage = e.Message;
                }
                else
                {
                    sMessage = Messages.MeldungString(5024);
                    // Message 5024 is used as a format template, and the table name fills its {0}.
                    sMessage = String.Format(sMessage, "abaPalEtiApplikatorPaletten");
                    sMessage += "\nFunktion \n'InitPalette(DataRow drPalEtiApplikatorPaletten)' - " + e.Message;
                    sMessage = Tools.ChangeKHKSeparotorSymbol(sMessage);
                }
                // The inner exception copies the message and marks it as final for the catch in
                // InitPalette(DataSet).
                throw new Exception(sMessage, new Exception(sMessage));
            }
        }

        /// <summary>
        /// Returns false when either table is missing or has no rows, which guarantees that Rows[0]
        /// exists in both tables for InitPalette.
        /// </summary>
        private Boolean CheckPaletteApplikatorDataset(DataSet dsPaletteApplikator)
        {
            Boolean isOK = true;
            if (dsPaletteApplikator == null)
                return isOK = false;
            if (!dsPaletteApplikator.Tables.Contains("abaPalEtiApplikatorPaletten"))
                return isOK = false;
            if (!dsPaletteApplikator.Tables.Contains("abaPalettenEtikettenJobs"))
                return isOK = false;

            DataTable oDTPalEtiApplikatorPaletten = dsPaletteApplikator.Tables["abaPalEtiApplikatorPaletten"];
            DataTable oDTPalEtiJobs = dsPaletteApplikator.Tables["abaPalettenEtikettenJobs"];
            if (oDTPalEtiApplikatorPaletten.Rows.Count == 0)
                return isOK = false;
            if (oDTPalEtiJobs.Rows.Count == 0)
                return isOK = false;

            return isOK;
        }

        /// <summary>
        /// Holds one quantity in several units: Menge in the unit chosen by MengeArt, MengeBasis in
        /// the base unit, and MengeHandelseinheit. Each unit comes with a conversion factor and an
        /// NKS value passed to Tools.MengeUmrechnen.
        /// </summary>
        public class PaletteApplikatorPos
        {
            public short Mandant;
            public Int64 Versandeinheit;
            public string Artikelnummer = string.Empty;
            public int AuspraegungID;
            public string Bezeichnung1;
            public string Bezeichnung2;

            public Artikel Artikel;

            public Decimal Menge;
            public Int16 MengeArt;
            public string Mengeneinheit;
            public int ZielLagerplatzID;

            public Decimal MengeBasis;
            public string MengeBasisEinheit;
            public Int16 MengeBasisNKS;

            public string MEHandelseinheit;
            public Decimal MengeHandelseinheit;
            public Int16 MengeartHandelseinheit;
            public Decimal MengeHandelseinheitUmrechnung;
            public Int16 MengeHandelseinheitNks;

            
            public Decimal MengeVKUmrechnung;
            public string MengeVKEinheit;
            public Int16 MengeVKNKS;
            public Decimal MengeVPUmrechnung;
            public string MengeVPEinheit;
            public Int16 MengeVPNKS;
            public Decimal MengeLagerUmrechnung;
            public string MengeLagerEinheit;
            public Int16 MengeLagerNKS;

            public string Charge;
            public DateTime Verfallsdatum;

            public bool IsInitialize;

            private DBManager _dbManager;
            private Tools _tools;

            public PaletteApplikatorPos(DBManager dbManager, Tools tools, short mandant)
            {
                _dbManager = dbManager;
                _tools = tools;
                Mandant = mandant;

                // The Artikel instance exists from the start and is filled later by
                // InitPaletteApplikatorPos.
                Artikel = new Artikel(_dbManager, _tools, Mandant, false);
            }
            public void InitPaletteApplikatorPos(DataRow drPalEtiApplikatorPalette, DataRow drPalEtiJob)
            {
                try
                {
                    // AuspraegungID is set on the article before SetArtikel, because SetArtikel
                    // copies it from there. If the article did not become initialized, SetArtikel
                    // changes nothing and Artikelnummer keeps its previous value.
                    Artikel.ReadArtikelKHKByArtikelNummer((string)drPalEtiApplikatorPalette["Artikelnummer"]);
                    Artikel.AuspraegungID = drPalEtiApplikatorPalette.IsNull("AuspraegungID") ? 0 : (int)drPalEtiApplikatorPalette["AuspraegungID"];
                    SetArtikel(Artikel);

                    Versandeinheit = (Int64)drPalEtiApplikatorPalette["Versandeinheit"];

                    // Menge is taken from the trade-unit quantity, with MengeArt taken from the
                    // trade-unit kind, so both describe the same unit.
                    Menge = drPalEtiApplikatorPalette.IsNull("MengeHandelseinheiten") ? 0 : (Decimal)drPalEtiApplikatorPalette["MengeHandelseinheiten"];
                    MengeArt = drPalEtiJob.IsNull("MengeartHandelseinheit") ? (short)0 : (Int16)drPalEtiJob["MengeartHandelseinheit"];
                    Mengeneinheit = drPalEtiJob.IsNull("MEHandelseinheit") ? "" : (string)drPalEtiJob["MEHandelseinheit"];
                    ZielLagerplatzID = drPalEtiJob.IsNull("ZielLagerplatzID") ? 0 : (Int32)drPalEtiJob["ZielLagerplatzID"]; 

                    // MengeBasis is reset to 0 so that RecalcMenge takes its branch that derives
                    // the base quantity from Menge.
                    MengeBasis = 0;
                    MengeBasisEinheit = drPalEtiJob.IsNull("MengeBasisEinheit") ? "" : (string)drPalEtiJob["MengeBasisEinheit"];
                    MengeBasisNKS = drPalEtiJob.IsNull("MengeBasisNKS") ? (short)0 : (Int16)drPalEtiJob["MengeBasisNKS"];

                    MengeHandelseinheit = drPalEtiApplikatorPalette.IsNull("MengeHandelseinheiten") ? 0 : (Decimal)drPalEtiApplikatorPalette["MengeHandelseinheiten"];
                    MEHandelseinheit = drPalEtiJob.IsNull("MEHandelseinheit") ? "" : (string)drPalEtiJob["MEHandelseinheit"];
                    MengeHandelseinheitUmrechnung = drPalEtiJob.IsNull("MengeHandelseinheitUmrechnung") ? 0 : (Decimal)drPalEtiJob["MengeHandelseinheitUmrechnung"];
                    MengeartHandelseinheit = drPalEtiJob.IsNull("MengeartHandelseinheit") ? (short)0 : (Int16)drPalEtiJob["MengeartHandelseinheit"];
                    // Picks the NKS column for the trade unit: 0 gives MengeBasisNKS, 3 gives
                    // MengeLagerNKS, 2 gives MengeVPNKS, and any other value, including 1, gives
                    // MengeVKNKS. Example: MengeartHandelseinheit 3 reads MengeLagerNKS.
                    string nksSpalte = MengeartHandelseinheit == 0 ? "MengeBasisNKS" : MengeartHandelseinheit == 3 ? "MengeLagerNKS" : MengeartHandelseinheit == 2 ? "MengeVPNKS" : "MengeVKNKS";
                    MengeHandelseinheitNks = drPalEtiJob.IsNull(nksSpalte) ? (short)0 : (Int16)drPalEtiJob[nksSpalte]; 

                    MengeVKUmrechnung = drPalEtiJob.IsNull("MengeVKUmrechnung") ? 0 : (Decimal)drPalEtiJob["MengeVKUmrechnung"];
                    MengeVKEinheit = drPalEtiJob.IsNull("MengeVKEinheit") ? "" : (string)drPalEtiJob["MengeVKEinheit"];
                    MengeVKNKS = drPalEtiJob.IsNull("MengeVKNKS") ? (short)0 : (Int16)drPalEtiJob["MengeVKNKS"];
                    MengeVPUmrechnung = drPalEtiJob.IsNull("MengeVPUmrechnung") ? 0 : (Decimal)drPalEtiJob["MengeVPUmrechnung"];
                    MengeVPEinheit = drPalEtiJob.IsNull("MengeVPEinheit") ? "" : (string)drPalEtiJob["MengeVPEinheit"];
                    MengeVPNKS = drPalEtiJob.IsNull("MengeVPNKS") ? (short)0 : (Int16)drPalEtiJob["MengeVPNKS"];
                    MengeLagerUmrechnung = drPalEtiJob.IsNull("MengeLagerUmrechnung") ? 0 : (Decimal)drPalEtiJob["MengeLagerUmrechnung"];
                    MengeLagerEinheit = drPalEtiJob.IsNull("MengeLagerEinheit") ? "" : (string)drPalEtiJob["MengeLagerEinheit"];
                    MengeLagerNKS = drPalEtiJob.IsNull("MengeLagerNKS") ? (short)0 : (Int16)drPalEtiJob["MengeLagerNKS"];


                    Charge = drPalEtiApplikatorPalette.IsNull("Charge") ? (string)"" : drPalEtiApplikatorPalette["Charge"].ToString().Trim();
                    // A null expiry date becomes new DateTime(0), which is DateTime.MinValue.
                    Verfallsdatum = drPalEtiApplikatorPalette.IsNull("Verfallsdatum") ? new DateTime(0) : (DateTime)drPalEtiApplikatorPalette["Verfallsdatum"];
                    // Must run after all factors and NKS values above are set, because it reads
                    // them.
                    RecalcMenge();
                    IsInitialize = true;
                }
                catch (Exception e)
                {
                    string sMessage;
                    if (e.InnerException != null)
                    {
                        sMessage = e.Message;
                    }
                    else
                    {
                        sMessage = Messages.MeldungString(5024);
                        // Here the table name is put in with Replace, not String.Format as in the
                        // header.
                        sMessage = sMessage.Replace("{0}", "abaPalettenPos");
                        sMessage += "\nFunktion \n'InitPaletteApplikatorPos(drPalEtiApplikatorPalette,drKHKArtikel,drPalEtiJob)' - " + e.Message;
                        sMessage = Tools.ChangeKHKSeparotorSymbol(sMessage);
                    }
                    throw new Exception(sMessage, new Exception(sMessage));
                }
            }

            /// <summary>
            /// A null or uninitialized article is ignored without error, and the current fields are
            /// kept.
            /// </summary>
            public void SetArtikel(Artikel artikel)
            {
                if (artikel == null)
                    return;
                if (!artikel.IsInitialize)
                    return;
                Artikel = artikel;
                Artikelnummer = artikel.Artikelnummer;
                Bezeichnung1 = artikel.Bezeichnung1;
                Bezeichnung2 = artikel.Bezeichnung2;
                AuspraegungID = artikel.AuspraegungID;
            }

            /// <summary>
            /// If exactly one of Menge and MengeBasis is non-zero, the other is derived from it.
            /// After that Menge is always rebuilt from MengeBasis, so when both are non-zero
            /// MengeBasis wins. The last argument of MengeUmrechnen is true when converting to the
            /// base unit and false when converting from it. Example: MengeArt 0, Menge 12,
            /// MengeBasis 0 gives MengeBasis 12 and then Menge 12.
            /// </summary>
            public void RecalcMenge()
            {
                if (Menge == 0 && MengeBasis != 0)
                {
                    if (MengeArt == 0) //Menge ist Basiseinheit
                        Menge = MengeBasis;
                    else if (MengeArt == 3) //Menge ist Lagereinheit
                        Menge = Tools.MengeUmrechnen(MengeBasis, MengeLagerUmrechnung, MengeLagerNKS, false);
                    else if (MengeArt == 1) //Menge ist Verkaufseinheit
                        Menge = Tools.MengeUmrechnen(MengeBasis, MengeVKUmrechnung, MengeVKNKS, false);
                    else if (MengeArt == 2) //Menge ist Verpackungseinheit
                        Menge = Tools.MengeUmrechnen(MengeBasis, MengeVKUmrechnung * MengeVPUmrechnung, MengeVPNKS, false);
                }
                else if (Menge != 0 && MengeBasis == 0)
                {
                    if (MengeArt == 0) //Menge ist Basiseinheit
                        MengeBasis = Menge;
                    else if (MengeArt == 3) //Menge ist Lagereinheit
                        MengeBasis = Tools.MengeUmrechnen(Menge, MengeLagerUmrechnung, MengeLagerNKS, true);
                    else if (MengeArt == 1) //Menge ist Verkaufseinheit
                        MengeBasis = Tools.MengeUmrechnen(Menge, MengeVKUmrechnung, MengeVKNKS, true);
                    else if (MengeArt == 2) //Menge ist Verpackungseinheit
                        MengeBasis = Tools.MengeUmrechnen(Menge, MengeVKUmrechnung * MengeVPUmrechnung, MengeVPNKS, true);
                }

                // Menge is reset first, so a MengeArt outside 0 to 3 leaves Menge at 0.
                Menge = 0;
                if (MengeArt == 0) //Menge ist Basiseinheit
                    Menge = MengeBasis;
                else if (MengeArt == 3) //Menge ist Lagereinheit
                    Menge = Tools.MengeUmrechnen(MengeBasis, MengeLagerUmrechnung, MengeLagerNKS, false);
                else if (MengeArt == 1) //Menge ist Verkaufseinheit
                    Menge = Tools.MengeUmrechnen(MengeBasis, MengeVKUmrechnung, MengeVKNKS, false);
                else if (MengeArt == 2) //Menge ist Verpackungseinheit
                    Menge = Tools.MengeUmrechnen(MengeBasis, MengeVKUmrechnung * MengeVPUmrechnung, MengeVPNKS, false);


                // Handelseinheit immer neu berechnen
                MengeHandelseinheit = 0;
                // The trade-unit quantity is always derived from MengeBasis, never from Menge.
                MengeHandelseinheit = Tools.MengeUmrechnen(MengeBasis, MengeHandelseinheitUmrechnung, MengeHandelseinheitNks, false);
            }
        }
    }
}
