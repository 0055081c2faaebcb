/*
 * Decides whether a batch (Charge) of an article may still be used by reading one date from its
 * KHKChargen row and comparing it with today. The constructor fixes the client and the
 * EigenschaftRestlaufzeitPruefen setting: 0 turns checking off, a positive value picks the date
 * column directly, and a negative value makes Read look up a minimum remaining time and a date
 * mode in abaArtikelKundenRestlaufzeiten, trying wildcard rows in a fixed fallback order. Read
 * must run before CheckChargeRestlaufzeit, because the check queries KHKChargen with the
 * Artikelnummer and modes that Read left in the public fields.
 */
using System;
using System.Data;

namespace belnetor.MDE.Device.App
{
    public class ArtikelRestlaufzeit
    {
        public string Artikelnummer = string.Empty;
        public string Kundengruppe = string.Empty; 
        public string Kundennummer = string.Empty; 
        public short Mandant;
        /// <summary>
        /// Starts at -1 but is always overwritten by the constructor argument; 0, positive and
        /// negative values select the three paths in Read and CheckChargeRestlaufzeit.
        /// </summary>
        public short EigenschaftRestlaufzeitPruefen = -1;
        public int MinRestlaufzeit;
        public Enumerations.ChargeRestlaufzeitModes ChargeRestlaufzeitModusArtikelKunden;
        public Enumerations.ChargeRestlaufzeitModesEigenschaft ChargeRestlaufzeitModusEigenschaft;
        /// <summary>
        /// True only after a read() call found exactly one matching row; Read uses it to stop
        /// trying further wildcard combinations.
        /// </summary>
        public bool IsInitialize;

        private DBManager _dbManager;
        /// <summary>
        /// Holds the article number passed to Read, so a match on a wildcard article row still
        /// reports the requested article rather than "*".
        /// </summary>
        private string _angefragteArtikelnummer = string.Empty;

        public ArtikelRestlaufzeit ( DBManager dbManager, short mandant, short restlaufzeitPruefen )
        {
            _dbManager = dbManager;
            Mandant = mandant;
            EigenschaftRestlaufzeitPruefen = restlaufzeitPruefen;
        }

        public void Reset()
        {
            Artikelnummer = string.Empty;
            Kundengruppe = string.Empty; 
            Kundennummer = string.Empty; 
            MinRestlaufzeit = 0;
            ChargeRestlaufzeitModusArtikelKunden = Enumerations.ChargeRestlaufzeitModes.Verfalsdatum;
            ChargeRestlaufzeitModusEigenschaft = Enumerations.ChargeRestlaufzeitModesEigenschaft.Verfalsdatum;
            IsInitialize = false;
        }
        public void Read(string artikelnummer, string kundengruppe, string kundennummer)
        {
            // Clears the previous result first, so a lookup that matches nothing leaves mode
            // Verfalsdatum, MinRestlaufzeit 0 and empty keys.
            Reset();
            IsInitialize = false;
            _angefragteArtikelnummer = artikelnummer;
            // With checking off, no key fields are stored; CheckChargeRestlaufzeit returns true
            // for this setting without querying.
            if (EigenschaftRestlaufzeitPruefen == 0)
            {
                return;
            }
            // A positive setting is cast straight to the date mode without any database lookup;
            // only the keys are kept, and Artikelnummer is needed later to find the batch.
            if ( EigenschaftRestlaufzeitPruefen > 0 )
            {
                ChargeRestlaufzeitModusEigenschaft = (Enumerations.ChargeRestlaufzeitModesEigenschaft)EigenschaftRestlaufzeitPruefen;
                Artikelnummer = artikelnummer;
                Kundengruppe = kundengruppe;
                Kundennummer = kundennummer;
                return;
            }
            // When both customer keys are wildcards, only the article-specific row and then the
            // global "*" row are tried.
            if ( kundengruppe == "*" && kundennummer == "*" )
            {
                read(artikelnummer, "*", "*");
                if ( !IsInitialize )
                {
                    read("*", "*", "*");
                }
                return;
            }
            // Fallback order, first single-row match wins: for article A, group G, customer K the
            // tries are (A,G,K), (A,*,K), (A,G,*), (*,*,K), (*,G,K), (*,G,*), (A,*,*), (*,*,*).
            read(artikelnummer, kundengruppe, kundennummer);
            if ( !IsInitialize )
            {
                read(artikelnummer, "*", kundennummer);
            }
            if ( !IsInitialize )
            {
                read(artikelnummer, kundengruppe, "*");
            }
            if ( !IsInitialize )
            {
                read("*", "*", kundennummer);
            }
            if ( !IsInitialize )
            {
                read("*", kundengruppe, kundennummer);
            }
            if ( !IsInitialize )
            {
                read("*", kundengruppe, "*");
            }
            if ( !IsInitialize )
            {
                read(artikelnummer, "*", "*");
            }
            if ( !IsInitialize )
            {
                read("*", "*", "*");
            }
        }

