/*
 * Represents one pallet on the device, keyed by Mandant, Versandeinheit and Belegjahr, and handles
 * loading, saving, blocking and selection dialogs for it. GetDataSet2Palette fetches the pallet,
 * position, batch and serial rows into one DataSet, either from the publisher through stored
 * procedures or from the local SQL Server CE database. InitPalette(DataSet) then fills the header
 * fields through InitPalette(DataRow) and builds PalettePosList through InitPalettePositionen.
 * Save writes the pallet back with its positions, batches, serials and load carrier, and the
 * blocking and release methods update abaPaletten and abaPalettenSperrgruende. The remaining
 * methods build WinForms list dialogs and cache a few derived answers in nullable fields, which
 * keep their first result.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Collections;

using belnetor.MDE.Shared;
using System.Data.SqlServerCe;
using System.Globalization;
using System.Data.SqlClient;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Holds the header values of one pallet as public fields and its positions in PalettePosList.
    /// Most methods that touch the database or build SQL return early or give an empty result until
    /// one of the InitPalette overloads has set _isInitialize. Database work goes through the
    /// DBManager passed to the constructor. Child pallets created by InitPaletten share that
    /// DBManager, Tools, Mandant and Session with this instance.
    /// </summary>
    public class Palette
    {
        #region Fields

        /// <summary>
        /// Session of the running application. InitPalettePositionen reads the current Beleg's
        /// Belegart from it to decide whether positions with zero or negative MengeBasis are
        /// skipped. InitPaletten passes it on to every child pallet it creates.
        /// </summary>
        private Session _session;
        /// <summary>
        /// Set to true only by the InitPalette overloads that take field values or a PaletteStruct,
        /// so it is also true after InitPalette(DataRow), which ends by calling the struct
        /// overload. Validate, Save, Freigeben, the blocking methods and InitPalettePos all check
        /// it first.
        /// </summary>
        private bool _isInitialize;
        private DBManager _dbManager;
        private Tools _tools;
        /// <summary>
        /// An en-US culture created in the constructor and passed to Tools.DateTime2SQl, so that
        /// HerstellungsDatum is written into the INSERT in Save with a fixed format that does not
        /// depend on the device culture.
        /// </summary>
        private IFormatProvider _dateFormat;

        public short MandantID;
        public long Versandeinheit;
        public int PalID;
        public short BelegJahr;
        public DateTime HerstellungsDatum;
        /// <summary>
        /// Controls which values Save writes for IstFreigegeben, Freigabedatum and FreigegebenVon.
        /// Freigeben and the blocking methods set it only after their database updates have
        /// succeeded.
        /// </summary>
        public Enumerations.FreigabeStatus FreigabeStatus;
        public decimal Nettogewicht;
        public decimal Bruttogewicht;
        /// <summary>
        /// Current blocking reason of the pallet. SetPallSperrgruendeFreigeben reads this field,
        /// not a parameter, to decide which abaPalettenSperrgruende row it releases, so the field
        /// must still hold the old reason while Freigeben runs.
        /// </summary>
        public int Sperrgrund;
        public int ZielLagerplatzID;
        public bool IstAnbruchPalette;
        public bool IstScanVerarbeitet;
        public bool IstGeloescht;
        public bool IstInBestand;
        public int LagerPlatzID;
        public string StatusBearbeiter;
        public System.DateTime StatusDatum;
        public bool Aktiv;
        public int AktuelleInventurBelegID;
        /// <summary>
        /// InitPalette(DataRow) sets this to true whenever the source row has a column named
        /// IstWebServiceRequest, whatever that column holds. The local CE query in
        /// GetDataSet2PaletteFromCE does not select that column, so pallets loaded locally end with
        /// false.
        /// </summary>
        public bool IstWebServiceRequest;

        public int ProdAuftragNr;

        public String Ladungstraeger;

        /// <summary>
        /// The three Vater fields are filled only by InitPalette(PaletteStruct). The value-list
        /// overload of InitPalette leaves them as they were.
        /// </summary>
        public long VaterVersandeinheit;
        public short VaterBelegjahr;
        public short VaterPosIndex;

        /// <summary>
        /// Becomes true only through ReadPaletteFromDB2 after a successful load. Freigeben and
        /// SperrgrungSetzen (both local overloads) refuse to run and show message 5113 while it is
        /// false.
        /// </summary>
        public bool ExistPaletteInDatenbank;

        public List<Structurs.PositionCharge> SelectedChargen;

        /// <summary>
        /// Positions of the pallet in load order. Dialog list items are added in this order, so a
        /// selected list index equals the index into this list. IstMischpalette and
        /// IstAllePalletePositionenMengeNull cache their result, so they do not see positions added
        /// or removed after their first call.
        /// </summary>
        public List<PalettePos> PalettePosList = null;

        /// <summary>
        /// Result table behind the oldest-expiry dialogs. List item i is built from row i of this
        /// table, and setSelectedDialogBestandLager reads the storage place of the selected item
        /// back from that same row index.
        /// </summary>
        private DataTable _dtAltestesVerfalsdatum = null;

        private Mandant _mandant = null;
        /// <summary>
        /// Storage place picked in the last stock or batch dialog. The value -1 means no place was
        /// picked, either because the dialog was not confirmed or because no row was selected.
        /// </summary>
        private int _selectedDialogBestandLager = -1;
        /// <summary>
        /// Cache for GetMengeBasisGescannt. The sum is computed on the first call and returned
        /// unchanged afterwards. SetMengeBasisGescannt does not reset this cache.
        /// </summary>
        private decimal? _mengeBasisGescannt = null;

        /// <summary>
        /// Scanned-position table taken from the loaded DataSet by SetMengeBasisGescannt. When it
        /// is null, GetMengeBasisGescannt queries the publisher instead.
        /// </summary>
        private DataTable _abaTmpMDEGescanntePositionen = null;
        /// <summary>
        /// Cache for IstAllePalletePositionenMengeNull, filled on the first call and never reset by
        /// the methods that change PalettePosList.
        /// </summary>
        private bool? _istAllePalletePositionenMengeNull = null;

        /// <summary>
        /// Cache for IstMischpalette, filled on the first call and never reset by InitPalettePos or
        /// DeletePalettePosition.
        /// </summary>
        private bool? _istMischpalette = null;

        /// <summary>
        /// Load carrier of the pallet, created in the constructor with a back reference to this
        /// instance. Save writes it only when its own IsInitialize is true.
        /// </summary>
        public PaletteLadungstraeger Paletteladungstraeger;

        #endregion Fields

        #region Constructor
        /// <summary>
        /// Builds an empty, uninitialized pallet for the Mandant. MandantID is copied from the
        /// Mandant object, and PalettePosList starts empty. The pallet stays unusable for Save and
        /// the SQL methods until an InitPalette overload runs.
        /// </summary>
        public Palette(Mandant mandant, DBManager dbManager, Tools tools, Session session)
        {
            _mandant = mandant;
            _dbManager = dbManager;
            _tools = tools;
            this._session = session;
            MandantID = _mandant.MandantID;
            PalettePosList = new List<PalettePos>();
            _dateFormat = new CultureInfo("en-US", true);
            ExistPaletteInDatenbank = false;

            // Ladungsträgerobjekt erstellen
            this.Paletteladungstraeger = new PaletteLadungstraeger(this._dbManager, this, this.MandantID);
        }
        #endregion Constructor

        #region Properties

        public bool IsInitialize
        {
            get { return _isInitialize; }
        }

        /// <summary>
        /// Finds the master position by scanning PalettePosList for the first entry whose
        /// ReferenzStID is 0. If there is none, including when the list is empty, it returns a new
        /// PalettePos that is not added to the list. Each such call creates a fresh object, so any
        /// change made to that returned object is not kept.
        /// </summary>
        public PalettePos MasterPosition
        {
            get
            {
                PalettePos PalettenPos = null;
                //return PalettPos des Masterartikels
                bool MasterExist = false;
                for (int Index = 0; Index < PalettePosList.Count; Index++)
                {
                    PalettenPos = PalettePosList[Index];
                    if (PalettenPos.ReferenzStID == 0)
                    {
                        MasterExist = true;
                        break;
                    }
                }
                if (!MasterExist)
                {
                    PalettenPos = new PalettePos(_dbManager, _tools, MandantID, BelegJahr);
                }
                return PalettenPos;
            }
        }

        /// <summary>
        /// Storage place ID picked in the last dialog that stores one, or -1 if none was picked.
        /// </summary>
        public int SelectedDialogBestandLager
        {
            get { return _selectedDialogBestandLager; }
        }

        #endregion Properties

        #region InitMethods
        #region helper methods

        /// <summary>
        /// Copies the given values into the fields, marks the pallet as initialized and returns
        /// this instance so calls can be chained. The Vater fields are not touched, and the method
        /// reads nothing from the database.
        /// </summary>
        public Palette InitPalette(long versandeinheit, int palID, short belegJahr, DateTime herstellungsDatum, Enumerations.FreigabeStatus freigabeStatus, decimal nettogewicht, decimal bruttogewicht, int sperrgrund, int ziellager, bool istAnbruchPalette, bool istScanVerarbeitet, bool istGeloescht, bool istInBestand, int lagerPlatzID, string statusBearbeiter, DateTime statusDatum, bool aktiv, int aktuelleInventurBelegID, int prodAuftragNr, bool istWebServiceRequest, String ladungstraeger)
        {
            this.Versandeinheit = versandeinheit;
            this.PalID = palID;
            this.BelegJahr = belegJahr;
            this.HerstellungsDatum = herstellungsDatum;
            this.FreigabeStatus = freigabeStatus;
            this.Nettogewicht = nettogewicht;
            this.Bruttogewicht = bruttogewicht;
            this.Sperrgrund = sperrgrund;
            this.ZielLagerplatzID = ziellager;
            this.IstAnbruchPalette = istAnbruchPalette;
            this.IstScanVerarbeitet = istScanVerarbeitet;
            this.IstGeloescht = istGeloescht;
            this.IstInBestand = istInBestand;
            this.LagerPlatzID = lagerPlatzID;
            this.StatusBearbeiter = statusBearbeiter;
            this.StatusDatum = statusDatum;
            this.Aktiv = aktiv;
            this.AktuelleInventurBelegID = aktuelleInventurBelegID;
            this.ProdAuftragNr = prodAuftragNr;
            this.Ladungstraeger = ladungstraeger;
            this.IstWebServiceRequest = istWebServiceRequest;

            _isInitialize = true;
            return this;
        }

        /// <summary>
        /// Copies a PaletteStruct into the fields, including the three Vater fields, and marks the
        /// pallet as initialized. StatusBearbeiter and StatusDatum are not taken from the struct
        /// and keep their previous values.
        /// </summary>
        public Palette InitPalette(Structurs.PaletteStruct PalStr)
        {
            this.Versandeinheit = PalStr.Versandeinheit;
            this.PalID = PalStr.PalID;
            this.BelegJahr = PalStr.BelegJahr;
            this.HerstellungsDatum = PalStr.HerstellungsDatum;
            this.FreigabeStatus = PalStr.FreigabeStatus;
            this.Nettogewicht = PalStr.Nettogewicht;
            this.Bruttogewicht = PalStr.Bruttogewicht;
            this.Sperrgrund = PalStr.Sperrgrund;
            this.ZielLagerplatzID = PalStr.Ziellager;
            this.IstAnbruchPalette = PalStr.IstAnbruchPalette;
            this.IstScanVerarbeitet = PalStr.IstScanVerarbeitet;
            this.IstGeloescht = PalStr.IstGeloescht;
            this.IstInBestand = PalStr.IstInBestand;
            this.LagerPlatzID = PalStr.LagerPlatzID;
            this.Aktiv = PalStr.Aktiv;
            this.AktuelleInventurBelegID = PalStr.AktuelleInventurBelegID;
            this.ProdAuftragNr = PalStr.ProdAuftragNr;
            this.IstWebServiceRequest = PalStr.IstWebServiceRequest;
            this.Ladungstraeger = PalStr.Ladungstraeger;
            this.VaterVersandeinheit = PalStr.VaterVersandeinheit;
            this.VaterBelegjahr = PalStr.VaterBelegjahr;
            this.VaterPosIndex = PalStr.VaterPosIndex;


            _isInitialize = true;
            return this;
        }

        /// <summary>
        /// 2016-03-08 neue Version mit anderer DataSet-Struktur
        /// </summary>
        public void ReadPaletteFromDB2(long NVE, short Belegjahr)
        {
            // When the table of pallets comes back empty, CheckPaletteDataset rejects the DataSet
            // and the pallet stays uninitialized, so ExistPaletteInDatenbank also stays false.
            DataSet DsPal = GetDataSet2Palette(Belegjahr, NVE);
            if (DsPal == null)
            {
                return;
            }
            this.InitPalette(DsPal);
            if (this._isInitialize)
            {
                ExistPaletteInDatenbank = true;
            }
        }

        /// <summary>
        /// Fills this pallet from a DataSet in the layout built by GetDataSet2Palette. A null
        /// DataSet, or one that fails CheckPaletteDataset, leaves the instance unchanged. When
        /// several pallet rows are present, the user picks one of them. Positions are appended to
        /// PalettePosList and the list is not cleared first, so calling this method twice
        /// duplicates the positions.
        /// </summary>
        public void InitPalette(DataSet dsPalette)
        {
            if (dsPalette == null)
            {
                return;
            }
            if (!CheckPaletteDataset(dsPalette))
            {
                return;
            }

            DataTable dtPaletten = dsPalette.Tables["abaPaletten"];
            DataRow drPalette;
            int SelectedIndex = 0;
            short Belegjahr;
            long Versandeinheit;
            // Several pallet rows share the scanned number, for example the same Versandeinheit in
            // two Belegjahre. The list dialog shows the rows in table order, so its selected index
            // addresses dtPaletten.Rows directly.
            if (dtPaletten.Rows.Count >= 2)
            {
                if (OpenPalettenDialog(dsPalette, out Belegjahr, out Versandeinheit, out SelectedIndex) == DialogResult.Cancel)
                {
                    // On cancel, the message names the first row's Versandeinheit and the pallet
                    // stays uninitialized. With a single row, SelectedIndex keeps its start value
                    // of 0.
                    Versandeinheit = (long)dtPaletten.Rows[0]["Versandeinheit"];
                    Messages.ZeigeMeldung(5018, Versandeinheit.ToString());
                    return;
                }
            }
            try
            {
                // The header must be set before InitPalettePositionen, because new positions are
                // constructed with this.MandantID and this.BelegJahr.
                drPalette = dtPaletten.Rows[SelectedIndex];
                this.InitPalette(drPalette);
                InitPalettePositionen(drPalette, dsPalette);
            }
            catch (Exception exc)
            {
                string Zeile;
                // InitPalette(DataRow) and InitPalettePositionen throw exceptions that carry an
                // inner exception. Their text is passed on unchanged, so a message is not wrapped
                // with a second function name.
                if (exc.InnerException != null)
                {
                    Zeile = exc.Message;
                }
                else
                {
                    Zeile = "Initalisierung der Palette fehlgeschlagen!";
                    Zeile = Zeile + "\nFunktion \n'InitPalette(DataSet)' - " + exc.Message;
                    Zeile = Tools.ChangeKHKSeparotorSymbol(Zeile);
                }
                throw (new Exception(Zeile));
            }
            finally
            {
                drPalette = null;
            }
        }

        /// <summary>
        /// Builds one new Palette for each row in abaPaletten. Each one gets its header, its
        /// positions and the scanned-position table from the same DataSet, while this instance
        /// itself is not changed. Only pallets that end up initialized are returned. Any exception
        /// aborts the whole list and is rethrown with a message.
        /// </summary>
        public List<Palette> InitPaletten(DataSet dsPaletten)
        {
            DataTable dtPaletten;
            DataRow drPalette;
            List<Palette> Palettenliste = new List<Palette>();

            if (dsPaletten == null)
            {
                return Palettenliste;
            }
            if (!CheckPaletteDataset(dsPaletten))
            {
                return Palettenliste;
            }

            dtPaletten = dsPaletten.Tables["abaPaletten"];
            try
            {
                if (dtPaletten.Rows.Count > 0)
                {
                    for (int i = 0; i < dtPaletten.Rows.Count; i++)
                    {
                        drPalette = dtPaletten.Rows[i];
                        // Each child shares the DBManager, Tools, Mandant and Session of this
                        // instance. InitPalettePositionen filters the shared position table by the
                        // row's key, so each child receives only its own positions.
                        Palette TmpPal = new Palette(this._mandant, this._dbManager, this._tools, this._session);
                        TmpPal.InitPalette(drPalette);
                        TmpPal.InitPalettePositionen(drPalette, dsPaletten);
                        TmpPal.SetMengeBasisGescannt(dsPaletten);
                        if (TmpPal.IsInitialize)
                        {
                            Palettenliste.Add(TmpPal);
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                string Zeile;
                if (exc.InnerException != null)
                {
                    Zeile = exc.Message;
                }
                else
                {
                    Zeile = "Initalisierung der Palette fehlgeschlagen!";
                    Zeile = Zeile + "\nFunktion \n'InitPaletten(DataSet)' - " + exc.Message;
                    Zeile = Tools.ChangeKHKSeparotorSymbol(Zeile);
                }
                throw (new Exception(Zeile));
            }
            finally
            {
                drPalette = null;
            }
            return Palettenliste;
        }

        /// <summary>
        /// Returns null without adding anything while the pallet is uninitialized. Otherwise it
        /// creates a position, fills it from the arguments and appends it to PalettePosList. The
        /// PalettePos constructor receives this.BelegJahr, while the belegJahr argument goes into
        /// the position's own InitPalettePos.
        /// </summary>
        public PalettePos InitPalettePos(long versandeinheit, short belegJahr, int stID, int referenzStID, short stuecklistenTyp, bool steucklistenAndruck, string artikelnummer, int auspraegungID, string bezeichnung1, string bezeichnung2, decimal menge, decimal mengeHandelseinheit, decimal mengeVerbrauchereinheiten, string mengeneinheit, string mEHandelseinheit, string mEVerbrauchereinheiten, string referenzArtikelnummer, decimal nettogewicht, decimal bruttogewicht, decimal taragewicht, string eANHandelseinheitIndustrie, string eANHandelseinheit, string eANVerbrauchereinheit, int anzahlIEKartonProLage, int anzahlLagen, string langtext, decimal ursprungsMenge, string ursprungsME, long ursprungsVersandeinheit, short ursprungsBelegJahr, short mengeArt, decimal mengeBasis, string mengeBasisEinheit, short mengeBasisNKS, decimal mengeVKUmrechnung, string mengeVKEinheit, short mengeVKNKS, decimal mengeEKUmrechnung, string mengeEKEinheit, short mengeEKNKS, decimal mengeLagerUmrechnung, string mengeLagerEinheit, short mengeLagerNKS, decimal mengeVPUmrechnung, string mengeVPEinheit, short mengeVPNKS, short mengeartHandelseinheit, decimal mengeHandelseinheitUmrechnung, short mengeartVerbrauchereinheit, double mengeVerbrauchereinheitUmrechnung, decimal gewichtBasisNetto, decimal gewichtBasisBrutto, decimal gewichtLMENetto, decimal gewichtLMEBrutto, decimal gewichtVKNetto, decimal gewichtVKBrutto, decimal gewichtVPNetto, decimal gewichtVPBrutto, string statusBearbeiter, int referenzBelPosStID, DateTime statusDatum)
        {
            if (!_isInitialize)
            {
                return null;
            }

            PalettePos Pospalettking = new PalettePos(_dbManager, _tools, MandantID, this.BelegJahr);
            Pospalettking.InitPalettePos(versandeinheit, belegJahr, stID, referenzStID, stuecklistenTyp, steucklistenAndruck, artikelnummer, auspraegungID, bezeichnung1, bezeichnung2, menge, mengeHandelseinheit, mengeVerbrauchereinheiten, mengeneinheit, mEHandelseinheit, mEVerbrauchereinheiten, referenzArtikelnummer, nettogewicht, bruttogewicht, taragewicht, eANHandelseinheitIndustrie, eANHandelseinheit, eANVerbrauchereinheit, anzahlIEKartonProLage, anzahlLagen, ursprungsMenge, ursprungsME, ursprungsVersandeinheit, ursprungsBelegJahr, mengeArt, mengeBasis, mengeBasisEinheit, mengeBasisNKS, mengeVKUmrechnung, mengeVKEinheit, mengeVKNKS, mengeEKUmrechnung, mengeEKEinheit, mengeEKNKS, mengeLagerUmrechnung, mengeLagerEinheit, mengeLagerNKS, mengeVPUmrechnung, mengeVPEinheit, mengeVPNKS, mengeartHandelseinheit, mengeHandelseinheitUmrechnung, mengeartVerbrauchereinheit, mengeVerbrauchereinheitUmrechnung, gewichtBasisNetto, gewichtBasisBrutto, gewichtLMENetto, gewichtLMEBrutto, gewichtVKNetto, gewichtVKBrutto, gewichtVPNetto, gewichtVPBrutto, statusBearbeiter, referenzBelPosStID, statusDatum);
            PalettePosList.Add(Pospalettking);
            return Pospalettking;
        }

        /// <summary>
        /// Removes the position at Index. List.RemoveAt throws ArgumentOutOfRangeException for an
        /// index outside the list. The cached answers of IstMischpalette and
        /// IstAllePalletePositionenMengeNull are not updated.
        /// </summary>
        public void DeletePalettePosition(int Index)
        {
            PalettePosList.RemoveAt(Index);
        }
        #endregion helper methods

        #region save data methods
        /// <summary>
        /// Inserts the pallet row, then each position with its non-empty batches and serial
        /// numbers, then the load carrier. When t is null, the method opens, commits and disposes
        /// its own transaction on the local connection. When a transaction is passed in, the caller
        /// keeps ownership and must commit it. An uninitialized pallet returns before anything is
        /// written.
        /// </summary>
        public void Save(SqlCeTransaction t)
        {
            int Result = 0;
            // True means the caller supplied the transaction and therefore owns it. It becomes
            // false only when Save opens its own transaction.
            bool Externerror = true;
            StringBuilder StrBuilder = new StringBuilder();
            if (!IsInitialize)
            {
                return;
            }
            SqlCeConnection conn;
            if (t == null)
            {
                Externerror = false;
                conn = _dbManager.LokaleVerbindung;
                t = conn.BeginTransaction();
            }
            StrBuilder.Append("INSERT INTO abaPaletten");
            StrBuilder.Append("(Mandant,Versandeinheit,PalID,Belegjahr,HerstellungsDatum,IstFreigegeben,Freigabedatum,FreigegebenVon,FreigabeStatus,Nettogewicht");
            StrBuilder.Append(",Bruttogewicht,Sperrgrund,ZielLagerPlatzID,IstAnbruchPalette,IstScanVerarbeitet,IstGeloescht,IstInBestand,LagerPlatzID");
            StrBuilder.Append(",StatusBearbeiter,StatusDatum,Aktiv,IstMdeRequest,AktuelleInventurBelegID)");
            StrBuilder.Append("VALUES (");
            StrBuilder.Append(MandantID.ToString());
            StrBuilder.Append("," + Versandeinheit.ToString());
            StrBuilder.Append("," + PalID.ToString());
            StrBuilder.Append("," + BelegJahr.ToString());
            // The date goes through Tools.DateTime2SQl with the fixed en-US format, so it does not
            // depend on the device culture.
            StrBuilder.Append("," + Tools.DateTime2SQl(HerstellungsDatum, "G", _dateFormat, true));
            // Fills the three columns IstFreigegeben, Freigabedatum and FreigegebenVon from the
            // status. Gesperrt writes 0, NULL, NULL. Ungeprueft writes NULL three times.
            // Freigegeben and Sonderfreigabe write -1, the current server time and 'MDE'.
            switch (this.FreigabeStatus)
            {
                case Enumerations.FreigabeStatus.Gesperrt:
                    StrBuilder.Append(", 0");
                    StrBuilder.Append(", NULL");
                    StrBuilder.Append(", NULL");
                    break;
                case Enumerations.FreigabeStatus.Ungeprueft:
                    StrBuilder.Append(", NULL");
                    StrBuilder.Append(", NULL");
                    StrBuilder.Append(", NULL");
                    break;
                case Enumerations.FreigabeStatus.Freigegeben:
                case Enumerations.FreigabeStatus.Sonderfreigabe:
                    StrBuilder.Append(", -1");
                    StrBuilder.Append(", GetDate()");
                    StrBuilder.Append(", 'MDE'");
                    break;
            }
            // The enum's numeric value is also stored in the FreigabeStatus column, so
            // InitPalette(DataRow) can cast it back to the enum when the pallet is loaded again.
            StrBuilder.Append("," + Convert.ToInt32(FreigabeStatus));
            StrBuilder.Append("," + Tools.Decimal2SqlString(Nettogewicht.ToString()));
            StrBuilder.Append("," + Tools.Decimal2SqlString(Bruttogewicht.ToString()));
            StrBuilder.Append("," + Sperrgrund.ToString());
            StrBuilder.Append("," + ZielLagerplatzID.ToString());
            // Flags are converted with Tools.BoolToKHKbool. The literal SQL elsewhere in this
            // class compares such flags with -1 and 0.
            StrBuilder.Append("," + Tools.BoolToKHKbool(this.IstAnbruchPalette));
            StrBuilder.Append("," + Tools.BoolToKHKbool(this.IstScanVerarbeitet));
            StrBuilder.Append("," + Tools.BoolToKHKbool(this.IstGeloescht));
            StrBuilder.Append("," + Tools.BoolToKHKbool(this.IstInBestand));
            StrBuilder.Append("," + LagerPlatzID.ToString());
            StrBuilder.Append("," + Tools.Str2Sql(StatusBearbeiter, true));
            // StatusDatum is written as the database time at insert, not taken from the
            // StatusDatum field. The IstMdeRequest column that follows is always written as 0.
            StrBuilder.Append(",GETDATE()");
            StrBuilder.Append("," + Tools.BoolToKHKbool(this.Aktiv));
            StrBuilder.Append(",0");
            // An inventory document ID of 0 is stored as NULL rather than 0.
            StrBuilder.Append(AktuelleInventurBelegID != 0 ? "," + AktuelleInventurBelegID.ToString() : ",NULL");
            StrBuilder.Append(")");
            string SqlPublisher = string.Empty;
            // In online mode the INSERT is wrapped in IF NOT EXISTS on Mandant, Versandeinheit and
            // Belegjahr, so a pallet row that already exists is left as it is instead of being
            // inserted a second time.
            if (this._dbManager.Konfiguration.Settings.Online)
            {
                SqlPublisher = " IF NOT EXISTS(SELECT Versandeinheit FROM abaPaletten WHERE  Mandant =  " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString() + " AND Belegjahr = " + BelegJahr.ToString() + " ) BEGIN " + StrBuilder.ToString() + " END ";
            }
            else { SqlPublisher = StrBuilder.ToString(); }
            Result = _dbManager.ExecuteNonQuery(SqlPublisher, t);
            // A result of -1 is only logged. Saving continues with the positions and the commit
            // still happens.
            if (Result == -1)
            {
                Log.AddLine("--Palette.Save - Error");
            }
            // A palette without positions returns here before the load carrier is saved. If it
            // owns the transaction, it commits it first.
            if (PalettePosList.Count == 0)
            {
                if (!Externerror)
                {
                    t.Commit();
                    t.Dispose();
                }
                return;
            }
            // Each position is saved inside the same transaction. Batches with an empty Charge and
            // serial entries with an empty Seriennummer are skipped.
            for (int i = 0; i < this.PalettePosList.Count; i++)
            {
                PalettePos PalPos = PalettePosList[i];
                PalPos.Save(t);
                if (PalPos.ChargeList.Count > 0)
                {
                    for (int c = 0; c < PalPos.ChargeList.Count; c++)
                    {
                        PalettePosCharge PalPosCh;
                        PalPosCh = PalPos.ChargeList[c];
                        if (PalPosCh.Charge != string.Empty)
                        {
                            PalPosCh.Save(t);
                        }
                    }
                }
                if (PalPos.SerienNrList.Count > 0)
                {
                    for (int s = 0; s < PalPos.SerienNrList.Count; s++)
                    {
                        PalettePosSerienNr PalPosSN;
                        PalPosSN = PalPos.SerienNrList[s];
                        if (PalPosSN.Seriennummer != string.Empty)
                        {
                            PalPosSN.Save(t);
                        }
                    }
                }
            }

            // The load carrier is written only when it was initialized, and it uses the same
            // transaction as the rest of the save.
            if (this.Paletteladungstraeger.IsInitialize)
            {
                this.Paletteladungstraeger.Save(t, null);
            }

            // Commits only a transaction that Save opened itself; a caller's transaction is left
            // open for the caller.
            if (!Externerror)
            {
                t.Commit();
                t.Dispose();
            }
        }
        #endregion save data methods

        #region data access methods
        /// <summary>
        /// Returns the position at Index, or null when Index is equal to or greater than the count.
        /// A negative Index passes the check and makes the list indexer throw.
        /// </summary>
        public PalettePos PalettePosition(int Index)
        {
            if (Index < PalettePosList.Count)
            {
                return PalettePosList[Index];
            }
            return null;
        }

        /// <summary>
        /// Decides whether the pallet holds more than one article line, caching the answer on first
        /// use. Zero or one position gives false. With several positions the method counts those
        /// with Menge &gt; 0. For example, Mengen 5, 0 and -2 give one positive entry and false.
        /// Mengen 4 and 7 give two positive entries and true. Mengen 0 and 0 give no positive entry
        /// and two others, which also gives true.
        /// </summary>
        public bool IstMischpalette()
        {
            bool _accept = false;
            Int16 positionMengePos = 0;
            Int16 positionMengeNeg = 0;

            if (_istMischpalette.HasValue)
            {
                return _istMischpalette.Value;
            }

            if (this.PalettePosList.Count == 1)
            {
                _accept = false;
            }
            else if (this.PalettePosList.Count > 1)
            {
                for (int i = 0; i < this.PalettePosList.Count; i++)
                {
                    PalettePos ch = this.PalettePosList[i];

                    if (ch.Menge > 0)
                    {
                        positionMengePos++;
                    }
                    else
                    {
                        positionMengeNeg++;
                    }

                }
                if (positionMengePos == 1)
                {
                    _accept = false;
                }
                else if (positionMengePos > 1)
                {
                    _accept = true;
                }
                else if (positionMengePos == 0 && positionMengeNeg > 1)
                {
                    _accept = true;
                }
            }
            else
            {
                _accept = false;
            }

            _istMischpalette = _accept;

            return _accept;
        }

        /// <summary>
        /// Despite its name, this returns true when at least one position has Menge &gt; 0. It
        /// returns false for an empty list or when every Menge is 0 or negative. The first answer
        /// is cached.
        /// </summary>
        public bool IstAllePalletePositionenMengeNull()
        {
            bool _accept = false;

            if (_istAllePalletePositionenMengeNull.HasValue)
            {
                return _istAllePalletePositionenMengeNull.Value;
            }

            for (int i = 0; i < this.PalettePosList.Count; i++)
            {
                PalettePos ch = this.PalettePosList[i];
                if (ch.Menge > 0)
                {
                    _accept = true;
                }
            }

            _istAllePalletePositionenMengeNull = _accept;

            return _accept;
        }

        /// <summary>
        /// True when the master position's Artikelnummer is the empty string. Without a master
        /// position, the result depends on the Artikelnummer of the freshly constructed PalettePos
        /// that MasterPosition returns.
        /// </summary>
        public bool IsPaletteOhnePosition()
        {
            bool accept = true;
            if (this.MasterPosition.Artikelnummer != "")
            {
                accept = false;
            }
            return accept;
        }

        /// <summary>
        /// Sums Menge over all positions and returns 0 for an empty list. GetMengeHandelseinheit,
        /// GetMengeBasis and GetMengeVerbrauchereinheiten below work the same way on their own
        /// quantity field.
        /// </summary>
        public decimal GetMenge()
        {
            decimal result = 0;
            PalettePos paletteStPos;
            for (int i = 0; i < PalettePosList.Count; i++)
            {
                paletteStPos = PalettePosList[i];
                result += paletteStPos.Menge;
            }
            return result;
        }

        public decimal GetMengeHandelseinheit()
        {
            decimal result = 0;
            PalettePos paletteStPos;
            for (int i = 0; i < PalettePosList.Count; i++)
            {
                paletteStPos = PalettePosList[i];
                result += paletteStPos.MengeHandelseinheit;

            }
            return result;
        }

        /// <summary>
        /// Converts a base quantity into trade units with the master position's factor and rounds
        /// to its number of decimal places. Decimal.Round rounds half to even, so with factor 12
        /// and 0 decimals, 120 gives 10, 125 gives 10 and 126 (10.5) gives 10. A base quantity of 0
        /// or a factor of 0 returns 0.
        /// </summary>
        public decimal GetMengeHandelseinheit(Decimal mengeBasis)
        {
            Decimal result = 0;
            Decimal umrechnung = 0;

            if (mengeBasis == 0)
            {
                return 0;
            }
            umrechnung = MasterPosition.MengeHandelseinheitUmrechnung;

            if (umrechnung != 0)
            {
                if (umrechnung == 0) { umrechnung = 1; }

                result = mengeBasis / umrechnung;
                result = Decimal.Round(result, MasterPosition.MengeHandelseinheitNks);
            }

            return result;
        }

        public Decimal GetMengeBasis()
        {
            Decimal result = 0;
            PalettePos paletteStPos;
            for (int i = 0; i < this.PalettePosList.Count; i++)
            {
                paletteStPos = this.PalettePosList[i];
                result += paletteStPos.MengeBasis;

            }
            return result;
        }

        public Decimal GetMengeVerbrauchereinheiten()
        {
            Decimal result = 0;
            PalettePos paletteStPos;
            for (int i = 0; i < this.PalettePosList.Count; i++)
            {
                paletteStPos = this.PalettePosList[i];
                result += paletteStPos.MengeVerbrauchereinheiten;
            }
            return result;
        }

        /// <summary>
        /// Takes the scanned-position table from the DataSet, or stores null if the DataSet has no
        /// such table, which makes GetMengeBasisGescannt fall back to a publisher query. The
        /// DataSet must not be null. An already cached sum is not reset.
        /// </summary>
        public void SetMengeBasisGescannt(DataSet ds)
        {
            this._abaTmpMDEGescanntePositionen = null;
            if (!ds.Tables.Contains("abaTmpMDEGescanntePositionen"))
            {
                return;
            }

            this._abaTmpMDEGescanntePositionen = ds.Tables["abaTmpMDEGescanntePositionen"];
        }

        /// <summary>
        /// Summe der schon gescannten Mengen der Palette
        /// </summary>
        public decimal GetMengeBasisGescannt(long mdeBelID, string mdeBelegKennzeichen, short bestandswirkung, short istLagerUmbuchung)
        {
            // Once computed, the cached sum is returned, whatever arguments later calls pass.
            if (this._mengeBasisGescannt.HasValue)
            {
                return this._mengeBasisGescannt.Value;
            }

            decimal MengeBasisGesamtGescannt = 0;


            if (this._abaTmpMDEGescanntePositionen != null)
            {
                // Local path: sums MengeBasis of the rows that match this pallet's Versandeinheit
                // and BelegJahr. The key test reads Rows[i] while the quantity is read from
                // DefaultView[i], which assumes the default view has the same order as the table.
                // This branch does not filter on Bestandswirkung or IstLagerUmbuchung.
                for (int i = 0; i < this._abaTmpMDEGescanntePositionen.Rows.Count; i++)
                {
                    if ((long)this._abaTmpMDEGescanntePositionen.Rows[i]["Versandeinheit"] == this.Versandeinheit && (Int16)this._abaTmpMDEGescanntePositionen.Rows[i]["BelegJahr"] == this.BelegJahr)
                    {
                        MengeBasisGesamtGescannt = MengeBasisGesamtGescannt + (decimal)this._abaTmpMDEGescanntePositionen.DefaultView[i]["MengeBasis"];
                    }
                }
            }
            else
            {
                // Publisher path: sums the scanned base quantity for this pallet, counting only
                // rows with Bestandswirkung = -1 or IstLagerUmbuchung = -1. A NULL sum, which SUM
                // returns when no row matches, becomes 0.
                string SQL;
                SQL = "SELECT SUM(MengeBasis) AS MengeBasis FROM abaTmpMDEGescanntePositionen WHERE Versandeinheit = " + Versandeinheit.ToString();
                SQL = SQL + " AND BelegJahr = " + BelegJahr.ToString() + " AND Mandant = " + MandantID.ToString();
                SQL = SQL + " AND (Bestandswirkung = -1 OR IstLagerUmbuchung = -1)";
                DataTable DtGescannt = this._dbManager.GetDataTableFromPublisher(SQL, "abaTmpMDEGescanntePositionen");
                if (DtGescannt != null && DtGescannt.Rows.Count > 0)
                {
                    MengeBasisGesamtGescannt = DtGescannt.Rows[0].IsNull("MengeBasis") ? 0 : (decimal)DtGescannt.Rows[0]["MengeBasis"];
                }
            }

            this._mengeBasisGescannt = MengeBasisGesamtGescannt;

            return MengeBasisGesamtGescannt;
        }

        /// <summary>
        /// Returns the name of the current blocking reason, but only for an initialized pallet
        /// whose status is Gesperrt. Otherwise it returns an empty string. The query takes active
        /// blocking rows for the pallet and this Sperrgrund ordered by GesperrtDatum, so the oldest
        /// row's name is used. Without a match the result is empty.
        /// </summary>
        public string GetSpergrundBezeichnung()
        {
            string strSql;
            string Bezeichnung = string.Empty;
            string Text = string.Empty;
            if (!_isInitialize)
            {
                return "";
            }

            if (FreigabeStatus != Enumerations.FreigabeStatus.Gesperrt)
            {
                return "";
            }
            strSql = "SELECT Bezeichnung FROM abaPalettenSperrgruende WHERE Mandant = " + MandantID.ToString();
            strSql = strSql + " AND Versandeinheit = " + Versandeinheit.ToString();
            strSql = strSql + " AND Belegjahr = " + BelegJahr.ToString();
            strSql = strSql + " AND Sperrgrund = " + Sperrgrund.ToString();
            strSql = strSql + " AND IstGesperrt = -1";
            strSql = strSql + " ORDER BY GesperrtDatum";
            DataTable dtSperg = _dbManager.GetDataTable(strSql, "abaPalettenSperrgruende");
            if (dtSperg != null && dtSperg.Rows.Count > 0)
            {
                Bezeichnung = dtSperg.Rows[0].IsNull("Bezeichnung") ? string.Empty : (string)dtSperg.Rows[0]["Bezeichnung"];
                dtSperg.Dispose();
                dtSperg = null;
            }
            return Bezeichnung;
        }

        /// <summary>
        /// Lädt die Liefertermin & KHK-Gruppen-Bezeichnung
        /// auf grund einer VE die Vk-Vorgang
        /// wird  der Beleg ueber abaPalette.PpsVkVerursacherBelPosID abgefragt 
        /// </summary>
        public void GetVersandartBezeichnungByBelPosIdVk(out String khkGruppenBezeichnung, out String liefertermin)
        {
            // Both outputs start empty and stay empty when the join returns no row.
            khkGruppenBezeichnung = string.Empty;
            liefertermin = string.Empty;

            String SqlStr = string.Empty;

            SqlStr = "SELECT     KHKVKBelegePositionen.BelPosID, KHKVKBelegePositionen.Liefertermin, KHKGruppen.Typ, KHKGruppen.Bezeichnung";
            SqlStr = SqlStr + "  FROM         KHKVKBelegePositionen    INNER JOIN KHKVKBelege     ";
            SqlStr = SqlStr + " ON (KHKVKBelegePositionen.BelID = KHKVKBelege.BelID AND KHKVKBelegePositionen.Mandant = KHKVKBelege.Mandant)  ";
            SqlStr = SqlStr + " INNER JOIN KHKGruppen     ";
            SqlStr = SqlStr + "ON (KHKVKBelegePositionen.Mandant = KHKGruppen.Mandant AND KHKVKBelege.Versand = KHKGruppen.Gruppe)";
            SqlStr = SqlStr + " INNER JOIN abaPaletten     ";
            SqlStr = SqlStr + " ON (abaPaletten.PpsVkVerursacherBelPosID = KHKVKBelegePositionen.BelPosID AND abaPaletten.Mandant = KHKVKBelegePositionen.Mandant) ";
            SqlStr = SqlStr + " WHERE	 KHKGruppen.Typ = '40008'";
            SqlStr = SqlStr + " AND abaPaletten.Mandant = " + MandantID.ToString();
            SqlStr = SqlStr + " AND abaPaletten.Versandeinheit = " + Versandeinheit.ToString();
            SqlStr = SqlStr + " AND abaPaletten.Belegjahr = " + BelegJahr.ToString();

            DataTable dt = _dbManager.GetDataTableFromPublisher(SqlStr, string.Empty);
            if (dt != null && dt.Rows.Count > 0)
            {
                khkGruppenBezeichnung = dt.Rows[0].IsNull("Bezeichnung") ? string.Empty : (String)dt.Rows[0]["Bezeichnung"];
                // A NULL delivery date becomes DateTime's default value, which the dd.MM.yyyy
                // format shows as 01.01.0001.
                DateTime liefTermin = (dt.Rows[0].IsNull("Liefertermin") ? new DateTime() : (DateTime)dt.Rows[0]["Liefertermin"]);
                liefertermin = liefTermin.ToString("dd.MM.yyyy");
            }
        }

        /// <summary>
        /// Maps the status to a fixed text such as Gesperrt or Freigegeben. A status outside the
        /// four known values gives an empty string.
        /// </summary>
        public string GetFreigabeStatusBezeichnung()
        {
            string result = string.Empty;
            if (this.FreigabeStatus == Enumerations.FreigabeStatus.Gesperrt)
            {
                return result = "Gesperrt";
            }
            if (this.FreigabeStatus == Enumerations.FreigabeStatus.Ungeprueft)
            {
                return result = "Ungeprueft";
            }
            if (this.FreigabeStatus == Enumerations.FreigabeStatus.Freigegeben)
            {
                return result = "Freigegeben";
            }
            if (this.FreigabeStatus == Enumerations.FreigabeStatus.Sonderfreigabe)
            {
                return result = "Sonderfreigabe";
            }
            return result;
        }

        /// <summary>
        /// Laed fuer einen Ladungstraeger die benoetigten daten aus der DB
        /// </summary>
        /// <param name="Ladungstraeger">der Ladungstraeger fuer den die daten geladen werden sollen</param>
        /// <returns>gibt eine Struktur mit alle Daten zurück</returns>
        public Structurs.LadungstraegerStructur GetLadungstraeger(string Ladungstraeger)
        {
            // An empty name returns this default struct, whose IsInitialise stays false. No query
            // runs in that case.
            Structurs.LadungstraegerStructur retLadu = new Structurs.LadungstraegerStructur();

            if (Ladungstraeger == "")
            {
                return retLadu;
            }

            // Only active rows of the Mandant are searched, and only the first matching row is
            // used.
            string sqlStr = "SELECT * FROM jallaRex WHERE Aktiv = -1 AND Mandant = " + MandantID.ToString() + " AND Ladungstraeger = " + Tools.Str2Sql(Ladungstraeger);
            
            DataTable dt = this._dbManager.GetDataTable(sqlStr, "jallaRex");

            if (dt.Rows.Count == 0)
            {
                return retLadu;
            }

            DataRow row = dt.Rows[0];
            retLadu.Ladungstraeger = (String)row["Ladungstraeger"];
            retLadu.Bezeichnung = (row.IsNull("Bezeichnung") ? "" : (String)row["Bezeichnung"]);
            retLadu.Matchcode = (row.IsNull("Matchcode") ? "" : (String)row["Matchcode"]);
            retLadu.Laenge = (row.IsNull("Laenge") ? 0 : (decimal)row["Laenge"]);
            retLadu.Breite = (row.IsNull("Breite") ? 0 : (decimal)row["Breite"]);
            retLadu.Hoehe = (row.IsNull("Hoehe") ? 0 : (decimal)row["Hoehe"]);
            retLadu.Gewicht = (row.IsNull("Gewicht") ? 0 : (decimal)row["Gewicht"]);
            retLadu.Lademeter = (row.IsNull("Lademeter") ? 0 : (decimal)row["Lademeter"]);
            retLadu.Artikelnummer = (row.IsNull("Artikelnummer") ? "" : (String)row["Artikelnummer"]);
            // GewichtsFaktor is always 0 here, because it is not read from the row.
            retLadu.GewichtsFaktor = 0;
            retLadu.IsInitialise = true;

            return retLadu;
        }

        #endregion data access methods

        #region data manipulation  methods
        /// <summary>
        /// Releases a locally loaded pallet in one local transaction. The palette row is updated
        /// first, then the blocking row of the current Sperrgrund. Both are committed only when
        /// both report success. Sperrgrund is set to 0 only after the blocking-row update, because
        /// that update selects its row by the old value of the field.
        /// </summary>
        public bool Freigeben()
        {
            bool result = true;
            if (!_isInitialize)
            {
                return false;
            }
            if (!ExistPaletteInDatenbank)
            {
                Messages.ZeigeMeldung(5113, Versandeinheit.ToString());
                return false;
            }


            // The transaction is opened on the local connection and is committed only on the
            // success path below.
            SqlCeTransaction t = _dbManager.LokaleVerbindung.BeginTransaction();
            result = SetPaletteFreigabe(true, 0, t);
            if (result)
            {
                result = SetPallSperrgruendeFreigeben(t);
                if (result)
                {
                    Sperrgrund = 0;
                    t.Commit();
                    FreigabeStatus = Enumerations.FreigabeStatus.Freigegeben;
                    return result;
                }
            }
            return false;
        }

        /// <summary>
        /// Lets the user pick a blocking reason in the Sperrgruende dialog and applies it inside a
        /// local transaction. A reason of 0, which the code treats as no choice, rolls back and
        /// returns false. On success the palette row and the blocking row are committed together,
        /// and only then do Sperrgrund and FreigabeStatus change in memory.
        /// </summary>
        public bool SperrgrungSetzen(System.Drawing.Point formLocation)
        {
            bool result = true;
            string Text = string.Empty;
            int grund = 0;

            if (!_isInitialize)
            {
                return false;
            }

            if (!ExistPaletteInDatenbank)
            {
                Messages.ZeigeMeldung(5113, Versandeinheit.ToString());
                return false;
            }

            // The transaction is opened before the dialog, so it stays open while the user
            // chooses. It is rolled back if no reason is chosen.
            SqlCeTransaction t = _dbManager.LokaleVerbindung.BeginTransaction();
            Sperrgruende Gruende = new Sperrgruende(_dbManager, _tools, MandantID);
            Gruende.OpenAuswahlForm(formLocation);
            Text = Gruende.Bezeichnung;
            grund = Gruende.Gruppe;
            if (grund == 0)
            {
                t.Rollback();
                return false;
            }

            result = SetPaletteFreigabe(false, grund, t);
            if (result)
            {
                result = UpdateANDSavePallSperrgruende(grund, Text, t);
                if (result)
                {
                    Sperrgrund = grund;
                    t.Commit();
                    FreigabeStatus = Enumerations.FreigabeStatus.Gesperrt;
                    return result;
                }
            }
            return false;
        }

        /// <summary>
        /// Same as the dialog overload, but the reason is read by number through Sperrgruende.Read.
        /// A Gruppe of 0 after reading is treated as not found and rolls back.
        /// </summary>
        public bool SperrgrungSetzen(int sperrgrund)
        {
            bool result = true;
            string Text = string.Empty;

            if (!_isInitialize)
            {
                return false;
            }

            if (!ExistPaletteInDatenbank)
            {
                Messages.ZeigeMeldung(5113, Versandeinheit.ToString());
                return false;
            }

            SqlCeTransaction t = _dbManager.LokaleVerbindung.BeginTransaction();
            Sperrgruende Gruende = new Sperrgruende(_dbManager, _tools, MandantID);
            Gruende.Read(sperrgrund);
            Text = Gruende.Bezeichnung;
            if (Gruende.Gruppe == 0)
            {
                t.Rollback();
                return false;
            }

            result = SetPaletteFreigabe(false, sperrgrund, t);
            if (result)
            {
                result = UpdateANDSavePallSperrgruende(sperrgrund, Text, t);
                if (result)
                {
                    Sperrgrund = sperrgrund;
                    t.Commit();
                    FreigabeStatus = Enumerations.FreigabeStatus.Gesperrt;
                    return result;
                }
            }
            return false;
        }

        /// <summary>
        /// Publisher variant of blocking by dialog. It has no ExistPaletteInDatenbank check and no
        /// transaction: the palette update and the blocking-row upsert run as two separate
        /// publisher statements, so a failure in the second leaves the first applied. The in-memory
        /// fields change only after both statements succeed.
        /// </summary>
        public bool SperrgrungSetzenOnPublisher(System.Drawing.Point formLocation)
        {
            bool result = true;
            string Text = string.Empty;
            int grund = 0;

            if (!_isInitialize)
            {
                return false;
            }

            Sperrgruende Gruende = new Sperrgruende(_dbManager, _tools, MandantID);
            Gruende.OpenAuswahlForm(formLocation);
            Text = Gruende.Bezeichnung;
            grund = Gruende.Gruppe;
            if (grund == 0)
            {
                return false;
            }

            result = SetPaletteFreigabeOnPublisher(false, grund);
            if (!result)
            {
                return false;
            }

            result = UpdateANDSavePallSperrgruendOnPublisher(grund, Text);
            if (!result)
            {
                return false;
            }

            Sperrgrund = grund;
            FreigabeStatus = Enumerations.FreigabeStatus.Gesperrt;
            return result;
        }

        /// <summary>
        /// Publisher variant of blocking by reason number. A reason of 0 returns false before
        /// anything runs. The name passed to the blocking row is whatever Sperrgruende.Read left in
        /// Bezeichnung, and Gruppe is not checked here.
        /// </summary>
        public bool SperrgrundSetzenOnPublisher(int sperrgrund)
        {
            bool result = true;
            string Text = string.Empty;

            if (!_isInitialize)
            {
                return false;
            }

            if (sperrgrund == 0)
            {
                return false;
            }

            Sperrgruende Gruende = new Sperrgruende(_dbManager, _tools, MandantID);
            Gruende.Read(sperrgrund);
            Text = Gruende.Bezeichnung;

            result = SetPaletteFreigabeOnPublisher(false, sperrgrund);
            if (!result)
            {
                return false;
            }

            result = UpdateANDSavePallSperrgruendOnPublisher(sperrgrund, Text);
            if (!result)
            {
                return false;
            }

            Sperrgrund = sperrgrund;
            FreigabeStatus = Enumerations.FreigabeStatus.Gesperrt;
            return result;
        }

        /// <summary>
        /// Lists the pallets with the given Versandeinheit together with their storage place short
        /// name. A belegjahr of 0 drops the year filter and returns all years. The left join keeps
        /// pallets whose storage place is missing, with a NULL Kurzbezeichnung.
        /// </summary>
        public DataTable GetPalettenDataTable(long ve, short belegjahr)
        {
            DataTable result = null;

            string sqlStr = "select IstFreigegeben, FreigabeStatus, LagerplatzID, Versandeinheit, KHKLagerplaetze.Kurzbezeichnung, abaPaletten.Belegjahr from abaPaletten left join KHKLagerplaetze " +
                            " on (abaPaletten.LagerplatzID = KHKLagerplaetze.PlatzID  and abaPaletten.Mandant = KHKLagerplaetze.Mandant) " +
                            " where abaPaletten.Mandant = " + MandantID.ToString() + " and abaPaletten.Versandeinheit = " + ve.ToString();
            if (belegjahr != 0)
            {
                sqlStr = sqlStr + " and abaPaletten.Belegjahr = " + belegjahr.ToString();
            }

            result = this._dbManager.GetDataTable(sqlStr, "abaPaletten");

            return result;
        }
        #endregion data manipulation  methods

        #region do methods (SQL access methods)
        /// <summary>
        /// Blocks this pallet for a reason inside the given transaction. An existing row for the
        /// reason is reset to blocked with the current user and time, and its release columns are
        /// cleared. Otherwise a new row with the name is inserted. The existence check in
        /// IsSperrgrundExists runs through ExecuteReader without this transaction. Only a negative
        /// result counts as failure.
        /// </summary>
        private bool UpdateANDSavePallSperrgruende(int Sperrgrund, string Bezeichnung, SqlCeTransaction t)
        {
            bool result = true;
            string sqlstr;
            int iResult = 0;
            if (IsSperrgrundExists(Sperrgrund))
            {
                sqlstr = " UPDATE abaPalettenSperrgruende SET IstGesperrt = -1 ,GesperrtBearbeiter = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser);
                sqlstr = sqlstr + " ,GesperrtDatum = GETDATE() ,FreigabeBearbeiter = NULL ,FreigabeDatum = NULL WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString();
                sqlstr = sqlstr + " AND Belegjahr = " + BelegJahr.ToString() + " AND Sperrgrund = " + Sperrgrund;
            }
            else
            {
                sqlstr = " INSERT INTO abaPalettenSperrgruende (Mandant,Versandeinheit,Belegjahr,Sperrgrund ,Bezeichnung,IstGesperrt,GesperrtBearbeiter,GesperrtDatum) VALUES( " + MandantID.ToString() + "," + Versandeinheit.ToString() + "," + BelegJahr.ToString();
                sqlstr = sqlstr + "," + Sperrgrund.ToString() + "," + Tools.Str2Sql(Bezeichnung) + ",-1," + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + ",GETDATE())";
            }
            iResult = _dbManager.ExecuteNonQuery(sqlstr, t);
            if (iResult < 0)
            {
                result = false;
            }
            else { result = true; }
            return result;
        }


        /// <summary>
        /// Publisher form of the same upsert, sent as one IF EXISTS ... ELSE batch, so the
        /// existence check and the write run in the same server statement. An existing row keeps
        /// its Bezeichnung; only an inserted row stores the given name.
        /// </summary>
        private bool UpdateANDSavePallSperrgruendOnPublisher(int Sperrgrund, string Bezeichnung)
        {
            bool result = true;
            string sqlupd, sqlins;
            string sqlSql;
            int iResult = 0;
            sqlupd = " UPDATE abaPalettenSperrgruende SET IstGesperrt = -1 ,GesperrtBearbeiter = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser);
            sqlupd = sqlupd + " ,GesperrtDatum = GETDATE() ,FreigabeBearbeiter = NULL ,FreigabeDatum = NULL WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString();
            sqlupd = sqlupd + " AND Belegjahr = " + BelegJahr.ToString() + " AND Sperrgrund = " + Sperrgrund.ToString();
            sqlins = " INSERT INTO abaPalettenSperrgruende (Mandant,Versandeinheit,Belegjahr,Sperrgrund ,Bezeichnung,IstGesperrt,GesperrtBearbeiter,GesperrtDatum) VALUES( " + MandantID.ToString() + "," + Versandeinheit.ToString() + "," + BelegJahr.ToString();
            sqlins = sqlins + "," + Sperrgrund.ToString() + "," + Tools.Str2Sql(Bezeichnung) + ",-1," + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + ",GETDATE())";

            sqlSql = "IF EXISTS(SELECT Versandeinheit FROM abaPalettenSperrgruende WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString() + " AND Belegjahr = " + BelegJahr.ToString() + " AND Sperrgrund = " + Sperrgrund.ToString() + ")";
            sqlSql = sqlSql + " BEGIN ";
            sqlSql = sqlSql + sqlupd;
            sqlSql = sqlSql + " END ELSE ";
            sqlSql = sqlSql + " BEGIN ";
            sqlSql = sqlSql + sqlins;
            sqlSql = sqlSql + " END";

            iResult = _dbManager.ExecuteNonQueryPublisher(sqlSql);
            if (iResult < 0)
            {
                result = false;
            }
            else { result = true; }
            return result;
        }

        /// <summary>
        /// Marks the blocking row of the current Sperrgrund field as released, with the current
        /// user and time. An update that matches no row still counts as success, because only a
        /// negative result fails.
        /// </summary>
        private bool SetPallSperrgruendeFreigeben(SqlCeTransaction t)
        {
            bool result = true;
            string sqlstr;
            int iResult = 0;
            sqlstr = " UPDATE abaPalettenSperrgruende SET IstGesperrt = 0 ,FreigabeBearbeiter = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser);
            sqlstr = sqlstr + " ,FreigabeDatum = GETDATE() WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString();
            sqlstr = sqlstr + " AND Belegjahr = " + BelegJahr.ToString() + " AND Sperrgrund = " + Sperrgrund;
            iResult = _dbManager.ExecuteNonQuery(sqlstr, t);
            if (iResult < 0)
            {
                result = false;
            }
            else
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Checks for a blocking row for this pallet and reason by reading one row. The reader is
        /// closed by the using block even when the read throws.
        /// </summary>
        private bool IsSperrgrundExists(int Sperrgrund)
        {
            bool result = false;
            string sqlstr = string.Empty;
            sqlstr = " SELECT * FROM abaPalettenSperrgruende WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString();
            sqlstr = sqlstr + " AND Belegjahr = " + BelegJahr.ToString() + " AND Sperrgrund = " + Sperrgrund.ToString();
            SqlCeDataReader dr = _dbManager.ExecuteReader(sqlstr);
            using (dr)
            {
                if (dr.Read())
                {
                    result = true;
                }
                if (!dr.IsClosed)
                    dr.Close();
            }
            return result;
        }

        /// <summary>
        /// Updates IstFreigegeben and Sperrgrund of the palette row inside the transaction.
        /// FreigegebenVon and Freigabedatum are written only when releasing, so blocking leaves the
        /// previous release data in place. A result of 0 rows still returns true.
        /// </summary>
        private bool SetPaletteFreigabe(bool IstFreigegeben, int Sperrgrund, SqlCeTransaction t)
        {
            string sql = string.Empty;
            sql = "UPDATE abaPaletten SET IstFreigegeben = " + Tools.BoolToKHKbool(IstFreigegeben) + " ,Sperrgrund = " + Sperrgrund.ToString();
            if (IstFreigegeben)
            {
                sql = sql + " ,FreigegebenVon = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + " ,Freigabedatum = GETDATE()";
            }
            sql = sql + " WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString() + " AND Belegjahr = " + BelegJahr.ToString();
            int iResult = 0;
            iResult = _dbManager.ExecuteNonQuery(sql, t);
            if (iResult >= 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same update as SetPaletteFreigabe, but sent to the publisher directly, without a
        /// transaction. Only a negative result returns false.
        /// </summary>
        private bool SetPaletteFreigabeOnPublisher(bool IstFreigegebene, int Sperrgrund)
        {
            string sql = string.Empty;
            sql = "UPDATE abaPaletten SET IstFreigegeben = " + Tools.BoolToKHKbool(IstFreigegebene) + " ,Sperrgrund = " + Sperrgrund.ToString();
            if (IstFreigegebene)
            {
                sql = sql + " ,FreigegebenVon = " + Tools.Str2Sql(_dbManager.Konfiguration.Settings.Erfasser) + " ,Freigabedatum = GETDATE()";
            }
            sql = sql + " WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString() + " AND Belegjahr = " + BelegJahr.ToString();
            int iResult = 0;
            iResult = _dbManager.ExecuteNonQueryPublisher(sql);
            if (iResult < 0)
            {
                return false;
            }
            return true;
        }


        #endregion do methods (SQL access methods)
        #endregion initializer

        #region helper methods

        /// <summary>
        /// Writes the current inventory document ID for this pallet within the given transaction,
        /// which must not be null. When the transaction's TrackingContext equals the value from
        /// GetTransactionErrorNummer, the statement is not executed and is only written to the log.
        /// </summary>
        public void UpdateAktuelleInventurBelegID(int AktuelleInventurBelegID, SqlCeTransaction t)
        {
            string SqlStr = "UPDATE abaPaletten SET AktuelleInventurBelegID = " + AktuelleInventurBelegID.ToString() + " WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + Versandeinheit.ToString() + " AND Belegjahr = " + BelegJahr.ToString();
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
            {
                int result = _dbManager.ExecuteNonQuery(SqlStr.ToString(), t);
                if (result == -1)
                {
                    Log.AddLine("--UpdateAktuelleInventurBelegID Error");
                }
            }
            else
            {
                Log.AddLine(SqlStr.ToString());
            }
        }
        #endregion helper methods

        #region validation methods

        /// <summary>
        /// Checks the pallet's key fields and every position, collecting messages for both. An
        /// uninitialized pallet gets only message 5168. Once result is false, the remaining
        /// positions are still validated so their messages are collected, but they can no longer
        /// make the result true. For example, Versandeinheit 0 and PalID 0 add two message lines,
        /// and the method returns false.
        /// </summary>
        public bool Validate(out string PaletteMeldungString, out string PositionenMeldungString)
        {
            PaletteMeldungString = string.Empty;
            PositionenMeldungString = string.Empty;
            string pal = string.Empty;
            bool result = true;
            if (!IsInitialize)
            {
                PaletteMeldungString = Messages.MeldungString(5168);
                return false;
            }
            if (Versandeinheit == 0)
            {
                PaletteMeldungString = Strings.String("*", 52).String + "\n";
                result = false;
            }
            if (BelegJahr == 0)
            {
                PaletteMeldungString = PaletteMeldungString + Strings.String("*", 53).String + "\n";
                result = false;
            }
            if (PalID == 0)
            {
                PaletteMeldungString = PaletteMeldungString + Strings.String("*", 54).String + "\n";
                result = false;
            }

            // Each position's message is appended in list order, and pal is cleared before the
            // next position writes to it.
            for (int i = 0; i < PalettePosList.Count; i++)
            {
                PalettePos pos = PalettePosList[i];
                if (result)
                {
                    result = result && pos.Validate(out pal);
                }
                else
                {
                    pos.Validate(out pal);
                }
                PositionenMeldungString = PositionenMeldungString + pal;
                pal = "";
            }
            return result;
        }
        #endregion validation methods

        #region Verfallsdaten
        /// <summary>
        /// Lädt das Älteste Verfallsdatum für diese Palette und Artikel Daten von der publisher
        /// </summary>
        /// <param name="artikelnummer">Artikelnummer für die, die älteste Verfallsdatum ausgelesen werden soll</param>
        /// <param name="auspraegungID">Auspreagungid</param>
        /// <returns>Daten tabelle mit dem ältsten Verfallsdatum für ein Artikel, oder null</returns>
        public DataTable GetAltestesVerfalsdatum(string artikelnummer, int auspraegungID, long mdeBelID, int mdeBelPosID)
        {
            // Calls the stored procedure with Mandant, article, variant, machine ID and the MDE
            // document and position IDs, and returns its first result table. A null DataSet or one
            // without tables gives null. Unlike the dialog methods, this does not store the table
            // in _dtAltestesVerfalsdatum.
            DataTable returnDt = null;
            DataSet ds = null;

            ds = new DataSet();

            #region params
            List<SqlParameter> prms = new List<SqlParameter>();
            SqlParameter prm = new SqlParameter("@mandant", System.Data.SqlDbType.SmallInt);
            prm.Value = this.MandantID;
            prms.Add(prm);
            SqlParameter prm2 = new SqlParameter("@artikelnummer", System.Data.SqlDbType.NVarChar);
            prm2.Value = artikelnummer;
            prms.Add(prm2);
            SqlParameter prm3 = new SqlParameter("@auspraegungID", System.Data.SqlDbType.Int);
            prm3.Value = auspraegungID;
            prms.Add(prm3);
            SqlParameter prm4 = new SqlParameter("@machineID", System.Data.SqlDbType.NVarChar);
            prm4.Value = this._dbManager.Konfiguration.MachineID;
            prms.Add(prm4);
            SqlParameter prm5 = new SqlParameter("@mdeBelID", System.Data.SqlDbType.BigInt);
            prm5.Value = mdeBelID;
            prms.Add(prm5);
            SqlParameter prm6 = new SqlParameter("@mdeBelPosID", System.Data.SqlDbType.Int);
            prm6.Value = mdeBelPosID;
            prms.Add(prm6);
            #endregion params

            ds = this._dbManager.ExecuteProcedure("abaMDEsp_getPalettenAltesteVerfallsdatum2", prms);

            if (ds == null)
            {
                return null;
            }
            if (ds.Tables.Count == 0)
            {
                return null;
            }

            returnDt = ds.Tables[0];

            return returnDt;
        }

        /// <summary>
        /// Offnet die frmAuswahl mit den ältesten Verfallsdaten zur Charge der Masterposition
        /// </summary>
        public DialogResult OpenAltestesVerfalsdatum2PalPos(int mengeart, Beleg istBeleg)
        {
            PalettePosCharge chrg;
            string artikelnumer;
            int auspraegungID;
            string charge = string.Empty;


            // Without initialization, or when the master position has no batches, the method
            // returns OK without showing a dialog. Otherwise the master's first batch is used to
            // preselect matching rows.
            if (!_isInitialize)
            {
                return DialogResult.OK;
            }

            artikelnumer = MasterPosition.Artikelnummer;
            auspraegungID = MasterPosition.AuspraegungID;

            if (MasterPosition.ChargeList.Count > 0)
            {
                chrg = MasterPosition.ChargeList[0];
                charge = chrg.Charge;
            }
            else
            {
                return DialogResult.OK;
            }

            frmAuswahl frmAltestesVerfalsdatum = new frmAuswahl();
            frmAltestesVerfalsdatum.Text = Strings.String("*", 248).String;
            frmAltestesVerfalsdatum.lstView.View = View.Details;
            frmAltestesVerfalsdatum.lstView.CheckBoxes = false;
            frmAltestesVerfalsdatum.lstView.FullRowSelect = true;
            // Column 0 has width 0 so that it holds the row index invisibly. The other headers
            // match the sub items added by GetItem2AltestesVerfalsdatum(DataRow).
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = Strings.String("*", 11).String;
            Spalte1.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 66).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = "St";
            Spalte3.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte3);
            ColumnHeader Spalte4 = new ColumnHeader();
            Spalte4.Text = Strings.String("*", 60).String;
            Spalte4.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte4);
            ColumnHeader Spalte5 = new ColumnHeader();
            Spalte5.Text = Strings.String("*", 228).String;
            Spalte5.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte5);

            // Loads the rows and selects those on this pallet's storage place with this batch
            // before the dialog is shown.
            AltestesVerfalsdatumLoadAuswahlForm(frmAltestesVerfalsdatum, artikelnumer, auspraegungID, charge, mengeart, istBeleg);

            frmAltestesVerfalsdatum.ShowDialog();
            return frmAltestesVerfalsdatum.DialogResult;
        }

        /// <summary>
        /// Offnet die frmAuswahl mit den Palettenbeständen nach ältestem Verfallsdatum
        /// </summary>
        public DialogResult OpenPalettenBestandMitAltestesVerfalsdatumForm(System.Drawing.Point formLocation, string artikelnummer, int auspraegungID, int mengeart, Beleg istBeleg)
        {
            // Shows stock by oldest expiry date for an article and records the picked storage
            // place. With an empty batch, only rows on this pallet's storage place whose batch is
            // empty or NULL are preselected.
            frmAuswahl frmAltestesVerfalsdatum = new frmAuswahl();
            frmAltestesVerfalsdatum.Text = Strings.String("*", 248).String;
            frmAltestesVerfalsdatum.lstView.View = View.Details;
            frmAltestesVerfalsdatum.lstView.CheckBoxes = false;
            frmAltestesVerfalsdatum.lstView.FullRowSelect = true;
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = Strings.String("*", 11).String;
            Spalte1.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 66).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = "St";
            Spalte3.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte3);
            ColumnHeader Spalte4 = new ColumnHeader();
            Spalte4.Text = Strings.String("*", 60).String;
            Spalte4.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte4);
            ColumnHeader Spalte5 = new ColumnHeader();
            Spalte5.Text = Strings.String("*", 228).String;
            Spalte5.TextAlign = HorizontalAlignment.Left;
            frmAltestesVerfalsdatum.lstView.Columns.Add(Spalte5);
            AltestesVerfalsdatumLoadAuswahlForm(frmAltestesVerfalsdatum, artikelnummer, auspraegungID, "", mengeart, istBeleg);
            frmAltestesVerfalsdatum.ShowDialog();
            // Reads the storage place of the selected row back into _selectedDialogBestandLager,
            // or -1 if the dialog was not confirmed with a selection.
            setSelectedDialogBestandLager(frmAltestesVerfalsdatum);
            return frmAltestesVerfalsdatum.DialogResult;
        }

        /// <summary>
        /// Shows the pallet stock of an article per storage place. The article is read first so the
        /// header can show its matchcode and main storage place. The main place is shown as
        /// ID:Kurzbezeichnung when the storage place can be read, else as the bare ID. The summed
        /// quantity from paletteBestandLoadAuswahlForm goes into lblBesatand.
        /// </summary>
        public DialogResult OpenPalettenBestand(string artikelnummer, int auspraegungID, int mengeart)
        {
            Artikel artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
            Cursor.Current = Cursors.WaitCursor;
            artikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
            Cursor.Current = Cursors.Default;
            frmLagerBestand frmPalettenBestand = new frmLagerBestand();
            frmPalettenBestand.lstView.View = View.Details;
            frmPalettenBestand.lstView.CheckBoxes = false;
            frmPalettenBestand.lstView.FullRowSelect = true;
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmPalettenBestand.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = Strings.String("*", 281).String;
            Spalte1.TextAlign = HorizontalAlignment.Left;
            // A width of -2 makes the WinForms column size itself to its header text.
            Spalte1.Width = -2;
            frmPalettenBestand.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 60).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            Spalte2.Width = -2;
            frmPalettenBestand.lstView.Columns.Add(Spalte2);
            Lager Lagerplatz = new Lager(_dbManager, _tools, _mandant.MandantID, string.Empty);
            Lagerplatz.ReadLagerPlatzID(artikel.HauptlagerplatzID.ToString());
            string Hauptlagerplatz = string.Empty;
            if (Lagerplatz.IsInitialize)
            {
                Hauptlagerplatz = artikel.HauptlagerplatzID.ToString() + ":" + Lagerplatz.Kurzbezeichnung;
            }
            else
            {
                Hauptlagerplatz = artikel.HauptlagerplatzID.ToString();
            }
            frmPalettenBestand.Text = Strings.String("*", 259).String;
            frmPalettenBestand.lblArtikel.Text = artikelnummer;
            frmPalettenBestand.lblMatchcode.Text = artikel.Matchcode;
            frmPalettenBestand.lblBestellNr.Text = Strings.String("*", 251).String;
            frmPalettenBestand.lblHauptlagerplatz.Text = Hauptlagerplatz;
            frmPalettenBestand.lblBestellNr.Visible = false;
            frmPalettenBestand.lblBestellnummer.Visible = false;
            decimal menge = 0;
            paletteBestandLoadAuswahlForm(frmPalettenBestand, artikelnummer, auspraegungID, mengeart, out menge);
            frmPalettenBestand.lblBesatand.Text = menge.ToString();
            frmPalettenBestand.ShowDialog();
            return frmPalettenBestand.DialogResult;
        }

        /// <summary>
        /// Same stock dialog as OpenPalettenBestand, but fed by the parent-pallet stored procedure,
        /// with an extra column for the parent Versandeinheit.
        /// </summary>
        public DialogResult OpenVaterPalettenBestand(string artikelnummer, int auspraegungID, int mengeart)
        {
            Artikel artikel = new Artikel(_dbManager, _tools, _mandant.MandantID, false);
            Cursor.Current = Cursors.WaitCursor;
            artikel.ReadArtikelKHKByArtikelNummer(artikelnummer);
            Cursor.Current = Cursors.Default;
            frmLagerBestand frmPalettenBestand = new frmLagerBestand();
            frmPalettenBestand.lstView.View = View.Details;
            frmPalettenBestand.lstView.CheckBoxes = false;
            frmPalettenBestand.lstView.FullRowSelect = true;
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmPalettenBestand.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = Strings.String("*", 284).String;
            Spalte1.TextAlign = HorizontalAlignment.Left;
            Spalte1.Width = -2;
            frmPalettenBestand.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 281).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            Spalte2.Width = -2;
            frmPalettenBestand.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = Strings.String("*", 60).String;
            Spalte3.TextAlign = HorizontalAlignment.Left;
            Spalte3.Width = -2;
            frmPalettenBestand.lstView.Columns.Add(Spalte3);
            Lager Lagerplatz = new Lager(_dbManager, _tools, _mandant.MandantID, string.Empty);
            Lagerplatz.ReadLagerPlatzID(artikel.HauptlagerplatzID.ToString());
            string Hauptlagerplatz = string.Empty;
            if (Lagerplatz.IsInitialize)
            {
                Hauptlagerplatz = artikel.HauptlagerplatzID.ToString() + ":" + Lagerplatz.Kurzbezeichnung;
            }
            else
            {
                Hauptlagerplatz = artikel.HauptlagerplatzID.ToString();
            }
            frmPalettenBestand.Text = Strings.String("*", 259).String;
            frmPalettenBestand.lblArtikel.Text = artikelnummer;
            frmPalettenBestand.lblMatchcode.Text = artikel.Matchcode;
            frmPalettenBestand.lblBestellNr.Text = Strings.String("*", 251).String;
            frmPalettenBestand.lblHauptlagerplatz.Text = Hauptlagerplatz;
            frmPalettenBestand.lblBestellNr.Visible = false;
            frmPalettenBestand.lblBestellnummer.Visible = false;
            decimal menge = 0;
            vaterPalettenBestandLoadAuswahlForm(frmPalettenBestand, artikelnummer, auspraegungID, mengeart, out menge);
            frmPalettenBestand.lblBesatand.Text = menge.ToString();
            frmPalettenBestand.ShowDialog();
            return frmPalettenBestand.DialogResult;
        }

        /// <summary>
        /// Looks up the sales process ID behind the pallet with the given Versandeinheit, which is
        /// a parameter and not this pallet's field. The joins run with ReadUnCommitted hints, the
        /// year is not filtered, and the first row is used. No row or a null table gives 0.
        /// </summary>
        public int GetPpsVkVerursacherVorID(long ve)
        {
            int result = 0;
            string sqlStr = string.Empty;
            sqlStr = "SELECT ISNULL(KHKVKVorgaengePositionen.VorID, 0) as PpsVkVerursacherVorID FROM KHKVKVorgaengePositionen WITH (ReadUnCommitted)" +
                     " INNER JOIN KHKVKBelegePositionen WITH (ReadUnCommitted) ON (KHKVKVorgaengePositionen.Mandant = KHKVKBelegePositionen.Mandant AND KHKVKVorgaengePositionen.VorPosID = KHKVKBelegePositionen.VorPosID)" +
                     " INNER JOIN abaPaletten WITH (ReadUnCommitted) ON (KHKVKBelegePositionen.Mandant = abaPaletten.Mandant AND KHKVKBelegePositionen.BelPosID = abaPaletten.PpsVkVerursacherBelPosID)" +
                     " WHERE abaPaletten.Mandant = " + MandantID.ToString() + " AND abaPaletten.Versandeinheit = " + ve.ToString();
            DataTable dt = _dbManager.GetDataTableFromPublisher(sqlStr, "KHKVKVorgaengePositionen");
            if (dt == null)
            {
                return result;
            }
            if (dt.Rows.Count == 0)
            {
                return result;
            }
            result = dt.Rows[0].IsNull("PpsVkVerursacherVorID") ? 0 : (int)dt.Rows[0]["PpsVkVerursacherVorID"];
            return result;
        }

        /// <summary>
        /// Shows the positions in a single-select list. selectedIndex is the PalettePosList index
        /// of the selected row, or -1 when nothing is selected, whatever the dialog result.
        /// </summary>
        public DialogResult OpenPalettePositionen(out int selectedIndex)
        {
            selectedIndex = -1;
            frmAuswahl frmPositionen = new frmAuswahl();
            frmPositionen.Text = Versandeinheit.ToString();
            frmPositionen.lstView.View = View.Details;
            frmPositionen.lstView.CheckBoxes = false;
            frmPositionen.lstView.FullRowSelect = true;
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmPositionen.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = "Artikel";
            Spalte1.TextAlign = HorizontalAlignment.Left;
            Spalte1.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 60).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            Spalte2.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = Strings.String("*", 195).String;
            Spalte3.TextAlign = HorizontalAlignment.Left;
            Spalte3.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte3);
            ColumnHeader Spalte4 = new ColumnHeader();
            Spalte4.Text = Strings.String("*", 116).String;
            Spalte4.TextAlign = HorizontalAlignment.Left;
            Spalte4.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte4);
            ColumnHeader Spalte5 = new ColumnHeader();
            Spalte5.Text = Strings.String("*", 118).String;
            Spalte5.TextAlign = HorizontalAlignment.Left;
            Spalte5.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte5);
            openPalettePositionenLoadAuswahlForm(frmPositionen);
            frmPositionen.ShowDialog();
            if (frmPositionen.lstView.SelectedIndices.Count > 0)
            {
                selectedIndex = frmPositionen.lstView.SelectedIndices[0];
            }
            return frmPositionen.DialogResult;
        }

        /// <summary>
        /// Shows the positions with check boxes and returns the indexes of all checked rows, which
        /// equal PalettePosList indexes because the rows are added in list order. The indexes are
        /// collected for any dialog result, so callers should check the returned DialogResult.
        /// </summary>
        public DialogResult OpenPalettePositionen2(out List<int> selectedIndexes, Beleg beleg)
        {
            selectedIndexes = new List<int>();
            frmPalettePositionenMultiAuswahl frmPositionen = new frmPalettePositionenMultiAuswahl(_dbManager);
            frmPositionen.Text = Versandeinheit.ToString();
            frmPositionen.lstView.View = View.Details;
            frmPositionen.lstView.CheckBoxes = true;
            frmPositionen.lstView.FullRowSelect = true;
            frmPositionen.lstView.HeaderStyle = ColumnHeaderStyle.Clickable;
            ColumnHeader SpalteAuswahl = new ColumnHeader();
            SpalteAuswahl.Text = "...";
            SpalteAuswahl.TextAlign = HorizontalAlignment.Center;
            SpalteAuswahl.Width = -2;
            frmPositionen.lstView.Columns.Add(SpalteAuswahl);
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmPositionen.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = "Artikel";
            Spalte1.TextAlign = HorizontalAlignment.Left;
            Spalte1.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 60).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            Spalte2.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = Strings.String("*", 195).String;
            Spalte3.TextAlign = HorizontalAlignment.Left;
            Spalte3.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte3);
            ColumnHeader Spalte4 = new ColumnHeader();
            Spalte4.Text = Strings.String("*", 116).String;
            Spalte4.TextAlign = HorizontalAlignment.Left;
            Spalte4.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte4);
            ColumnHeader Spalte5 = new ColumnHeader();
            Spalte5.Text = Strings.String("*", 118).String;
            Spalte5.TextAlign = HorizontalAlignment.Left;
            Spalte5.Width = -2;
            frmPositionen.lstView.Columns.Add(Spalte5);
            openPalettePositionenLoadAuswahlForm(frmPositionen, beleg);
            Cursor.Current = Cursors.Default;
            frmPositionen.ShowDialog();
            foreach (ListViewItem Zeile in frmPositionen.lstView.Items)
            {
                if (Zeile.Checked)
                {
                    selectedIndexes.Add(Zeile.Index);
                }
            }
            return frmPositionen.DialogResult;
        }

        /// <summary>
        /// Fills the multi-select list with one row per position, showing the remaining quantity,
        /// which is the trade-unit quantity minus what is already scanned for the Beleg. For
        /// example, 10 minus 4 scanned shows 6. A nonzero variant is appended to the article as
        /// Artikelnummer:AuspraegungID. All batches and expiry dates of a position are joined with
        /// "; ".
        /// </summary>
        private void openPalettePositionenLoadAuswahlForm(frmPalettePositionenMultiAuswahl frm, Beleg beleg)
        {
            for (int i = 0; i < PalettePosList.Count; i++)
            {
                string artikel = PalettePosList[i].Artikelnummer;
                if (PalettePosList[i].AuspraegungID != 0)
                {
                    artikel = artikel + ":" + PalettePosList[i].AuspraegungID.ToString();
                }
                decimal menge = PalettePosList[i].MengeHandelseinheit;
                decimal mengeGescannt = PalettePosList[i].GetMengeHandelseinheitGescannt(beleg);
                menge -= mengeGescannt;
                string bezeichnung = PalettePosList[i].Bezeichnung1;
                List<PalettePosCharge> chargen = PalettePosList[i].ChargeList;
                string charge = string.Empty;
                string verfallsdatum = string.Empty;
                for (int c = 0; c < chargen.Count; c++)
                {
                    if (charge == string.Empty)
                    {
                        charge = chargen[c].Charge;
                    }
                    else
                    {
                        charge = charge + "; " + chargen[c].Charge;
                    }
                    if (verfallsdatum == string.Empty)
                    {
                        verfallsdatum = chargen[c].Verfallsdatum.ToString(Tools.CurrentDateFormat);
                    }
                    else
                    {
                        verfallsdatum = verfallsdatum + "; " + chargen[c].Verfallsdatum.ToString(Tools.CurrentDateFormat);
                    }
                }
                ListViewItem LVItem = new ListViewItem();
                LVItem.Text = "";
                LVItem.SubItems.Add(i.ToString());
                LVItem.SubItems.Add(artikel);
                LVItem.SubItems.Add(menge.ToString("G0"));
                LVItem.SubItems.Add(bezeichnung);
                LVItem.SubItems.Add(charge);
                LVItem.SubItems.Add(verfallsdatum);
                frm.lstView.Items.Add(LVItem);
            }
        }

        /// <summary>
        /// Single-select version of the row builder. It shows the full trade-unit quantity with
        /// nothing deducted and no variant suffix on the article.
        /// </summary>
        private void openPalettePositionenLoadAuswahlForm(frmAuswahl frm)
        {
            for (int i = 0; i < PalettePosList.Count; i++)
            {
                string artikel = PalettePosList[i].Artikelnummer;
                decimal menge = PalettePosList[i].MengeHandelseinheit;
                string bezeichnung = PalettePosList[i].Bezeichnung1;
                List<PalettePosCharge> chargen = PalettePosList[i].ChargeList;
                string charge = string.Empty;
                string verfallsdatum = string.Empty;
                for (int c = 0; c < chargen.Count; c++)
                {
                    if (charge == string.Empty)
                    {
                        charge = chargen[c].Charge;
                    }
                    else
                    {
                        charge = charge + "; " + chargen[c].Charge;
                    }
                    if (verfallsdatum == string.Empty)
                    {
                        verfallsdatum = chargen[c].Verfallsdatum.ToString(Tools.CurrentDateFormat);
                    }
                    else
                    {
                        verfallsdatum = verfallsdatum + "; " + chargen[c].Verfallsdatum.ToString(Tools.CurrentDateFormat);
                    }
                }
                ListViewItem LVItem = new ListViewItem();
                LVItem.Text = "";
                LVItem.SubItems.Add(i.ToString());
                LVItem.SubItems.Add(artikel);
                LVItem.SubItems.Add(menge.ToString("G0"));
                LVItem.SubItems.Add(bezeichnung);
                LVItem.SubItems.Add(charge);
                LVItem.SubItems.Add(verfallsdatum);
                frm.lstView.Items.Add(LVItem);
            }
        }

        /// <summary>
        /// Shows, per storage place, the pallet stock for a sales process, converted into the
        /// requested quantity type. The title is "Vorgang-" followed by the process ID.
        /// </summary>
        public DialogResult OpenPalettenVorgangsLagerPlatzAuskunft(System.Drawing.Point formLocation, int ppsVkVerursacherVorID, string artikelnummer, int mengeart)
        {
            frmAuswahl frmPalettenBestand = new frmAuswahl();
            frmPalettenBestand.Text = "Vorgang-" + ppsVkVerursacherVorID;
            frmPalettenBestand.lstView.View = View.Details;
            frmPalettenBestand.lstView.CheckBoxes = false;
            frmPalettenBestand.lstView.FullRowSelect = true;
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmPalettenBestand.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = Strings.String("*", 11).String;
            Spalte1.TextAlign = HorizontalAlignment.Left;
            frmPalettenBestand.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = "Artikel";
            Spalte2.TextAlign = HorizontalAlignment.Left;
            frmPalettenBestand.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = Strings.String("*", 60).String;
            Spalte3.TextAlign = HorizontalAlignment.Left;
            frmPalettenBestand.lstView.Columns.Add(Spalte3);
            paletteVorgangsLagerPlatzAuskunftLoadAuswahlForm(frmPalettenBestand, ppsVkVerursacherVorID, artikelnummer, mengeart);
            frmPalettenBestand.ShowDialog();
            return frmPalettenBestand.DialogResult;
        }

        /// <summary>
        /// Stores the storage place of the selected row, or -1. It looks for a PlatzID column first
        /// and a LagerplatzID column second, because the two data sources name it differently. When
        /// _dtAltestesVerfalsdatum is null the list has no items, so the method returns at the
        /// selection check before reading the table.
        /// </summary>
        private void setSelectedDialogBestandLager(frmAuswahl frmAltestesVerfalsdatum)
        {
            _selectedDialogBestandLager = -1;
            if (frmAltestesVerfalsdatum.DialogResult != DialogResult.OK)
            {
                return;
            }
            if (frmAltestesVerfalsdatum.lstView.SelectedIndices.Count == 0)
            {
                return;
            }
            int SelectedIndex = frmAltestesVerfalsdatum.lstView.SelectedIndices[0];

            if (this._dtAltestesVerfalsdatum.Columns.Contains("PlatzID"))
            {
                _selectedDialogBestandLager = (int)this._dtAltestesVerfalsdatum.Rows[SelectedIndex]["PlatzID"];
                return;
            }
            if (this._dtAltestesVerfalsdatum.Columns.Contains("LagerplatzID"))
            {
                _selectedDialogBestandLager = (int)this._dtAltestesVerfalsdatum.Rows[SelectedIndex]["LagerplatzID"];
                return;
            }
        }

        /// <summary>
        /// Loads the oldest-expiry rows into _dtAltestesVerfalsdatum, clearing it first so stale
        /// rows are never shown. Online mode calls a stored procedure with article, Mandant,
        /// quantity type and variant. Offline mode runs a local query. The list is filled only when
        /// a table came back, and its rows are then preselected by this pallet's storage place and
        /// the given batch.
        /// </summary>
        private void AltestesVerfalsdatumLoadAuswahlForm(frmAuswahl frmAltestesVerfalsdatum, string artikelnummer, int auspraegungID, string charge, int mengeArt, Beleg istBeleg)
        {
            this._dtAltestesVerfalsdatum = null;
            if (this._dbManager.Konfiguration.Settings.Online)
            {
                DataTable Ptab = null;

                List<SqlParameter> prms = new List<SqlParameter>();
                SqlParameter prm = new SqlParameter("@artikelnummer", System.Data.SqlDbType.NVarChar);
                prm.Value = artikelnummer;
                prms.Add(prm);
                SqlParameter prm3 = new SqlParameter("@mandant", System.Data.SqlDbType.SmallInt);
                prm3.Value = _mandant.MandantID;
                prms.Add(prm3);
                SqlParameter prm2 = new SqlParameter("@mengeArt", System.Data.SqlDbType.SmallInt);
                prm2.Value = mengeArt;
                prms.Add(prm2);
                SqlParameter prm4 = new SqlParameter("@auspraegungID", System.Data.SqlDbType.Int);
                prm4.Value = auspraegungID;
                prms.Add(prm4);
                Cursor.Current = Cursors.WaitCursor;
                DataSet ds = _dbManager.ExecuteProcedure("abaMDEsp_getPalettenAltesteVerfallsdatum", prms);
                Cursor.Current = Cursors.Default;
                if (ds != null && ds.Tables.Count > 0)
                {
                    Ptab = ds.Tables[0];
                }
                if (Ptab != null)
                {
                    this._dtAltestesVerfalsdatum = Ptab;
                }
            }
            else
            {
                // Local query: sums position quantities per storage place, batch, expiry date and
                // release flag for active, undeleted, in-stock pallets. The ordering by
                // Verfallsdatum puts the oldest expiry date first.
                string query;
                query = "SELECT abaPaletten.LagerplatzID, SUM(abaPalettenPos.Menge) AS Menge, KHKChargen.Charge, KHKChargen.Verfallsdatum, KHKChargen.USER_IstFreigegeben " +
                        " FROM abaPaletten " +
                        " INNER JOIN abaPalettenPos ON " +
                        " (abaPaletten.Mandant = abaPalettenPos.Mandant AND abaPaletten.Versandeinheit = abaPalettenPos.Versandeinheit AND abaPaletten.Belegjahr = abaPalettenPos.Belegjahr) " +
                        " INNER JOIN abaPalettenPosChargen ON (abaPalettenPosChargen.Mandant = abaPalettenPos.Mandant AND abaPalettenPosChargen.Versandeinheit = abaPalettenPos.Versandeinheit AND abaPalettenPosChargen.Belegjahr = abaPalettenPos.Belegjahr) " +
                        " INNER JOIN KHKChargen ON (abaPalettenPos.Artikelnummer = KHKChargen.Artikel AND abaPalettenPosChargen.Charge = KHKChargen.Charge AND abaPalettenPosChargen.Mandant = KHKChargen.Mandant) " +
                        " WHERE abaPalettenPos.Artikelnummer = " + Tools.Str2Sql(artikelnummer, false) +
                        " AND abaPalettenPos.AuspraegungID = " + auspraegungID.ToString() +
                        " AND abaPalettenPos.Mandant = " + MandantID.ToString() +
                        " AND abaPaletten.IstInBestand = -1 AND abaPaletten.IstInBestand = -1" +
                        " AND abaPaletten.Aktiv = -1 AND abaPaletten.IstGeloescht = 0 " +
                        " AND abaPalettenPos.Menge > 0 GROUP BY abaPaletten.LagerplatzID,abaPalettenPos.Artikelnummer " +
                        ",KHKChargen.Charge, KHKChargen.Verfallsdatum, KHKChargen.USER_IstFreigegeben " +
                        " ORDER BY KHKChargen.Verfallsdatum,KHKChargen.Charge";
                Cursor.Current = Cursors.WaitCursor;
                this._dtAltestesVerfalsdatum = _dbManager.getDataTableFromCE(query, "AltestesVerfalsdatum");
                Cursor.Current = Cursors.Default;
            }

            if (this._dtAltestesVerfalsdatum != null)
            {
                loadAltestesVerfalsdatumInListView(frmAltestesVerfalsdatum);
                AltestesVerfalsdatumMarkieren(frmAltestesVerfalsdatum, LagerPlatzID, charge);
            }
        }

        /// <summary>
        /// Laed die Palettenbestände anhand von Artikelnummer, Auspraegung und Mengeart bzw. Zähleinheit
        /// </summary>
        private void paletteBestandLoadAuswahlForm(frmLagerBestand frmPalettenBestand, string artikelnummer, int auspraegungID, int mengeArt, out Decimal menge)
        {
            // menge is the sum of the Menge column, with NULL counted as 0. For example, rows 5,
            // NULL and 7 give 12. When the procedure returns nothing, menge stays 0 and the list
            // stays empty.
            DataTable Ptab = null;
            menge = 0;

            List<SqlParameter> prms = new List<SqlParameter>();
            SqlParameter prm = new SqlParameter("@artikelnummer", System.Data.SqlDbType.NVarChar);
            prm.Value = artikelnummer;
            prms.Add(prm);
            SqlParameter prm3 = new SqlParameter("@mandant", System.Data.SqlDbType.SmallInt);
            prm3.Value = _mandant.MandantID;
            prms.Add(prm3);
            SqlParameter prm2 = new SqlParameter("@mengeArt", System.Data.SqlDbType.SmallInt);
            prm2.Value = mengeArt;
            prms.Add(prm2);
            SqlParameter prm4 = new SqlParameter("@auspraegungID", System.Data.SqlDbType.Int);
            prm4.Value = auspraegungID;
            prms.Add(prm4);
            Cursor.Current = Cursors.WaitCursor;
            DataSet ds = _dbManager.ExecuteProcedure("abaMDEsp_getPalettenBestand", prms);
            Cursor.Current = Cursors.Default;
            if (ds != null && ds.Tables.Count > 0)
            {
                Ptab = ds.Tables[0];
            }
            if (Ptab == null)
            {
                return;
            }

            decimal Scrap2 = 0;
            for (int i = 0; i < Ptab.Rows.Count; i++)
            {
                DataRow dr = Ptab.Rows[i];
                Scrap2 = dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"];
                menge = menge + Scrap2;
            }
            loadPalettenBestandnListView(frmPalettenBestand, Ptab);
        }

        /// <summary>
        /// Parent-pallet version of paletteBestandLoadAuswahlForm. It calls the parent-pallet
        /// procedure and sums its Menge column the same way.
        /// </summary>
        private void vaterPalettenBestandLoadAuswahlForm(frmLagerBestand frmPalettenBestand, string artikelnummer, int auspraegungID, int mengeArt, out Decimal menge)
        {
            DataTable Ptab = null;
            menge = 0;

            List<SqlParameter> prms = new List<SqlParameter>();
            SqlParameter prm = new SqlParameter("@artikelnummer", System.Data.SqlDbType.NVarChar);
            prm.Value = artikelnummer;
            prms.Add(prm);
            SqlParameter prm3 = new SqlParameter("@mandant", System.Data.SqlDbType.SmallInt);
            prm3.Value = _mandant.MandantID;
            prms.Add(prm3);
            SqlParameter prm2 = new SqlParameter("@mengeArt", System.Data.SqlDbType.SmallInt);
            prm2.Value = mengeArt;
            prms.Add(prm2);
            SqlParameter prm4 = new SqlParameter("@auspraegungID", System.Data.SqlDbType.Int);
            prm4.Value = auspraegungID;
            prms.Add(prm4);
            Cursor.Current = Cursors.WaitCursor;
            DataSet ds = _dbManager.ExecuteProcedure("abaMDEsp_getVaterPalettenBestand", prms);
            Cursor.Current = Cursors.Default;
            if (ds != null && ds.Tables.Count > 0)
            {
                Ptab = ds.Tables[0];
            }
            if (Ptab == null)
            {
                return;
            }

            decimal Scrap2 = 0;
            for (int i = 0; i < Ptab.Rows.Count; i++)
            {
                DataRow dr = Ptab.Rows[i];
                Scrap2 = dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"];
                menge = menge + Scrap2;
            }
            loadVaterPalettenBestandnListView(frmPalettenBestand, Ptab);
        }

        /// <param name="ppsVkVerursacherVorID">ID des Vorgangs aus der PPS, auf dem die paletten-pos erfolgt</param>
        private void paletteVorgangsLagerPlatzAuskunftLoadAuswahlForm(frmAuswahl frmPalettenBestand, int ppsVkVerursacherVorID, string artikelnummer, int mengeart)
        {
            string query;
            DataTable Ptab = null;

            // gibt tabelle mit Lagerplatz, Artikelnummer und Menge aus
            Cursor.Current = Cursors.WaitCursor;
            // The query is a batch of several statements and runs on the publisher, not on the
            // local database.
            query = GetQuery2VorgangsLagerPlatzauskunft(ppsVkVerursacherVorID, artikelnummer, mengeart);
            Ptab = _dbManager.GetDataTableFromPublisher(query, "abaPaletten");
            Cursor.Current = Cursors.Default;
            if (Ptab == null)
            {
                return;
            }

            loadPalettenVorgangsLagerPlatzAuskunftListView(frmPalettenBestand, Ptab);
        }

        /// <summary>
        /// The item's Text is replaced by the row index, so the hidden first column holds the index
        /// and not the LagerplatzID that getItem2palettenBestand put there.
        /// </summary>
        private void loadPalettenBestandnListView(frmLagerBestand frmPalettenBestand, DataTable dt)
        {
            if (dt == null)
            {
                return;
            }

            ListViewItem Zeile;
            DataRow dr;
            for (int i = 0; dt.Rows.Count > i; i++)
            {
                dr = dt.Rows[i];
                Zeile = getItem2palettenBestand(dr);
                Zeile.Text = i.ToString();
                frmPalettenBestand.lstView.Items.Add(Zeile);
            }
        }

        /// <summary>
        /// Same as loadPalettenBestandnListView, for rows from the parent-pallet procedure.
        /// </summary>
        private void loadVaterPalettenBestandnListView(frmLagerBestand frmPalettenBestand, DataTable dt)
        {
            if (dt == null)
            {
                return;
            }

            ListViewItem Zeile;
            DataRow dr;
            for (int i = 0; dt.Rows.Count > i; i++)
            {
                dr = dt.Rows[i];
                Zeile = getItem2VaterPalettenBestand(dr);
                Zeile.Text = i.ToString();
                frmPalettenBestand.lstView.Items.Add(Zeile);
            }
        }

        /// <summary>
        /// Item i is built from row i and its Text is set to i, so a list index maps straight to a
        /// row of _dtAltestesVerfalsdatum.
        /// </summary>
        private void loadAltestesVerfalsdatumInListView(frmAuswahl frmAltestesVerfalsdatum)
        {
            if (_dtAltestesVerfalsdatum == null)
            {
                return;
            }

            ListViewItem Zeile;
            DataRow dr;
            for (int i = 0; _dtAltestesVerfalsdatum.Rows.Count > i; i++)
            {
                dr = _dtAltestesVerfalsdatum.Rows[i];
                Zeile = GetItem2AltestesVerfalsdatum(dr);
                Zeile.Text = i.ToString();
                frmAltestesVerfalsdatum.lstView.Items.Add(Zeile);
            }
        }

        /// <param name="dt">ergebnis tabelle aus GetQuery2VorgangsLagerPlatzauskunft</param>
        private void loadPalettenVorgangsLagerPlatzAuskunftListView(frmAuswahl frmPalettenBestand, DataTable dt)
        {
            if (dt == null)
            {
                return;
            }

            ListViewItem Zeile;
            DataRow dr;
            for (int i = 0; dt.Rows.Count > i; i++)
            {
                dr = dt.Rows[i];
                Zeile = getItemVorgangsLagerPlatzAuskunft(dr);
                frmPalettenBestand.lstView.Items.Add(Zeile);
            }
        }

        /// <summary>
        /// query fuer ermittlung der Lagerplaetze mit Mengen pro Artikelnummer und Mengenart fuer die übergebene Paletten
        /// gibt tabelle mit Lagerplatz, Artikelnummer und Menge aus
        /// </summary>
        /// <param name="ppsVkVerursacherVorID">ID des Vorgangs aus der PPS, der für die Paletten-POS verantwortlich ist</param>
        private string GetQuery2VorgangsLagerPlatzauskunft(int ppsVkVerursacherVorID, string artikelnummer, int megeart)
        {
            // The batch fills a table variable with the base quantity per storage place and
            // article, together with a conversion factor chosen by quantity type. Type 0 uses 1,
            // type 1 uses UmrechnungsfaktorVK, type 2 uses UmrechnungsfaktorVK times
            // UmrechnungsfaktorVPVK, type 3 uses UmrechnungsFaktorLME, and any other type uses 1.
            // Because the position join is restricted to the article, pallets of the process
            // without it still appear with a NULL Artikelnummer.
            string query = "declare @mengeArt as smallint set @mengeArt = " + megeart.ToString() +
                            " declare @table table (LagerplatzID int , Kurzbezeichnung  varchar(150) , MengeBasis money , Artikelnummer varchar(50) , MengeArt smallint , UmrechnungsFaktor money) " +
                            " insert into @table " +
                            " SELECT abaPaletten.LagerplatzID , KHKLagerplaetze.Kurzbezeichnung , SUM(abaPalettenPos.MengeBasis) AS MengeBasis , abaPalettenPos.Artikelnummer , @mengeArt , " +
                            " (CASE WHEN @mengeArt = 0 THEN 1 WHEN @mengeArt = 1 THEN KHKArtikel.UmrechnungsfaktorVK WHEN @mengeArt = 2 THEN KHKArtikel.UmrechnungsfaktorVK * KHKArtikel.UmrechnungsfaktorVPVK WHEN @mengeArt = 3 THEN KHKArtikel.UmrechnungsFaktorLME ELSE 1 END) as UmrechnungsFaktor " +
                            " FROM abaPaletten " +
                            // verknuepft KHKLagerplaetze und Palette über Platz ID mit selbem Mandanten
                             " INNER JOIN KHKLagerplaetze " +
                            " ON (KHKLagerplaetze.PlatzID = abaPaletten.LagerplatzID AND KHKLagerplaetze.Mandant = abaPaletten.Mandant) " +
                            
                            // verknüpft Lagerorte und Platz über Lagerkennung mit selbem Mandanten
                            " INNER JOIN KHKLagerorte   ON (KHKLagerplaetze.Lagerkennung = KHKLagerorte.Lagerkennung AND KHKLagerplaetze.Mandant = KHKLagerorte.Mandant) " +

                            // verknüpft abaPaletten und abaPalettenPos über NVE, BelegJahr und Mandant
                            // sowie die Artikelnummer
                            " LEFT JOIN abaPalettenPos " +
                            "  ON (abaPaletten.Mandant = abaPalettenPos.Mandant" +
                            " AND abaPaletten.Versandeinheit = abaPalettenPos.Versandeinheit" +
                            " AND abaPaletten.Belegjahr = abaPalettenPos.Belegjahr" +
                            " AND abaPalettenPos.Artikelnummer = " + Tools.Str2Sql(artikelnummer, true) + ")"+

                            // verknüpft KHKArtikel und abaPalettenPos über Artikel-Nr. und Mandant
                            " LEFT JOIN KHKArtikel" +
                            "  ON (KHKArtikel.Artikelnummer = abaPalettenPos.Artikelnummer" +
                            "  AND KHKArtikel.Mandant = abaPalettenPos.Mandant)"+

                            " WHERE abaPaletten.PpsVkVerursacherVorID = " + ppsVkVerursacherVorID.ToString() + 
                            " AND abaPaletten.Mandant = " + MandantID.ToString()+ 
                            " AND abaPaletten.IstInBestand = -1 " +
                            " AND KHKLagerorte.USER_IstKommissionierlager = -1 " +
                            " GROUP BY abaPaletten.LagerplatzID , KHKLagerplaetze.Kurzbezeichnung , abaPalettenPos.Artikelnummer , KHKArtikel.UmrechnungsfaktorVK , KHKArtikel.UmrechnungsfaktorVPVK , KHKArtikel.UmrechnungsFaktorLME" +
                            " ORDER BY abaPaletten.LagerplatzID";

            // Menge is MengeBasis times the factor, with a NULL base counted as 0. For example,
            // 240 with factor 0.5 gives 120. A NULL factor, for example when no KHKArtikel row
            // matched, gives a NULL Menge, which the list shows as 0.
            query = query + " select t.*, isnull(t.MengeBasis,0) * t.Umrechnungsfaktor as Menge from @table t order by t.LagerplatzID";

            return query;
        }

        /// <summary>
        /// Builds a list row from a myHashtable record. The values are cast without null checks,
        /// Text is always "0", and the storage place name is read through a Lager lookup for each
        /// row.
        /// </summary>
        private ListViewItem GetItem2AltestesVerfalsdatum(myHashtable htDatensatze)
        {
            Lager Lagerplatz = null;
            System.DateTime Verfallsdatum;
            string Kurzbezeichnung = string.Empty;
            int TextIndex = 0;
            decimal Menge = 0;
            int L_LagerplatzID = -1;
            string L_Charge;

            Lagerplatz = new Lager(_dbManager, _tools, MandantID, string.Empty);
            ListViewItem LVItem = new ListViewItem();
            L_LagerplatzID = (int)htDatensatze.getItem("LagerplatzID");
            L_Charge = htDatensatze.getItem("Charge").ToString().Trim();
            Menge = (decimal)htDatensatze.getItem("Menge");
            Verfallsdatum = (System.DateTime)htDatensatze.getItem("Verfallsdatum");
            Lagerplatz.ReadLagerPlatzID(L_LagerplatzID.ToString());
            if (Lagerplatz.IsInitialize)
            {
                Kurzbezeichnung = Lagerplatz.Kurzbezeichnung;
            }
            LVItem.Text = TextIndex.ToString();
            LVItem.SubItems.Add(Kurzbezeichnung);
            LVItem.SubItems.Add(L_Charge);
            LVItem.SubItems.Add(Menge.ToString());
            LVItem.SubItems.Add(Verfallsdatum.ToString(Tools.CurrentDateFormat));

            return LVItem;
        }

        /// <summary>
        /// Takes the storage place, name and quantity from a stock row, using 0 or an empty string
        /// for NULL values. The LagerplatzID placed in Text is later replaced by the row index.
        /// </summary>
        private ListViewItem getItem2palettenBestand(DataRow dr)
        {
            int LagerPlatz = (dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"]);
            string Kurzbezeichnung = (dr.IsNull("Kurzbezeichnung") ? "" : (string)dr["Kurzbezeichnung"]);
            decimal Menge = (dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"]);

            ListViewItem LVItem = new ListViewItem();
            LVItem.Text = LagerPlatz.ToString();
            LVItem.SubItems.Add(Kurzbezeichnung);
            LVItem.SubItems.Add(Menge.ToString("G0"));
            return LVItem;
        }


        /// <summary>
        /// Like getItem2palettenBestand, with the parent Versandeinheit as an extra first sub item,
        /// which matches the column order of OpenVaterPalettenBestand.
        /// </summary>
        private ListViewItem getItem2VaterPalettenBestand(DataRow dr)
        {
            int LagerPlatz = (dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"]);
            long Vatveinheit = (dr.IsNull("Versandeinheit") ? 0 : (long)dr["Versandeinheit"]);
            string Kurzbezeichnung = (dr.IsNull("Kurzbezeichnung") ? "" : (string)dr["Kurzbezeichnung"]);
            decimal Menge = (dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"]);

            ListViewItem LVItem = new ListViewItem();
            LVItem.Text = LagerPlatz.ToString();
            LVItem.SubItems.Add(Vatveinheit.ToString());
            LVItem.SubItems.Add(Kurzbezeichnung);
            LVItem.SubItems.Add(Menge.ToString("G0"));
            return LVItem;
        }

        /// <summary>
        /// A NULL Artikelnummer comes from pallets of the process that do not hold the requested
        /// article, and is shown as the fixed placeholder text.
        /// </summary>
        private ListViewItem getItemVorgangsLagerPlatzAuskunft(DataRow dr)
        {
            int LagerPlatz = (dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"]);
            string Kurzbezeichnung = (dr.IsNull("Kurzbezeichnung") ? "" : (string)dr["Kurzbezeichnung"]);
            string Artikelnummer = (dr.IsNull("Artikelnummer") ? "<weit. Artikel>" : (string)dr["Artikelnummer"]);
            decimal Menge = (dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"]);

            ListViewItem LVItem = new ListViewItem();
            LVItem.Text = LagerPlatz.ToString();
            LVItem.SubItems.Add(Kurzbezeichnung);
            LVItem.SubItems.Add(Artikelnummer);
            LVItem.SubItems.Add(Menge.ToString("G0"));
            return LVItem;
        }

        /// <summary>
        /// Builds one oldest-expiry row. The storage place name comes from the row when the column
        /// exists, as it does for procedure results; otherwise it is read through a Lager lookup
        /// for each row. The St column shows a release marker only when the three Mandant
        /// properties all exist and the row has a USER_IstFreigegeben column.
        /// </summary>
        private ListViewItem GetItem2AltestesVerfalsdatum(DataRow dr)
        {
            Int32 Index = 0;
            string Kurzbezeichnung = string.Empty, Charge;
            DateTime Verfallsdatum;
            decimal Menge = 0;
            int LagerplatzID = -1;
            short? freigegeben = null;
            string freigegeben_ = string.Empty;

            ListViewItem LVItem = new ListViewItem();
            LagerplatzID = dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"];
            Charge = dr.IsNull("Charge") ? "" : dr["Charge"].ToString().Trim();

            Menge = dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"];
            Verfallsdatum = dr.IsNull("Verfallsdatum") ? new DateTime() : (DateTime)dr["Verfallsdatum"]; 


            if (dr.Table.Columns.Contains("USER_IstFreigegeben"))
            {
                if (!dr.IsNull("USER_IstFreigegeben"))
                {
                    freigegeben = (short)dr["USER_IstFreigegeben"];
                }
                var settingVirtFreig = this._mandant.MandantEigenschaft(250203804, 0);
                if (settingVirtFreig.Exist)
                {
                    var settingVirtFreigOFF = this._mandant.MandantEigenschaft(250203805, 0);
                    if (settingVirtFreigOFF.Exist)
                    {
                        var settingVirtFreigON = this._mandant.MandantEigenschaft(250203806, 0);
                        if (settingVirtFreigON.Exist )
                        {
                            // -1 takes the text of property 250203805 with no colour. 0 takes the
                            // text of 250203804 and turns the row red. NULL or any other value
                            // takes 250203804 and turns the row blue.
                            if (freigegeben == -1)
                            {
                                freigegeben_ = this._mandant.MandantEigenschaft(250203805, 0).Wert;
                            }
                            else if (freigegeben == 0)
                            {
                                freigegeben_ = this._mandant.MandantEigenschaft(250203804, 0).Wert;
                                LVItem.BackColor = System.Drawing.Color.Red;
                            }
                            else
                            {
                                freigegeben_ = this._mandant.MandantEigenschaft(250203804, 0).Wert;
                                LVItem.BackColor = System.Drawing.Color.Blue;
                            }
                        }
                    }
                }
            }

            if (dr.Table.Columns.Contains("Kurzbezeichnung"))
            {
                Kurzbezeichnung = dr.IsNull("Kurzbezeichnung") ? "" : (string)dr["Kurzbezeichnung"];
            }
            else
            {
                Lager Lagerplatz = new Lager(_dbManager, _tools, MandantID, string.Empty);
                Lagerplatz.ReadLagerPlatzID(LagerplatzID.ToString());
                if (Lagerplatz.IsInitialize)
                {
                    Kurzbezeichnung = Lagerplatz.Kurzbezeichnung;
                }
            }

            LVItem.Text = Index.ToString();
            LVItem.SubItems.Add(Kurzbezeichnung);
            LVItem.SubItems.Add(Charge);

            // Texts longer than one character are cut to their upper-cased first letter, so "frei"
            // is shown as "F". An empty or one-character text is shown as it is.
            if (freigegeben_.Length > 1)
            {
                LVItem.SubItems.Add(freigegeben_.ToUpper().Substring(0, 1));

            }
            else
            {
                LVItem.SubItems.Add(freigegeben_);
            }
            LVItem.SubItems.Add(Menge.ToString("G0"));
            LVItem.SubItems.Add(Verfallsdatum.ToString(Tools.CurrentDateFormat));
            return LVItem;
        }

        /// <summary>
        /// Selects every list item whose myHashtable record has the given storage place and batch.
        /// Item and record indexes must match one to one.
        /// </summary>
        private void AltestesVerfalsdatumMarkieren(frmAuswahl frmAltestesVerfalsdatum, int LagerplatzID, string Charge, System.Collections.ArrayList Datensatze)
        {
            int x = -1;
            myHashtable ht;
            int tLagerplatzID;
            string tCharge;
            for (int Index = 0; Datensatze.Count > Index; Index++)
            {
                ht = (myHashtable)Datensatze[Index];
                tLagerplatzID = (int)ht.getItem("LagerplatzID");
                tCharge = (string)ht.getItem("Charge");
                if (tLagerplatzID == LagerplatzID)
                {
                    if (tCharge == Charge)
                    {
                        x = Index;
                        frmAltestesVerfalsdatum.lstView.Items[x].Selected = true;
                    }
                }
            }
        }


        /// <summary>
        /// Selects every list item whose row in _dtAltestesVerfalsdatum has the given storage place
        /// and batch, relying on item i being built from row i. A NULL batch compares as "", and a
        /// NULL place as 0.
        /// </summary>
        private void AltestesVerfalsdatumMarkieren(frmAuswahl frmAltestesVerfalsdatum, int LagerplatzID, string Charge)
        {
            int x = -1;
            int tLagerplatzID;
            string tCharge;
            DataRow dr;
            for (int Index = 0; _dtAltestesVerfalsdatum.Rows.Count > Index; Index++)
            {
                dr = _dtAltestesVerfalsdatum.Rows[Index];
                tLagerplatzID = dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"];
                tCharge = dr.IsNull("Charge") ? "" : dr["Charge"].ToString().Trim();
                if (tLagerplatzID == LagerplatzID)
                {
                    if (tCharge == Charge)
                    {
                        x = Index;
                        frmAltestesVerfalsdatum.lstView.Items[x].Selected = true;
                    }
                }
            }
        }
        #endregion

        #region chargen

        /// <summary>
        /// offnet die frmAuswahl mit Lagerplatze die vorhandene Chargen beinhalten
        /// </summary>
        /// <param name="formLocation">location wie 'Verfallsdatum -Positionen Suchen'</param>
        /// <param name="artikelnummer">artikelnummer</param>
        /// <param name="chargen">chargen objekt</param>
        public DialogResult OpenChargenLagerplatze(System.Drawing.Point formLocation, string artikelnummer, List<Structurs.PositionCharge> chargen, out String charge, bool autoSync)
        {
            frmAuswahl frmChargenLagerplatze = new frmAuswahl();
            // Resets the stored storage place first, so a cancelled dialog or one with no
            // selection leaves -1.
            this._selectedDialogBestandLager = -1;
            charge = "";
            frmChargenLagerplatze.Text = "";
            frmChargenLagerplatze.lstView.View = View.Details;
            frmChargenLagerplatze.lstView.CheckBoxes = false;
            frmChargenLagerplatze.lstView.FullRowSelect = true;
            ColumnHeader Spalte0 = new ColumnHeader();
            Spalte0.Text = "Index";
            Spalte0.TextAlign = HorizontalAlignment.Center;
            Spalte0.Width = 0;
            frmChargenLagerplatze.lstView.Columns.Add(Spalte0);
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = "LagerplatzID";
            Spalte1.TextAlign = HorizontalAlignment.Center;
            Spalte1.Width = 0;
            frmChargenLagerplatze.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = Strings.String("*", 11).String;
            Spalte2.TextAlign = HorizontalAlignment.Left;
            Spalte2.Width = -2;
            frmChargenLagerplatze.lstView.Columns.Add(Spalte2);
            ColumnHeader Spalte3 = new ColumnHeader();
            Spalte3.Text = Strings.String("*", 66).String;
            Spalte3.TextAlign = HorizontalAlignment.Left;
            Spalte3.Width = -2;
            frmChargenLagerplatze.lstView.Columns.Add(Spalte3);
            ColumnHeader Spalte4 = new ColumnHeader();
            Spalte4.Text = Strings.String("*", 60).String;
            Spalte4.TextAlign = HorizontalAlignment.Left;
            Spalte4.Width = -2;
            frmChargenLagerplatze.lstView.Columns.Add(Spalte4);
            ColumnHeader Spalte5 = new ColumnHeader();
            Spalte5.Text = Strings.String("*", 228).String;
            Spalte5.TextAlign = HorizontalAlignment.Left;
            Spalte5.Width = -2;
            frmChargenLagerplatze.lstView.Columns.Add(Spalte5);
            Cursor.Current = Cursors.WaitCursor;
            ChargenLagerplatzeLoadAuswahlForm(artikelnummer, chargen, frmChargenLagerplatze, autoSync);
            Cursor.Current = Cursors.Default;
            frmChargenLagerplatze.ShowDialog();
            if (frmChargenLagerplatze.DialogResult == DialogResult.OK)
            {
                if (frmChargenLagerplatze.lstView.SelectedIndices.Count != 0)
                {
                    int SelectedIndex = frmChargenLagerplatze.lstView.SelectedIndices[0];
                    ListViewItem Zeile = frmChargenLagerplatze.lstView.Items[SelectedIndex];
                    // SubItems[1] is the hidden LagerplatzID column and SubItems[3] the batch,
                    // following the order set in GetItem2ChargenLagerplatze.
                    this._selectedDialogBestandLager = int.Parse(Zeile.SubItems[1].Text);
                    charge = Zeile.SubItems[3].Text;
                }
            }
            return frmChargenLagerplatze.DialogResult;
        }

        /// <summary>
        /// autoSync chooses the publisher, otherwise the local database is used. The first row is
        /// preselected, so confirming without touching the list picks the first storage place.
        /// </summary>
        private void ChargenLagerplatzeLoadAuswahlForm(string artikelnummer, List<Structurs.PositionCharge> chargen, frmAuswahl frmChargenLagerplatze, bool autoSync)
        {
            string query;
            query = GetQuery2ChargenLagerplatze(artikelnummer, chargen);
            DataTable PalPos;
            if (autoSync)
            {
                PalPos = _dbManager.GetDataTableFromPublisher(query, "");
            }
            else
            {
                PalPos = _dbManager.GetDataTable(query, "");
            }

            if (PalPos != null)
            {
                ListViewItem LVItem;
                for (int i = 0; PalPos.Rows.Count > i; i++)
                {
                    LVItem = GetItem2ChargenLagerplatze(PalPos.Rows[i], chargen);
                    LVItem.Text = i.ToString();
                    frmChargenLagerplatze.lstView.Items.Add(LVItem);
                }

                if (frmChargenLagerplatze.lstView.Items.Count > 0)
                {
                    frmChargenLagerplatze.lstView.Items[0].Selected = true;
                }
            }
        }

        /// <summary>
        /// ORs together one condition for each non-empty batch, so batches A1, "" and B2 give
        /// Charge = Str2Sql(A1) OR Charge = Str2Sql(B2). The list needs at least one non-empty
        /// batch, because the filter is placed inside AND ( ). Only in-stock pallets of the Mandant
        /// are searched, and the rows come back by storage place and then batch.
        /// </summary>
        private string GetQuery2ChargenLagerplatze(string artikelnummer, List<Structurs.PositionCharge> chargen)
        {
            string query;

            StringBuilder filterChargen = new StringBuilder("");
            for (int i = 0; i < chargen.Count; i++)
            {
                string charge = chargen[i].Charge;
                if (charge != "")
                {
                    if (filterChargen.ToString() == "")
                    {
                        filterChargen.Append(" abaPalettenPosChargen.Charge = " + Tools.Str2Sql(charge));
                    }
                    else
                    {
                        filterChargen.Append(" OR abaPalettenPosChargen.Charge = " + Tools.Str2Sql(charge));
                    }
                }
            }
            query = "SELECT abaPaletten.LagerplatzID, SUM(abaPalettenPos.Menge) AS Menge, KHKChargen.Charge, KHKChargen.Verfallsdatum " +
                    " FROM abaPaletten " +
                    " INNER JOIN abaPalettenPos ON " +
                    " (abaPaletten.Mandant = abaPalettenPos.Mandant AND abaPaletten.Versandeinheit = abaPalettenPos.Versandeinheit AND abaPaletten.Belegjahr = abaPalettenPos.Belegjahr) " +
                    " INNER JOIN abaPalettenPosChargen ON (abaPalettenPosChargen.Mandant = abaPalettenPos.Mandant AND abaPalettenPosChargen.Versandeinheit = abaPalettenPos.Versandeinheit AND abaPalettenPosChargen.Belegjahr = abaPalettenPos.Belegjahr) " +
                    " INNER JOIN KHKChargen ON (abaPalettenPos.Artikelnummer = KHKChargen.Artikel AND abaPalettenPosChargen.Charge = KHKChargen.Charge AND abaPalettenPosChargen.Mandant = KHKChargen.Mandant) " +
                    " WHERE abaPalettenPos.Artikelnummer = " + Tools.Str2Sql(artikelnummer, false) +
                    " AND abaPalettenPos.Mandant = " + MandantID.ToString() +
                    " AND abaPaletten.IstInBestand = -1 " +
                    " AND (" + filterChargen.ToString() + ")" +
                    " GROUP BY abaPaletten.LagerplatzID,abaPalettenPos.Artikelnummer" +
                    ",KHKChargen.Charge, KHKChargen.Verfallsdatum " +
                    " ORDER BY abaPaletten.LagerplatzID,KHKChargen.Charge";
            return query;
        }

        /// <summary>
        /// Builds one storage place and batch row, with the storage place name read through a Lager
        /// lookup. Rows whose batch is one of the passed batches are coloured light green.
        /// </summary>
        private ListViewItem GetItem2ChargenLagerplatze(DataRow dr, List<Structurs.PositionCharge> chargen)
        {
            Lager Lagerplatz = null;
            Int32 Index = 0;
            System.DateTime Verfallsdatum;
            string Kurzbezeichnung = string.Empty, Charge;
            decimal Menge = 0;

            Lagerplatz = new Lager(_dbManager, _tools, MandantID, string.Empty);
            ListViewItem LVItem = new ListViewItem();
            int LagerplatzID = dr.IsNull("LagerplatzID") ? 0 : (int)dr["LagerplatzID"];
            Charge = dr.IsNull("Charge") ? "" : (string)dr["Charge"];
            Menge = dr.IsNull("Menge") ? 0 : (decimal)dr["Menge"];
            Verfallsdatum = dr.IsNull("Verfallsdatum") ? new DateTime() : (DateTime)dr["Verfallsdatum"];
            Lagerplatz.ReadLagerPlatzID(LagerplatzID.ToString());
            if (Lagerplatz.IsInitialize)
            {
                Kurzbezeichnung = Lagerplatz.Kurzbezeichnung;
            }
            LVItem.Text = Index.ToString();
            LVItem.SubItems.Add(LagerplatzID.ToString());
            LVItem.SubItems.Add(Kurzbezeichnung);
            LVItem.SubItems.Add(Charge);
            LVItem.SubItems.Add(Menge.ToString("G0"));
            LVItem.SubItems.Add(Verfallsdatum.ToString(Tools.CurrentDateFormat));

            for (int i = 0; i < chargen.Count; i++)
            {
                if (chargen[i].Charge == Charge)
                {
                    LVItem.BackColor = System.Drawing.Color.LightGreen;
                    break;
                }
            }
            return LVItem;
        }

        #endregion

        #region Palettenauswahl

        /// <summary>
        /// Lets the user choose one of several pallets. Confirming with nothing selected shows
        /// message 5158 and reopens the dialog. Confirming with a selection returns the row index,
        /// and parses the year and Versandeinheit from the row. Any other result ends with index -1
        /// and zero values. The cursor present at entry is restored at the end.
        /// </summary>
        public DialogResult OpenPalettenDialog(DataSet dsPalette, out short Belegjahr, out long Versandeinheit, out int SelectedIndex)
        {
            Belegjahr = 0;
            Versandeinheit = 0;
            SelectedIndex = -1;
            frmAuswahl frmPal = new frmAuswahl();
            frmPal.Text = "Paletten Auswahl";
            frmPal.lstView.View = View.Details;
            frmPal.lstView.CheckBoxes = false;
            frmPal.lstView.FullRowSelect = true;
            ColumnHeader Spalte1 = new ColumnHeader();
            Spalte1.Text = "Belegjahr";
            Spalte1.TextAlign = HorizontalAlignment.Left;
            frmPal.lstView.Columns.Add(Spalte1);
            ColumnHeader Spalte2 = new ColumnHeader();
            Spalte2.Text = "NVE";
            Spalte2.TextAlign = HorizontalAlignment.Left;
            frmPal.lstView.Columns.Add(Spalte2);
            Cursor aktuellerCursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            LoadPalettenDialog(frmPal, dsPalette);
            Cursor.Current = Cursors.Default;
            bool dialogloop = false;
            do
            {
                dialogloop = false;
                frmPal.ShowDialog();
                if (frmPal.DialogResult == DialogResult.OK && frmPal.lstView.SelectedIndices.Count == 0)
                {
                    Messages.ZeigeMeldung(5158);
                    dialogloop = true;
                }
                else if (frmPal.DialogResult == DialogResult.OK && frmPal.lstView.SelectedIndices.Count != 0)
                {
                    int SelIndex = frmPal.lstView.SelectedIndices[0];
                    SelectedIndex = SelIndex;
                    ListViewItem Zeile = frmPal.lstView.Items[SelIndex];
                    Belegjahr = short.Parse(Zeile.Text);
                    Versandeinheit = long.Parse(Zeile.SubItems[1].Text);
                    dialogloop = false;
                }
                else
                {
                    dialogloop = false;
                }
            } while (dialogloop);
            Cursor.Current = aktuellerCursor;
            return frmPal.DialogResult;
        }

        /// <summary>
        /// Adds one item for each abaPaletten row in table order, so the selected index equals the
        /// DataTable row index that InitPalette(DataSet) reads.
        /// </summary>
        private void LoadPalettenDialog(frmAuswahl frmPal, DataSet dsPalette)
        {
            ListViewItem LVItem;
            DataTable dtPaletten = dsPalette.Tables["abaPaletten"];

            for (int i = 0; dtPaletten.Rows.Count > i; i++)
            {
                LVItem = GetItem2Palette(dtPaletten.Rows[i]);
                if (LVItem == null)
                {
                    return;
                }
                frmPal.lstView.Items.Add(LVItem);
            }
        }

        /// <summary>
        /// Builds one item with Belegjahr as Text and Versandeinheit as the first sub item. A cast
        /// failure is swallowed, and the item keeps whatever was set before the failure.
        /// </summary>
        private ListViewItem GetItem2Palette(DataRow drPalette)
        {
            ListViewItem Item = new ListViewItem();
            try
            {
                short Belegjahr = (short)drPalette["Belegjahr"];
                long Versandeinheit = (long)drPalette["Versandeinheit"];

                Item.Text = Belegjahr.ToString();
                Item.SubItems.Add(Versandeinheit.ToString());
            }
            catch { }
            return Item;
        }

        #endregion

        #region helper methods for InitPalette
        /// <summary>
        /// Requires the tables abaPaletten, abaPalettenPos and abaPalettenPosChargen and at least
        /// one pallet row. abaPalettenPosSerienNr is not required, and the position table may be
        /// empty.
        /// </summary>
        private Boolean CheckPaletteDataset(DataSet dsPalette)
        {
            Boolean retVal = true;

            if (dsPalette == null)
            {
                return retVal = false;
            }
            if (!dsPalette.Tables.Contains("abaPaletten"))
            {
                return retVal = false;
            }
            if (!dsPalette.Tables.Contains("abaPalettenPos"))
            {
                return retVal = false;
            }
            if (!dsPalette.Tables.Contains("abaPalettenPosChargen"))
            {
                return retVal = false;
            }
            DataTable dtPaletten = dsPalette.Tables["abaPaletten"];
            DataTable dtPositionen = dsPalette.Tables["abaPalettenPos"];
            if (dtPaletten.Rows.Count == 0)
            {
                return retVal = false;
            }
            return retVal;
        }

        /// <summary>
        /// Maps one abaPaletten row onto a PaletteStruct, then applies it through
        /// InitPalette(PaletteStruct). NULL values become 0, false, an empty string, or Ungeprueft
        /// for the status. Herstellungsdatum, the weights, VaterPosIndex and IstWebServiceRequest
        /// are optional columns. Any other missing column throws and reaches the catch block.
        /// </summary>
        private void InitPalette(DataRow drPalette)
        {

            Structurs.PaletteStruct PaletteDBdata = new Structurs.PaletteStruct();
            if (drPalette == null)
            {
                return;
            }
            try
            {

                PaletteDBdata.Versandeinheit = (drPalette.IsNull("Versandeinheit") ? 0 : (long)drPalette["Versandeinheit"]);
                PaletteDBdata.PalID = (drPalette.IsNull("PalID") ? 0 : (int)drPalette["PalID"]);
                PaletteDBdata.BelegJahr = (drPalette.IsNull("Belegjahr") ? (Int16)0 : (Int16)drPalette["Belegjahr"]);
                if (drPalette.Table.Columns.Contains("Herstellungsdatum"))
                {
                    PaletteDBdata.HerstellungsDatum = (drPalette.IsNull("Herstellungsdatum") ? new DateTime(0) : (DateTime)drPalette["Herstellungsdatum"]);
                }
                else
                {
                    PaletteDBdata.HerstellungsDatum = new DateTime(0); 
                }
                PaletteDBdata.FreigabeStatus = (drPalette.IsNull("FreigabeStatus") ? Enumerations.FreigabeStatus.Ungeprueft : (Enumerations.FreigabeStatus)drPalette["FreigabeStatus"]);
                if (drPalette.Table.Columns.Contains("Nettogewicht"))
                {
                    PaletteDBdata.Nettogewicht = (drPalette.IsNull("Nettogewicht") ? 0 : (decimal)drPalette["Nettogewicht"]);
                }
                else
                {
                    PaletteDBdata.Nettogewicht = 0;
                }
                if (drPalette.Table.Columns.Contains("Bruttogewicht"))
                {
                    PaletteDBdata.Bruttogewicht = (drPalette.IsNull("Bruttogewicht") ? 0 : (decimal)drPalette["Bruttogewicht"]);
                }
                else
                {
                    PaletteDBdata.Bruttogewicht = 0;
                }
                PaletteDBdata.Sperrgrund = (drPalette.IsNull("Sperrgrund") ? (Int16)0 : (Int16)drPalette["Sperrgrund"]);
                PaletteDBdata.Ziellager = (drPalette.IsNull("ZielLagerplatzID") ? 0 : (int)drPalette["ZielLagerplatzID"]);
                // Flags are read as Int16 and converted with Tools.KHKBooleanToBool. A NULL flag
                // becomes false.
                PaletteDBdata.IstAnbruchPalette = (drPalette.IsNull("IstAnbruchPalette")) ? false : Tools.KHKBooleanToBool((Int16)drPalette["IstAnbruchPalette"]);
                PaletteDBdata.IstScanVerarbeitet = (drPalette.IsNull("IstScanVerarbeitet")) ? false : Tools.KHKBooleanToBool((Int16)drPalette["IstScanVerarbeitet"]);
                PaletteDBdata.IstGeloescht = (drPalette.IsNull("IstGeloescht")) ? false : Tools.KHKBooleanToBool((Int16)drPalette["IstGeloescht"]);
                PaletteDBdata.IstInBestand = (drPalette.IsNull("IstInBestand")) ? false : Tools.KHKBooleanToBool((Int16)drPalette["IstInBestand"]);
                PaletteDBdata.LagerPlatzID = (drPalette.IsNull("LagerplatzID") ? 0 : (int)drPalette["LagerplatzID"]);
                PaletteDBdata.Aktiv = (drPalette.IsNull("Aktiv")) ? false : Tools.KHKBooleanToBool((Int16)drPalette["Aktiv"]);
                PaletteDBdata.AktuelleInventurBelegID = (drPalette.IsNull("AktuelleInventurBelegID") ? 0 : (int)drPalette["AktuelleInventurBelegID"]);
                PaletteDBdata.ProdAuftragNr = (drPalette.IsNull("ProdAuftragNr") ? 0 : (int)drPalette["ProdAuftragNr"]);
                PaletteDBdata.Ladungstraeger = (drPalette.IsNull("Ladungstraeger") ? "" : (String)drPalette["Ladungstraeger"]);

                PaletteDBdata.VaterVersandeinheit = (drPalette.IsNull("VaterVersandeinheit") ? 0 : (long)drPalette["VaterVersandeinheit"]);
                PaletteDBdata.VaterBelegjahr = (drPalette.IsNull("VaterBelegjahr") ? (Int16)0 : (Int16)drPalette["VaterBelegjahr"]);
                if (drPalette.Table.Columns.Contains("VaterPosIndex"))
                {
                    PaletteDBdata.VaterPosIndex = (drPalette.IsNull("VaterPosIndex") ? (Int16)0 : (Int16)drPalette["VaterPosIndex"]);
                }

                if (drPalette.Table.Columns.Contains("IstWebServiceRequest"))
                {
                    PaletteDBdata.IstWebServiceRequest = true;
                }
                else
                {
                    PaletteDBdata.IstWebServiceRequest = false;
                }


                this.InitPalette(PaletteDBdata);
            }
            catch (Exception exc)
            {
                string Zeile;
                if (exc.InnerException != null)
                {
                    Zeile = exc.Message;
                }
                else
                {
                    Zeile = Messages.MeldungString(5024);
                    Zeile = String.Format(Zeile, "abaPaletten");
                    Zeile = Zeile + "\nFunktion \n'InitPalette(DataRow)' - " + exc.Message;
                    Zeile = Tools.ChangeKHKSeparotorSymbol(Zeile);
                }
                // The rethrown exception carries an inner exception, so InitPalette(DataSet)
                // passes this message on without adding its own text.
                throw (new Exception(Zeile, new Exception(Zeile)));
            }
        }

        /// <summary>
        /// Appends the positions of one pallet row to PalettePosList. Only positions with the row's
        /// Mandant, Versandeinheit and Belegjahr are taken. Each new position gets the
        /// scanned-position table from the DataSet. InitPalette(DataRow) must have run first,
        /// because the positions are constructed with this.MandantID and this.BelegJahr.
        /// </summary>
        private void InitPalettePositionen(DataRow drPalette, DataSet dsPalette)
        {
            if (dsPalette == null)
            {
                return;
            }
            if (!CheckPaletteDataset(dsPalette))
            {
                return;
            }
            try
            {
                PalettePos tmpPPos;
                DataTable dtPositionen;
                DataRow drPos;
                Int16 MandantID = (Int16)drPalette["Mandant"];
                long Versandeinheit = (long)drPalette["Versandeinheit"];
                Int16 Belegjahr = (Int16)drPalette["Belegjahr"];
                dtPositionen = dsPalette.Tables["abaPalettenPos"];

                for (int y = 0; y < dtPositionen.Rows.Count; y++)
                {
                    drPos = dtPositionen.Rows[y];
                    decimal MengeBasis = drPos.IsNull("MengeBasis") ? 0 : (decimal)drPos["MengeBasis"];
                    // When the current document type has Bestandswirkung 0 or -1, positions with
                    // MengeBasis at or below 0 are skipped. For example, MengeBasis 10, 0 and -3
                    // keep only the position with 10. Without a session or document type, every
                    // position is kept.
                    if (this._session != null && this._session.aktuellerBeleg != null && this._session.aktuellerBeleg.Belegart != null)
                    {
                        if (this._session.aktuellerBeleg.Belegart.Bestandswirkung == 0 || this._session.aktuellerBeleg.Belegart.Bestandswirkung == -1)
                        {
                            if (MengeBasis <= 0)
                            {
                                continue;
                            }
                        }
                    }
                    if ((Int16)drPos["Mandant"] == MandantID &&
                        (long)drPos["Versandeinheit"] == Versandeinheit &&
                        (Int16)drPos["Belegjahr"] == Belegjahr)
                    {
                        tmpPPos = new PalettePos(_dbManager, _tools, this.MandantID, this.BelegJahr);
                        tmpPPos.InitPalettePos(drPos, dsPalette);
                        if (tmpPPos.IsInitialize)
                        {
                            PalettePosList.Add(tmpPPos);
                            tmpPPos.SetMengeBasisGescannt(dsPalette);
                        }
                    }
                }

                // Wenn es keine Artikel gibt, dann füge eine leere Zeile an die Position der Paletten hinzu.
                if (dtPositionen.DefaultView.Count == 0)
                {
                    tmpPPos = new PalettePos(_dbManager, _tools, this.MandantID, this.BelegJahr);
                    tmpPPos.Artikel.Bezeichnung1 = Strings.String("*", 284).String;
                    PalettePosList.Add(tmpPPos);
                }
            }
            catch (Exception exc)
            {
                string Zeile;
                if (exc.InnerException != null)
                {
                    Zeile = exc.Message;
                }
                else
                {
                    Zeile = "Initalisierung der Palette fehlgeschlagen!";
                    Zeile = Zeile + "\nFunktion \n'InitPalettePositionen(DataRow,DataSet)' - " + exc.Message;
                    Zeile = Tools.ChangeKHKSeparotorSymbol(Zeile);
                }
                throw (new Exception(Zeile, new Exception(Zeile)));
            }
        }

        #endregion helper methods for InitPalette

        #region get data methods
        /// <summary>
        /// In online mode the publisher is asked first, and the local database is used when that
        /// returns null. Offline mode reads only locally. Both paths name the tables abaPaletten,
        /// abaPalettenPos, abaPalettenPosChargen and abaPalettenPosSerienNr.
        /// </summary>
        public DataSet GetDataSet2Palette(short belegjahr, long nve)
        {
            DataSet retval = null;
            if (this._dbManager.Konfiguration.Settings.Online)
            {
                retval = GetDataSet2PaletteFromPublisher(belegjahr, nve);
                if (retval == null)
                {
                    retval = GetDataSet2PaletteFromCE(belegjahr, nve);
                }
            }
            else
            {
                retval = GetDataSet2PaletteFromCE(belegjahr, nve);
            }

            return retval;
        }

        /// <summary>
        /// Reads the pallet, its positions, batches with expiry date, and serial numbers from the
        /// local database into one DataSet. With a belegjahr of 0, the first pallet row's year is
        /// used for the child queries. When no pallet row is found, the DataSet holds only the
        /// empty abaPaletten table, which CheckPaletteDataset rejects.
        /// </summary>
        private DataSet GetDataSet2PaletteFromCE(short belegjahr, long nve)
        {
            DataRow dr;
            DataSet ds = new DataSet("Palette");
            DataTable dt;
            string sqlstr = string.Empty;
            sqlstr = "SELECT abaPaletten.Mandant,abaPaletten.Versandeinheit,abaPaletten.Belegjahr,abaPaletten.PalID" +
                     ",abaPaletten.Herstellungsdatum,abaPaletten.IstFreigegeben,abaPaletten.FreigabeStatus,abaPaletten.Nettogewicht" +
                     ",abaPaletten.Bruttogewicht,abaPaletten.Sperrgrund,abaPaletten.ZielLagerplatzID,abaPaletten.IstAnbruchPalette" +
                     ",abaPaletten.IstScanVerarbeitet,abaPaletten.IstGeloescht,abaPaletten.IstInBestand,abaPaletten.LagerplatzID" +
                     ",abaPaletten.Aktiv,abaPaletten.AktuelleInventurBelegID,abaPaletten.ProdAuftragNr,abaPalettenLadungstraeger.Ladungstraeger,abaPaletten.VaterVersandeinheit,abaPaletten.VaterBelegjahr" +
                     " FROM abaPaletten  left join abaPalettenLadungstraeger " +
                     " ON abaPalettenLadungstraeger.Mandant = abaPaletten.Mandant AND abaPalettenLadungstraeger.Versandeinheit = abaPaletten.Versandeinheit and abaPalettenLadungstraeger.BelegJahr = abaPaletten.Belegjahr " +
                     " WHERE abaPaletten.Mandant = " + MandantID.ToString() + " AND abaPaletten.Versandeinheit = " + nve.ToString();
            if (belegjahr != 0)
            {
                sqlstr = sqlstr + " AND abaPaletten.Belegjahr = " + belegjahr.ToString();
            }
            dt = _dbManager.getDataTableFromCE(sqlstr, "abaPaletten");
            ds.Tables.Add(dt);
            if (dt != null && dt.Rows.Count == 0)
            {
                return ds;
            }
            dr = dt.Rows[0];
            if (belegjahr == 0)
            {
                belegjahr = (Int16)dr["Belegjahr"];
            }

            // Positions are ordered by ReferenzBelPosStID, which is the order PalettePosList and
            // the position dialogs show.
            sqlstr = "SELECT Mandant,Versandeinheit,Belegjahr,StID,ReferenzStID,StuecklistenTyp,StuecklistenAndruck,Artikelnummer,AuspraegungID" +
                     ",Bezeichnung1,Bezeichnung2,MengeBasis,MengeBasisEinheit,MengeBasisNKS,MengeHandelseinheiten,MEHandelseinheit" +
                     ",MengeartHandelseinheit,MengeHandelseinheitUmrechnung,MengeVKNKS,MengeEKNKS,MengeLagerNKS,MengeVPNKS,ReferenzBelPosStID" +
                     ",MengeVKUmrechnung,MengeEKUmrechnung,MengeVPUmrechnung,MengeLagerUmrechnung" +
                     " FROM abaPalettenPos WHERE Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + nve.ToString() +
                     " AND Belegjahr = " + belegjahr.ToString() + " ORDER BY ReferenzBelPosStID";

            dt = _dbManager.getDataTableFromCE(sqlstr, "abaPalettenPos");
            ds.Tables.Add(dt);

            // Batches are left-joined to their position and to KHKChargen, so a batch without a
            // KHKChargen match still appears, with a NULL Verfallsdatum.
            sqlstr = "SELECT abaPalettenPosChargen.Mandant, abaPalettenPosChargen.Versandeinheit, abaPalettenPosChargen.Belegjahr, abaPalettenPosChargen.StID, " +
                     " abaPalettenPos.Artikelnummer, abaPalettenPosChargen.Charge, KHKChargen.Verfallsdatum, abaPalettenPosChargen.Menge" +
                     " FROM abaPalettenPosChargen " +
                     " left join abaPalettenPos ON " +
                     " abaPalettenPos.Mandant = abaPalettenPosChargen.Mandant and " +
                     " abaPalettenPos.Versandeinheit = abaPalettenPosChargen.Versandeinheit and " +
                     " abaPalettenPos.Belegjahr = abaPalettenPosChargen.Belegjahr and " +
                     " abaPalettenPos.StID = abaPalettenPosChargen.StID " +
                     " left join KHKChargen ON " +
                     " abaPalettenPos.Artikelnummer = KHKChargen.Artikel and " +
                     " abaPalettenPosChargen.Charge = KHKChargen.Charge and " +
                     " abaPalettenPosChargen.Mandant = KHKChargen.Mandant and " +
                     " abaPalettenPos.AuspraegungID = KHKChargen.AuspraegungID " +
                     " WHERE abaPalettenPosChargen.Mandant = " + MandantID.ToString() + " AND abaPalettenPosChargen.Versandeinheit = " + nve.ToString() +
                     " AND abaPalettenPosChargen.Belegjahr = " + belegjahr.ToString();
            dt = _dbManager.getDataTableFromCE(sqlstr, "abaPalettenPosChargen");
            ds.Tables.Add(dt);

            sqlstr = "SELECT Mandant,Versandeinheit,BelegJahr,StID,Seriennummer" +
                     " FROM abaPalettenPosSerienNr WHERE  Mandant = " + MandantID.ToString() + " AND Versandeinheit = " + nve.ToString() + " AND Belegjahr = " + belegjahr.ToString();
            dt = _dbManager.getDataTableFromCE(sqlstr, "abaPalettenPosSerienNr");
            ds.Tables.Add(dt);
            return ds;
        }

        private DataSet GetDataSet2PaletteFromPublisher(short belegjahr, long nve)
        {
            DataSet ds = new DataSet("Palette");
            

            List<SqlParameter> prms = new List<SqlParameter>();
            SqlParameter prm = new SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
            prm.Value = _mandant.MandantID;
            prms.Add(prm);

            SqlParameter prm2 = new SqlParameter("@VE", System.Data.SqlDbType.BigInt);
            prm2.Value = nve;
            prms.Add(prm2);

            ds = this._dbManager.ExecuteProcedure("abaMDEsp_getPalette",prms);

            if (ds == null)
            {
                return null;
            }
            ds.DataSetName = "Palette";
            ds.Tables[0].TableName = "abaPaletten";
            ds.Tables[1].TableName = "abaPalettenPos";
            ds.Tables[2].TableName = "abaPalettenPosChargen";
            ds.Tables[3].TableName = "abaPalettenPosSerienNr";

            return ds;
        }


        /// <summary>
        /// ermittelt NVE fuer eine charge an einer Palette
        /// ist nur eindeutig wenn die NVE 1x vorkommt
        /// </summary>
        public string GetNveByCharge(string charge)
        {
            // Collects the distinct Versandeinheiten that hold the batch, then returns the first
            // one in query order that has exactly one row in abaPalettenPos, counted over all
            // years. For example, the batch on VE 100 with three positions and VE 200 with one
            // gives "200". No match, or no pallet with exactly one position, gives "".
            string strQuery = string.Empty;
            DataTable dtTmp = null;
            DataTable dtTmp2 = null;
            List<Int64> veList = new List<long>();

            Int64 ve = 0;

            strQuery = "SELECT Versandeinheit FROM abaPalettenPosChargen  WHERE Charge = "
                + Tools.Str2Sql(charge) + " AND Mandant = " + MandantID.ToString();

            dtTmp = this._dbManager.GetDataTable(strQuery, "abaPalettenPosChargen");
            if (dtTmp.Rows.Count == 0)
            {
                return "";
            }
            else if (dtTmp.Rows.Count == 1)
            {
                ve = (Int64)dtTmp.Rows[0]["Versandeinheit"];
                veList.Add(ve);
            }
            else
            {
                // mehrere Ergebnisse
                for (int i = 0; i < dtTmp.Rows.Count; i++)
                {
                    ve = (Int64)dtTmp.Rows[i]["Versandeinheit"];
                    if (veList.Contains(ve) == false)
                    {
                        veList.Add(ve);
                    }
                }
            }

            ve = 0;
            for (int i = 0; i < veList.Count; i++)
            {
                int anzPositionen = 0;
                ve = veList[i];
                strQuery = "SELECT COUNT(*) FROM abaPalettenPos  WHERE Mandant = " + MandantID.ToString() +
                    " AND Versandeinheit = " + ve.ToString();

                dtTmp2 = this._dbManager.GetDataTable(strQuery, "abaPalettenPos");
                // COUNT(*) always returns one row, so reading cell [0][0] needs no row check.
                anzPositionen = (Int32)dtTmp2.Rows[0][0];

                if (anzPositionen == 1)
                {
                    break;
                }
                else
                {
                    ve = 0;
                    continue;
                }
            }

            if (ve > 0)
            {
                return ve.ToString();
            }
            return "";
        }

        #endregion

        #region GetSingleValue
        /// <summary>
        /// Returns the Versandeinheit of the pallet with this PalID for the Mandant. With several
        /// matches the first row is used, and a null table or no match gives 0.
        /// </summary>
        public Int64 GetNveByPalID(int palID)
        {
            Int64 ve = 0;
            string strQuery = "SELECT Versandeinheit FROM abaPaletten  WHERE PalID = "
                + palID.ToString() + " AND Mandant = " + MandantID.ToString();

            DataTable dtTmp = this._dbManager.GetDataTable(strQuery, "abaPaletten");
            if (dtTmp == null)
            {
                return 0;
            }

            if (dtTmp.Rows.Count == 0)
            {
                return 0;
            }
            else if (dtTmp.Rows.Count == 1 || dtTmp.Rows.Count > 1)
            {
                ve = (Int64)dtTmp.Rows[0]["Versandeinheit"];
                return ve;
            }
            return 0;
        }
        #endregion
    }
}
