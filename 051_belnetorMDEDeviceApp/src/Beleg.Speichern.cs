/*
 * Loads the positions of a Beleg from in-memory DataTables into BelegPosition objects, each with
 * its references, pallets, charges and serial numbers, and writes the Beleg back to the local SQL
 * Server CE database. BelegPositionenLaden picks a flat path or a bill-of-materials path from
 * Belegart.OnlineProduktionModus, and both paths build each row through positionLaden and
 * InitBelegPosition. SaveBeleg writes the header row, the Ladungstraeger and the positions inside
 * one transaction, which is either the caller's or one it opens itself, and then stores a total
 * element count on the header. SetSaveZullasig marks a whole position tree as savable, and
 * SaveBeleg checks that flag before inserting the header and before numbering positions. The load
 * methods share the dtBelegePositionen* tables, IstPositionAufloesen and ResourcePosition, while
 * the save methods share PosIndex, SessionID and MdeBelID.
 */
using System;
using System.Collections.Generic;
using System.Text;
using belnetor.MDE.Device.App;
using Structurs = belnetor.MDE.Device.App.Structurs;
using System.Data.SqlServerCe;
using System.Data.SqlClient;
using System.Data;
using System.ServiceModel;
using System.Windows.Forms;



namespace belnetor.MDE.Device.App
{
    public partial class Beleg
    {
        #region Methodes
        /// <summary>
        /// initialisiert eine Position
        /// </summary>
        /// <param name="drBelPos">DataRow</param>
        /// <returns></returns>
        private BelegPosition InitBelegPosition(DataRow drBelPos)
        {
            // Builds a position from one dtBelegePositionen row. It copies the columns into a
            // BelegPositionStructur, reading NULL as 0 or "", and hands that to the structure
            // overload. It then attaches quantities, the shipping unit, the article, user fields
            // and the matching rows of the reference tables. Any exception in the outer try shows
            // message 5332 and makes the method return null.
            BelegPosition belPos = null;

            string sql = string.Empty;

            try
            {
                // The three key values are kept in locals because they are used below to match
                // reference rows and to build the RowFilter strings. They are cast without an
                // IsNull check, so a NULL key throws an InvalidCastException and the method
                // returns null.
                int sessionId = (int)drBelPos["SessionID"];
                long mdeBelId = (long)drBelPos["MdeBelID"];
                int mdeBelPosId = (int)drBelPos["MdeBelPosID"];

                Structurs.BelegPositionStructur s_Struktur = new Structurs.BelegPositionStructur();
                s_Struktur.SessionId = (int)drBelPos["SessionID"];
                s_Struktur.MachineID = (string)drBelPos["MachineID"];
                s_Struktur.MdeBelID = (long)drBelPos["MdeBelID"];
                s_Struktur.MdeBelPosID = (int)drBelPos["MdeBelPosID"];
                // BelegJahr, Matchcode, Dezimalstellen and Nve are fixed values here rather than
                // read from the row. BelegJahr can be overwritten later from the pallet reference
                // rows.
                s_Struktur.BelegJahr = 0;
                // Each cast must match the column's stored type exactly. For example, unboxing a
                // decimal column as int throws, which ends in the outer catch and yields null.
                s_Struktur.PosIndex = drBelPos.IsNull("PosIndex") ? 0 : (int)drBelPos["PosIndex"];
                s_Struktur.Artikelnummer = drBelPos.IsNull("Artikelnummer") ? "" : (string)drBelPos["Artikelnummer"];
                s_Struktur.AuspraegungID = drBelPos.IsNull("AuspraegungID") ? 0 : (int)drBelPos["AuspraegungID"];
                s_Struktur.EanNummer = drBelPos.IsNull("EANNummer") ? "" : (string)drBelPos["EANNummer"];
                s_Struktur.Matchcode = "";
                s_Struktur.Bezeichnung1 = drBelPos.IsNull("Bezeichnung1") ? "" : (string)drBelPos["Bezeichnung1"];
                s_Struktur.Bezeichnung2 = drBelPos.IsNull("Bezeichnung2") ? "" : (string)drBelPos["Bezeichnung2"];
                s_Struktur.Mengeneinheit = drBelPos.IsNull("Mengeneinheit") ? "" : (string)drBelPos["Mengeneinheit"];
                s_Struktur.MengeArt = drBelPos.IsNull("MengeArt") ? (short)0 : (short)drBelPos["MengeArt"];
                s_Struktur.Dezimalstellen = 0;
                s_Struktur.LagerplatzID = drBelPos.IsNull("LagerPlatzID") ? 0 : (int)drBelPos["LagerPlatzID"];
                s_Struktur.HerkunftsLPKennung = drBelPos.IsNull("HerkunftsLPKennung") ? 0 : (int)drBelPos["HerkunftsLPKennung"];
                s_Struktur.ZielLPKennung = drBelPos.IsNull("ZielLPKennung") ? 0 : (int)drBelPos["ZielLPKennung"];
                s_Struktur.Einzelpreis = drBelPos.IsNull("Einzelpreis") ? 0 : (decimal)drBelPos["Einzelpreis"];
                s_Struktur.Rabatt = drBelPos.IsNull("Rabatt") ? 0 : (decimal)drBelPos["Rabatt"];
                s_Struktur.RabattBetrag = drBelPos.IsNull("RabattBetrag") ? 0 : (decimal)drBelPos["RabattBetrag"];
                s_Struktur.Gesamtpreis = drBelPos.IsNull("Gesamtpreis") ? 0 : (decimal)drBelPos["Gesamtpreis"];
                s_Struktur.Nachweispflicht = drBelPos.IsNull("Nachweispflicht") ? (short)0 : (short)drBelPos["Nachweispflicht"];
                s_Struktur.Chargenpflicht = drBelPos.IsNull("Chargenpflicht") ? (short)0 : (short)drBelPos["Chargenpflicht"];
                s_Struktur.Nve = 0;
                s_Struktur.MengeVerarbeitet = drBelPos.IsNull("MengeVerarbeitet") ? 0 : (decimal)drBelPos["MengeVerarbeitet"];
                s_Struktur.SollbelegBelPosId = drBelPos.IsNull("SollbelegBelPosId") ? 0 : (int)drBelPos["SollbelegBelPosId"];
                s_Struktur.PosType = drBelPos.IsNull("PosType") ? (short)0 : (short)drBelPos["PosType"];
                s_Struktur.Ladungstraeger = drBelPos.IsNull("Ladungstraeger") ? "" : (string)drBelPos["Ladungstraeger"];
                s_Struktur.FarbeID = drBelPos.IsNull("FarbeID") ? 0 : (int)drBelPos["FarbeID"];
                s_Struktur.StuecklistenTyp = drBelPos.IsNull("StuecklistenTyp") ? (short)0 : (short)drBelPos["StuecklistenTyp"];
                s_Struktur.MdeBelPosStID = drBelPos.IsNull("MdeBelPosStID") ? 0 : (int)drBelPos["MdeBelPosStID"];
                s_Struktur.MengeFaktor = drBelPos.IsNull("MengeFaktor") ? 0 : (decimal)drBelPos["MengeFaktor"];
                s_Struktur.MengeBasisMin = drBelPos.IsNull("MengeBasisMin") ? 0 : (decimal)drBelPos["MengeBasisMin"];
                s_Struktur.MengeBasisMax = drBelPos.IsNull("MengeBasisMax") ? 0 : (decimal)drBelPos["MengeBasisMax"];
                s_Struktur.MengeUmrechnung = drBelPos.IsNull("MengeUmrechnung") ? 0 : (decimal)drBelPos["MengeUmrechnung"];
                s_Struktur.MengeNKS = drBelPos.IsNull("MengeNKS") ? (short)0 : (short)drBelPos["MengeNKS"];
                s_Struktur.MengeBasiseinheit = drBelPos.IsNull("MengeBasiseinheit") ? "" : (string)drBelPos["MengeBasiseinheit"];
                s_Struktur.MengeBasisNKS = drBelPos.IsNull("MengeBasisNKS") ? (short)0 : (short)drBelPos["MengeBasisNKS"];
                // SaveZulassig starts false. Until SetSaveZullasig marks the position, SaveBeleg
                // gives it no new PosIndex and does not call SetReferenzes on it.
                s_Struktur.SaveZulassig = false;

                belPos = InitBelegPosition(s_Struktur);

                // Menge and MengeBasis are set on the created object after the structure step
                // instead of through the structure.
                belPos.Menge = drBelPos.IsNull("Menge") ? 0 : (decimal)drBelPos["Menge"];
                belPos.MengeBasis = drBelPos.IsNull("MengeBasis") ? 0 : (decimal)drBelPos["MengeBasis"];
                // The Versandeinheit column is optional. When the table lacks it, Typ and NVE keep
                // what the overload set. When the column is present, 0 or NULL gives Typ Artikel
                // with NVE 0, and any nonzero value, e.g. 340012, gives Typ Palette with NVE
                // 340012.
                if (drBelPos.Table.Columns.Contains("Versandeinheit"))
                {
                    long nve = drBelPos.IsNull("Versandeinheit") ? 0 : (long)drBelPos["Versandeinheit"];
                    if (nve != 0)
                        belPos.Typ = Enumerations.PositionTyp.Palette;
                    else
                    belPos.Typ = Enumerations.PositionTyp.Artikel;

                    belPos.NVE = nve;
                }

                // Every position gets a fresh Artikel, whose data positionLaden reads afterwards
                // by article number. A Palette object is attached only when NVE is positive.
                belPos.Artikel = new Artikel(_dbManager, _tools, MandantID,true);
                if (belPos.NVE > 0)
                    belPos.Palette = new Palette(_mandant, _dbManager, _tools, Sesion);


                //Userfelder zurücklesen

                SetPositionUserFeldes(drBelPos, belPos);


                // Errors while reading references show message 5036 naming the reference table.
                // The position is still returned, keeping whatever references were added before
                // the failure.
                try
                {
                    //Position-Referenzen
                    belPos.BelPosReferenzListe.Clear();
                    // Every reference row is scanned for each position, so the work grows with the
                    // number of positions times the number of reference rows.
                    for (int i = 0; i < dtBelegePositionenReferenz.Rows.Count; i++)
                    {
                        DataRow drBelPosRef = dtBelegePositionenReferenz.Rows[i];

                        // The key columns of the reference row are cast without an IsNull check. A
                        // NULL key throws into the inner catch.
                        if ((int)drBelPosRef["SessionID"] == sessionId &&
                            (long)drBelPosRef["MdeBelID"] == mdeBelId &&
                            (int)drBelPosRef["MdeBelPosID"] == mdeBelPosId)
                        {
                            BelegPositionReferenz belPosRef = null;

                            // The returned reference is the parent to which the pallet, charge and
                            // serial number rows matched below are attached.
                            belPosRef = belPos.InitBelegPositionReferenz(
                                drBelPosRef.IsNull("ReferenzBelPosID") ? 0 : (int)drBelPosRef["ReferenzBelPosID"],
                                drBelPosRef.IsNull("Menge") ? 0 : (decimal)drBelPosRef["Menge"],
                                drBelPosRef.IsNull("MengeBasis") ? 0 : (decimal)drBelPosRef["MengeBasis"],
                                drBelPosRef.IsNull("MengeVerarbeitet") ? 0 : (decimal)drBelPosRef["MengeVerarbeitet"],
                                drBelPosRef.IsNull("VorPosID") ? 0 : (int)drBelPosRef["VorPosID"],
                                drBelPosRef.IsNull("Kostenstelle") ? "" : (string)drBelPosRef["Kostenstelle"],
                                drBelPosRef.IsNull("Kostentraeger") ? "" : (string)drBelPosRef["Kostentraeger"],
                                drBelPosRef.IsNull("ReferenzBelID") ? 0 : (int)drBelPosRef["ReferenzBelID"],
                                drBelPosRef.IsNull("Referenznummer") ? "" : (string)drBelPosRef["Referenznummer"],
                                drBelPosRef.IsNull("ReferenzTyp") ? "" : (string)drBelPosRef["ReferenzTyp"],
                                drBelPosRef.IsNull("ReferenzBelPosStID") ? 0 : (int)drBelPosRef["ReferenzBelPosStID"],
                                false
                            );


                            // A reference row with an empty ReferenzBelPosID is read as zero, as
                            // above.
                            int belPosRefId = drBelPosRef.IsNull("ReferenzBelPosID") ? 0 : (int)drBelPosRef["ReferenzBelPosID"];
                            //Paletten
                            dtBelegePositionenReferenzPal.DefaultView.RowFilter = 
                                "SessionID=" + sessionId + " AND MdeBelID=" + mdeBelId + " AND MdeBelPosID=" + mdeBelPosId + " AND ReferenzBelPosID=" + belPosRefId;
                            // The RowFilter set just above narrows the shared DefaultView, so
                            // Count and index j refer only to the filtered rows. For example,
                            // sessionId 3, mdeBelId 42, mdeBelPosId 5 and belPosRefId 7 give the
                            // filter "SessionID=3 AND MdeBelID=42 AND MdeBelPosID=5 AND
                            // ReferenzBelPosID=7". The filter stays on the view after this method
                            // returns.
                            for (int j = 0; j < dtBelegePositionenReferenzPal.DefaultView.Count; j++)
                            {
                                DataRow drPal = dtBelegePositionenReferenzPal.DefaultView[j].Row;

                                decimal menge = drPal.IsNull("Menge") ? 0 : (decimal)drPal["Menge"];
                                int refPosStId = drPal.IsNull("ReferenzBelPosStID") ? 0 : (int)drPal["ReferenzBelPosStID"];

                                int mdeBelPosPalId = drPal.IsNull("MdeBelPosPalID") ? 0 : (int)drPal["MdeBelPosPalID"];
                                long nve = drPal.IsNull("Versandeinheit") ? 0 : (long)drPal["Versandeinheit"];
                                int stId = drPal.IsNull("StID") ? 0 : (int)drPal["StID"];
                                int refStId = drPal.IsNull("ReferenzStID") ? 0 : (int)drPal["ReferenzStID"];
                                decimal mengeBasis = drPal.IsNull("MengeBasis") ? 0 : (decimal)drPal["MengeBasis"];
                                short belegJahr = drPal.IsNull("Belegjahr") ? (short)0 : (short)drPal["Belegjahr"];

                                int palLPId = 0;
                                string palLPGIndikator = string.Empty;

                                // PlatzID and Kurzbezeichnung are optional columns. When a column
                                // is absent, the pallet keeps 0 as its storage place and an empty
                                // indicator.
                                if (dtBelegePositionenReferenzPal.Columns.Contains("PlatzID"))
                                    palLPId = drPal.IsNull("PlatzID") ? 0 : (int)drPal["PlatzID"];

                                if (dtBelegePositionenReferenzPal.Columns.Contains("Kurzbezeichnung"))
                                    palLPGIndikator = drPal.IsNull("Kurzbezeichnung") ? string.Empty : (string)drPal["Kurzbezeichnung"];

                                // Each filtered pallet row becomes a pallet reference under
                                // belPosRef. The year and storage place are assigned on the
                                // returned object afterwards.
                                BelegPositionReferenzPal palBelPosRef = belPosRef.NewPaletteRefPos(mdeBelPosPalId, nve, stId, refStId, menge, mengeBasis, refPosStId, true);

                                palBelPosRef.BelegJahr = belegJahr;
                                palBelPosRef.VeLagerPlatzID = palLPId;
                                palBelPosRef.VeLagerPlatzIDKurzbezeichnung = palLPGIndikator;

                                // The position's BelegJahr takes the year of the last pallet row
                                // processed across all of its references. With no pallet rows it
                                // keeps the value set at construction.
                                belPos.BelegJahr = belegJahr;
                            }

                            //Chargen
                            if (dtBelegePositionenReferenzCh != null)
                            {
                                // The charge table may be null, in which case charges are skipped.
                                // Each matched charge is added with DateTime(0) and status
                                // Freigegeben, whatever the row holds.
                                dtBelegePositionenReferenzCh.DefaultView.RowFilter = "SessionID=" + sessionId + " AND MdeBelID=" + mdeBelId + " AND MdeBelPosID=" + mdeBelPosId + " AND ReferenzBelPosID=" + belPosRefId;
                                for (int j = 0; j < dtBelegePositionenReferenzCh.DefaultView.Count; j++)
                                {
                                    DataRow drCh = dtBelegePositionenReferenzCh.DefaultView[j].Row;

                                    int mdeBelPosChId = drCh.IsNull("MdeBelPosChID") ? 0 : (int)drCh["MdeBelPosChID"];
                                    string charge = drCh.IsNull("Charge") ? "" : (string)drCh["Charge"];
                                    decimal menge = drCh.IsNull("Menge") ? 0 : (decimal)drCh["Menge"];
                                    int rfrenzPosStId = drCh.IsNull("ReferenzBelPosStID") ? 0 : (int)drCh["ReferenzBelPosStID"];

                                    belPosRef.AddBelPosRefCh(belPosRefId, mdeBelPosChId, charge, menge, new DateTime(0), Enumerations.FreigabeStatus.Freigegeben,rfrenzPosStId,false);
                                }
                            }

                            //Serialnummern
                            if (dtBelegePositionenReferenzSn!=null)
                            { 
                                // The serial number table may also be null. It is filtered by the
                                // same four keys as the pallet and charge tables.
                                dtBelegePositionenReferenzSn.DefaultView.RowFilter = "SessionID=" + sessionId + " AND MdeBelID=" + mdeBelId + " AND MdeBelPosID=" + mdeBelPosId + " AND ReferenzBelPosID=" + belPosRefId;
                                for (int j = 0; j < dtBelegePositionenReferenzSn.DefaultView.Count; j++)
                                {
                                    DataRow drSn = dtBelegePositionenReferenzSn.DefaultView[j].Row;

                                    int mdeBelPosSnId = drSn.IsNull("MdeBelPosSnID") ? 0 : (int)drSn["MdeBelPosSnID"];
                                    int rfrenzPosStId = drSn.IsNull("ReferenzBelPosStID") ? 0 : (int)drSn["ReferenzBelPosStID"];
                                    string seriennummer = drSn.IsNull("Seriennummer") ? "" : (string)drSn["Seriennummer"];
                                    // A NULL Verfallsdatum becomes the default DateTime, which
                                    // equals DateTime.MinValue.
                                    DateTime verfallsDatum = drSn.IsNull("Verfallsdatum") ? new DateTime() : (DateTime)drSn["Verfallsdatum"];
                                    string tag = drSn.IsNull("Tag") ? "" : (string)drSn["Tag"];

                                    belPosRef.NewBelPosRefSN(mdeBelPosSnId, seriennummer, tag, verfallsDatum, rfrenzPosStId);
                                }
                            }
                        }
                    }
                }
                catch 
                {
                    // The catch has no exception variable, so only the table name is shown, not
                    // the error text.
                    Messages.ZeigeMeldung(5036, "abaMdeBelegePositionenReferenz");                    
                }

            }
            catch (Exception ex)
            {
                // Any error in the outer block yields null, which callers such as positionLaden
                // must check.
                Messages.ZeigeMeldung(5332, ex.Message);
                // The caller receives null and must check for it, as positionLaden does before
                // using the article.
                belPos = null;
            }

            return belPos;
        }
        /// <summary>
        /// Positionen eines Beleges laden, abhängig davon ob eine Onlineproduktion erforderlich ist
        /// </summary>
        public void BelegPositionenLaden()
        {
            // Mode 0 loads every row as a flat position. Any other value takes the path that pairs
            // bill-of-materials parents with their component rows.
            if (Belegart.OnlineProduktionModus == 0)
            {
                belegPositionenLaden();
            }
            else
            {
                belegPositionenMitStuecklistenLaden();
            }
        }
        /// <summary>
        /// Positionen eines Beleges laden, falls keine Onlineproduktion erforderlich ist
        /// </summary>
        public void belegPositionenLaden()
        {
            // Every row is loaded in table order, including rows that belong to a bill of
            // materials.
            for (int i = 0; i < dtBelegePositionen.Rows.Count; i++)
            {
                DataRow drBelPos = dtBelegePositionen.Rows[i];
                BelegPosition belPos = positionLaden(drBelPos);
            }
        }
        /// <summary>
        /// Positionen eines Beleges laden, falls Onlineproduktion erforderlich ist
        /// </summary>
        private void belegPositionenMitStuecklistenLaden()
        {
            // Only two cases are loaded here. A row with no list type and no parent MdeBelPosStID
            // becomes a plain position. A row with a list type and no parent becomes a resource
            // position, and its components are loaded right after it. Rows with a nonzero
            // MdeBelPosStID are not loaded in this loop.
            for (int i = 0; i < dtBelegePositionen.Rows.Count; i++)
            {
                DataRow drBelPos = dtBelegePositionen.Rows[i];

                short stuecklistenTyp = drBelPos.IsNull("StuecklistenTyp") ? (short)0 : (short)drBelPos["StuecklistenTyp"];
                int belegPosStlId = drBelPos.IsNull("MdeBelPosStID") ? 0 : (int)drBelPos["MdeBelPosStID"];

                //wenn keine Stückliste vorhanden und nicht stücklistenposition erste Fall
                if (stuecklistenTyp == 0 && belegPosStlId == 0)
                {
                    BelegPosition belPos = positionLaden(drBelPos);
                }
                //wenn schon  Stückliste vorhanden und noch mit Stückliste verbrauchen zweite Fall
                else if (stuecklistenTyp != 0 && belegPosStlId == 0)
                {
                    // IstPositionAufloesen is true only while the parent is loaded and copied from
                    // its target position. It is reset on the null path and on the normal path, so
                    // it never stays set into the next row.
                    IstPositionAufloesen = true;
                    BelegPosition belPos = positionLaden(drBelPos);
                    if (belPos == null)
                    {
                        IstPositionAufloesen = false;
                        continue;
                    }

                    BelegPosition belegPos;
                    CopyValuesFromSollPosition(belPos, out belegPos);

                    IstPositionAufloesen = false;

                    // When ResourcePosition is set, it becomes the parent of the position just
                    // loaded.
                    if (ResourcePosition != null)
                        belPos.ParentPosition = ResourcePosition;

                    // The list type is copied from the referenced target position when there is
                    // one. Otherwise the row's own value remains.
                    if (belPos.ReferenzBelegPositionSoll != null)
                        belPos.StuecklistenTyp = belPos.ReferenzBelegPositionSoll.StuecklistenTyp;

                    // Both the Sollbeleg and this Beleg get their resource positions set before
                    // the component rows are loaded. ResourcePosition is cleared once the
                    // components are done.
                    Sesion.Sollbeleg.SetResourcePosition(belPos.ReferenzBelegPositionSoll);

                    SetResourcePosition(belPos);

                    positionMitStuecklistenLaden(belPos);

                    ResourcePosition = null;
                }
            }
        }
        /// <summary>
        /// Laden einer Position
        /// </summary>
        /// <returns></returns>
        private BelegPosition positionLaden(DataRow dr)
        {
            // A null from InitBelegPosition is passed through, so callers see null on any load
            // error.
            BelegPosition belPos = InitBelegPosition(dr);
            if (belPos == null)
                return null;
            // A NULL Artikelnummer was read as "", so the lookup then runs with an empty article
            // number.
            belPos.Artikel.ReadArtikelKHKByArtikelNummer(belPos.Artikelnummer);

            // The position's AuspraegungID fills in the article's only when the article has none
            // of its own.
            if (belPos.AuspraegungID != 0 && belPos.Artikel.AuspraegungID == 0)
                belPos.Artikel.AuspraegungID = belPos.AuspraegungID;
            return belPos;
        }
        /// <summary>
        /// Positionen  mit Stückliste laden
        /// </summary>
        /// <param name="pos"></param>
        /// <returns></returns>
        private BelegPosition positionMitStuecklistenLaden(BelegPosition pos)
        {
            // Scans all rows for components whose MdeBelPosStID equals the parent's MdeBelPosID
            // and whose StuecklistenTyp is 0. Components that carry a list type of their own are
            // not loaded. The method returns the same pos it received.
            for (int i = 0; i < dtBelegePositionen.Rows.Count; i++)
            {
                DataRow drBelPos = dtBelegePositionen.Rows[i];

                short stuecklistenTyp = drBelPos.IsNull("StuecklistenTyp") ? (short)0 : (short)drBelPos["StuecklistenTyp"];
                int belegPosStlId = drBelPos.IsNull("MdeBelPosStID") ? 0 : (int)drBelPos["MdeBelPosStID"];

                if (pos.MdeBelPosID == belegPosStlId && stuecklistenTyp == 0)
                {
                    BelegPosition belPos = positionLaden(drBelPos);
                }
            }
            return pos;
        }
        /// <summary>
        /// Spezifiziert das alle Datensätze zu diese Beleg gespeichert werden dürfen
        /// </summary>
        /// <param name="belPosList"></param>
        public void SetSaveZullasig(List<BelegPosition> belPosList)
        {
            // The Beleg itself is marked savable even when the list is null or empty.
            this.SaveZulassig = true; ;
            if (belPosList==null)
                return;
            if (belPosList.Count == 0)
               return;

            // Marks every level below each position: references, their charges, pallets with their
            // collis, and PPS feedback entries.
            for (int i = 0; i < belPosList.Count; i++)
            {
                BelegPosition bp = belPosList[i];
                bp.SaveZulassig = true;
                for (int j = 0; j < bp.BelPosReferenzListe.Count; j++)
                {
                    BelegPositionReferenz bpr = bp.BelPosReferenzListe[j];
                    bpr.SaveZulassig = true;
                    for (int k = 0; k < bpr.BelPosReferenzChListe.Count; k++)
                    {
                        bpr.BelPosReferenzChListe[k].SaveZulassig=true;
                    }
                    for (int k = 0; k < bpr.BelPosReferenzPalettenList.Count; k++)
                    {
                        bpr.BelPosReferenzPalettenList[k].SaveZulassig = true;
                        for (int m = 0; m < bpr.BelPosReferenzPalettenList[k].PalettenReferenzCollisList.Count; m++)
                        {
                            bpr.BelPosReferenzPalettenList[k].PalettenReferenzCollisList[m].SaveZulassig = true;
                        }
                    }
                    for (int k = 0; k < bpr.BelPosReferenzPpsRueckmeldungenList.Count; k++)
                    {
                        bpr.BelPosReferenzPpsRueckmeldungenList[k].SaveZulassig = true;
                    }
                }
                // Sub-positions are handled by recursion, which also sets the Beleg's own flag
                // again. The depth follows the nesting of BelPosSubPosListe.
                if (bp.BelPosSubPosListe.Count>0)
                SetSaveZullasig(bp.BelPosSubPosListe);

            }

        }
        /// <summary>
        /// Unterschrift speichern (falls vorhanden)
        /// </summary>
        /// <returns></returns>
        public bool SaveUnterschrift()
        {
            // A Beleg without a signature counts as saved successfully.
            if (Unterschrift == null)
                return true;
          
            bool saveUnterschriftOk = true;

            try
            {
                // The file name joins the keys in braces. For example, MandantID 1, MachineID
                // "M01", SessionID 4 and MdeBelID 42 give "{1}{M01}{4}{42}.Jpg".
                string unterschriftDateiName = "{" + MandantID + "}{" + MachineID + "}{" + SessionID + "}{" + MdeBelID + "}.Jpg";
                string dir = Konfigurator.GetCurrentDirectory() + "\\Unterschriften";

                // The Unterschriften folder under the current directory is created on first use.
                if (!System.IO.Directory.Exists(dir))
                    System.IO.Directory.CreateDirectory(dir);
                

                Unterschrift.Save(dir + "\\" + unterschriftDateiName, System.Drawing.Imaging.ImageFormat.Jpeg);
            }
            catch (Exception ex)
            {
                // Errors are shown to the user and turned into a false result. Nothing is
                // rethrown.
                MessageBox.Show(ex.Message);
                saveUnterschriftOk = false;
            }

            return saveUnterschriftOk;
        }