        /// <summary>
        /// Builds the query with the values embedded as literals via Tools.Str2Sql; zero or several
        /// matching rows leave every field untouched and IsInitialize false.
        /// </summary>
        private void read(string artikelnummer, string kundengruppe, string kundennummer)
        {
            string sql = "SELECT MinRestlaufzeit, RestlaufzeitModus" 
            + " FROM abaArtikelKundenRestlaufzeiten" 
            + " WHERE " 
            + " Mandant = " 
            + Mandant.ToString() 
            + " AND Artikelnummer = " 
            + Tools.Str2Sql(artikelnummer) 
            + " AND Kundengruppe = " 
            + Tools.Str2Sql(kundengruppe) 
            + " AND kundennummer = " 
            + Tools.Str2Sql( kundennummer );
            DataTable dtKunden = _dbManager.GetDataTable(sql, "abaArtikelKundenRestlaufzeiten");
            // The finally block disposes the table even if one of the casts below throws.
            try
            {
                if (dtKunden != null)
                {
                    if (dtKunden.Rows.Count == 1)
                    {
                        // A wildcard article row stands for the requested article, so the real
                        // number is stored for the later KHKChargen query.
                        Artikelnummer = artikelnummer == "*" ? _angefragteArtikelnummer : artikelnummer;
                        Kundengruppe = kundengruppe;
                        Kundennummer = kundennummer;
                        // A NULL minimum counts as 0 days, and a NULL mode becomes 0 before the
                        // enum cast.
                        MinRestlaufzeit = dtKunden.Rows[0].IsNull("MinRestlaufzeit")?0:(int)dtKunden.Rows[0]["MinRestlaufzeit"];
                        short modus = dtKunden.Rows[0].IsNull("RestlaufzeitModus")?(short)0:(short)dtKunden.Rows[0]["RestlaufzeitModus"];
                        ChargeRestlaufzeitModusArtikelKunden = (Enumerations.ChargeRestlaufzeitModes)modus;
                        IsInitialize = true;
                    }
                }
            }
            finally
            {
                if (dtKunden != null)
                {
                    dtKunden.Dispose();
                }
            }
        }

        /// <summary>
        /// Returns true when checking is off; -1 applies the looked-up mode together with
        /// MinRestlaufzeit, and any other nonzero value applies the property mode, which checks
        /// only for expiry.
        /// </summary>
        public bool CheckChargeRestlaufzeit ( string charge )
        {
            bool gueltigeCharge = true;
            if ( EigenschaftRestlaufzeitPruefen == 0 )
            {
                return gueltigeCharge;
            }
            if (EigenschaftRestlaufzeitPruefen == -1)
            {
                gueltigeCharge = checkChargeRestlaufzeitModusArtikelKunden(charge);
            }
            else
            {
                gueltigeCharge = checkChargeRestlaufzeitModusEigenschaft(charge);
            }
            return gueltigeCharge;
        }

