/*
 * Holds one article variant's identity, stock, prices, weights and description in public fields,
 * filled either from explicit values or from a DataRow. ReadArtikelVariant queries the variant row
 * for an article number and characteristic ID under the configured client and stores the result in
 * dtMdeArtikelVarianten. A row from that table can then be passed to InitArtikelVariant(DataRow).
 * Either InitArtikelVariant overload sets IsInitialize when it completes; the row overload only
 * touches fields whose columns the row actually has.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Windows.Forms;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// A plain data holder with no lookup logic of its own: its fields stay at their defaults until
    /// one of the InitArtikelVariant overloads fills them.
    /// </summary>
    public class ArtikelVariant
    {
        #region Properties

        public string Artikelnummer = string.Empty;
        public short Mandant;
        public int AuspraegungID;
        public string EANNummer = string.Empty;
        public string Bezeichnung = string.Empty;
        /// <summary>
        /// Stock and price fields start at 0, the same value the DataRow overload writes when a
        /// column holds NULL.
        /// </summary>
        public decimal Lagerbestand = 0;                       
        public decimal LagerbestandOhneDispo = 0;
        public decimal LagerbestandVerfuegbar = 0;
        public decimal EKPreis = 0;
        public decimal VKPreis = 0;
        /// <summary>
        /// Four net/gross weight pairs; the DataRow overload fills each only from a column with the
        /// identical USER_ name.
        /// </summary>
        public decimal USER_GewichtBasisNetto = 0;
        public decimal USER_GewichtBasisBrutto = 0;
        public decimal USER_GewichtLMENetto = 0;
        public decimal USER_GewichtLMEBrutto = 0;
        public decimal USER_GewichtVKNetto = 0;
        public decimal USER_GewichtVKBrutto = 0;
        public decimal USER_GewichtVPNetto = 0;
        public decimal USER_GewichtVPBrutto = 0;

        /// <summary>
        /// Result of the last ReadArtikelVariant; null before the first call and cleared at the
        /// start of every call before the new table is assigned.
        /// </summary>
        public DataTable dtMdeArtikelVarianten = null;
        /// <summary>
        /// Set to true by either Init overload on success and never set back to false in this
        /// class, so it means at least one init has completed on this instance.
        /// </summary>
        public bool IsInitialize = false;

        #endregion

        #region local variables
        
        private Tools _tools;
        /// <summary>
        /// Supplies both query execution and the Mandant setting used in the WHERE clause of
        /// ReadArtikelVariant.
        /// </summary>
        private DBManager _dbManager;

        #endregion

        #region Konstruktor

        public ArtikelVariant(DBManager dbManager, Tools tools)
        {
            _tools = tools;
            _dbManager = dbManager;
        }

        #endregion

        #region ReadArtikelVariant

        /// <summary>
        /// The client filter comes from the configuration, not from the Mandant field. Bezeichnung
        /// is built from the first label and value, plus a second pair when
        /// KHKVarianten.Auspraegungen is 2: labels Farbe/Größe with values Rot/XL give "Farbe: Rot;
        /// Größe: XL", one characteristic gives "Farbe: Rot". The LEFT JOINs keep a variant row
        /// even with no matching characteristic.
        /// </summary>
        public void ReadArtikelVariant(string artikelnummer, int auspraegungID)
        {
            this.dtMdeArtikelVarianten = null;

            string sSql;

            // Artikelvariante lesen für den passenden Auspraegungscode lesen
            sSql = "SELECT KHKArtikelVarianten.*  , KHKVarianten.BezAuspraegung1 + ': ' + KHKVariantenAuspraegungen.Auspraegung1 +  CASE KHKVarianten.Auspraegungen  WHEN 2 THEN + '; ' +  KHKVarianten.BezAuspraegung2 + ': ' +  KHKVariantenAuspraegungen.Auspraegung2  ELSE '' END AS Bezeichnung FROM KHKArtikelVarianten  LEFT JOIN KHKVariantenAuspraegungen  ON KHKArtikelVarianten.AuspraegungID = KHKVariantenAuspraegungen.AuspraegungID  AND KHKArtikelVarianten.Mandant = KHKVariantenAuspraegungen.Mandant  LEFT JOIN KHKVarianten  ON KHKVarianten.Variante = KHKVariantenAuspraegungen.Variante  AND KHKVarianten.Mandant = KHKVariantenAuspraegungen.Mandant  WHERE  KHKArtikelVarianten.Artikelnummer = " + Tools.Str2Sql(artikelnummer) + " AND KHKArtikelVarianten.Mandant = " +_dbManager.Konfiguration.Settings.Mandant + " AND KHKArtikelVarianten.AuspraegungID = " + auspraegungID.ToString();

            // The table is named KHKArtikelVarianten, and that name is what the DataRow overload
            // reports in its error message.
            this.dtMdeArtikelVarianten = _dbManager.GetDataTable(sSql, "KHKArtikelVarianten");

        }
        #endregion

        #region InitArtikelVariant

        /// <summary>
        /// Copies every argument into its field without checks, so unlike the DataRow overload it
        /// overwrites all fields, null strings included.
        /// </summary>
        public void InitArtikelVariant(short mandant, string artikelnummer, int auspraegungID, string eanNummer, decimal lagerbestand, decimal lagerbestandOhneDispo, decimal lagerbestandVerfuegbar, decimal ekPreis, decimal vkPreis, decimal user_GewichtBasisNetto, decimal user_GewichtBasisBrutto, decimal user_GewichtLMENetto, decimal user_GewichtLMEBrutto, decimal user_GewichtVKNetto, decimal user_GewichtVKBrutto, decimal user_GewichtVPNetto, decimal user_GewichtVPBrutto, string bezeichnung)
        {

            this.Mandant = mandant;
            this.Artikelnummer = artikelnummer;
            this.AuspraegungID = auspraegungID;
            this.EANNummer = eanNummer;
            this.Lagerbestand = lagerbestand;
            this.LagerbestandOhneDispo = lagerbestandOhneDispo;
            this.LagerbestandVerfuegbar = lagerbestandVerfuegbar;
            this.EKPreis = ekPreis;
            this.VKPreis = vkPreis;
            this.USER_GewichtBasisNetto = user_GewichtBasisNetto;
            this.USER_GewichtBasisBrutto = user_GewichtBasisBrutto;
            this.USER_GewichtLMENetto  = user_GewichtLMENetto;
            this.USER_GewichtLMEBrutto  = user_GewichtLMEBrutto;
            this.USER_GewichtVKNetto = user_GewichtVKNetto;
            this.USER_GewichtVKBrutto = user_GewichtVKBrutto;
            this.USER_GewichtVPNetto = user_GewichtVPNetto;
            this.USER_GewichtVPBrutto  = user_GewichtVPBrutto;
            this.Bezeichnung  = bezeichnung;
            
            // Set only after all fields are assigned, so a caller testing IsInitialize sees a
            // fully filled object.
            this.IsInitialize = true;
        }
        #endregion

        #region InitArtikelVariant

        /// <summary>
        /// A null row returns at once and changes nothing. Mandant and Artikelnummer are required:
        /// a missing column or a NULL there throws and ends in the catch block. Every other column
        /// is optional; an absent column keeps the field's current value, and a NULL becomes 0 or
        /// an empty string.
        /// </summary>
        public void InitArtikelVariant(DataRow drArtikelVariant)
        {
            if (drArtikelVariant == null)
                return;

            try
            {                
                // Unboxing needs the exact stored type, so this works only if the column holds a
                // short (smallint); a boxed int would throw InvalidCastException.
                this.Mandant = (short)drArtikelVariant["Mandant"];
                this.Artikelnummer = (string)drArtikelVariant["Artikelnummer"];

                // AuspraegungID
                if (drArtikelVariant.Table.Columns.Contains("AuspraegungID"))
                {
                    // Unlike the following columns there is no IsNull check here, so a NULL
                    // AuspraegungID throws and is handled by the catch block.
                    this.AuspraegungID = (int)drArtikelVariant["AuspraegungID"];
                }

                // EANNummer
                if (drArtikelVariant.Table.Columns.Contains("EANNummer"))
                {
                    // A NULL EAN becomes an empty string, so callers can compare against
                    // string.Empty without null checks.
                    this.EANNummer = drArtikelVariant.IsNull("EANNummer") ? "" : (string)drArtikelVariant["EANNummer"];
                }
                // Lagerbestand
                if (drArtikelVariant.Table.Columns.Contains("Lagerbestand"))
                {
                    // The unboxing cast requires a decimal column; an int or float column would
                    // throw even though the value is numeric.
                    this.Lagerbestand = drArtikelVariant.IsNull("Lagerbestand") ? 0 : (decimal)drArtikelVariant["Lagerbestand"];
                }
                // LagerbestandOhneDispo
                if (drArtikelVariant.Table.Columns.Contains("LagerbestandOhneDispo"))
                {
                    this.LagerbestandOhneDispo = drArtikelVariant.IsNull("LagerbestandOhneDispo") ? 0 : (decimal)drArtikelVariant["LagerbestandOhneDispo"];
                }
                // LagerbestandVerfuegbar
                if (drArtikelVariant.Table.Columns.Contains("LagerbestandVerfuegbar"))
                {
                    this.LagerbestandVerfuegbar = drArtikelVariant.IsNull("LagerbestandVerfuegbar") ? 0 : (decimal)drArtikelVariant["LagerbestandVerfuegbar"];
                }
                // EKPreis
                if (drArtikelVariant.Table.Columns.Contains("EKPreis"))
                {
                    this.EKPreis = drArtikelVariant.IsNull("EKPreis") ? 0 : (decimal)drArtikelVariant["EKPreis"];
                }
                // VKPreis
                if (drArtikelVariant.Table.Columns.Contains("VKPreis"))
                {
                    this.VKPreis = drArtikelVariant.IsNull("VKPreis") ? 0 : (decimal)drArtikelVariant["VKPreis"];
                }      
                // GewichtBasis Netto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtBasisNetto"))
                {
                    this.USER_GewichtBasisNetto = drArtikelVariant.IsNull("USER_GewichtBasisNetto") ? 0 : (decimal)drArtikelVariant["USER_GewichtBasisNetto"];
                } 
                // GewichtBasis Brutto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtBasisBrutto"))
                {
                    this.USER_GewichtBasisBrutto = drArtikelVariant.IsNull("USER_GewichtBasisBrutto") ? 0 : (decimal)drArtikelVariant["USER_GewichtBasisBrutto"];
                }
                // GewichtLME Netto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtLMENetto"))
                {
                    this.USER_GewichtLMENetto = drArtikelVariant.IsNull("USER_GewichtLMENetto") ? 0 : (decimal)drArtikelVariant["USER_GewichtLMENetto"];
                }
                // GewichtLME Brutto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtLMEBrutto"))
                {
                    this.USER_GewichtLMEBrutto = drArtikelVariant.IsNull("USER_GewichtLMEBrutto") ? 0 : (decimal)drArtikelVariant["USER_GewichtLMEBrutto"];
                }
                // GewichtVK Netto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtVKNetto"))
                {
                    this.USER_GewichtVKNetto = drArtikelVariant.IsNull("USER_GewichtVKNetto") ? 0 : (decimal)drArtikelVariant["USER_GewichtVKNetto"];
                }
                // GewichtVK Brutto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtVKBrutto"))
                {
                    this.USER_GewichtVKBrutto = drArtikelVariant.IsNull("USER_GewichtVKBrutto") ? 0 : (decimal)drArtikelVariant["USER_GewichtVKBrutto"];
                }
                // GewichtVP Netto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtVPNetto"))
                {
                    this.USER_GewichtVPNetto = drArtikelVariant.IsNull("USER_GewichtVPNetto") ? 0 : (decimal)drArtikelVariant["USER_GewichtVPNetto"];
                }
                // GewichtVP Brutto
                if (drArtikelVariant.Table.Columns.Contains("USER_GewichtVPBrutto"))
                {
                    this.USER_GewichtVPBrutto = drArtikelVariant.IsNull("USER_GewichtVPBrutto") ? 0 : (decimal)drArtikelVariant["USER_GewichtVPBrutto"];
                }
                // Bezeichnung
                if (drArtikelVariant.Table.Columns.Contains("Bezeichnung"))
                {
                    this.Bezeichnung = drArtikelVariant.IsNull("Bezeichnung") ? "" : (string)drArtikelVariant["Bezeichnung"];
                }
                
                // Reached only when every cast succeeded. Fields assigned before a failing column
                // keep their new values, because nothing is rolled back.
                this.IsInitialize = true;
            }
            catch 
            {
                // Error Reading Artikelvariant: {0}  
                Messages.ZeigeMeldung(5093, drArtikelVariant.Table.TableName);
                // After message 5093, which names the source table, the method returns with
                // IsInitialize unchanged from before the call.
                return;
            }
        }
        #endregion
        


    }
}