        /// <summary>
        /// Speichern des Beleges
        /// </summary>
        public void SaveBeleg(SqlCeTransaction t)
        {
            // PosIndex is reset, so savable positions are numbered again from 1 on every save.
            PosIndex = 0;
            int result = 0;
            bool isTransNotNull = false;

            // An uninitialized Beleg returns before any progress bar or transaction is started.
            if (!IsInitialize)
                return;

            // The bar advances once after the header, once per position, and once before the count
            // update.
            Tools.Metr.Init(new string('*', 21), GetBelPosCount2ProgressBar() + 1);
            Tools.SystemIdleTimerReset();

            SqlCeConnection dbConnLocal = _dbManager.LokaleVerbindung;

            // isTransNotNull is true only when this method opened the transaction itself. Only in
            // that case does it commit or roll back and dispose the transaction. Otherwise the
            // caller owns t.
            if (t == null)
            {
                isTransNotNull = true;
                t = dbConnLocal.BeginTransaction();
            }
            
            SessionID = Sesion.SessionID;

            // For a parked Beleg, the header row stored under the Parken* keys is deleted first.
            // The Beleg then gets a new SessionID from GetTan and MdeBelID 0, so it is saved under
            // fresh keys.
            if (this.IstGeparkteBeleg == true)
            {
                string sqlDelete = getDeleteGeparkteBelegSQL();

                result = _dbManager.ExecuteNonQuery(sqlDelete, t);

                SessionID = _dbManager.GetTan("abaMdeSessions");
                this.MdeBelID = 0;
            }

            if (this.MdeBelID == 0)
            {
                DateTime now = DateTime.Now;
                // The ID is built from the current time as a 15-digit number: two digits each for
                // year, month, day, hour, minute and second, plus three for milliseconds. This
                // fits in Int64. Two Belege saved in the same millisecond get the same ID.
                MdeBelID = Int64.Parse(now.ToString("yyMMddHHmmssfff", _dateFormat)  );
            }

            MdeErfassungEnde = DateTime.Now;
            // The duration is stored in seconds. For example, begin and end 90.5 seconds apart
            // give 90.5.
            MdeErfassungDauer = Convert.ToDecimal((MdeErfassungEnde - MdeErfassungBeginn).TotalSeconds);
            StringBuilder sqlInsert;
            string sqlUpdate;
            sqlInsert = getSaveBelegSQL();

            // When SaveZulassig is false, no header is inserted. result then still holds 0, or the
            // return value of the parked-Beleg delete.
            if (SaveZulassig==true)
            result = _dbManager.ExecuteNonQuery(sqlInsert.ToString(), t);


            // A result of -1 is logged and added to the shared BelegErrors list. Saving still
            // continues.
            if(result == -1)
            {
                string errMsg = getFehlerMeldung();
                Log.AddLine(errMsg);
                Beleg.BelegErrors.Add(errMsg);
            }

            sqlInsert.Length = 0;
            sqlInsert = null;

            Tools.Metr.MoveBar();

            //save Ladungsraeger
            for (int ii = 0; ii < LadungstraegerList.Count; ii++)
            {
                // Only initialized Ladungstraeger are saved. A zero SessionID or MdeBelID is
                // filled in with this Beleg's keys, while carriers that already have keys keep
                // them.
                BelegLadungstraeger l = (BelegLadungstraeger)LadungstraegerList[ii];
                if (l.IsInitialize == true)
                {
                    if (l.SessionID == 0)
                        l.SessionID = SessionID;
                    if (l.MdeBelID == 0)
                        l.MdeBelID = MdeBelID;

                    l.Save(t);
                }
            }
            

            // Without positions the method returns before the count update and before
            // IstGeschpeichert is set, and a self-opened transaction is finished here.
            if (BelPosList == null )
            {
                // With no positions, the method returns before the count update and before
                // IstGeschpeichert is set. A transaction it opened itself is still ended here.
                if (isTransNotNull)
                    transaktionBeenden(t);
                Tools.Metr.Close();
                return;
            }

            // An empty list takes the same early exit as a null list.
            if (BelPosList.Count == 0)
            {
                if (isTransNotNull)
                    transaktionBeenden(t);
                Tools.Metr.Close();
                return;
            }

            // Captured quantities are passed to the Sollbeleg before any position is saved.
            if (Sesion.Sollbeleg != null)
            {
                Sesion.SetMengeErfasst2SollBeleg();
            }



            for (int j = 0; j < BelPosList.Count; j++)
            {
                BelegPosition pos = BelPosList[j];
                // Each position takes the Beleg's current keys, including the new ones a parked
                // Beleg received above.
                pos.SessionID = SessionID;
                pos.MdeBelID = MdeBelID;
                if (Sesion.Sollbeleg != null && pos.SaveZulassig)
                {
                    pos.SetReferenzes();
                }
               
                // Only savable positions are renumbered, and Save is called for every position.
                // For example, with three positions where the second is not savable, the first
                // gets 1, the second keeps its loaded PosIndex, and the third gets 2.
                if (pos.SaveZulassig)
                 pos.PosIndex = ++PosIndex;

                pos.Save(t);
                Tools.Metr.MoveBar();
            }

            SaveDinamischFelder(t);
            
         
            Tools.Metr.MoveBar();
            // AnzahlGesamtElemente becomes the sum of the row counts in eight tables for this
            // Mandant, MachineID, SessionID and MdeBelID. The update runs in the same transaction,
            // so rows written above are counted. For example, two positions, two references and
            // one charge give 5.
            sqlUpdate =  "update abaMdeBelege set " +
                                " AnzahlGesamtElemente =  " +
                                " ( " +
                                " (select COUNT(*) from abaMdeBelegePositionen where abaMdeBelegePositionen.Mandant = {0} and abaMdeBelegePositionen.MachineID = {1} and abaMdeBelegePositionen.SessionID = {2} and abaMdeBelegePositionen.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegePositionenReferenz where abaMdeBelegePositionenReferenz.Mandant = {0} and abaMdeBelegePositionenReferenz.MachineID = {1} and abaMdeBelegePositionenReferenz.SessionID = {2} and abaMdeBelegePositionenReferenz.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegePositionenReferenzCh where abaMdeBelegePositionenReferenzCh.Mandant = {0} and abaMdeBelegePositionenReferenzCh.MachineID = {1} and abaMdeBelegePositionenReferenzCh.SessionID = {2} and abaMdeBelegePositionenReferenzCh.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegePositionenReferenzSn where abaMdeBelegePositionenReferenzSn.Mandant = {0} and abaMdeBelegePositionenReferenzSn.MachineID = {1} and abaMdeBelegePositionenReferenzSn.SessionID = {2} and abaMdeBelegePositionenReferenzSn.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegePositionenReferenzPal where abaMdeBelegePositionenReferenzPal.Mandant = {0} and abaMdeBelegePositionenReferenzPal.MachineID = {1} and abaMdeBelegePositionenReferenzPal.SessionID = {2} and abaMdeBelegePositionenReferenzPal.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegePositionenReferenzPalCollis where abaMdeBelegePositionenReferenzPalCollis.Mandant = {0} and abaMdeBelegePositionenReferenzPalCollis.MachineID = {1} and abaMdeBelegePositionenReferenzPalCollis.SessionID = {2} and abaMdeBelegePositionenReferenzPalCollis.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegePositionenReferenzChAnalysen where abaMdeBelegePositionenReferenzChAnalysen.Mandant = {0} and abaMdeBelegePositionenReferenzChAnalysen.MachineID = {1} and abaMdeBelegePositionenReferenzChAnalysen.SessionID = {2} and abaMdeBelegePositionenReferenzChAnalysen.MdeBelID = {3}) +" +
                                " (select COUNT(*) from abaMdeBelegeLadungstraeger where abaMdeBelegeLadungstraeger.Mandant = {0} and abaMdeBelegeLadungstraeger.MachineID = {1} and abaMdeBelegeLadungstraeger.SessionID = {2} and abaMdeBelegeLadungstraeger.MdeBelID = {3})" +
                                " )" +
                                " where " +
                                "abamdebelege.Mandant = {0} and " +
                                "abamdebelege.MachineID = {1} and " +
                                "abamdebelege.SessionID = {2} and " +
                                "abamdebelege.MdeBelID = {3}";
            
            // The placeholders receive the mandant, the quoted MachineID, SessionID and MdeBelID,
            // in that order.
            sqlUpdate = String.Format(sqlUpdate,
                                                _mandant.MandantID.ToString(),
                                                Tools.Str2Sql(MachineID),
                                                SessionID.ToString(),
                                                MdeBelID.ToString());
            _dbManager.ExecuteNonQuery(sqlUpdate, t);


            if (isTransNotNull)
            { 
                // The transaction is committed unless its TrackingContext equals the value from
                // GetTransactionErrorNummer, in which case it is rolled back. IstGeschpeichert is
                // set afterwards in either case.
                if(t.TrackingContext != _dbManager.GetTransactionErrorNummer())
                  t.Commit();
                else
                    t.Rollback();
                t.Dispose();
            }

            Tools.Metr.Close();

            IstGeschpeichert = true;
        }
        /// <summary>
        /// Applies the same commit-or-rollback rule as the end of SaveBeleg and then disposes t. It
        /// is used by the early exits.
        /// </summary>
        private void transaktionBeenden(SqlCeTransaction t)
        {
            if (t.TrackingContext != _dbManager.GetTransactionErrorNummer())
                t.Commit();
            else
                t.Rollback();
            t.Dispose();
        }
        /// <summary>
        /// Speichern des Beleges falls ein live Produktion erfoderlich ist 
        /// </summary>
        public void SaveLiveBeleg()
        {
            // Only the header row is written here. There is no transaction, no parked-Beleg
            // delete, no SaveZulassig check and no positions.
            PosIndex = 0;
            int result = 0;

            if (!IsInitialize)
                return;

            Tools.SystemIdleTimerReset();
            SqlCeConnection dbConnLocal = _dbManager.LokaleVerbindung;
            SessionID = Sesion.SessionID;
            

            // An existing MdeBelID is kept. Only 0 gets a new time-based ID, built as in
            // SaveBeleg.
            if (this.MdeBelID == 0)
            {
                DateTime now = DateTime.Now;
                MdeBelID = Int64.Parse(now.ToString("yyMMddHHmmssfff", _dateFormat));
            }

            MdeErfassungEnde = DateTime.Now;
            MdeErfassungDauer = Convert.ToDecimal((MdeErfassungEnde - MdeErfassungBeginn).TotalSeconds);

            StringBuilder sqlInsert;
           sqlInsert = getSaveBelegSQL();
            // The insert runs without a transaction, so it takes effect on its own.
            result = _dbManager.ExecuteNonQuery(sqlInsert.ToString());

            if (result == -1)
            {
                string errMsg = getFehlerMeldung();
                Log.AddLine(errMsg);
                Beleg.BelegErrors.Add(errMsg);
            }

            sqlInsert.Length = 0;
            sqlInsert = null;

            
            IstGeschpeichert = true;
        }
        /// <summary>
        /// Belegsperre entsperren 
        /// </summary>
        public void EntsperrenLiveBeleg()
        {
            // Clears the lock without checking which machine holds it.
            string sql = "UPDATE abaMdeBelege SET InBearbeitung = NULL WHERE Mandant = " + MandantID + " AND SessionID = " + SessionID + " AND MdeBelID = " + MdeBelID;
            _dbManager.ExecuteNonQuery(sql);
        }
        /// <summary>
        /// Belegsperre setzen
        /// </summary>
        public void SperrenLiveBeleg()
        {
            // The lock is taken only when InBearbeitung is NULL or empty, so a Beleg held by
            // another machine stays held. The affected-row count is not returned, so this method
            // does not tell callers whether the lock was taken.
            string sql = "UPDATE abaMdeBelege SET InBearbeitung = " + Tools.Str2Sql(_dbManager.Konfiguration.MachineID) + " WHERE Mandant = " + MandantID + " AND SessionID = " + SessionID + " AND MdeBelID = " + MdeBelID + " AND (InBearbeitung IS NULL OR InBearbeitung = '')";
            _dbManager.ExecuteNonQuery(sql);
            
        }
        /// <summary>
        /// SQL Script zum Löschen des Geparkten Belegs
        /// </summary>
        /// <returns></returns>
        private string getDeleteGeparkteBelegSQL()
        {

            // Deletes by the Parken* keys rather than the current ones, because SaveBeleg replaces
            // SessionID and MdeBelID right after this delete.
            string sql = "DELETE FROM abaMdeBelege WHERE Mandant = " + this.MandantID + " " +
                          "AND MachineID = " + Tools.Str2Sql(this.ParkenMachineID, true) + " " +
                          "AND SessionID = " + this.ParkenSessionID + " " +
                          "AND MdeBelID = " + this.ParkenMdeBelID;




            return sql;
        }
        #endregion

    }
}