        private bool checkChargeRestlaufzeitModusEigenschaft ( string charge )
        {
            bool gueltigeCharge = true;
            string sql = "SELECT Verfallsdatum, USER_AuslieferterminHersteller, USER_AuslieferterminZentrallager, USER_AuslieferterminVerkaufsstelle "
            + " FROM KHKChargen"
            + " WHERE Artikel = " + Tools.Str2Sql(Artikelnummer)
            + " AND Charge = " + Tools.Str2Sql(charge)
            + " AND Mandant = "+Mandant.ToString();
            DataTable dtCharge = _dbManager.GetDataTable(sql, "KHKChargen");
            // A missing table or an unknown batch counts as valid.
            if (dtCharge == null)
            {
                return gueltigeCharge;
            }
            if (dtCharge.Rows.Count == 0)
            {
                return gueltigeCharge;
            }
            DataRow row = dtCharge.Rows[0];
            // DateTime(0L) marks "no date"; if the chosen column is NULL or the mode matches no
            // case, it stays in place and the batch counts as valid.
            DateTime dtCardNo = new DateTime(0L);
            switch ( ChargeRestlaufzeitModusEigenschaft )
            {
                case Enumerations.ChargeRestlaufzeitModesEigenschaft.AuslieferterminHersteller:
                    if (!row.IsNull("USER_AuslieferterminHersteller"))
                    {
                        dtCardNo = (DateTime)row["USER_AuslieferterminHersteller"];
                    }
                    break;
                case Enumerations.ChargeRestlaufzeitModesEigenschaft.AuslieferterminZentrallager:
                    if (!row.IsNull("USER_AuslieferterminZentrallager"))
                    {
                        dtCardNo = (DateTime)row["USER_AuslieferterminZentrallager"];
                    }
                    break;
                case Enumerations.ChargeRestlaufzeitModesEigenschaft.AuslieferterminVerkaufsstelle:
                    if (!row.IsNull("USER_AuslieferterminVerkaufsstelle"))
                    {
                        dtCardNo = (DateTime)row["USER_AuslieferterminVerkaufsstelle"];
                    }
                    break;
                case Enumerations.ChargeRestlaufzeitModesEigenschaft.Verfalsdatum:
                    if (!row.IsNull("Verfallsdatum"))
                    {
                        dtCardNo = (DateTime)row["Verfallsdatum"];
                    }
                    break;
            }
            if ( dtCardNo != new DateTime(0L) )
            {
                // Compares calendar dates only, so a batch stays valid through the whole day of
                // its date: a date equal to today still passes, and yesterday fails.
                if (DateTime.Now.Date > dtCardNo.Date )
                {
                    gueltigeCharge = false;
                }
            }
            return gueltigeCharge;
        }

        private bool checkChargeRestlaufzeitModusArtikelKunden ( string charge )
        {
            bool gueltigeCharge = true;
            string sql = "SELECT Verfallsdatum, USER_AuslieferterminHersteller, USER_AuslieferterminZentrallager, USER_AuslieferterminVerkaufsstelle "
            + " FROM KHKChargen"
            + " WHERE Artikel = " + Tools.Str2Sql(Artikelnummer)
            + " AND Charge = " + Tools.Str2Sql(charge)
            + " AND Mandant = " + Mandant.ToString();
            DataTable dtCharge = _dbManager.GetDataTable(sql, "KHKChargen");
            if ( dtCharge == null )
            {
                return gueltigeCharge;
            }
            if ( dtCharge.Rows.Count == 0 )
            {
                return gueltigeCharge;
            }
            DataRow row = dtCharge.Rows[0];
            DateTime dtCardNo = new DateTime(0L);
            switch ( ChargeRestlaufzeitModusArtikelKunden )
            {
                case Enumerations.ChargeRestlaufzeitModes.AuslieferterminHersteller:
                    if (!row.IsNull("USER_AuslieferterminHersteller"))
                    {
                        dtCardNo = (DateTime)row["USER_AuslieferterminHersteller"];
                    }
                    break;
                case Enumerations.ChargeRestlaufzeitModes.AuslieferterminZentrallager:
                    if (!row.IsNull("USER_AuslieferterminZentrallager"))
                    {
                        dtCardNo = (DateTime)row["USER_AuslieferterminZentrallager"];
                    }
                    break;
                case Enumerations.ChargeRestlaufzeitModes.AuslieferterminVerkaufsstelle:
                    if (!row.IsNull("USER_AuslieferterminVerkaufsstelle"))
                    {
                        dtCardNo = (DateTime)row["USER_AuslieferterminVerkaufsstelle"];
                    }
                    break;
                case Enumerations.ChargeRestlaufzeitModes.Verfalsdatum:
                    if (!row.IsNull("Verfallsdatum"))
                    {
                        dtCardNo = (DateTime)row["Verfallsdatum"];
                    }
                    break;
            }
            if (dtCardNo!=new DateTime(0L))
            {
                // ts.Days is truncated toward zero and keeps any time part of the stored date.
                // Example: a date five days ahead at midnight gives Days 5, which fails with
                // MinRestlaufzeit 5 and passes with 4; a date of today at noon gives Days 0, which
                // fails with any minimum of 0 or more.
                TimeSpan ts = dtCardNo - DateTime.Today;
                if (ts.Days < 0)
                {
                    gueltigeCharge = false;
                }
                else if (ts.Days<=MinRestlaufzeit)
                {
                    gueltigeCharge = false;
                }
            }
            return gueltigeCharge;
        }
    }
}
