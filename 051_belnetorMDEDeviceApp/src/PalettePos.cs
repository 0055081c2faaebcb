/*
 * Holds one pallet position of abaPalettenPos: an article with its quantity in several unit types,
 * conversion factors, decimal places, weights, EANs and lists of charges, serial numbers and
 * collis. One of the InitPalettePos overloads fills it, from loose values, a
 * Structurs.PalettePosStructur or a DataRow with child tables, and sets IsInitialize, which
 * NewPalettePosCharge, NewPalettePosSerienNr, Save and Validate check first. The Set* and Recalc*
 * methods keep Menge, MengeBasis, the trade-unit and consumer-unit quantities and the weights in
 * step. Save inserts the row within a caller's SqlCeTransaction, and the GetMenge*Gescannt methods
 * sum scanned base quantities.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Klasse Palettenposition
    /// </summary>
    public class PalettePos
    {
        /// <summary>
        /// Fallback number of decimal places (4), returned by the three NKS properties when the
        /// quantity type matches none of Basis, Lager, VK or VP.
        /// </summary>
        private const short DEFAULT_NKS = 4;

        #region Öffentliche Eigenschaften
        //Parameter für abaPalettenPos
        public short Mandant;
        /// <summary>
        /// Together with Mandant, BelegJahr and StID this forms the key that Save checks for
        /// duplicates when online and that the child-table loaders match rows against.
        /// </summary>
        public long Versandeinheit;
        /// <summary>
        /// The constructor sets it, but every InitPalettePos overload overwrites it, so the
        /// constructor value only holds until initialisation.
        /// </summary>
        public short BelegJahr;
        public int StID;
        public int ReferenzStID;
        public short StuecklistenTyp;
        /// <summary>
        /// Save writes it as a KHK boolean through Tools.BoolToKHKbool. The DataRow loader reads it
        /// back from the StuecklistenAndruck column through Tools.KHKBooleanToBool.
        /// </summary>
        public bool SteucklistenAndruck;
        public string Artikelnummer = string.Empty;
        public int AuspraegungID;
        public string Bezeichnung1 = string.Empty;
        public string Bezeichnung2 = string.Empty;
        /// <summary>
        /// Quantity expressed in the unit type held by MengeArt. RecalcMenge rebuilds it from
        /// MengeBasis, so MengeBasis is the value that survives a recalculation whenever both are
        /// set.
        /// </summary>
        public decimal Menge;
        /// <summary>
        /// Count of trade units. RecalcMenge derives it from MengeBasis and
        /// MengeHandelseinheitUmrechnung, and RecalcPackschema divides it by AnzahlIEKartonProLage.
        /// </summary>
        public decimal MengeHandelseinheit;
        /// <summary>
        /// Count of consumer units. RecalcMenge derives it from MengeHandelseinheit and CUinVKME,
        /// and sets it to 0 when CUinVKME is 0.
        /// </summary>
        public decimal MengeVerbrauchereinheiten;
        public string Mengeneinheit = string.Empty;
        public string MEHandelseinheit = string.Empty;
        public string MEVerbrauchereinheiten = string.Empty;
        public string ReferenzArtikelnummer = string.Empty;
        /// <summary>
        /// Total weights of the position. RecalcGewicht sets them from the unit weights and Menge,
        /// and RecalcAnzahlGewicht divides them back into unit weights.
        /// </summary>
        public decimal Nettogewicht;
        public decimal Bruttogewicht;
        public decimal Taragewicht;
        //Industrie EAN
        public string EANHandelseinheitIndustrie = string.Empty;
        //Große EAN
        public string EANHandelseinheit = string.Empty;
        // Kleine EAN (Versandeinheitenetikett)
        public string EANVerbrauchereinheit = string.Empty;
        /// <summary>
        /// Units per layer. SetArtikel copies it from the article, and RecalcPackschema uses it as
        /// divisor, doing nothing when it is 0.
        /// </summary>
        public int AnzahlIEKartonProLage;
        /// <summary>
        /// Number of layers. SetArtikel resets it to 0, and RecalcPackschema recomputes it as a
        /// rounded-up quotient.
        /// </summary>
        public int AnzahlLagen;
        /// <summary>
        /// The DataRow loader clears it, and Save does not write it.
        /// </summary>
        public string StatusBearbeiter = string.Empty;
        /// <summary>
        /// Starts at DateTime.MinValue. Save does not write this field; it stores the database
        /// server's GETDATE() in the StatusDatum column instead.
        /// </summary>
        public DateTime StatusDatum = DateTime.MinValue;
        public int ReferenzBelPosStID;
        public decimal UrsprungsMenge;
        public string UrsprungsME = string.Empty;
        public long UrsprungsVersandeinheit;
        public short UrsprungsBelegJahr;
        //Mengenarten:
        public short MengeArt;
        //Basismenge
        public decimal MengeBasis;
        public string MengeBasisEinheit = string.Empty;
        /// <summary>
        /// Decimal places for base quantities. The NKS properties return it for the Basis type, and
        /// the non-standard consumer path in SetMengeVerbrauchereinheit rounds the rebuilt base
        /// quantity to it.
        /// </summary>
        public short MengeBasisNKS;
        //VK-Menge
        private decimal _mengeVKUmrechnung;
        public string MengeVKEinheit = string.Empty;
        public short MengeVKNKS;
        //EK-Menge
        private decimal _mengeEKUmrechnung;
        public string MengeEKEinheit = string.Empty;
        public short MengeEKNKS;
        //Lagermenge
        private decimal _mengeLagerUmrechnung;
        public string MengeLagerEinheit = string.Empty;
        public short MengeLagerNKS;
        //VP-Menge
        private decimal _mengeVPUmrechnung;
        public string MengeVPEinheit = string.Empty;
        public short MengeVPNKS;
        //Handelseinheit
        public short MengeartHandelseinheit;
        /// <summary>
        /// Factor between base units and trade units. Unlike the four factor properties below, it
        /// has no 0-to-1 substitution, so RecalcMenge passes a 0 on to Tools.MengeUmrechnen and
        /// GetMengeHandelseinheit returns 0.
        /// </summary>
        public decimal MengeHandelseinheitUmrechnung;
        //Verbrauchereinheit
        public short MengeartVerbrauchereinheit;
        /// <summary>
        /// Consumer units per trade unit. Save stores it in the
        /// MengeVerbrauchereinheitenJeHandelseinheit column, or NULL when it is 0.
        /// RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit and the non-standard path of
        /// SetMengeVerbrauchereinheit set it, and RecalcMenge uses it to derive
        /// MengeVerbrauchereinheiten.
        /// </summary>
        public decimal CUinVKME;
        /// <summary>
        /// Base units per consumer unit, held as double while the other factors are decimal.
        /// RecalcMenge resets it to 0 and then sets it to MengeBasis divided by
        /// MengeVerbrauchereinheiten.
        /// </summary>
        public double MengeVerbrauchereinheitUmrechnung;
        // Gewichte
        public decimal GewichtBasisNetto;
        public decimal GewichtBasisBrutto;
        public decimal GewichtLMENetto;
        public decimal GewichtLMEBrutto;
        public decimal GewichtVKNetto;
        public decimal GewichtVKBrutto;
        public decimal GewichtVPNetto;
        public decimal GewichtVPBrutto;
        //
        // Charge Liste
        public List<PalettePosCharge> ChargeList = new List<PalettePosCharge>();
        // Serien Liste
        public List<PalettePosSerienNr> SerienNrList = new List<PalettePosSerienNr>();
        /// <summary>
        /// Filled only by InitPalPosColliFromDataset from the abaPalettenPosCollis table.
        /// </summary>
        public List<PalettePosColli> CollisList = new List<PalettePosColli>();
        // Artikel
        public Artikel Artikel = null;
        //
        //
        public bool PflichtCharge;
        /// <summary>
        /// NewPalettePosSerienNr sets it to true. DeletePalettePositionSN does not reset it.
        /// </summary>
        public bool PflichtSerienNr;
        //
        public bool IsInitialize;
        //
        private DBManager _dbManager = null;
        /// <summary>
        /// Passed unchanged to every Artikel, charge, serial-number and colli object this class
        /// creates.
        /// </summary>
        private Tools _tools = null;
        /// <summary>
        /// Table cached by SetMengeBasisGescannt. While it is null, both GetMengeBasisGescannt
        /// overloads query the database instead of scanning rows in memory.
        /// </summary>
        private System.Data.DataTable _abaTmpMDEGescanntePositionen = null;
        #endregion

        /// <summary>
        /// Only Mandant and BelegJahr are set here. IsInitialize stays false until an
        /// InitPalettePos overload runs, so NewPalettePosCharge, NewPalettePosSerienNr, Save and
        /// Validate reject the position until then.
        /// </summary>
        public PalettePos(DBManager dbManager, Tools tools, short mandant, short belegJahr)
        {
            this._dbManager = dbManager;
            this._tools = tools;
            this.Mandant = mandant;
            this.BelegJahr = belegJahr;
            // Creates an empty Artikel for this Mandant. The loose-value overload fills it by
            // article number, and the struct overload either fills it or replaces it with an
            // instance from Cash.
            this.Artikel = new Artikel(dbManager, this._tools, mandant, true);
        }

        //Mengenfelder und Umrechnungsfaktoren enthalten nie den Wert 0.
        //Wird der Wert 0 einem Felder MengeXXUmrechnung zugewiesen, wird standardmäßig der Wert 1 eingetragen.
        //Die Properties geben daher immer einen Wert != 0 zurück. ==> Bessere Fehlerbehandlung
        /// <summary>
        /// Basismengen
        /// </summary>
        public decimal MengeVKUmrechnung
        {
            // The substitution happens only on read; the setter stores a 0 unchanged in the
            // backing field.
            get
            {
                if (this._mengeVKUmrechnung == 0)
                {
                    return 1;
                }
                else
                {
                    return this._mengeVKUmrechnung;
                }
            }
            set
            {
                this._mengeVKUmrechnung = value;
            }
        }

        /// <summary>
        /// Same 0-to-1 read substitution for the EK factor. Within this class only Save reads it.
        /// </summary>
        public decimal MengeEKUmrechnung
        {
            get
            {
                if (this._mengeEKUmrechnung == 0)
                {
                    return 1;
                }
                else
                {
                    return this._mengeEKUmrechnung;
                }
            }
            set
            {
                this._mengeEKUmrechnung = value;
            }
        }

        /// <summary>
        /// Same 0-to-1 read substitution for the Lager factor. RecalcMenge, the Lager cases of the
        /// quantity setters and RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit use it.
        /// </summary>
        public decimal MengeLagerUmrechnung
        {
            get
            {
                if (this._mengeLagerUmrechnung == 0)
                {
                    return 1;
                }
                else
                {
                    return this._mengeLagerUmrechnung;
                }
            }
            set
            {
                this._mengeLagerUmrechnung = value;
            }
        }

        /// <summary>
        /// Same 0-to-1 read substitution for the VP factor. VP conversions multiply it by the VK
        /// factor; for example, VK 12 and VP 4 give a combined factor of 48.
        /// </summary>
        public decimal MengeVPUmrechnung
        {
            get
            {
                if (this._mengeVPUmrechnung == 0)
                {
                    return 1;
                }
                else
                {
                    return this._mengeVPUmrechnung;
                }
            }
            set
            {
                this._mengeVPUmrechnung = value;
            }
        }

        /// <summary>
        /// Decimal places for the consumer-unit count, chosen by MengeartVerbrauchereinheit.
        /// RecalcMenge passes it to Tools.MengeUmrechnen when deriving MengeVerbrauchereinheiten.
        /// Any type outside Basis, Lager, VK and VP gets DEFAULT_NKS.
        /// </summary>
        public short MengeVerbrauchereinheitNks
        {
            get 
            {
                short retVal = (short)DEFAULT_NKS;
                switch ((Enumerations.MDEMengeArten)this.MengeartVerbrauchereinheit)
                {
                    case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                        retVal = MengeBasisNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtLager:
                        retVal = MengeLagerNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVK:
                        retVal = MengeVKNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVP:
                        retVal = MengeVPNKS;
                        break;
                    default:
                        retVal = DEFAULT_NKS;
                        break;
                }
                return retVal; 
            }
        }

        /// <summary>
        /// Same mapping for MengeartHandelseinheit. RecalcMenge and SetMengeVerbrauchereinheit use
        /// it when deriving MengeHandelseinheit, and GetMengeHandelseinheit rounds with it.
        /// </summary>
        public short MengeHandelseinheitNks
        {
            get 
            {
                short retVal = (short)DEFAULT_NKS;
                switch ((Enumerations.MDEMengeArten)this.MengeartHandelseinheit)
                {
                    case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                        retVal = MengeBasisNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtLager:
                        retVal = MengeLagerNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVK:
                        retVal = MengeVKNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVP:
                        retVal = MengeVPNKS;
                        break;
                    default:
                        retVal = DEFAULT_NKS;
                        break;
                }
                return retVal; 
            }
        }

        /// <summary>
        /// Same mapping for MengeArt, giving the decimal places of Menge itself.
        /// </summary>
        public short MengeNks
        {
            get
            {
                short retVal = (short)DEFAULT_NKS;
                switch ((Enumerations.MDEMengeArten)this.MengeArt)
                {
                    case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                        retVal = MengeBasisNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtLager:
                        retVal = MengeLagerNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVK:
                        retVal = MengeVKNKS;
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVP:
                        retVal = MengeVPNKS;
                        break;
                    default:
                        retVal = DEFAULT_NKS;
                        break;
                }
                return retVal;
            }
        }
        
        /// <summary>
        /// Initializiert die Palettenpos für eine 
        /// kommissionierung mit Eigenproduktion
        /// </summary>
        /// <param name="versandeinheit"></param>
        /// <param name="belegJahr"></param>
        /// <param name="stID"></param>
        /// <param name="referenzStID"></param>
        /// <param name="stuecklistenTyp"></param>
        /// <param name="steucklistenAndruck"></param>
        /// <param name="artikelnummer"></param>
        /// <param name="auspraegungID"></param>
        /// <param name="bezeichnung1"></param>
        /// <param name="bezeichnung2"></param>
        /// <param name="menge"></param>
        /// <param name="mengeHandelseinheit"></param>
        /// <param name="mengeVerbrauchereinheiten"></param>
        /// <param name="mengeneinheit"></param>
        /// <param name="mEHandelseinheit"></param>
        /// <param name="mEVerbrauchereinheiten"></param>
        /// <param name="referenzArtikelnummer"></param>
        /// <param name="nettogewicht"></param>
        /// <param name="bruttogewicht"></param>
        /// <param name="taragewicht"></param>
        /// <param name="eANHandelseinheitIndustrie"></param>
        /// <param name="eANHandelseinheit"></param>
        /// <param name="eANVerbrauchereinheit"></param>
        /// <param name="anzahlIEKartonProLage"></param>
        /// <param name="anzahlLagen"></param>
        /// <param name="ursprungsMenge"></param>
        /// <param name="ursprungsME"></param>
        /// <param name="ursprungsVersandeinheit"></param>
        /// <param name="ursprungsBelegJahr"></param>
        /// <param name="mengeArt"></param>
        /// <param name="mengeBasis"></param>
        /// <param name="mengeBasisEinheit"></param>
        /// <param name="mengeBasisNKS"></param>
        /// <param name="mengeVKUmrechnung"></param>
        /// <param name="mengeVKEinheit"></param>
        /// <param name="mengeVKNKS"></param>
        /// <param name="mengeEKUmrechnung"></param>
        /// <param name="mengeEKEinheit"></param>
        /// <param name="mengeEKNKS"></param>
        /// <param name="mengeLagerUmrechnung"></param>
        /// <param name="mengeLagerEinheit"></param>
        /// <param name="mengeLagerNKS"></param>
        /// <param name="mengeVPUmrechnung"></param>
        /// <param name="mengeVPEinheit"></param>
        /// <param name="mengeVPNKS"></param>
        /// <param name="mengeartHandelseinheit"></param>
        /// <param name="mengeHandelseinheitUmrechnung"></param>
        /// <param name="mengeartVerbrauchereinheit"></param>
        /// <param name="mengeVerbrauchereinheitUmrechnung"></param>
        /// <param name="gewichtBasisNetto"></param>
        /// <param name="gewichtBasisBrutto"></param>
        /// <param name="gewichtLMENetto"></param>
        /// <param name="gewichtLMEBrutto"></param>
        /// <param name="gewichtVKNetto"></param>
        /// <param name="gewichtVKBrutto"></param>
        /// <param name="gewichtVPNetto"></param>
        /// <param name="gewichtVPBrutto"></param>
        /// <param name="statusBearbeiter"></param>
        /// <param name="referenzBelPosStID"></param>
        /// <param name="statusDatum"></param>
        public void InitPalettePos(
                   long versandeinheit,
                   short belegJahr,
                   int stID,
                   int referenzStID,
                   short stuecklistenTyp,
                   bool steucklistenAndruck,
                   string artikelnummer,
                   int auspraegungID,
                   string bezeichnung1,
                   string bezeichnung2,
                   decimal menge,
                   decimal mengeHandelseinheit,
                   decimal mengeVerbrauchereinheiten,
                   string mengeneinheit,
                   string mEHandelseinheit,
                   string mEVerbrauchereinheiten,
                   string referenzArtikelnummer,
                   decimal nettogewicht,
                   decimal bruttogewicht,
                   decimal taragewicht,
                   string eANHandelseinheitIndustrie,
                   string eANHandelseinheit,
                   string eANVerbrauchereinheit,
                   int anzahlIEKartonProLage,
                   int anzahlLagen,
                   decimal ursprungsMenge,
                   string ursprungsME,
                   long ursprungsVersandeinheit,
                   short ursprungsBelegJahr,
                   short mengeArt,
                   decimal mengeBasis,
                   string  mengeBasisEinheit,
                   short mengeBasisNKS,
                   decimal mengeVKUmrechnung,
                   string  mengeVKEinheit,
                   short mengeVKNKS,
                   decimal mengeEKUmrechnung,
                   string  mengeEKEinheit,
                   short mengeEKNKS,
                   decimal mengeLagerUmrechnung,
                   string  mengeLagerEinheit,
                   short mengeLagerNKS,
                   decimal mengeVPUmrechnung,
                   string  mengeVPEinheit,
                   short mengeVPNKS,
                   short mengeartHandelseinheit,
                   decimal mengeHandelseinheitUmrechnung,
                   short mengeartVerbrauchereinheit,
                   double mengeVerbrauchereinheitUmrechnung,
                   decimal gewichtBasisNetto,
                   decimal gewichtBasisBrutto,
                   decimal gewichtLMENetto,
                   decimal gewichtLMEBrutto,
                   decimal gewichtVKNetto,
                   decimal gewichtVKBrutto,
                   decimal gewichtVPNetto,
                   decimal gewichtVPBrutto,
                   string statusBearbeiter,
                   int referenzBelPosStID,
                   DateTime statusDatum
                   )
        {
            // Copies every argument one to one; Mandant is not a parameter and keeps the
            // constructor value. The four conversion factors go through their property setters,
            // which keep a 0 as given.
            this.Versandeinheit = versandeinheit;
            this.BelegJahr = belegJahr;
            this.StID = stID;
            this.ReferenzStID = referenzStID;
            this.StuecklistenTyp = stuecklistenTyp;
            this.SteucklistenAndruck = steucklistenAndruck;
            this.Artikelnummer = artikelnummer;
            this.AuspraegungID = auspraegungID;
            this.Bezeichnung1 = bezeichnung1;
            this.Bezeichnung2 = bezeichnung2;
            this.Menge = menge;
            this.MengeHandelseinheit = mengeHandelseinheit;
            this.MengeVerbrauchereinheiten = mengeVerbrauchereinheiten;
            this.Mengeneinheit = mengeneinheit;
            this.MEHandelseinheit = mEHandelseinheit;
            this.MEVerbrauchereinheiten = mEVerbrauchereinheiten;
            this.ReferenzArtikelnummer = referenzArtikelnummer;
            this.Nettogewicht = nettogewicht;
            this.Bruttogewicht = bruttogewicht;
            this.Taragewicht = taragewicht;
            this.EANHandelseinheitIndustrie = eANHandelseinheitIndustrie;
            this.EANHandelseinheit = eANHandelseinheit;
            this.EANVerbrauchereinheit = eANVerbrauchereinheit;
            this.AnzahlIEKartonProLage = anzahlIEKartonProLage;
            this.AnzahlLagen = anzahlLagen;
            this.UrsprungsMenge = ursprungsMenge;
            this.UrsprungsME = ursprungsME;
            this.UrsprungsVersandeinheit = ursprungsVersandeinheit;
            this.UrsprungsBelegJahr = ursprungsBelegJahr;
            this.MengeArt = mengeArt;
            this.MengeBasis = mengeBasis;
            this.MengeBasisEinheit = mengeBasisEinheit;
            this.MengeBasisNKS = mengeBasisNKS;
            this.MengeVKUmrechnung = mengeVKUmrechnung;
            this.MengeVKEinheit = mengeVKEinheit;
            this.MengeVKNKS = mengeVKNKS;
            this.MengeEKUmrechnung = mengeEKUmrechnung;
            this.MengeEKEinheit = mengeEKEinheit;
            this.MengeEKNKS = mengeEKNKS;
            this.MengeLagerUmrechnung = mengeLagerUmrechnung;
            this.MengeLagerEinheit = mengeLagerEinheit;
            this.MengeLagerNKS = mengeLagerNKS;
            this.MengeVPUmrechnung = mengeVPUmrechnung;
            this.MengeVPEinheit = mengeVPEinheit;
            this.MengeVPNKS = mengeVPNKS;
            this.MengeartHandelseinheit = mengeartHandelseinheit;
            this.MengeHandelseinheitUmrechnung = mengeHandelseinheitUmrechnung;
            this.MengeartVerbrauchereinheit = mengeartVerbrauchereinheit;
            this.MengeVerbrauchereinheitUmrechnung = mengeVerbrauchereinheitUmrechnung;
            this.GewichtBasisNetto = gewichtBasisNetto;
            this.GewichtBasisBrutto = gewichtBasisBrutto;
            this.GewichtLMENetto = gewichtLMENetto;
            this.GewichtLMEBrutto = gewichtLMEBrutto;
            this.GewichtVKNetto = gewichtVKNetto;
            this.GewichtVKBrutto = gewichtVKBrutto;
            this.GewichtVPNetto = gewichtVPNetto;
            this.GewichtVPBrutto = gewichtVPBrutto;
            this.StatusBearbeiter = statusBearbeiter;
            this.StatusDatum = statusDatum;
            // Next, the article is read by number into this.Artikel, and IsInitialize becomes true
            // unless that read throws.
            this.ReferenzBelPosStID = referenzBelPosStID;
                                       
            //Artikel vom Award holen
            this.Artikel.ReadArtikelKHKByArtikelNummer(artikelnummer);

            //Die Palettenposition ist erfolgreich initialisiert worden.
            this.IsInitialize = true;
        }

        /// <summary>
        /// Initializiert die Palette aus einem Struct
        /// </summary>
        /// <param name="PalPos"></param>
        public void InitPalettePos(Structurs.PalettePosStructur PalPos)
        {
            // Copies the struct field by field. Unlike the loose-value overload, it then looks the
            // article up in Cash first, using Artikelnummer and AuspraegungID.
            this.Versandeinheit = PalPos.Versandeinheit;
            this.BelegJahr = PalPos.BelegJahr;
            this.StID = PalPos.StID;
            this.ReferenzStID = PalPos.ReferenzStID;
            this.StuecklistenTyp = PalPos.StuecklistenTyp;
            this.SteucklistenAndruck = PalPos.SteucklistenAndruck;
            this.Artikelnummer = PalPos.Artikelnummer;
            this.AuspraegungID = PalPos.AuspraegungID;
            this.Bezeichnung1 = PalPos.Bezeichnung1;
            this.Bezeichnung2 = PalPos.Bezeichnung2;
            this.Menge = PalPos.Menge;
            this.MengeHandelseinheit = PalPos.MengeHandelseinheit;
            this.MengeVerbrauchereinheiten = PalPos.MengeVerbrauchereinheiten;
            this.Mengeneinheit = PalPos.Mengeneinheit;
            this.MEHandelseinheit = PalPos.MEHandelseinheit;
            this.MEVerbrauchereinheiten = PalPos.MEVerbrauchereinheiten;
            this.ReferenzArtikelnummer = PalPos.ReferenzArtikelnummer;
            this.Nettogewicht = PalPos.Nettogewicht;
            this.Bruttogewicht = PalPos.Bruttogewicht;
            this.Taragewicht = PalPos.Taragewicht;
            this.EANHandelseinheitIndustrie = PalPos.EANHandelseinheitIndustrie;
            this.EANHandelseinheit = PalPos.EANHandelseinheit;
            // The struct field is named EEANVerbrauchereinheit and feeds EANVerbrauchereinheit.
            this.EANVerbrauchereinheit = PalPos.EEANVerbrauchereinheit;
            this.AnzahlIEKartonProLage = PalPos.AnzahlIEKartonProLage;
            this.AnzahlLagen = PalPos.AnzahlLagen;
            this.UrsprungsMenge = PalPos.UrsprungsMenge;
            this.UrsprungsME = PalPos.UrsprungsME;
            this.UrsprungsVersandeinheit = PalPos.UrsprungsVersandeinheit;
            this.UrsprungsBelegJahr = PalPos.UrsprungsBelegJahr;
            this.MengeArt = PalPos.MengeArt;
            this.MengeBasis = PalPos.MengeBasis;
            this.MengeBasisEinheit = PalPos.MengeBasisEinheit;
            this.MengeBasisNKS = PalPos.MengeBasisNKS;
            this.MengeVKUmrechnung = PalPos.MengeVKUmrechnung;
            this.MengeVKEinheit = PalPos.MengeVKEinheit;
            this.MengeVKNKS = PalPos.MengeVKNKS;
            this.MengeEKUmrechnung = PalPos.MengeEKUmrechnung;
            this.MengeEKEinheit = PalPos.MengeEKEinheit;
            this.MengeEKNKS = PalPos.MengeEKNKS;
            this.MengeLagerUmrechnung = PalPos.MengeLagerUmrechnung;
            this.MengeLagerEinheit = PalPos.MengeLagerEinheit;
            this.MengeLagerNKS = PalPos.MengeLagerNKS;
            this.MengeVPUmrechnung = PalPos.MengeVPUmrechnung;
            this.MengeVPEinheit = PalPos.MengeVPEinheit;
            this.MengeVPNKS = PalPos.MengeVPNKS;
            this.MengeartHandelseinheit = PalPos.MengeartHandelseinheit;
            this.MengeHandelseinheitUmrechnung = PalPos.MengeHandelseinheitUmrechnung;
            this.MengeartVerbrauchereinheit = PalPos.MengeartVerbrauchereinheit;
            this.MengeVerbrauchereinheitUmrechnung = PalPos.MengeVerbrauchereinheitUmrechnung;
            this.GewichtBasisNetto = PalPos.GewichtBasisNetto;
            this.GewichtBasisBrutto = PalPos.GewichtBasisBrutto;
            this.GewichtLMENetto = PalPos.GewichtLMENetto;
            this.GewichtLMEBrutto = PalPos.GewichtLMEBrutto;
            this.GewichtVKNetto = PalPos.GewichtVKNetto;
            this.GewichtVKBrutto = PalPos.GewichtVKBrutto;
            this.GewichtVPNetto = PalPos.GewichtVPNetto;
            this.GewichtVPBrutto = PalPos.GewichtVPBrutto;
            this.StatusBearbeiter = PalPos.StatusBearbeiter;
            this.StatusDatum = PalPos.StatusDatum;
            this.ReferenzBelPosStID = PalPos.ReferenzBelPosStID;     
            
            // Erst mal aus dem lokalen Cache holen
            Artikel artikelTemp = Cash.GetArtikel(Artikelnummer, AuspraegungID);

            //
            if (artikelTemp == null)
            {
                // On a cache miss, the article is read by number into the Artikel created by the
                // constructor and then handed to Cash.SetArtikel.
                if (this._dbManager.Konfiguration.Settings.Online)
                {
                    // Artikel vom Award holen
                    this.Artikel.ReadArtikelKHKByArtikelNummer(this.Artikelnummer);
                }
                else
                {
                    // Artikel vom Award holen
                    this.Artikel.ReadArtikelKHKByArtikelNummer(Artikelnummer);
                }
                //
                // Lokalen Cache erstellen
                Cash.SetArtikel = this.Artikel;
            }
            else
            { 
                // Artikel aus lokalen Cache holen
                this.Artikel = artikelTemp;
            }

            // Runs on both the cache-hit and the read path, so the article carries the position's
            // AuspraegungID either way.
            this.Artikel.AuspraegungID = PalPos.AuspraegungID;
            //
            // Die Palettenposition ist erfolgreich initialisiert worden.
            this.IsInitialize = true;
        }

        /// <summary>
        /// Palettenpos. fertig initialisieren
        /// </summary>
        /// <param name="charge"></param>
        /// <param name="menge"></param>
        public void NewPalettePosCharge(string charge, decimal menge)
        {
            // Ignored silently before initialisation: no charge is added and PflichtCharge is left
            // unchanged.
            if (!this.IsInitialize)
            {
                return;
            }

            // The charge object receives this position as its parent, together with the shared
            // DBManager and Tools.
            PalettePosCharge ppC = new PalettePosCharge(this._dbManager, this._tools, this, charge, menge);
            // Zur Chargenlist hinzufügen
            this.ChargeList.Add(ppC);
            // Charge ist vorhanden
            this.PflichtCharge = true;
        }

        /// <summary>
        /// Palettenpos. fertig initialisieren
        /// </summary>
        /// <param name="serienNr"></param>
        public void NewPalettePosSerienNr(string serienNr)
        {
            // Same guard as NewPalettePosCharge.
            if (!this.IsInitialize)
            {
                return;
            }

            // Neither this method nor NewPalettePosCharge checks for an existing entry, so adding
            // the same serial number twice yields two list items.
            PalettePosSerienNr ppSN = new PalettePosSerienNr(this._dbManager, _tools, this, serienNr);
            // Zur Serien-Nr.-Liste hinzufügen
            this.SerienNrList.Add(ppSN);
            // Serien-Nr. ist vorhanden
            this.PflichtSerienNr = true;
        }

        /// <summary>
        /// Initialisiert die Palettenposition mit einer abaPalettenPos-Row
        /// und einem abaPaletten-Dataset. Die Artikelnummer kommt aus der Row
        /// und wird auf den Artikel aus dem Dataset übergeben, um zum Beispiel beim
        /// Scannen einer Versandeinheit alle zusätzlichen Artikeldaten/Varianten zu übernehmen.
        /// </summary>
        /// <param name="drPalettePosition">abaPalettenPos-Datarow</param>
        public void InitPalettePos(DataRow drPalettePosition, DataSet dsPalette)
        {
            //
            if (drPalettePosition == null)
            {
                // A null row leaves the position untouched and uninitialised. A missing column, or
                // a value of another CLR type, makes IsNull or a cast throw, and the catch below
                // wraps that exception.
                return;
            }
            //
            // Die Struct-Variable
            Structurs.PalettePosStructur PalPos = new Structurs.PalettePosStructur();
            //
            try
            {
                // Uebergabeparameter
                PalPos.Versandeinheit = drPalettePosition.IsNull("Versandeinheit") ? 0 : (long)drPalettePosition["Versandeinheit"];
                // Each field follows the same pattern: DBNull becomes 0 or an empty string, and
                // any other value is unboxed with a direct cast. The column must therefore hold
                // exactly that type, such as short for Belegjahr or long for Versandeinheit.
                PalPos.BelegJahr = drPalettePosition.IsNull("Belegjahr") ? (short)0 : (short)drPalettePosition["Belegjahr"];
                PalPos.StID = drPalettePosition.IsNull("StID") ? 0 : (int)drPalettePosition["StID"];
                PalPos.ReferenzStID = drPalettePosition.IsNull("ReferenzStID") ? 0 : (int)drPalettePosition["ReferenzStID"];
                PalPos.StuecklistenTyp = drPalettePosition.IsNull("StuecklistenTyp") ? (short)0 : (short)drPalettePosition["StuecklistenTyp"];
                PalPos.SteucklistenAndruck = (drPalettePosition.IsNull("StuecklistenAndruck") ? false : Tools.KHKBooleanToBool((short)drPalettePosition["StuecklistenAndruck"]));
                PalPos.Artikelnummer = drPalettePosition.IsNull("Artikelnummer") ? "" : (string)drPalettePosition["Artikelnummer"];
                PalPos.AuspraegungID = drPalettePosition.IsNull("AuspraegungID") ? 0 : (int)drPalettePosition["AuspraegungID"];
                //Bezeichnungen
                PalPos.Bezeichnung1 = drPalettePosition.IsNull("Bezeichnung1") ? "" : (string)drPalettePosition["Bezeichnung1"];
                PalPos.Bezeichnung2 = drPalettePosition.IsNull("Bezeichnung2") ? "" : (string)drPalettePosition["Bezeichnung2"];
                // Mengenfelder
                PalPos.MengeBasis = drPalettePosition.IsNull("MengeBasis") ? (decimal)0 : (decimal)drPalettePosition["MengeBasis"];
                PalPos.MengeBasisEinheit = drPalettePosition.IsNull("MengeBasisEinheit") ? "" : (string)drPalettePosition["MengeBasisEinheit"];
                PalPos.MengeBasisNKS = drPalettePosition.IsNull("MengeBasisNKS") ? (short)0 : (short)drPalettePosition["MengeBasisNKS"];
                // The row column is MengeHandelseinheiten (plural) and maps to the struct's
                // MengeHandelseinheit.
                PalPos.MengeHandelseinheit = drPalettePosition.IsNull("MengeHandelseinheiten") ? (decimal)0 : (decimal)drPalettePosition["MengeHandelseinheiten"];
                PalPos.MEHandelseinheit = drPalettePosition.IsNull("MEHandelseinheit") ? "" : (string)drPalettePosition["MEHandelseinheit"];
                PalPos.MengeartHandelseinheit = drPalettePosition.IsNull("MengeartHandelseinheit") ? (short)0 : (short)drPalettePosition["MengeartHandelseinheit"];
                PalPos.MengeHandelseinheitUmrechnung = drPalettePosition.IsNull("MengeHandelseinheitUmrechnung") ? (decimal)0 : (decimal)drPalettePosition["MengeHandelseinheitUmrechnung"];
                PalPos.MengeVKUmrechnung = drPalettePosition.IsNull("MengeVKUmrechnung") ? (decimal)0 : (decimal)drPalettePosition["MengeVKUmrechnung"];
                PalPos.MengeVKNKS = drPalettePosition.IsNull("MengeVKNKS") ? (short)0 : (short)drPalettePosition["MengeVKNKS"];
                PalPos.MengeEKUmrechnung = drPalettePosition.IsNull("MengeEKUmrechnung") ? (decimal)0 : (decimal)drPalettePosition["MengeEKUmrechnung"];
                PalPos.MengeEKNKS = drPalettePosition.IsNull("MengeEKNKS") ? (short)0 : (short)drPalettePosition["MengeEKNKS"];
                PalPos.MengeLagerUmrechnung = drPalettePosition.IsNull("MengeLagerUmrechnung") ? (decimal)0 : (decimal)drPalettePosition["MengeLagerUmrechnung"];
                PalPos.MengeLagerNKS = drPalettePosition.IsNull("MengeLagerNKS") ? (short)0 : (short)drPalettePosition["MengeLagerNKS"];
                PalPos.MengeVPUmrechnung = drPalettePosition.IsNull("MengeVPUmrechnung") ? (decimal)0 : (decimal)drPalettePosition["MengeVPUmrechnung"];
                PalPos.MengeVPNKS = drPalettePosition.IsNull("MengeVPNKS") ? (short)0 : (short)drPalettePosition["MengeVPNKS"];
                // The status editor is always cleared. Fields not read from the row, such as
                // Menge, MengeArt, the VK, EK, Lager and VP unit names, the EANs and the weights,
                // keep the values of the freshly created struct.
                PalPos.StatusBearbeiter = "";
                PalPos.ReferenzBelPosStID = drPalettePosition.IsNull("ReferenzBelPosStID") ? 0 : (int)drPalettePosition["ReferenzBelPosStID"];

                // The struct overload runs first, so IsInitialize and the article are set. The
                // three loaders then attach the child rows matching this row's key: charges, then
                // serial numbers, then collis.
                this.InitPalettePos(PalPos);
                this.InitPalPosCHFromDataset(drPalettePosition, dsPalette);
                this.InitPalPosSNFromDataset(drPalettePosition, dsPalette);
                this.InitPalPosColliFromDataset(drPalettePosition, dsPalette);
            }
            catch (Exception ex)
            {
                //Fehlerausgabe
                string strFehler;
                // An exception that already has an inner exception is treated as already
                // formatted, so its message is passed on unchanged instead of being wrapped again.
                if (ex.InnerException != null)
                {
                    strFehler = ex.Message;
                }
                else
                {
                    // Otherwise, the message is built from message 5024 with {0} replaced by the
                    // table name, followed by the function name and the exception's own text.
                    // Tools.ChangeKHKSeparotorSymbol then processes the result.
                    strFehler = Messages.MeldungString(5024);
                    strFehler = strFehler.Replace("{0}", "abaPalettenPos");
                    strFehler = strFehler + "\nFunktion \n'InitPalettePos(DataRow,DataSet)' - " + ex.Message;
                    strFehler = Tools.ChangeKHKSeparotorSymbol(strFehler);
                }
                // The same text goes into both the outer and the inner exception. A caller using
                // the same pattern therefore sees a non-null InnerException and forwards the text
                // unchanged.
                throw new Exception(strFehler, new Exception(strFehler));
            }
        }

        /// <summary>
        /// Eine Charge löschen
        /// </summary>
        /// <param name="Index"></param>
        public void DeletePalettePositionCH(int Index)
        {
            // Index is the position in ChargeList. An index outside 0 to Count-1 makes
            // List.RemoveAt throw ArgumentOutOfRangeException.
            this.ChargeList.RemoveAt(Index);
        }

        /// <summary>
        /// Eine Seriennr. löschen
        /// </summary>
        /// <param name="Index"></param>
        public void DeletePalettePositionSN(int Index)
        {
            // Same index rule for SerienNrList.
            this.SerienNrList.RemoveAt(Index);
        }

        /// <summary>
        /// In der Palettenposition reinspeichern.
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        public bool Save(SqlCeTransaction t)
        {
            // Builds one INSERT for abaPalettenPos by string concatenation and runs it through
            // DBManager.ExecuteNonQuery in transaction t. The entries of ChargeList, SerienNrList
            // and CollisList are not written by this method.
            int iResult = 0;
            StringBuilder sbSQL = new StringBuilder();
            // Wenn die Palettenpositions Klasse nicht Initialisiert ist, beenden
            if (!this.IsInitialize)
            {
                // An uninitialised position returns false without touching the database.
                return false;
            }

            //SQL-Anweisung aufbauen
            sbSQL.Append("INSERT INTO abaPalettenPos");
            // The column list and the value sequence below must stay in the same order and count.
            // Each Append in the VALUES part matches one column here, and each NULL branch appends
            // as many values as the columns it stands for.
            sbSQL.Append("(Mandant,Versandeinheit,Belegjahr,StID,ReferenzStID,StuecklistenAndruck");
            sbSQL.Append(",Artikelnummer,AuspraegungID,Bezeichnung1,Bezeichnung2,Menge,MengeHandelseinheiten");
            sbSQL.Append(",MengeVerbrauchereinheiten,Mengeneinheit,MEHandelseinheit,MEVerbrauchereinheit, Nettogewicht, Bruttogewicht,EANHandelseinheit");
            sbSQL.Append(",EANVerbrauchereinheit");
            sbSQL.Append(",MengeArt,MengeBasis,MengeBasisEinheit,MengeBasisNKS");
            sbSQL.Append(",MengeVKUmrechnung,MengeVKEinheit,MengeVKNKS");
            sbSQL.Append(",MengeEKUmrechnung,MengeEKEinheit,MengeEKNKS");
            sbSQL.Append(",MengeLagerUmrechnung,MengeLagerEinheit,MengeLagerNKS");
            sbSQL.Append(",MengeVPUmrechnung,MengeVPEinheit,MengeVPNKS");
            sbSQL.Append(",MengeartHandelseinheit,MengeHandelseinheitUmrechnung");
            sbSQL.Append(",MengeartVerbrauchereinheit,MengeVerbrauchereinheitUmrechnung");
            sbSQL.Append(",UrsprungsMenge,UrsprungsME,UrsprungsVersandeinheit,UrsprungsBelegJahr");
            sbSQL.Append(",GewichtBasisNetto,GewichtBasisBrutto");
            sbSQL.Append(",GewichtLMENetto,GewichtLMEBrutto");
            sbSQL.Append(",GewichtVKNetto,GewichtVKBrutto");
            sbSQL.Append(",GewichtVPNetto,GewichtVPBrutto");
            sbSQL.Append(",MengeVerbrauchereinheitenJeHandelseinheit");
            sbSQL.Append(",StatusDatum)");
            sbSQL.Append(" VALUES (");
            // Numbers are embedded as literals. Decimals pass through Tools.Decimal2SqlString and
            // strings through Tools.Str2Sql, which handle the formatting and quoting of each
            // value.
            sbSQL.Append(this.Mandant);
            sbSQL.Append("," + this.Versandeinheit.ToString());
            sbSQL.Append("," + this.BelegJahr.ToString());
            sbSQL.Append("," + this.StID.ToString());
            sbSQL.Append("," + this.ReferenzStID.ToString());
            sbSQL.Append("," + Tools.BoolToKHKbool(this.SteucklistenAndruck));
            sbSQL.Append("," + Tools.Str2Sql(this.Artikelnummer));
            sbSQL.Append("," + this.AuspraegungID.ToString());
            sbSQL.Append("," + Tools.Str2Sql(this.Bezeichnung1,true));
            sbSQL.Append("," + Tools.Str2Sql(this.Bezeichnung2, true));
            // decimal.ToString uses the current culture, so the text handed to Decimal2SqlString
            // may use a comma as separator, such as 12,5 under a German culture.
            sbSQL.Append("," + Tools.Decimal2SqlString(this.Menge.ToString()));
            sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeHandelseinheit.ToString()));
            sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeVerbrauchereinheiten.ToString()));
            sbSQL.Append("," + Tools.Str2Sql(this.Mengeneinheit, true));
            sbSQL.Append("," + Tools.Str2Sql(this.MEHandelseinheit, true));
            sbSQL.Append("," + Tools.Str2Sql(this.MEVerbrauchereinheiten, true));
            sbSQL.Append("," + Tools.Decimal2SqlString(this.Nettogewicht.ToString()));
            sbSQL.Append("," + Tools.Decimal2SqlString(this.Bruttogewicht.ToString()));
            sbSQL.Append("," + Tools.Str2Sql(this.EANHandelseinheit, true));
            sbSQL.Append("," + Tools.Str2Sql(this.EANVerbrauchereinheit, true));
            sbSQL.Append("," + this.MengeArt.ToString());
            sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeBasis.ToString()));
            sbSQL.Append("," + Tools.Str2Sql(this.MengeBasisEinheit, true));
            sbSQL.Append("," + this.MengeBasisNKS.ToString());
            if (this.MengeVKUmrechnung == 0 && this.MengeVKEinheit == "" && this.MengeVKNKS == 0)
            {
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
            }
            else
            {
                sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeVKUmrechnung.ToString()));
                sbSQL.Append("," + Tools.Str2Sql(this.MengeVKEinheit, true));
                sbSQL.Append("," + this.MengeVKNKS.ToString());
            }
            if (this.MengeEKUmrechnung == 0 && this.MengeEKEinheit == "" && this.MengeEKNKS == 0)
            {
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
            }
            else
            {
                sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeEKUmrechnung.ToString()));
                sbSQL.Append("," + Tools.Str2Sql(this.MengeEKEinheit, true));
                sbSQL.Append("," + this.MengeEKNKS.ToString());
            }
            if (this.MengeLagerUmrechnung == 0 && this.MengeLagerEinheit == "" && this.MengeLagerNKS == 0)
            {
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
            }
            else
            {
                sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeLagerUmrechnung.ToString()));
                sbSQL.Append("," + Tools.Str2Sql(this.MengeLagerEinheit, true));
                sbSQL.Append("," + this.MengeLagerNKS.ToString());
            }
            if (this.MengeVPUmrechnung == 0 && this.MengeVPEinheit == "" && this.MengeVPNKS == 0)
            {
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
            }
            else
            {
                sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeVPUmrechnung.ToString()));
                sbSQL.Append("," + Tools.Str2Sql(this.MengeVPEinheit, true));
                sbSQL.Append("," + this.MengeVPNKS.ToString());
            }
            // A type of -1 together with a factor of 0 marks an unset trade unit and writes two
            // NULLs. If only the type is -1, the type column gets NULL but the factor is still
            // written.
            if (this.MengeartHandelseinheit == -1 && this.MengeHandelseinheitUmrechnung == 0)
            {
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
            }
            else
            {
                sbSQL.Append(this.MengeartHandelseinheit != -1 ? "," + this.MengeartHandelseinheit.ToString() : ",NULL");
                sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeHandelseinheitUmrechnung.ToString()));
            }
            // Same rule for the consumer unit. Its factor is a double but is formatted through the
            // decimal helper as text.
            if (this.MengeartVerbrauchereinheit == -1 && this.MengeVerbrauchereinheitUmrechnung == 0)
            {
                sbSQL.Append(",NULL");
                sbSQL.Append(",NULL");
            }
            else
            {
                sbSQL.Append(this.MengeartVerbrauchereinheit != -1 ? "," + this.MengeartVerbrauchereinheit.ToString() : ",NULL");
                sbSQL.Append("," + Tools.Decimal2SqlString(this.MengeVerbrauchereinheitUmrechnung.ToString()));
            }
            // From here on, a value of 0 is stored as NULL. UrsprungsME is the exception and is
            // always written as text.
            sbSQL.Append(this.UrsprungsMenge != 0 ? "," + Tools.Decimal2SqlString(this.UrsprungsMenge.ToString()) : ",NULL");
            sbSQL.Append("," + Tools.Str2Sql(this.UrsprungsME, true));
            sbSQL.Append(this.UrsprungsVersandeinheit != 0 ? "," + this.UrsprungsVersandeinheit.ToString() : ",NULL");
            sbSQL.Append(this.UrsprungsBelegJahr != 0 ? "," + this.UrsprungsBelegJahr.ToString() : ",NULL");
            sbSQL.Append(this.GewichtBasisNetto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtBasisNetto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtBasisBrutto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtBasisBrutto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtLMENetto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtLMENetto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtLMEBrutto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtLMEBrutto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtVKNetto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtVKNetto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtVKBrutto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtVKBrutto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtVPNetto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtVPNetto.ToString()) : ",NULL");
            sbSQL.Append(this.GewichtVPBrutto != 0 ? "," + Tools.Decimal2SqlString(this.GewichtVPBrutto.ToString()) : ",NULL");
            //MengeVerbrauchereinheitenJeHandelseinheit
            sbSQL.Append(this.CUinVKME != 0 ? "," + Tools.Decimal2SqlString(this.CUinVKME.ToString()) : ",NULL");
            // StatusDatum is taken from the server clock with GETDATE(), not from the StatusDatum
            // field.
            sbSQL.Append(", GETDATE())");

            //Verhindern, dass doppelte Palettenposition eingetragen werden.
            //Dies kann passieren, wenn wir unter dem Notebook arbeiten.
            //Dort ist es möglich, ein Gebinde zweimal zu erfassen.
            string strSQL = string.Empty;
            // When online, the INSERT is wrapped in IF NOT EXISTS on Mandant, Versandeinheit,
            // Belegjahr and StID, so saving the same position twice inserts nothing the second
            // time. When offline, the plain INSERT runs.
            if (this._dbManager.Konfiguration.Settings.Online)
            {
                strSQL = " IF NOT EXISTS(SELECT Versandeinheit FROM abaPalettenPos WHERE " +
                " Mandant =  " + this.Mandant.ToString() + 
                " AND Versandeinheit = " + this.Versandeinheit.ToString() + 
                " AND Belegjahr = " + this.BelegJahr.ToString() +
                " AND StID = " + this.StID.ToString() + 
                " ) BEGIN " + sbSQL.ToString() + " END ";
            }
            else
            {
                strSQL = sbSQL.ToString();
            }
            
            //Abfrage ausführen
            iResult = this._dbManager.ExecuteNonQuery(strSQL, t);

            //Auswertung
            if (iResult != -1)
            {
                // Any result other than -1 counts as success, including 0 rows affected.
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Collects the messages for all failing mandatory fields, separated by newlines, and
        /// checks charges only when those fields pass. If the position is not initialised, it
        /// returns false with message 5167 alone.
        /// </summary>
        public bool Validate(out string Meldungstring)
        {
            bool erg = true;
            Meldungstring = string.Empty;
            PalettePosCharge ppc;
            // A separate Artikel is read here by Artikelnummer, so the charge rule does not depend
            // on the Artikel held by the position.
            Artikel a = new Artikel(this._dbManager, this._tools, this.Mandant, true);

            if (!this.IsInitialize)
            {
                Meldungstring = Messages.MeldungString(5167) + "\n";
                return false;
            }

            if (this.Artikelnummer == string.Empty)
            {
                // The texts come from Strings.String called with "*" and the numbers 59 to 62, one
                // per empty field. The first assignment uses = because Meldungstring is still
                // empty at that point.
                Meldungstring = Strings.String("*", 59).String + "\n";
                erg = false;
            }

            if (this.Menge == 0)
            {
                Meldungstring += Strings.String("*", 60).String + "\n";
                erg = false;
            }

            if (this.MengeHandelseinheit == 0)
            {
                Meldungstring += Strings.String("*", 61).String + "\n";
                erg = false;
            }

            if (this.MengeVerbrauchereinheiten == 0)
            {
                Meldungstring += Strings.String("*", 62).String + "\n";
                erg = false;
            }
            // Pflichtfelder befüllt?
            if (erg == true)
            {
                // Artikelpflichten werden abgefragt
                a.ReadArtikelKHKByArtikelNummer(this.Artikelnummer);
                // Charges are checked only if the article read succeeded and its Chargenpflicht is
                // above 0. An article that cannot be read, or an empty ChargeList, passes this
                // part.
                if (a.IsInitialize)
                {
                    // Chargenpflicht
                    if (a.Chargenpflicht > 0)
                    { 
                        // Palettenpositions-Chargen: die ChargeList ist zu kontrollieren
                        for (int i = 0; i < this.ChargeList.Count; i++)
                        {
                            ppc = this.ChargeList[i];
                            // Each charge's Validate writes its own message into Meldungstring,
                            // replacing what was there. Once erg is false, && skips the remaining
                            // calls, so the message that remains comes from the first failing
                            // charge.
                            erg = erg && ppc.Validate(out Meldungstring);
                        }
                    }
                }
            }
            return erg;
        }

        /// <summary>
        /// Copies article master data onto the position: number, texts, units, decimal places,
        /// factors, trade and consumer unit settings, EANs and, when a variant is loaded, weights.
        /// A null or uninitialised article leaves every field unchanged.
        /// </summary>
        public void SetArtikel(Artikel artikel)
        {
            // Artikel übernehmen
            if (artikel == null)
            {
                return;
            }
            // Prüfen ob der Artikel richtig initialisert ist
            if (!artikel.IsInitialize)
            {
                // Funktion verlassen.
                return;
            }

            //Artikel-Nummer
            this.Artikelnummer = artikel.Artikelnummer;
            //Bezeichnungen
            this.Bezeichnung1 = artikel.Bezeichnung1;
            this.Bezeichnung2 = artikel.Bezeichnung2;
            //Auspraegung
            this.AuspraegungID = artikel.AuspraegungID;
            //...Basismenge
            this.MengeBasisEinheit = artikel.Basismengeneinheit;
            this.MengeBasisNKS = artikel.DezimalstellenBasis;
            //...Verkaufsmenge
            this.MengeVKEinheit = artikel.Verkaufsmengeneinheit;
            this.MengeVKNKS = artikel.DezimalstellenVK;
            // Factors of 0 are replaced by 1 here as well, so the raw VK, VP and Lager fields do
            // not hold 0 after this call.
            this.MengeVKUmrechnung = artikel.UmrechnungsfaktorVK == 0 ? 1 : artikel.UmrechnungsfaktorVK;
            //...Verpackungsmenge
            this.MengeVPEinheit = artikel.VerpackungseinheitVK;
            this.MengeVPUmrechnung = artikel.UmrechnungsfaktorVPVK == 0 ? 1 : artikel.UmrechnungsfaktorVPVK;
            this.MengeVPNKS = artikel.DezimalstellenVK;
            //...Lagermenge
            this.MengeLagerEinheit = artikel.Lagermengeneinheit;
            this.MengeLagerUmrechnung = artikel.UmrechnungsFaktorLME == 0 ? 1 : artikel.UmrechnungsFaktorLME;
            this.MengeLagerNKS = artikel.DezimalstellenLager;
            //...Verbrauchereinheit
            this.CUinVKME = artikel.USER_CUinVKME;
            // Trade-unit settings come from the article's USER_Handelseinheit object. Its factor
            // is copied as is, without the 0-to-1 substitution.
            this.MengeartHandelseinheit = artikel.USER_Handelseinheit.USER_MengeartHandelseinheit;
            this.MEHandelseinheit = artikel.USER_Handelseinheit.USER_HandelseinheitME;
            this.MengeHandelseinheitUmrechnung = artikel.USER_Handelseinheit.USER_UmrechnungHandelseinheit; 
            //...Verbrauchereinheit
            this.MengeartVerbrauchereinheit = artikel.USER_Verbrauchereinheit.USER_MengeartVerbrauchereinheit;
            this.MEVerbrauchereinheiten = artikel.USER_Verbrauchereinheit.USER_VerbraucherEinheitME;
            this.MengeVerbrauchereinheitUmrechnung = artikel.USER_Verbrauchereinheit.USER_UmrechnungVerbrauchereinheit;
            // The three EANs map as follows: USER_EANUnterVP to the consumer unit,
            // USER_EANHandelseinheit to the trade unit and USER_EANPalette to the industry EAN.
            this.EANVerbrauchereinheit = artikel.USER_EANUnterVP;
            this.EANHandelseinheit = artikel.USER_EANHandelseinheit;
            this.EANHandelseinheitIndustrie = artikel.USER_EANPalette;
            //Gewichte
            if (artikel.ArtikelVarianten.ArtikelVariant.IsInitialize)
            {
                //...Gewicht Basiseinheit
                this.GewichtBasisBrutto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtBasisBrutto;
                // Weights are copied only when the variant is initialised; otherwise the earlier
                // weights stay in place rather than being cleared.
                this.GewichtBasisNetto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtBasisNetto;
                //...Gewicht Lagermengeneinheit
                this.GewichtLMEBrutto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtLMEBrutto;
                this.GewichtLMENetto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtLMENetto;
                //...Gewicht VK-Einheit
                this.GewichtVKBrutto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtVKBrutto;
                this.GewichtVKNetto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtVKNetto;
                //...Gewicht VP-Einheit
                this.GewichtVPBrutto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtVPBrutto;
                this.GewichtVPNetto = artikel.ArtikelVarianten.ArtikelVariant.USER_GewichtVPNetto;
            }
            //
            this.AnzahlIEKartonProLage = artikel.USER_StckLage;
            // AnzahlLagen is cleared because it depends on the quantity. RecalcPackschema fills it
            // again from MengeHandelseinheit and the per-layer count set on the line above.
            this.AnzahlLagen = 0;
        }

        /// <summary>
        /// Recalc
        /// </summary>
        public void RecalcMenge()
        {
            //
            // Erst mal die MengeBasis berechnen falls die nicht vorgeladen ist
            if (this.Menge == 0 && this.MengeBasis != 0)
            {
                    // First branch: Menge is empty, so it is derived from MengeBasis in the unit
                    // of MengeArt, with VP using the VK factor times the VP factor.
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtBasis)
                    {
                        this.Menge = this.MengeBasis;
                    }
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtLager)
                    {
                        this.Menge = Tools.MengeUmrechnen(this.MengeBasis, this.MengeLagerUmrechnung, this.MengeLagerNKS, false);
                    }
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtVK)
                    {
                        this.Menge = Tools.MengeUmrechnen(this.MengeBasis, this.MengeVKUmrechnung, this.MengeVKNKS, false);
                    }
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtVP)
                    {
                        this.Menge = Tools.MengeUmrechnen(this.MengeBasis, this.MengeVKUmrechnung * this.MengeVPUmrechnung, this.MengeVPNKS, false);
                    }

            }
            else if (this.Menge != 0 && this.MengeBasis == 0)
            {
                    // Second branch: MengeBasis is empty and is derived from Menge with the last
                    // flag true. When both are set, MengeBasis is kept as the leading value. When
                    // both are 0, nothing is derived.
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtBasis)
                    {
                        this.MengeBasis = this.Menge;
                    }
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtLager)
                    {
                        this.MengeBasis = Tools.MengeUmrechnen(this.Menge, this.MengeLagerUmrechnung, this.MengeLagerNKS, true);
                    }
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtVK)
                    {
                        this.MengeBasis = Tools.MengeUmrechnen(this.Menge, this.MengeVKUmrechnung, this.MengeVKNKS, true);
                    }
                    if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtVP)
                    {
                        this.MengeBasis = Tools.MengeUmrechnen(this.Menge, this.MengeVKUmrechnung * this.MengeVPUmrechnung, this.MengeVPNKS, true);
                    }
            }
            //
            // Menge neu berechnen damit die Umrechnung stimmt
            this.Menge = 0;
            //
            if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtBasis)
            {
                    // After the reset, Menge is rebuilt from MengeBasis in each of the four types,
                    // so Menge matches MengeBasis when this method ends. A MengeArt outside the
                    // four leaves Menge at 0.
                    this.Menge = this.MengeBasis;
            }
            if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtLager)
            {
                this.Menge = Tools.MengeUmrechnen(this.MengeBasis, this.MengeLagerUmrechnung, this.MengeLagerNKS, false);
            }
            if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtVK)
            {
                this.Menge = Tools.MengeUmrechnen(this.MengeBasis, this.MengeVKUmrechnung, this.MengeVKNKS, false);
            }
            if (this.MengeArt == (short)Enumerations.MDEMengeArten.MDEMengeArtVP)
            {
                this.Menge = Tools.MengeUmrechnen(this.MengeBasis, this.MengeVKUmrechnung * this.MengeVPUmrechnung, this.MengeVPNKS, false);
            }
            //
            this.MengeHandelseinheit = 0;
            //
            // Handelseinheitenmenge berechnen
            this.MengeHandelseinheit = Tools.MengeUmrechnen(this.MengeBasis, this.MengeHandelseinheitUmrechnung, this.MengeHandelseinheitNks, false);
            // Verbrauchereinheitenmenge berechnen
            if (this.CUinVKME != 0)
            {
                // Consumer units come from the trade-unit count and CUinVKME, with the last flag
                // true. For example, 2 trade units and CUinVKME 24 are passed as MengeUmrechnen(2,
                // 24, NKS, true).
                this.MengeVerbrauchereinheiten = Tools.MengeUmrechnen(this.MengeHandelseinheit, this.CUinVKME, this.MengeVerbrauchereinheitNks, true);
            }
            else
            {
                // Without CUinVKME there is no consumer count, and
                // MengeVerbrauchereinheitUmrechnung stays 0 below.
                this.MengeVerbrauchereinheiten = 0;
            }
            // Umrechnung verändert sich durch neuen MengeBasisWert
            this.MengeVerbrauchereinheitUmrechnung = 0;
            // Any value a caller stored in MengeVerbrauchereinheitUmrechnung is replaced here. It
            // becomes MengeBasis divided by the consumer count (for example, 96 base units over 48
            // consumer units gives 2.0), or stays 0 when the count is 0.
            if (this.MengeVerbrauchereinheiten != 0)
            {
                try
                {
                    // The zero check above already rules out division by zero. The catch swallows
                    // any other exception from the division and leaves the factor at 0.
                    this.MengeVerbrauchereinheitUmrechnung = (double)(this.MengeBasis / this.MengeVerbrauchereinheiten);
                }
                catch
                {
                    //Division through 0, kann ja mal vorkommen :-)
                }
            }
        }

        /// <summary>
        /// RecalcPackschema
        /// </summary>
        public void RecalcPackschema()
        {
            // With 0 units per layer, the calculation is skipped and AnzahlLagen keeps its current
            // value.
            int iAnzLage = 0;
            int iAnzIEKartonProLage = 0;
            //
            iAnzIEKartonProLage = this.AnzahlIEKartonProLage;
            //
            if (iAnzIEKartonProLage != 0)
            {
                // Layers are rounded up. For example, 25 trade units at 8 per layer give 3.125;
                // ToInt32 truncates to 3, and the remainder of 0.125 adds one layer, so
                // AnzahlLagen becomes 4.
                decimal dblAnzahl = this.MengeHandelseinheit / (decimal)iAnzIEKartonProLage;
                iAnzLage = decimal.ToInt32(dblAnzahl);
                // The remainder is compared with > 0, so a negative quotient such as -3.125
                // truncates to -3 and is not adjusted.
                if (decimal.Remainder(dblAnzahl, 1) > 0)
                {
                    iAnzLage = iAnzLage + 1;
                }
                //
                this.AnzahlLagen = iAnzLage;
            }
        }

        /// <summary>
        /// Calc Wewicht anhand der MengenArt
        /// </summary>
        public void RecalcGewicht()
        {
            // Total weights are the unit weight of the current MengeArt times Menge. For example,
            // GewichtVKBrutto 2.5 and Menge 4 give Bruttogewicht 10. A MengeArt outside the four
            // types leaves both totals unchanged.
            switch ((Enumerations.MDEMengeArten)this.MengeArt)
            {
                case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                    this.Bruttogewicht = this.GewichtBasisBrutto * this.Menge;
                    this.Nettogewicht = this.GewichtBasisNetto * this.Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtLager:
                    this.Bruttogewicht = this.GewichtLMEBrutto * this.Menge;
                    this.Nettogewicht = this.GewichtLMENetto * this.Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVK:
                    this.Bruttogewicht = this.GewichtVKBrutto * this.Menge;
                    this.Nettogewicht = this.GewichtVKNetto * this.Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVP:
                    this.Bruttogewicht = this.GewichtVPBrutto * this.Menge;
                    this.Nettogewicht = this.GewichtVPNetto * this.Menge;
                    break;
            }
        }

        /// <summary>
        /// RecalcAnzahlGewicht
        /// </summary>
        public void RecalcAnzahlGewicht()
        {
            // Basismenge (von Artikel)
            if (this.MengeBasis == 0 || this.Menge == 0)
            {
                //tu nix.
                return;
            }
            //
            switch ((Enumerations.MDEMengeArten)this.MengeArt)
            {
                // Inverse of RecalcGewicht: the total weight divided by Menge becomes the unit
                // weight of the current MengeArt, so 10 over 4 gives 2.5. The early return on a
                // Menge of 0 keeps the division from seeing 0.
                case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                    this.GewichtBasisBrutto = this.Bruttogewicht / this.Menge;
                    this.GewichtBasisNetto = this.Nettogewicht / this.Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtLager:
                    this.GewichtLMEBrutto = this.Bruttogewicht / this.Menge;
                    this.GewichtLMENetto = this.Nettogewicht / this.Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVK:
                    this.GewichtVKBrutto = this.Bruttogewicht / this.Menge;
                    this.GewichtVKNetto = this.Nettogewicht / this.Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVP:
                    this.GewichtVPBrutto = this.Bruttogewicht / this.Menge;
                    this.GewichtVPNetto = this.Nettogewicht / this.Menge;
                    break;
            }
        }

        /// <summary>
        /// SetMengeHandelseinheit()
        /// Definiert die Menge Handelseinheit und aktuallisiert mit RecalcMenge alle abhängingen Felder
        /// </summary>
        /// <param name="Menge"></param>
        /// <param name="Mengeart"></param>
        /// <param name="Mengeneinheit"></param>
        public void SetMengeHandelseinheit(decimal Menge, Enumerations.MDEMengeArten Mengeart, string Mengeneinheit)
        {
            Enumerations.MDEMengeArten mengeArt = Mengeart;

            // Picks the unit text of the chosen type into Mengeneinheit, which is later copied to
            // MEHandelseinheit. An unknown Mengeart throws before any field changes.
            switch (mengeArt)
            {
                case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                    this.Mengeneinheit = this.MengeBasisEinheit;
                    this.MengeBasis = Menge;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtLager:
                    this.Mengeneinheit = this.MengeLagerEinheit;
                    this.MengeBasis = Tools.MengeUmrechnen(this.Menge, this.MengeLagerUmrechnung, this.MengeLagerNKS, true);
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVK:
                    this.Mengeneinheit = this.MengeVKEinheit;
                    this.MengeBasis = Tools.MengeUmrechnen(this.Menge, this.MengeVKUmrechnung, this.MengeVKNKS, true);
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVP:
                    this.Mengeneinheit = this.MengeVPEinheit;
                    this.MengeBasis = Tools.MengeUmrechnen(this.Menge, this.MengeVKUmrechnung * this.MengeVPUmrechnung, this.MengeVPNKS, true);
                    break;
                default:
                    throw new Exception("Mengeneinheit konnte nicht initialisiert werden.");
            }

            // Letzte Basismengenberechnung waehlen
            this.MengeBasis = 0;
            // With MengeBasis at 0 and the new Menge set, RecalcMenge takes its second branch and
            // rebuilds MengeBasis from the entered Menge in this unit.
            this.Menge = Menge;
            this.MengeArt = (short)Mengeart;
            // The trade-unit type is tied to MengeArt, so MengeHandelseinheitNks now returns the
            // same decimal places as MengeNks.
            this.MengeartHandelseinheit = this.MengeArt;
            this.MEHandelseinheit = this.Mengeneinheit;

            //Umrechnungsfaktoren und weitere Mengen neu berechnen
            this.RecalcMenge();
        }

        /// <summary>
        /// SetMengeVerbrauchereinheit()
        /// Definiert die Menge Verbrauchereinheit und aktuallisiert mit RecalcMenge alle abhängingen Felder
        /// </summary>
        /// <param name="Menge"></param>
        /// <param name="Mengeart"></param>
        /// <param name="Mengeneinheit"></param>
        /// <param name="MengeVerbrauchereinheitenJeHandelseinheit"></param>
        public void SetMengeVerbrauchereinheit(decimal Menge, Enumerations.MDEMengeArten Mengeart, string Mengeneinheit, decimal MengeVerbrauchereinheitenJeHandelseinheit)
        {
            // dbl_MVUmrechnung holds the factor of the standard type, or, for other types, the
            // inverse of the trade factor times the consumer count per trade unit.
            double dbl_MVUmrechnung = 0;
            decimal clcUmrechnungsFaktor = 0;
            decimal clcMenge = 0;
            decimal clcMengeHE = 0;

            Enumerations.MDEMengeArten mengeArt = Mengeart;

            switch (mengeArt)
            {
                case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                    // Only the Basis case sets MengeBasis directly from the entered quantity; the
                    // other standard cases only choose a factor.
                    this.MengeBasis = Menge;
                    dbl_MVUmrechnung = 1;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtLager:
                    dbl_MVUmrechnung = (double)this.MengeLagerUmrechnung;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVK:
                    dbl_MVUmrechnung = (double)this.MengeVKUmrechnung;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVP:
                    dbl_MVUmrechnung = (double)(this.MengeVKUmrechnung * this._mengeVPUmrechnung);
                    break;
                default:
                    // Any other type requires both a unit text and a consumer count per trade
                    // unit; otherwise this throws before any field changes.
                    if ((Mengeneinheit == string.Empty) || (MengeVerbrauchereinheitenJeHandelseinheit == 0))
                    {
                        throw new Exception("Verbrauchereinheit konnte nicht initialisiert werden.");
                    }

                    clcUmrechnungsFaktor = MengeVerbrauchereinheitenJeHandelseinheit;
                    if (this.MengeHandelseinheitUmrechnung != 0 &&
                        MengeVerbrauchereinheitenJeHandelseinheit != 0)
                    {
                        // For example, a trade factor of 2 and 24 consumer units per trade unit
                        // give 1 / 48, about 0.0208.
                        dbl_MVUmrechnung = (double)(1 / (this.MengeHandelseinheitUmrechnung * MengeVerbrauchereinheitenJeHandelseinheit)); //1 / (StackLage * Lagen)
                    }
                    else
                    {
                        dbl_MVUmrechnung = 0;
                    }
                    break;
            }

            // For the four standard unit types, the factor is known directly and CUinVKME is
            // derived from the unit factors. Only the non-standard path rebuilds the trade-unit
            // quantity and MengeBasis from the entered consumer quantity.
            if (Mengeart == Enumerations.MDEMengeArten.MDEMengeArtBasis ||
                Mengeart == Enumerations.MDEMengeArten.MDEMengeArtLager ||
                Mengeart == Enumerations.MDEMengeArten.MDEMengeArtVK ||
                Mengeart == Enumerations.MDEMengeArten.MDEMengeArtVP)
            {
                // The factor, unit text and type are stored first because
                // RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit reads
                // MengeartVerbrauchereinheit to set CUinVKME, which the final RecalcMenge call
                // then uses.
                this.MengeVerbrauchereinheitUmrechnung = dbl_MVUmrechnung;
                this.MEVerbrauchereinheiten = Mengeneinheit;
                this.MengeartVerbrauchereinheit = (short)Mengeart;

                // Menge neu berechnen
                try
                {
                    //Mengenfelder abgleichen
                    this.RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit();
                }
                catch (Exception exc)
                {
                    //Fehler immer weiterleiten (oder vollständig aufbereiten).
                    throw new Exception(exc.Message);
                }
            }
            else
            {
                // The given consumer count per trade unit becomes CUinVKME and converts the
                // entered quantity into trade units, using the trade-unit decimal places.
                clcMengeHE = 0;
                this.CUinVKME = clcUmrechnungsFaktor;
                if (clcUmrechnungsFaktor != 0)
                {
                    clcMengeHE = Tools.MengeUmrechnen(Menge, clcUmrechnungsFaktor, this.MengeHandelseinheitNks, false);
                }

                this.MengeHandelseinheit = clcMengeHE;

                // Letzte Menge waehlen
                this.Menge = 0;
                // Menge and MengeBasis are cleared so that, once MengeBasis is set below,
                // RecalcMenge rebuilds Menge from it. If the rebuilt base is 0, both stay 0
                // instead of MengeBasis being derived from an old Menge.
                this.MengeBasis = 0;

                // Menge neu berechnen
                switch ((Enumerations.MDEMengeArten)this.MengeartHandelseinheit)
                {
                    case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                        // The trade-unit count is turned back into base units using the factor of
                        // MengeartHandelseinheit, always rounded to MengeBasisNKS. A trade type
                        // outside the four uses MengeHandelseinheitUmrechnung.
                        clcMenge = decimal.Round(clcMengeHE, this.MengeBasisNKS);
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtLager:
                        clcMenge = Tools.MengeUmrechnen(clcMengeHE, this.MengeLagerUmrechnung, this.MengeBasisNKS, true);
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVK:
                        clcMenge = Tools.MengeUmrechnen(clcMengeHE, this.MengeVKUmrechnung, this.MengeBasisNKS, true);
                        break;
                    case Enumerations.MDEMengeArten.MDEMengeArtVP:
                        clcMenge = Tools.MengeUmrechnen(clcMengeHE, this.MengeVKUmrechnung * this.MengeVPUmrechnung, this.MengeBasisNKS, true);
                        break;
                    default:
                        clcMenge = Tools.MengeUmrechnen(clcMengeHE, this.MengeHandelseinheitUmrechnung, this.MengeBasisNKS, true);
                        break;
                }

                this.MengeBasis = clcMenge;

                if (Menge != 0)
                {
                    // Base units per entered consumer unit. With a Menge of 0, the factor from the
                    // default case above is kept.
                    dbl_MVUmrechnung = (double)(clcMenge / Menge);
                }
                this.MengeVerbrauchereinheitUmrechnung = dbl_MVUmrechnung;
                this.MEVerbrauchereinheiten = Mengeneinheit;
                this.MengeartVerbrauchereinheit = (short)Mengeart;
            }

            //Umrechnungsfaktoren und weitere Mengen neu berechnen
            this.RecalcMenge();
        }

        /// <summary>
        /// RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit
        /// </summary>
        public void RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
        {
            // Computes CUinVKME, the consumer units per trade unit, from the factors of the two
            // quantity types: clcFA for the trade unit and clcFVE for the consumer unit.
            decimal clcMVJHE = 0;

            decimal clcFA = 0;
            decimal clcFVE = 0;

            //MengeArtHandelseinheit eruieren
            Enumerations.MDEMengeArten MengeArtHandelseinheit = (Enumerations.MDEMengeArten)this.MengeartHandelseinheit;
            switch (MengeArtHandelseinheit)
            {
                case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                    clcFA = 1;                                              //Umrechnungsfaktor der MengeArtHandelseinheit (Action)
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtLager:
                    clcFA = this.MengeLagerUmrechnung;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVK:
                    clcFA = this.MengeVKUmrechnung;                     //Berechnug: 1 Action = clcFA Mandantenpreismengen
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVP:
                    clcFA = this.MengeVKUmrechnung * this.MengeVPUmrechnung;
                    break;
                default:
                    // For a trade type outside the four, MengeBasis stands in as the factor. The
                    // ratio of counts assigned here is overwritten by the final block, which alone
                    // decides CUinVKME.
                    clcFA = this.MengeBasis;                              //MengeArtHandelseinheit ist Sonderstaus Palettierung o. Verbrauchereinheit
                    if (MengeHandelseinheit != 0)
                    {
                        clcMVJHE = MengeVerbrauchereinheiten / MengeHandelseinheit;  //wird hier neu belegt
                    }
                    break;
            }

            
            //MengeArtVerbrauchereinheit eruieren
            Enumerations.MDEMengeArten MengeVerbrauchereinheit = (Enumerations.MDEMengeArten)this.MengeartVerbrauchereinheit;
            switch (MengeVerbrauchereinheit)
            {
                case Enumerations.MDEMengeArten.MDEMengeArtBasis:
                    clcFVE = 1;                                           //Umrechnungsfaktor der MengeArtVerbrauchereinheit (Before)
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtLager:
                    clcFVE = this.MengeLagerUmrechnung;
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVK:
                    clcFVE = this.MengeVKUmrechnung;                 //Berechnug: 1 Before = clcMEFVE Mandanten-Preismengen
                    break;
                case Enumerations.MDEMengeArten.MDEMengeArtVP:
                    clcFVE = this.MengeVPUmrechnung * this.MengeVKUmrechnung;
                    break;
                default:
                    if (MengeHandelseinheit != 0)
                    {
                        clcMVJHE = MengeVerbrauchereinheiten / MengeHandelseinheit;
                    }
                    break;
            }
  
             
            // Example of the standard case: a VP trade type with VK factor 12 and VP factor 4
            // gives clcFA 48, and a VK consumer type gives clcFVE 12, so CUinVKME becomes 4. With
            // a non-standard trade type, clcFA is MengeBasis, so 96 over 12 gives 8.
            if (this.MengeartVerbrauchereinheit == (short)Enumerations.MDEMengeArten.MDEMengeArtBasis ||
                this.MengeartVerbrauchereinheit == (short)Enumerations.MDEMengeArten.MDEMengeArtLager ||
                this.MengeartVerbrauchereinheit == (short)Enumerations.MDEMengeArten.MDEMengeArtVK ||
                this.MengeartVerbrauchereinheit == (short)Enumerations.MDEMengeArten.MDEMengeArtVP)
            {
                clcMVJHE = 0 ;
                if (clcFVE != 0)
                {
                    clcMVJHE = (clcFA / clcFVE);    //Berechnug: 1 Action = clcMEJVHJE Before
                }
            }
            else
            {
                // For a non-standard consumer unit type, the figure is the ratio of the two current
                // counts. For example, 48 consumer units in 2 trade units gives 24. If there is no
                // trade-unit quantity, it stays 0.
                clcMVJHE = 0;
                if (this.MengeHandelseinheit != 0)
                {
                    clcMVJHE = this.MengeVerbrauchereinheiten / this.MengeHandelseinheit;
                }
            }
            //
            this.CUinVKME = clcMVJHE;
        }

        /// <summary>
        /// Die selektierten/gescannten Positionen für den MengeBasis Abgleich
        /// zwischen Mengenvorschlag und selektierten/gescannten Mengen.
        /// </summary>
        /// <param name="ds"></param>
        public void SetMengeBasisGescannt(DataSet ds)
        {
            // Clears the previous table first, so a dataset without abaTmpMDEGescanntePositionen
            // switches GetMengeBasisGescannt back to its database query.
            this._abaTmpMDEGescanntePositionen = null;
            // Table abaTmpMDEGescanntePositionen übernehmen
            if (ds.Tables.Contains("abaTmpMDEGescanntePositionen"))
            {
                // The DataTable is held by reference, so rows later added to it in the dataset are
                // seen by GetMengeBasisGescannt.
                this._abaTmpMDEGescanntePositionen = ds.Tables["abaTmpMDEGescanntePositionen"];
            }
            else
            {
                return;
            }
        }

        /// <summary>
        /// Menge basis der gescannten Positionen
        /// für den MengeBasis Abgleich
        /// zwischen Mengenvorschlag und selektierten/gescannten Mengen.
        /// </summary>
        /// <param name="mdeBelID"></param>
        /// <param name="mdeBelegKennzeichen"></param>
        /// <param name="bestandswirkung"></param>
        /// <param name="istLagerUmbuchung"></param>
        /// <returns>Menge Basis</returns>
        public decimal GetMengeBasisGescannt(long mdeBelID, string mdeBelegKennzeichen, short bestandswirkung, short istLagerUmbuchung)
        {
            // Sums MengeBasis of the scanned rows for this position's Versandeinheit,
            // Artikelnummer and AuspraegungID. It uses the cached table when SetMengeBasisGescannt
            // supplied one, and the database otherwise.
            decimal mengeBasis = 0;
            // Aus dataset
            if (this._abaTmpMDEGescanntePositionen != null)
            {
                for (int i = 0; i < this._abaTmpMDEGescanntePositionen.Rows.Count; i++)
                {
                    // Rows are compared by direct unboxing, so a DBNull in Versandeinheit,
                    // Artikelnummer or AuspraegungID throws InvalidCastException, which is not
                    // caught here.
                    if ((long)_abaTmpMDEGescanntePositionen.Rows[i]["Versandeinheit"] == this.Versandeinheit &&
                       (string)_abaTmpMDEGescanntePositionen.Rows[i]["Artikelnummer"] == this.Artikelnummer &&
                       (int)_abaTmpMDEGescanntePositionen.Rows[i]["AuspraegungID"] == this.AuspraegungID)
                    {
                        mengeBasis += (decimal)_abaTmpMDEGescanntePositionen.DefaultView[i]["MengeBasis"];
                    }
                }
            }
            else
            {
                // Die selektierten/gescannten Positionen für den MengeBasis 
                // Abgleich zwischen Mengenvorschlag und selektierten/gescannten Mengen
                string strSQL = "SELECT SUM(MengeBasis) AS MengeBasis " +
                "FROM abaTmpMDEGescanntePositionen " +
                "WHERE Versandeinheit = " + this.Versandeinheit.ToString() +
                " AND BelegJahr = " + this.BelegJahr.ToString() +
                " AND Mandant = " + this.Mandant.ToString() +
                " AND Artikelnummer = " + Tools.Str2Sql(this.Artikelnummer) +
                " AND AuspraegungID = " + this.AuspraegungID.ToString() +
                " AND (Bestandswirkung = -1 OR IstLagerUmbuchung = -1)";

                // The database path also filters on BelegJahr and Mandant, and counts only rows
                // with Bestandswirkung = -1 or IstLagerUmbuchung = -1.
                DataTable dtRet = this._dbManager.GetDataTableFromPublisher(strSQL, "abaTmpMDEGescanntePositionen");
                if (dtRet != null && dtRet.Rows.Count > 0)
                {
                    // SUM over no matching rows returns one row holding NULL, which becomes 0
                    // here. A null table or an empty result also gives 0.
                    mengeBasis = dtRet.Rows[0].IsNull("MengeBasis") ? 0 : (decimal)dtRet.Rows[0]["MengeBasis"];
                }

            }
            //
            return mengeBasis;
        }

        /// <summary>
        /// Menge basis der gescannten Positionen
        /// für den MengeBasis Abgleich
        /// zwischen Mengenvorschlag und selektierten/gescannten Mengen
        /// für eine Charge
        /// </summary>
        /// <param name="mdeBelID"></param>
        /// <param name="mdeBelegKennzeichen"></param>
        /// <param name="bestandswirkung"></param>
        /// <param name="istLagerUmbuchung"></param>
        /// <param name="charge"></param>
        /// <returns>Menge Basis</returns>
        public decimal GetMengeBasisGescannt(long mdeBelID, string mdeBelegKennzeichen, short bestandswirkung, short istLagerUmbuchung, string charge)
        {
            // Same as the overload above, with the charge as an extra filter in both the in-memory
            // scan and the query.
            decimal mengeBasis = 0;
            // Aus dataset
            if (this._abaTmpMDEGescanntePositionen != null)
            {
                for (int i = 0; i < this._abaTmpMDEGescanntePositionen.Rows.Count; i++)
                {
                    if ((long)_abaTmpMDEGescanntePositionen.Rows[i]["Versandeinheit"] == this.Versandeinheit &&
                       (string)_abaTmpMDEGescanntePositionen.Rows[i]["Artikelnummer"] == this.Artikelnummer &&
                       (int)_abaTmpMDEGescanntePositionen.Rows[i]["AuspraegungID"] == this.AuspraegungID &&
                       (string)_abaTmpMDEGescanntePositionen.Rows[i]["Charge"] == charge)
                    {
                        mengeBasis += (decimal)_abaTmpMDEGescanntePositionen.DefaultView[i]["MengeBasis"];
                    }
                }
            }
            else
            {
                // Die selektierten/gescannten Positionen für den MengeBasis 
                // Abgleich zwischen Mengenvorschlag und selektierten/gescannten Mengen
                // für Chargen
                string strSQL = "SELECT SUM(MengeBasis) AS MengeBasis " +
                                "FROM abaTmpMDEGescanntePositionen " +
                                "WHERE Versandeinheit = " + this.Versandeinheit.ToString() +
                                " AND BelegJahr = " + this.BelegJahr.ToString() +
                                " AND Mandant = " + this.Mandant.ToString() +
                                " AND Artikelnummer = " + Tools.Str2Sql(this.Artikelnummer) +
                                " AND AuspraegungID = " + this.AuspraegungID.ToString() +
                                " AND Charge = " + Tools.Str2Sql(charge) +
                                " AND (Bestandswirkung = -1 OR IstLagerUmbuchung = -1)";

                DataTable dtRet = this._dbManager.GetDataTableFromPublisher(strSQL, "abaTmpMDEGescanntePositionen");
                if (dtRet != null && dtRet.Rows.Count > 0)
                {
                    mengeBasis = dtRet.Rows[0].IsNull("MengeBasis") ? 0 : (decimal)dtRet.Rows[0]["MengeBasis"];
                }
            }
            //
            return mengeBasis;
        }

        /// <summary>
        /// Converts a base quantity into trade units by plain division and rounding to
        /// MengeHandelseinheitNks. For example, 100 over a factor of 24 is 4.1666…, which becomes
        /// 4.17 with 2 places; decimal.Round rounds exact midpoints to even.
        /// </summary>
        public decimal GetMengeHandelseinheit(decimal mengeBasis)
        {
            decimal mengeHandelseinheit = 0;
            decimal mengeHandelseinheitUmrechnung = 0;
            //
            if (mengeBasis == 0)
            {
                // A base quantity of 0 returns 0, and a factor of 0 also returns 0 instead of
                // dividing.
                return 0;
            }
            //
            mengeHandelseinheitUmrechnung = this.MengeHandelseinheitUmrechnung;
            // Umrechnungsfaktor HE 
            if (mengeHandelseinheitUmrechnung != 0)
            {
                mengeHandelseinheit = mengeBasis / mengeHandelseinheitUmrechnung;
                // Auf NKS runden
                mengeHandelseinheit = decimal.Round(mengeHandelseinheit, this.MengeHandelseinheitNks);
            }
            //
            return mengeHandelseinheit;
        }

        /// <summary>
        /// Returns the scanned quantity in trade units only when online and the document type does
        /// not ignore scanned positions; otherwise it returns 0.
        /// </summary>
        public decimal GetMengeHandelseinheitGescannt(Beleg beleg)
        {
            decimal mengeBasis = 0;
            decimal mengeHandelseinheit = 0;
            // 
            if (this._dbManager.Konfiguration.Settings.Online && !beleg.Belegart.GescanntePositionenIgnorieren)
            {
                // IstLagerUmbuchung is converted with Tools.BoolToKHKbool to fit the short
                // parameter.
                mengeBasis = this.GetMengeBasisGescannt(beleg.MdeBelID, beleg.Belegart.Kennzeichen, beleg.Belegart.Bestandswirkung, Tools.BoolToKHKbool(beleg.Belegart.IstLagerUmbuchung));
                mengeHandelseinheit = this.GetMengeHandelseinheit(mengeBasis);
            }
            return mengeHandelseinheit;
        }

        #region Private Subprozeduren

        /// <summary>
        /// Initilaisiert eine wegen ABAOFF-395 eingeführte neue
        /// abaPalettenPosChargen-Table in der PalettePosCharge-Klasse für Abwärtskompatibilität.
        /// Theoretisch kann es pro Artikel mehrere Chargen geben.
        /// Das bedeutet sukzessives Auslesen der Chargen, wobei jede immer an die ERSTE
        /// Palettenposition angehangen wird, da die PalettePos-Klasse in den MDE-Prozessen
        /// sehr tief verankert ist.
        /// </summary>
        /// <param name="drPalettePosition">Abzufragende Tabellenzeile.</param>
        private void InitPalPosCHFromDataset(DataRow drPalettePosition, DataSet dsPalette)
        {
            // Loads the charges for this row's key from abaPalettenPosChargen and merges charges
            // with the same number by adding their quantities. For example, rows for charge A with
            // 5 and 3 become one entry with Menge 8.
            DataTable dtTemp;
            DataRow dr = null;
            //
            if (drPalettePosition == null)
            {
                return;
            }
            //
            short mandant = (short)drPalettePosition["Mandant"];
            // The key columns are unboxed without IsNull checks, so a DBNull key throws
            // InvalidCastException, which InitPalettePos(DataRow, DataSet) wraps.
            long versandeinheit = (long)drPalettePosition["Versandeinheit"];
            short belegjahr = (short)drPalettePosition["Belegjahr"];
            int stId = (int)drPalettePosition["StID"];

            // Charge lesen
            if (!dsPalette.Tables.Contains("abaPalettenPosChargen"))
            {
                // If the child table is absent, no charges are added; this is not treated as an
                // error.
                return;
            }

            dtTemp = dsPalette.Tables["abaPalettenPosChargen"];

            for (int i = 0; i < dtTemp.Rows.Count; i++)
            {
                dr = dtTemp.Rows[i];
                if ((short)dr["Mandant"] == mandant &&
                    (long)dr["Versandeinheit"] == versandeinheit &&
                    (short)dr["Belegjahr"] == belegjahr &&
                    (int)dr["StID"] == stId)
                {
                    decimal menge = dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"];
                    //
                    PalettePosCharge ppc = new PalettePosCharge(this._dbManager,this._tools,this.Mandant,this.BelegJahr);
                    ppc.InitPalettePosCharge(dr);

                    //
                    if (ppc.IsInitialize)
                    {
                        if (this.ChargeList.Count == 0)
                        {
                            // es gibt noch keine Charge in der Liste
                            this.ChargeList.Add(ppc);
                        }
                        else
                        { 
                            bool blnNummerVorhanden = false;
                            int j = 0;
                            // Linear search by Charge text using ==, which is case-sensitive, so
                            // charge numbers differing only in case stay separate entries.
                            while (j < this.ChargeList.Count)
                            {
                                if (this.ChargeList[j].Charge == ppc.Charge)
                                {
                                    // Mengen addieren
                                    this.ChargeList[j].Menge += ppc.Menge;
                                    blnNummerVorhanden = true;
                                    break;
                                }
                                j += 1;
                            }
                            //
                            if (!blnNummerVorhanden)
                            {
                                // die Chargennr. ist noch nicht aufgenommen, also hinzufügen
                                this.ChargeList.Add(ppc);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Initilaisiert eine wegen ABAOFF-395 eingeführte neue
        /// abaPalettenPosSN-Table in der PalettePosSerienNr-Klasse für Abwärtskompatibilität.
        /// </summary>
        /// <param name="drPalettePosition">Abzufragende Tabellenzeile.</param>
        /// <param name="dsPalette">Palettendatensatz.</param>
        private void InitPalPosSNFromDataset(DataRow drPalettePosition, DataSet dsPalette)
        {
            // Loads the serial numbers for this row's key from abaPalettenPosSerienNr. Unlike
            // charges, they are appended without merging, so duplicate rows give duplicate
            // entries.
            DataTable dtTemp = null;
            DataRow dr = null;
            //
            if (drPalettePosition == null)
            {
                return;
            }

            // Serien-Nr. lesen
            if (!dsPalette.Tables.Contains("abaPalettenPosSerienNr"))
            {
                return;
            }

            //
            short mandant = (short)drPalettePosition["Mandant"];
            long versandeinheit = (long)drPalettePosition["Versandeinheit"];
            short belegjahr = (short)drPalettePosition["Belegjahr"];
            int stId = (int)drPalettePosition["StID"];

            //
            // Serien-Nr. lesen
            if (!dsPalette.Tables.Contains("abaPalettenPosSerienNr"))
            {
                return;
            }
            dtTemp = dsPalette.Tables["abaPalettenPosSerienNr"];

            for (int i = 0; i < dtTemp.Rows.Count; i++)
            {
                dr = dtTemp.Rows[i];
                if ((short)dr["Mandant"] == mandant &&
                    (long)dr["Versandeinheit"] == versandeinheit &&
                    (short)dr["Belegjahr"] == belegjahr &&
                    (int)dr["StID"] == stId)
                {
                    //
                    PalettePosSerienNr ppsn = new PalettePosSerienNr(this._dbManager,this._tools,this.Mandant);
                    ppsn.InitPalettePosSerienNr(dr);

                    //
                    if (ppsn.IsInitialize)
                    {
                        this.SerienNrList.Add(ppsn);
                    }
                }
            }
        }

        /// <summary>
        /// Initialisiert den CollisCollection analog abaPalettenPosColli
        /// in der PalettePosColli-Klasse für Abwärtskompatibilität.
        /// Die Datenstruktur aus abaPalettePosColli wird topdown
        /// im CollisCollection abgebildet.
        /// <remarks>
        /// Die Grundlage der Authors war es, Collis(=Ladeeinheiten) in der Datenmodell
        /// darzustellen, denn über die Collis wird dann die Versandeinheit definiert.
        /// </remarks>
        /// </summary>
        /// <param name="drPalettePosition">Die abzufragende Datenzeile aus der Table abaPalettenPos.</param>
        /// <param name="dsPalette">Der abaPaletten-Datensatz.</param>
        private void InitPalPosColliFromDataset(DataRow drPalettePosition, DataSet dsPalette)
        {
            // Loads the collis for this row's key from abaPalettenPosCollis through the table's
            // DefaultView.RowFilter, adding only those that initialise.
            string strFilter = string.Empty;
            DataTable dtTemp = null;
            DataRow dr = null;
            //
            if (drPalettePosition == null)
            {
                return;
            }

            // Collis...
            if (!dsPalette.Tables.Contains("abaPalettenPosCollis"))
            { 
                return; 
            }

            short mandant = (short)drPalettePosition["Mandant"];
            long versandeinheit = (long)drPalettePosition["Versandeinheit"];
            short belegjahr = (short)drPalettePosition["Belegjahr"];
            int stId = (int)drPalettePosition["StID"];

            // The filter is built from numeric key values only, so no quoting is needed.
            strFilter = "Mandant = " + mandant.ToString();
            strFilter += " AND Versandeinheit = " + versandeinheit.ToString();
            strFilter += " AND Belegjahr = " + belegjahr.ToString();
            strFilter += " AND StID = " + stId.ToString();
            //
            dtTemp = dsPalette.Tables["abaPalettenPosCollis"];
            // The RowFilter stays on the shared table's DefaultView after this method returns.
            // Other code reading that view sees only this position's collis until the filter is
            // changed.
            dtTemp.DefaultView.RowFilter = strFilter;

            //
            for (int i = 0; i < dtTemp.DefaultView.Count; i++)
            {
                dr = dtTemp.DefaultView[i].Row;
                PalettePosColli ppc = new PalettePosColli(this._dbManager, this._tools, this.Mandant);
                ppc.InitPalettePosColli(dr);

                //
                if (ppc.IsInitialize)
                {
                    this.CollisList.Add(ppc);
                }
            }
        }
        #endregion
    }
}
