using System;
using System.Collections.Generic;
using belnetor.MDE.Shared;
using System.Data;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Klassen für WinOne Mde
    /// </summary>
    public class Structurs
    {
        #region Constructor
        public Structurs()
        {
        }
        #endregion

        #region Structurs

        
        /// <summary>
        /// Struktur für die MDEBelegPruefung
        /// </summary>
        public struct Pruefungen
        {
            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff PruefID
            /// </summary>
            public int PruefID;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff PruefBezeichnung
            /// </summary>
            public string PruefBezeichnung;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff AnzeigeIndex
            /// </summary>
            public int AnzeigeIndex;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff BelegKennzeichen
            /// </summary>
            public string BelegKennzeichen;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff IstEinkauf
            /// </summary>
            public bool IstEinkauf;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff IstVerkauf
            /// </summary>
            public bool IstVerkauf;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff IstWarnung
            /// </summary>
            public bool IstWarnung;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff MeldungText
            /// </summary>
            public string MeldungText;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff Aktiv
            /// </summary>
            public bool Aktiv;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff PruefungAufMdeGeraet
            /// </summary>
            public bool PruefungAufMdeGeraet;

            /// <summary>
            /// Eigenschaft Lesen Schreibzugriff Exist
            /// </summary>
            public bool Exist;

            /// <summary>
            /// Substring test: true when the given code occurs anywhere in this.BelegKennzeichen.
            /// Example: "WEWA" contains "EW", so "EW" is reported as present. An empty argument
            /// always matches at index 0. An empty field always returns false.
            /// </summary>
            public bool IsBelegKennzeichenExist(string BelegKennzeichen)
            {
                bool result = false;

                // Only empty is caught here. A null field passes this test, and the IndexOf call
                // below then throws NullReferenceException.
                if (this.BelegKennzeichen == string.Empty)
                    return result;

                // String.IndexOf throws ArgumentNullException for a null argument.
                int pos = this.BelegKennzeichen.IndexOf(BelegKennzeichen, 0);

                if (pos != -1)
                    result = true;
                else
                    result = false;

                return result;
            }
        }

        /// <summary>
        /// Klasse für den Webrequest GetMandant
        /// </summary>
        public struct MandantEigenschaft
        {
            private int _eigenschaft;
            private short _yahr;
            private short _manID;
            private string _bezeichnung;
            private string _wert;
            private short _typ;
            private short _cache;
            private int _attribs;
            private bool _exist;

            /// <summary>
            /// Konstruktor mit Werten
            /// </summary>
            /// <param name="eigenschaft"></param>
            /// <param name="yahr"></param>
            /// <param name="manID"></param>
            /// <param name="bezeichnung"></param>
            /// <param name="wert"></param>
            /// <param name="typ"></param>
            /// <param name="cache"></param>
            /// <param name="attribs"></param>
            /// <param name="exist"></param>
            public MandantEigenschaft(int eigenschaft, short yahr, short manID, string bezeichnung, string wert, short typ,
                                      short cache, int attribs, bool exist)
            {
                this._eigenschaft = eigenschaft;
                this._yahr = yahr;
                this._manID = manID;
                this._bezeichnung = bezeichnung;
                this._wert = wert;
                this._typ = typ;
                this._cache = cache;
                this._attribs = attribs;
                this._exist = exist;
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Eigenschaft
            /// </summary>
            internal int Eigenschaft
            {
                get { return this._eigenschaft; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Yahr
            /// </summary>
            internal long Yahr
            {
                // The stored short is widened to long on read.
                get { return this._yahr; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff ManID
            /// </summary>
            internal short ManID
            {
                get { return this._manID; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Bezeichnung
            /// </summary>
            internal string Bezeichnung
            {
                get { return this._bezeichnung; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Wert
            /// </summary>
            internal string Wert
            {
                get { return this._wert; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Typ
            /// </summary>
            internal short Typ
            {
                get { return this._typ; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Cache
            /// </summary>
            internal short Cache
            {
                get { return this._cache; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Attribs
            /// </summary>
            internal int Attribs
            {
                get { return this._attribs; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Exist
            /// Wenn true vorhanden
            /// </summary>
            internal bool Exist
            {
                get { return this._exist; }
            }

        }

        /// <summary>
        /// Klasse für den Webrequest GetKonfigGrunfstellungMde
        /// </summary>
        public struct Grundlage
        {
            private int _eigenschaft;
            private string _bezeichnung;
            private string _wert;
            private short _typ;
            private bool _exist;

            /// <summary>
            /// Konstruktor mit Werten
            /// </summary>
            /// <param name="eigenschaft"></param>
            /// <param name="bezeichnung"></param>
            /// <param name="wert"></param>
            /// <param name="typ"></param>
            /// <param name="exist"></param>
            public Grundlage(int eigenschaft, string bezeichnung, string wert, short typ, bool exist)
            {
                this._eigenschaft = eigenschaft;
                this._bezeichnung = bezeichnung;
                this._wert = wert;
                this._typ = typ;
                this._exist = exist;
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Eigenschaft
            /// </summary>
            internal int Eigenschaft
            {
                get { return this._eigenschaft; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Bezeichnung
            /// </summary>
            internal string Bezeichnung
            {
                get { return this._bezeichnung; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Wert
            /// </summary>
            internal string Wert
            {
                get { return this._wert; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Typ
            /// </summary>
            internal short Typ
            {
                get { return this._typ; }
            }

            /// <summary>
            /// Eigenschaft Lesezugriff Exist
            /// Wenn true vorhanden
            /// </summary>
            internal bool Exist
            {
                get { return this._exist; }
            }
        }


        /// <summary>
        /// Es werden alle Merkmale eines Mandanten zurückgegeben
        /// </summary>
        public struct AnalysenMerkmale
        {
            /// <summary>
            /// Mandant des Anwenders ist vorgabe
            /// </summary>
            public short Mandant;

            /// <summary>
            /// MerkmalID des Merkmal
            /// </summary>
            public int MerkmalID;

            /// <summary>
            /// Bezeichnung des Merkmal
            /// </summary>
            public string Bezeichnung;

            /// <summary>
            /// Nr der Merkmalgruppe
            /// </summary>
            public int MerkmalGruppe;

            /// <summary>
            /// 0, wenn das Merkmal aktiv ist, 1 wenn es inaktiv ist
            /// </summary>
            public short IstInaktiv;

            /// <summary>
            /// kleinste Nachkommastelle in der das Merkmal angezeigt wird. Für IFS enthält die IFS-Spalte DECIMALS
            /// </summary>
            public short Nks;
        }

        /// <summary>
        /// Struktur für Artikel aus Tabelle Mandant_Artikel
        /// </summary>
        public struct Artikel
        {
            /// <summary>
            /// Artikelnummer
            /// </summary>
            public string Artikelnummer;

            /// <summary>
            /// Eindeutiger Id. einer Merkmalsausprägungskombination
            /// </summary>
            public int AuspraegungID;

            /// <summary>
            /// Variante des Artikels
            /// </summary>
            public string Variante;

            /// <summary>
            /// Matchcode
            /// </summary>
            public string Matchcode;

            /// <summary>
            /// Bezeichnung 1 des Artikels
            /// </summary>
            public string Bezeichnung1;

            /// <summary>
            /// Bezeichnung 2 des Artikels
            /// </summary>
            public string Bezeichnung2;

            /// <summary>
            /// Default EAN
            /// </summary>
            public string EANNummer;

            /// <summary>
            /// Wenn des KF-Pflicht auf Artikel eingestellt ist wird diese 1
            /// </summary>
            public short Nachweispflicht;

            /// <summary>
            /// Verkaufsmengeeinheit
            /// </summary>
            public string Verkaufsmengeneinheit;

            /// <summary>
            /// Anzahl Dezimalstellen im Verkauf
            /// </summary>
            public short DezimalstellenVK;

            /// <summary>
            /// Wenn Chargenpflicht des Artikel eingestellt ist wird diese 1
            /// </summary>
            public short Chargenpflicht;

            /// <summary>
            /// Anzahl Dezimalstellen im Einkauf
            /// </summary>
            public short DezimalstellenEK;

            /// <summary>
            /// Basismengeneinheit
            /// </summary>
            public string Basismengeneinheit;

            /// <summary>
            /// Anzahl Dezimalstellen in der Basismengeneinheit
            /// </summary>
            public short DezimalstellenBasis;

            /// <summary>
            /// Lagermengeneinheit
            /// </summary>
            public string Lagermengeneinheit;

            /// <summary>
            /// Einkaufsmengeneinheit
            /// </summary>
            public string Einkaufsmengeneinheit;

            /// <summary>
            /// Anzahl Dezimalstellen im Lager
            /// </summary>
            public short DezimalstellenLager;

            /// <summary>
            /// Lagerplatz Id. aus der Tabelle Lagerplatz
            /// </summary>
            public int HauptlagerplatzID;

            /// <summary>
            /// Umrechnungsfaktor in die Verkaufsmengeneinheit
            /// </summary>
            public decimal UmrechnungsfaktorVK;

            /// <summary>
            /// Umrechnungsfaktor in die Lagermengeneinheit
            /// </summary>
            public decimal UmrechnungsFaktorLME;

            /// <summary>
            /// Einkaufspreis aus dem Artikelstammdatensatz
            /// </summary>
            public decimal Einkaufspreis;

            /// <summary>
            /// Verkaufspreis aus dem Artikelstammdatensatz
            /// </summary>
            public decimal Verkaufspreis;

            public string VerpackungseinheitVK;

            public decimal UmrechnungsfaktorVPVK;

            public string User_EANUnterVP;

            public decimal User_CUinVKME;

            public string User_VerbraucherEinheitME;

            public short User_MengeartVerbrauchereinheit;

            /// <summary>
            /// Double, while the other conversion factors in this struct are decimal. Mixing them
            /// needs an explicit cast.
            /// </summary>
            public double User_UmrechnungVerbrauchereinheit;

            public string User_HandelseinheitME;

            public decimal User_UmrechnungHandelseinheit;

            public short User_MengeartHandelseinheit;

            public string User_EANHandelseinheit;

            public string User_EANPalette;

            public short User_StckLage;

            public decimal User_ColliUmrechnung;

            public string USER_PalettenLadungstraeger;
            
            /// <summary>
            /// Int flag, not bool; the shown code does not limit the values.
            /// </summary>
            public int USER_IstScannerMHDAutovergabe;
            
            public int USER_MHD;
            
            public string USER_MHDME;
            
            public int USER_PickplatzID;
            
            public decimal USER_VPVKUmrechnung;
            
            public decimal USER_MengenvorschlagMDE;
            
            public short USER_ChargennummerManuelleEingabe;
            
            public short USER_MHDManuelleEingabe;
            
            public int USER_PalettenetikettAnzahl;
            
            public decimal USER_ToleranzBuchungMin;
            
            public decimal USER_ToleranzBuchungMax;
            
            public short Lagerfuehrung;

            public short USER_IstExterneChargeNotwendig;

            public short USER_IstChargeOhneMHD;

            public int USER_ChargennummerRegel;

            public string USER_MHDSonderregel;

            /// <summary>
            /// A reference type inside a struct: copying an Artikel copies only the reference, so
            /// all copies share one list. It is null unless assigned.
            /// </summary>
            public List<string> Chargen;
        }


        /// <summary>
        /// Die Struktur kapselt die Werte einer ArtikelEK-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// ArtNr als char(30) 
        /// ArtNr des Einkafsartikels
        ///  
        /// Auspraegung as integer
        /// Merkmalsausprägung des Einkafsartikels
        /// 
        /// KrediNr as char(17)
        /// Nr. des Kreditorenkontos, zu dem der EK-Preis "gehört"
        /// 
        /// Menge as Decimal(18, 4)
        /// Mindesteinkaufsmenge bei der der Preis greift
        /// 
        /// Einzelpreis as Decimal(18, 2)
        /// Einzelpreis des Artikels bei Einkauf
        /// 
        /// Rabatsatz as Decimal(18, 1)
        /// Rabattsatz des Einkaufspreises
        /// 
        /// Preiseinheit as Integer
        /// Preiseinheit des Einkaufspreises
        /// </remarks>
        public struct ArtikelEKEinzelpreis
        {
            /// <summary>
            /// ArtNr as char(30)
            /// ArtNr des Einkafsartikels
            /// </summary>
            public string Artikelnummer;

            /// <summary>
            /// Auspraegung as integer
            /// Merkmalsausprägung des Einkafsartikels
            /// </summary> 
            public int Auspraegung;

            /// <summary>
            /// KrediNr as char(17)
            /// Nr. des Kreditorenkontos, zu dem der EK-Preis "gehört"
            /// </summary>
            public string KreditiorNummer;

            /// <summary>
            /// Menge as Decimal(18, 4)
            /// Mindesteinkaufsmenge bei der der Preis greift
            /// </summary>
            public decimal Menge;

            /// <summary>
            /// Einzelpreis as Decimal(18, 2)
            /// Einzelpreis des Artikels bei Einkauf
            /// </summary>
            public decimal Einzelpreis;

            /// <summary>
            /// Rabatsatz as Decimal(18, 1)
            /// Rabattsatz des Einkaufspreises
            /// </summary>
            public decimal Rabatsatz;

            /// <summary>
            /// Preiseinheit as Integer
            /// Preiseinheit des Einkaufspreises
            /// </summary>
            public int Preiseinheit;
        }

        /// <summary>
        /// Price row for sales. Menge is the minimum quantity from which Einzelpreis applies.
        /// </summary>
        public struct ArtikelVKEinzelpreis
        {
            /// <summary>
            /// ArtNr as char(30)
            /// ArtNr des Verkaufsartikels
            /// </summary>
            public string Artikelnummer;

            /// <summary>
            /// Auspraegung as integer
            /// Merkmalsausprägung des Verkaufsartikels
            /// </summary> 
            public int Auspraegung;

            public string Debitornummer;

            public DateTime Datum;

            /// <summary>
            /// Menge as Decimal(18, 4)
            /// Mindestmenge bei der der Preis greift
            /// </summary>
            public decimal Menge;

            /// <summary>
            /// Einzelpreis as Decimal(18, 2)
            /// Einzelpreis des Artikels bei Verkauf
            /// </summary>
            public decimal Einzelpreis;

            public int Preislisthandle;

            public string Wkz;

            public decimal Bruttopreise;

            public bool Rabattfaeghig;

            public short Nachkommastellen;
        }

        /// <summary>
        /// Discount row for sales. Menge is the minimum quantity from which Rabattsatz applies.
        /// </summary>
        public struct ArtikelVKRabattsatz
        {
            /// <summary>
            /// ArtNr as char(30)
            /// ArtNr des Verkaufsartikels
            /// </summary>
            public string ArtikelNummer;

            /// <summary>
            /// Auspraegung as integer
            /// Merkmalsausprägung des Verkaufsartikels
            /// </summary> 
            public int AuspraegungsHandle;

            public string DebitorenNummer;

            public DateTime Datum;

            /// <summary>
            /// Menge as Decimal(18, 4)
            /// Mindestmenge bei der der Rabatt greift
            /// </summary>
            public decimal Menge;

            /// <summary>
            /// Rabatsatz as Decimal(18, 1)
            /// Rabattsatz des Verkaufspreises
            /// </summary>
            public decimal Rabattsatz;

            public int PreislisteHandle;

            public bool ExterneAusweisung;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Belegposition 
        /// </summary>
        /// <remarks>
        /// 
        /// MachineID as char Länge 2
        /// Mashinen kennung MDE
        /// 
        /// SessionsID as int
        /// SessionsID vom Aufruf
        /// 
        /// MdeBelId as int
        /// Eindeutige Mde Nr aus der DB
        /// 
        /// MdeBelPosID as int
        /// Eindeutige Mde Position Nr aus der DB
        /// 
        /// RefBelPosID as int
        /// Referenzbeleg Position Nr aus der DB
        /// 
        /// RefBelPosStID as int
        /// Referenzbeleg Position Unterposition Nr aus der DB
        /// 
        /// Menge as decimal(18,4)
        /// Lieferteilmenge
        /// </remarks>
        public struct BelegPositionRefStructur
        {
            public string MachineID;

            public int SessionID;

            /// <summary>
            /// Long here, while BelegStructur.MdeBelID is int. Values beyond the int range cannot
            /// pass between the two.
            /// </summary>
            public long MdeBelID;

            public int MdeBelPosID;

            public int ReferenzBelPosID;

            public int ReferenzBelPosStID;

            public decimal Menge;

            public decimal MengeBasis;

            public decimal MengeVerarbeitet;

            public int VorPosID;

            public string Kostenstelle;

            public string Kostentraeger;

            public int ReferenzBelID;

            public string Referenznummer;

            public string ReferenzTyp;

            public bool SaveZulassig;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Belegposition 
        /// </summary>
        /// <remarks>
        /// 
        /// MachineID as char Länge 2
        /// Mashinen kennung MDE
        /// 
        /// SessionsID as int
        /// SessionsID vom Aufruf
        /// 
        /// MdeBelId as int
        /// Eindeutige Mde Nr aus der DB
        /// 
        /// MdeBelPosID as int
        /// Eindeutige Mde Position Nr aus der DB
        /// 
        /// BelegJahr as short
        /// Belegjahr
        /// 
        /// PosIndex as int
        /// PosIndex des Referenzbeleges
        /// 
        /// Artikelnummer as char(30)
        /// Artikelnummer -> Artikelstamm
        /// 
        /// AuspraegungID as int
        /// 
        /// EANNummer as char(50)
        /// Artikel EAN-Nummer
        /// 
        /// Matchcode as char(25)
        /// Artikel Matchcode
        /// 
        /// Bezeichnung1 as char(60)
        /// Artikel Bezeichnung 1
        /// 
        /// Bezeichnung2 as char(60)
        /// Artikel Bezeichnung
        /// 
        /// Mengeneinheit as char(10)
        /// Mengeneinheit
        /// 
        /// MengeArt as short
        /// Mengenart -> Menge Mengenart aus Vorgang
        /// 
        /// Dezimalstellen as short
        /// Anzahl Dezimalstellen bei Mengenart
        /// 
        /// LagerplatzID as int
        /// Lagerplatzkennung -> Lagerplatz bei Warenausgang
        /// 
        /// HerkunftsLPKennung as int
        /// Herkunftsstellplatz bei Lagerbewegungen
        /// 
        /// ZielLPKennung as int
        /// Ziellagerplatz bei Lagerbewegungen
        /// 
        /// Einzelpreis as decimal(18,4)
        /// Einzelpreis aus dem Referenzbeleg
        /// 
        /// Rabatt as decimal(6,2)
        /// Rabattspalte aus dem Referenzbeleg
        /// 
        /// RabattBetrag as decimal(18,4)
        /// Summe des Rabatts aus dem Referenzbeleg
        /// 
        /// Gesamtpreis as decimal(18,4)
        /// Summe des Gesamtpreises aus dem Referenzbeleg
        /// 
        /// Nachweispflicht as short
        /// Nachweispflicht aus dem Referenzbeleg
        /// 
        /// Chargenpflicht as short
        /// Chargenpflicht des Artikels
        /// 
        /// NVE as long
        /// Versandeinheit aus der Palette
        /// 
        /// MengeVerarbeitet as decimal(18,4)
        /// Lieferteilmenge
        /// 
        /// SollbelegBelPosId as int
        /// Referenzbeleg Position Nr aus der DB
        /// 
        /// PosType as int
        /// Alle PosTypen des Belegs aus dem Referenzbeleg VK - 0, Ek - 0, 8 Dienstleistung, 900 Text intern, 901 Text, 910 Nachweisposition, 920 Warnung
        /// 
        /// Ladungstraeger as char(30)
        /// Ladungstraeger
        /// 
        /// FarbeID as int
        /// Farbe
        /// 
        /// StuecklistenTyp as short
        /// Stuecklistentyp (0 = Halbfertig, 1 = Hauptbaugruppe, 2 = Alternativ, 3 = Fertigerzeugnis
        /// 
        /// MdeBelPosStID as int
        /// Eindeutige Mde Unterposition Nr aus der DB
        /// 
        /// MengeFaktor as decimal(18,4)
        /// Umrechnungsfaktor der Menge
        /// 
        /// MengeNKS as short
        /// Anzahl Dezimalstellen der Menge
        /// 
        /// MengeBasiseinheit as char(10)
        /// Mengeneinheit Basis
        /// 
        /// MengeBasisNKS as short
        /// Anzahl Dezimalstellen der Menge in Basis
        /// 
        /// SaveZulassig as bool
        /// </remarks>
        public struct BelegPositionStructur
        {
            public string MachineID;

            public int SessionId;

            public long MdeBelID;

            public int MdeBelPosID;

            public short BelegJahr;

            public int PosIndex;

            public string Artikelnummer;

            public int AuspraegungID;

            public string EanNummer;

            public string Matchcode;

            public string Bezeichnung1;

            public string Bezeichnung2;

            public string Mengeneinheit;

            public short MengeArt;

            public short Dezimalstellen;

            public int LagerplatzID;

            public int HerkunftsLPKennung;

            public int ZielLPKennung;

            public decimal Einzelpreis;

            public decimal Rabatt;

            public decimal RabattBetrag;

            public decimal Gesamtpreis;

            public short Nachweispflicht;

            public short Chargenpflicht;

            /// <summary>
            /// Long holds an 18-digit SSCC as a number, so leading zeros of the scanned text are
            /// not kept.
            /// </summary>
            public long Nve;

            public decimal MengeVerarbeitet;

            public int SollbelegBelPosId;

            public int PosType;

            public string Ladungstraeger;

            public int FarbeID;
            
            public short StuecklistenTyp;

            public int MdeBelPosStID;

            public decimal MengeFaktor;

            public decimal MengeBasisMin;

            public decimal MengeBasisMax;

            public decimal MengeUmrechnung;

            public short MengeNKS;

            public string MengeBasiseinheit;

            public short MengeBasisNKS;

            public bool SaveZulassig;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer MDE-Beleg-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// SessionID as integer
        /// Bekommt beim Rabruf den Wert der MDE-Beleg-Tabelle
        /// 
        /// MdeBelID as integer
        /// Bekommt beim Rabruf den Wert der MDEBelegID
        /// 
        /// Belegart as Char
        /// Belegart (F = Fakt Vorgang/Lagerbuch., I = Inventur, L = Lagerzu. Einlagerung/Auslagerung)
        /// 
        /// Empfaenger as Char?
        /// Als ersatz ist eigentlich EmpfaengerILN vorhanden
        /// 
        /// VorgangID as integer
        /// Nummer des Vorgang der Struktur -> FaktVorgang
        /// 
        /// MdeErfasser as char
        /// Eindeutiger Erfasser, der den Beleg gerade bearbeitet (nur maximal 9 Zeichen lang zulässig)
        /// 
        /// IstVerarbeitet as bool
        /// Verweis ob der Beleg abgeschickt wird -> default wird auf false gesetzt
        /// 
        /// IstSollBeleg as bool
        /// Verweis ob der Beleg ein Mengenbeleg ist | Wird generiert
        ///  
        /// Transporteinheit as char(30)
        /// Transporteinheit | Automatisch vergeben
        /// 
        /// RefNummer as char(30)
        /// Referenznummer 
        /// 
        /// RefBelID as int
        /// Referenz Belid
        /// 
        /// UserKennzeichen as char 20
        /// der 1. Kennzeichen Eintrag auf der Settings-Seite
        /// 
        /// UserFahrer as char 20
        /// der 2. Kennzeichen Eintrag auf der Settings-Seite
        /// 
        /// EmpfaengerILN as char(17)
        /// ILN des Empfängers
        /// </remarks>
        public struct BelegStructur
        {
            public int SessionID;

            public string MachineID;

            public int MdeBelID;
            
            public Belegart Belegart;

            public string Empfaenger;
            
            public int VorgangID;
            
            public string MdeErfasser;
            
            public bool IstVerarbeitet;
            
            public bool IstSollBeleg;
            
            public string Transporteinheit;
            
            public string Referenznummer;
            
            public int ReferenzBelID;
            
            public string UserKennzeichen;
            
            public string UserFahrer;
            
            public string EmpfaengerILN;

            public string Bestellnummer;

            public string InBearbeitung;

            public DateTime Liefertermin;

            public string Projektnummer;

            public string ProjektMatchcode;

            /// <summary>
            ///  Result nur für die Verbuchung
            /// </summary>
            public DateTime Endtermin;

            /// <summary>
            ///  Ist die RessourceID der Produktion.Die Ressource ist nach der Sitzungsanmeldung an der MDE bekannt. 
            ///  Die Bestätigung einer Anmeldung aktiviert gleichzeitig eine Ressource. In einem FaktBeleg neue Spalte FA_BelID int.
            /// </summary>
            public int FaBelID;

            public string Kostenstelle;

            public string Kostentraeger; 
        }

        /// <summary>
        /// Code and display text for one document type entry in a list box.
        /// </summary>
        public struct BelegartListBox
        {
            public string Kennzeichen;
            public string Bezeichnung;
        }

        public struct ChargeWareneinsatzStructur
        {
            public string Artikelnummer;

            public int AuspraegungID;

            public string Charge;

            public int FaBelId;

            public string Arbeitsplatznummer; 
        }

        public struct ChargenWareneinsatzStructur
        {
            public string Artikelnummer;
            public string Charge;
            public string WEArtikelnummer;
            public string WECharge;
            public string Bemerkungen;
            public DateTime Datum;
            public string MachineID;
            public string Arbeitsplatznummer;
            public int FABelID;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Colli-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// GRAI as char(20)
        /// EAN Nummer aus dem ScanCode Barcode
        /// 
        /// Menge as decimal(18,4)
        /// Mende aus dem ScanCode Barcode
        /// </remarks>
        public struct Colli
        {
            /// <summary>
            /// Holds the GRAI text from a scan, which is at most char(20) as stored.
            /// </summary>
            public string GRAI;

            public decimal Menge;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Lagerplatzkennung
        /// </summary>
        /// <remarks>
        /// nHerkunftsLP as int
        /// Herkunftslagerplatz 
        /// 
        /// nZielLP as int
        /// Ziellagerplatz 
        /// 
        /// nLagerPlatz as int
        /// Lagerplatz
        /// </remarks>
        public struct LPKenung
        {
            public int nHerkunftsLP;

            public int nZielLP;

            public int nLagerPlatz;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Ladungsträger-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// Ladungstraeger as char(30)
        /// Ladungsträger des Transports //Lademittelart_z
        /// 
        /// Bezeichnung as char(50)
        /// Bezeichnung der Lademittelart
        /// 
        /// Matchcode as char(25)
        /// Matchcode der Lademittelart
        /// 
        /// Laenge as decimal(10,2)
        /// Länge Ladungsträger in m
        /// 
        /// Breite as decimal(10,2)
        /// Breite Ladungsträger in m
        /// 
        /// Hoehe as decimal(10,2)
        /// Höhe Ladungsträger in m
        /// 
        /// Gewicht as decimal(18,4)
        /// Gewicht Ladungsträger in Grundmengeneinheit
        /// 
        /// Lademeter as decimal(10,2)
        /// 
        /// Artikelnummer as char(30)
        /// Lademitteltausch Artikelnummer
        /// 
        /// GewichtsFaktor as decimal
        /// Standart einstellung ist 1
        /// </remarks>
        public struct LadungstraegerStructur
        {
            public string Ladungstraeger;

            public string Bezeichnung;

            public string Matchcode;

            public decimal Laenge;

            public decimal Breite;

            public decimal Hoehe;

            public decimal Gewicht;

            public decimal Lademeter;

            public string Artikelnummer;

            public decimal GewichtsFaktor;

            /// <summary>
            /// Marks whether the fields were filled. A default instance has false, so it can be
            /// told apart from a loaded carrier with zero dimensions.
            /// </summary>
            public bool IsInitialise;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Lagerplatz-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// PlatzID as int
        /// Nummer des Lagerplatzes
        /// 
        /// Lagerkennung as char(25)
        /// Lagerkennung/Matchcode
        /// 
        /// Kurzbezeichnung as char(30)
        /// Kurzbezeichnung des Lagers
        /// 
        /// IstSperrlager as bool
        /// Wenn true ist Lager = gesperrt/gesperrt_Inv.
        /// 
        /// IstGesperrt as bool
        /// Wenn true ist das Lager zu dieser Zeit gesperrt
        /// 
        /// IstGesperrtInv as bool
        /// Wenn true ist das Lager zu dieser Zeit im Inventurmodus gesperrt
        /// 
        /// IstPalettenlager as bool
        /// Wenn true ist Lager = Palle
        /// </remarks>
        public struct Lager
        {
            public int PlatzID;

            public string Lagerkennung;

            public string Kurzbezeichnung;

            public bool IstSperrlager;

            public bool IstGesperrt;

            public bool IstGesperrtInventur;

            public bool IstPalettenlager;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer LagerPosition 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// HerkunftsLP as int
        /// Herkunftslager
        /// 
        /// ZielLP as int
        /// Lagerplatzkennung
        /// 
        /// LagerPlatz as int
        /// Lagerplatz
        /// </remarks>
        public struct LagerPosition
        {
            public int HerkunftsLP;

            public int ZielLP;

            public int LagerPlatz;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer MDE-Resource-Zeile 
        /// </summary>
        /// <remarks>
        /// Resource as char(64)
        /// Resource-eindeutigen Text eines Textes
        /// 
        /// ID as int
        /// Eindeutige laufende Nummer der MDE-Resource-Tabelle
        /// 
        /// String as char(250)
        /// Der eigentliche Meldungstext
        /// </remarks>
        public struct MdeString
        {
            public string Resource;

            public int ID;

            public string String;

            /// <summary>
            /// False in a default instance, so an empty lookup result can be told apart from a
            /// found resource.
            /// </summary>
            public bool Exist;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Palettenpositionszeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        ///  Versandeinheit as Long
        /// Eindeutige NVE
        /// Gleiche PalID kann unter Umständen aber auch unter mehreren NVen stehen. Zusammengehörigkeit auf gleicher PalID
        /// 
        /// StID as integer
        /// Stücklistenpositionsindex Nr.
        /// 
        /// BelegJahr as short
        /// Jahr des Beleges
        /// 
        /// StuecklistenTyp as Short
        /// 0 = kein Stücklistenartikel / ArtikelInfo.FEKennz
        /// 
        /// SteucklistenAndruck as bool
        /// Ist vorerst immer False, Verweiß ob die Artikel unter dem Ursprungsartikel aufgelistet werden.
        /// 
        /// Artikelnummer as char(30)
        /// Artiklenummer der Palettenposition
        /// 
        /// AuspraegungID as integer
        /// ID der Ausprägungskombination für den Artikel
        /// 
        /// Bezeichnung1 as char(60)
        /// Bezeichnung1 des Artikels
        /// 
        /// Bezeichnung2 as char(60)
        /// Bezeichnung1 des Artikels
        /// 
        /// Menge as decimal(18,4)
        /// Menge des Artikels
        /// 
        /// MengeHandelseinheit as decimal(18,4)
        /// 
        /// MengeVerbrauchereinheiten as decimal(18,4)
        /// 
        /// Mengeneinheit as char(10)
        /// Die Mengeneinheit des Artikels z.B.: KG
        /// 
        /// MEHandelseinheit as char(10)
        /// 
        /// MEVerbrauchereinheiten as char(10)
        /// 
        /// ReferenzArtikelnummer as char(30)
        /// ArtikelNr des Palettenparentartikels
        /// 
        /// Nettogewicht as decimal(18,4)
        /// 
        /// Bruttogewicht as decimal(18,4)
        /// 
        /// Taragewicht as decimal(18,4)
        /// 
        /// EANHandelseinheitIndustrie as char(25)
        /// 
        /// EANHandelseinheit as char(25)
        ///  
        /// EEANVerbrauchereinheit as char(25)
        /// 
        /// AnzahlIEKartonProLage as integer
        /// Palettenvorschlag für die Stückzahl je Lage
        /// 
        /// AnzahlLagen as integer
        /// Palettenvorschlag für die Anzahl der Lagen auf der Palette
        /// 
        /// UrsprungsMenge as decimal(18,4)  
        /// Ursprungsmenge im Kundenauftrag/ Produktion bzw. Erwartete Menge beim Wareneingang
        /// 
        /// UrsprungsME as char(10)        
        /// Ursprungsmenegeneinheit
        /// 
        /// </remarks>
        public struct PalettePosStructur
        {
            /// <summary>
            /// Together with BelegJahr and StID this identifies one position on a pallet.
            /// </summary>
            public long Versandeinheit;

            public short BelegJahr;

            public int StID;

            public int ReferenzStID;
            
            public short StuecklistenTyp;

            public bool SteucklistenAndruck;

            public string Artikelnummer;
            
            public int AuspraegungID;

            public string Bezeichnung1;

            public string Bezeichnung2;

            public decimal Menge;

            public decimal MengeHandelseinheit;

            public decimal MengeVerbrauchereinheiten;
            
            public string Mengeneinheit;
           
            public string MEHandelseinheit;
           
            public string MEVerbrauchereinheiten;

            public string ReferenzArtikelnummer;

            public decimal Nettogewicht;

            public decimal Bruttogewicht;

            public decimal Taragewicht;
            
            public string EANHandelseinheitIndustrie;
            
            public string EANHandelseinheit;
            
            public string EEANVerbrauchereinheit;
            
            public int AnzahlIEKartonProLage;
            
            public int AnzahlLagen;

            public decimal UrsprungsMenge;

            public string UrsprungsME;

            public long UrsprungsVersandeinheit;

            public short UrsprungsBelegJahr;

            public short MengeArt;

            public decimal MengeBasis;

            public string MengeBasisEinheit;

            public short MengeBasisNKS;

            public decimal MengeVKUmrechnung;

            public string MengeVKEinheit;

            public short MengeVKNKS;

            public decimal MengeEKUmrechnung;

            public string MengeEKEinheit;

            public short MengeEKNKS;

            public decimal MengeLagerUmrechnung;

            public string MengeLagerEinheit;

            public short MengeLagerNKS;

            public decimal MengeVPUmrechnung;

            public string MengeVPEinheit;

            public short MengeVPNKS;

            public short MengeartHandelseinheit;

            public decimal MengeHandelseinheitUmrechnung;

            public short MengeartVerbrauchereinheit;

            /// <summary>
            /// Double, unlike the decimal conversion factors around it.
            /// </summary>
            public double MengeVerbrauchereinheitUmrechnung;

            public decimal GewichtBasisNetto;

            public decimal GewichtBasisBrutto;

            public decimal GewichtLMENetto;
            
            public decimal GewichtLMEBrutto;
            
            public decimal GewichtVKNetto;
            
            public decimal GewichtVKBrutto;
           
            public decimal GewichtVPNetto;
           
            public decimal GewichtVPBrutto;

            public string StatusBearbeiter;

            public int ReferenzBelPosStID;

            /// <summary>
            /// DateTime.MinValue until a status is recorded.
            /// </summary>
            public DateTime StatusDatum;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Paletten-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// Versandeinheite as Long
        /// Eindeutige NVE                
        /// 
        /// PalID as integer
        /// Gleiche PalID kann unter Umständen aber auch unter mehreren NVen stehen. Zusammengehörigkeit auf gleicher PalID
        /// 
        /// BelegJahr as short
        /// Jahr des Beleges
        /// 
        /// HerstellungsDatum as DateTime
        /// Herstellungsdatum
        /// 
        /// FreigabeStatus as enum
        /// 
        /// Nettogewicht as Decimal
        /// Palettengewicht Netto
        /// 
        /// Bruttogewicht as Decimal
        /// Palettengewicht Brutto
        /// 
        /// Sperrgrund as integer
        /// 0 = palette.FreigabeStatus, 1 = Fall2 X.Sperr_kennzeichen
        /// 
        /// Ziellager as integer
        /// Interne Nr des Ziellagerplatzes
        /// 
        /// LagerPlatzID as integer
        /// Interne Nr des Lagerpaltzes --
        /// 
        /// IstAnbruchPalette as bool
        /// Rückwärts kompitabilität
        /// 
        /// IstScanVerarbeitet as bool
        /// Rückwärts kompitabilität
        /// 
        /// IstGeloescht as bool
        /// Rückwärts kompitabilität
        /// 
        /// IstInBestand as bool
        /// 
        /// Aktiv as bool
        /// aktive Palle im Dialog
        /// 
        /// AktuelleInventurBelegID as integer
        /// aktive InventurBelegID
        /// 
        /// ProdAuftragNr as integer
        /// 
        /// IstWebService as Bool
        /// true Anfrage erfolgt über WebService, default ist false
        /// 
        /// Ladungstraeger as char(30)
        /// Ladungstraeger
        /// 
        /// VaterVersandeinheit as long
        /// Versandeinheit des Vaters der Palette aber nicht des Lagers
        /// 
        /// VaterBelegjahr as short
        /// Versandeinheit des Vaterr der Palette aber nicht des Lagers
        /// 
        /// VaterPosIndex a short
        /// Versandeinheit des Vaters der Palette aber nicht des Lagers
        /// 
        /// </remarks>
        public struct PaletteStruct
        {
            /// <summary>
            /// Versandeinheit is the SSCC as a number. Several SSCCs may share one PalID.
            /// </summary>
            public long Versandeinheit;

            public int PalID;

            public short BelegJahr;

            public DateTime HerstellungsDatum;

            public Enumerations.FreigabeStatus FreigabeStatus;

            public decimal Nettogewicht;

            public decimal Bruttogewicht;

            public int Sperrgrund;

            public int Ziellager;

            public bool IstAnbruchPalette;

            public bool IstScanVerarbeitet;

            public bool IstGeloescht;

            public bool IstInBestand;

            public int LagerPlatzID;

            public bool Aktiv;

            public int AktuelleInventurBelegID;

            public int ProdAuftragNr;

            public bool IstWebServiceRequest;

            public string Ladungstraeger;

            /// <summary>
            /// Zero in the Vater fields means no parent pallet in a default instance.
            /// </summary>
            public long VaterVersandeinheit;

            public short VaterBelegjahr;

            public short VaterPosIndex;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Charge mit ihrer Menge
        /// </summary>
        ///  <remarks>
        /// Charge As string
        /// Chargennummer
        /// 
        /// Menge as decimal
        /// Menge der Charge
        ///  </remarks>
        public struct PositionCharge
        {
            public string Charge;
            
            public decimal Menge;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Positions Event Felder
        /// </summary>
        ///  <remarks>
        /// KAP
        ///  </remarks>
        public struct PositionEventsFelder
        {
            public int MerkmalID;

            public decimal IstWert;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Positions Versandeinheit
        /// </summary>
        ///  <remarks>
        /// NVe
        /// Menge
        /// </remarks>
        public struct PositionVE
        {
            public long NVE;

            public decimal Menge;

            public int Lagerplatz;

            public string Kurzbezeichnung;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Rückmeldung-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// ReferenzBelID as int
        /// Referenzbeleg Nummer
        /// 
        /// ReferenzBelPosID as int
        /// Referenzbeleg Position Nummer
        /// 
        /// MdeErfasserStart as char(9)
        /// Mitarbeiter der den Auftrag startet
        /// 
        /// MdeErfasserEnde as char(9)
        /// Mitarbeiter der den Auftrag beendet
        /// 
        /// Typ as short
        /// 0 = Arbeitsplantätigkeit LO, 1 = Anwesenheitsrückmeldung LO, 2 = Stillstand LO, 3 = ResourceRückmeldung, 4 = Maxtreme
        /// 
        /// Arbeitsplatznummer as char(20)
        /// Arbeitsplatznummer des Mitarbeiters
        /// 
        /// Mitarbeiter as char(20)
        /// Mitarbeiternummer
        /// 
        /// IstRuesten as true
        /// Rüsten (Unterscheidung zwischen Rüsten und Fertigung), default false
        /// 
        /// DatumZeitStart as DateTime
        /// Rückmeldungszeit
        /// 
        /// DatumZeitEnde as DateTime
        /// Rückmeldungszeit des Endes
        /// 
        /// PauseStart as DateTime
        /// Pausenzeit
        /// 
        /// PauseEnde as DateTime
        /// Pausenzeit des Endes
        /// 
        /// Menge as Decimal
        /// Produzierte Menge
        /// 
        /// MengeGut as Decimal
        /// Gute produzierte Menge
        /// 
        /// IstEnde as bool
        /// Markierung ob es das Ende der Rückmeldung ist
        /// 
        /// Stillstandnummer as char(20)
        /// Stillstandnummer des Stillstandes
        /// 
        /// RessourceNummer as char(20)
        /// Bei der Fertigung genutzte Ressource
        /// 
        /// </remarks>
        public struct RueckMeldung
        {
            public int ReferenzBelID;

            public int ReferenzBelPosID;

            public string MdeErfasserStart;

            public string MdeErfasserEnde;

            public short Typ;

            public string Arbeitsplatznummer;

            public string Mitarbeiter;

            public bool IstRuesten;

            public DateTime DatumZeitStart;

            public DateTime DatumZeitEnde;

            public DateTime PauseStart;

            public DateTime PauseEnde;

            public decimal Menge;

            public decimal MengeGut;

            public bool IstEnde;

            public string Stillstandnummer;

            public string RessourceNummer;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Seriennummer-Zeile 
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// SN as char
        /// Eindeutige SN
        /// 
        /// Tag as char
        /// Interne Tag Nr. z.B.: 201.001
        /// 
        /// Verfallsdatum as DateTime
        /// Bestehendes SN-MHD
        /// 
        /// Checked as bool
        /// Wenn true wird die SN bei der Verbuchung verarbeitet
        /// </remarks>
        public struct Seriennummer
        {
            public string Sn;

            public string Tag;

            public DateTime Verfallsdatum;

            /// <summary>
            /// Only serial numbers with Checked true take part in the booking.
            /// </summary>
            public bool Checked;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte eines Seriennummern-Wareneinsatzes 
        /// </summary>
        public struct SeriennummernWareneinsatz
        {
            public string MachineID;

            public string Artikelnummer;

            public string Seriennummer;

            public string WEArtikelnummer;

            public string WESeriennummer;

            public string Bemerkungen;

            public DateTime Datum;

            public string Arbeitsplatznummer;

            public int FABelID;

            public string WECharge;

            public decimal WEChargeMenge;
        }

        /// <summary>
        /// Die Struktur kapselt die Werte einer Paletten-Zeile
        /// </summary>
        /// <remarks>
        /// Member:
        /// 
        /// Ve as Long
        /// Versandeinheite der Palette
        /// 
        /// VeVater as Long
        /// Versandeinheite des Vaters der Palette
        /// 
        /// DataRow as DataRow
        /// Datensatz des Stücklistenartikels
        /// 
        /// </remarks>
        public struct VersandVKSollPaletten
        {
            public long Ve;

            public long VeVater;

            /// <summary>
            /// Reference to a DataRow. Copies of this struct share the same row object.
            /// </summary>
            public DataRow DataRow;
        }
        #endregion
    }
}
