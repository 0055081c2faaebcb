/*
 * Runs frmMain's stock-location and pallet checks while positions of the current document are
 * captured. Almost every check first reads switches from the document type, the online setting and
 * the given location or position, and returns early when a check is off or an id is 0. It then
 * queries the database through _dbManager, where the Publisher variants are used for some reads
 * and writes. Bool checks return false to block the caller. Void checks reject by deleting the
 * position with DeleteBelegPosition(pos.Index) and setting _aktuelleBelegPosition to null, so
 * callers must re-read that field afterwards.
 */
using System;
using System.Windows.Forms;
using System.Data;
using belnetor.MDE.Shared;
using System.Collections;
using NORDIC_MHL;

namespace belnetor.MDE.Device.App
{
	public partial class frmMain : Form
	{
        #region Private Methoden

        /// <summary>
        /// For a stock-moving document with auto sync on, looks at the target location zielLP. If
        /// the location is in a count list of the permanent inventory method, was not counted in
        /// the document year and holds zero stock, the user is offered to mark it as counted now.
        /// Returns false only when a query returns null or the UPDATE returns -1. Every other path
        /// returns true, including a No answer, a location not in any list, and a location with
        /// stock.
        /// </summary>
        private bool chekPermanenteInventur(int zielLP)
        {
            bool retVal = true;
            if (_session.aktuellerBeleg.Belegart.IstLagerbewegung == false) { return retVal; }
            if (_autoSync == false) { return retVal; }
            if (zielLP == 0) { return retVal; }
            // The property is looked up with a default of 0, but only whether it exists decides
            // here.
            if (_mandant.MandantEigenschaft(Enumerations.MandantenEigenschaft.PermanenteInventur, 0).Exist == false) { return retVal; }

            string sql = "SELECT PlatzId from abaMdeIVLagerplaetze ";
            sql += " inner join KHKIVBelege ";
            sql += " ON (abaMdeIVLagerplaetze.Mandant = KHKIVBelege.Mandant ";
            sql += " AND abaMdeIVLagerplaetze.ZaehllisteID = KHKIVBelege.ZaehllisteID ";
            sql += " AND abaMdeIVLagerplaetze.Jahr = KHKIVBelege.Jahr) ";
            sql += " where ";
            sql += " KHKIVBelege.USER_MDEInventurmethode = {0}";
            sql += " AND abaMdeIVLagerplaetze.Mandant = {1}";
            sql += " AND abaMdeIVLagerplaetze.PlatzId = {2}";

            // String.Format splices the values into the SQL as plain text, so the numeric ids go
            // in without quotes.
            sql = String.Format(sql, Enumerations.MDEInventurmethode.Permanent, _mandantId.ToString(), zielLP.ToString());
            DataTable table = null;

            // A null result from GetDataTable means the query failed, and false is returned.
            table = _dbManager.GetDataTable(sql, "");
            if (table == null) { return retVal = false; }
            // No row means the location is not in any count list of this method, so nothing has to
            // be done.
            if (table.Rows.Count == 0) { return retVal; }

            //LP wurde schon im laufenden Jahr gezählt 
            sql = "SELECT LetztesInventurUebernahmedatum,LetztesInventurZaehldatum,LetztesInventurjahr ";
            sql += " FROM KHKLagerplaetze WITH(READUNCOMMITTED) ";
            sql += " WHERE PlatzID = {0} AND Mandant = {1}";

            sql = String.Format(sql, zielLP.ToString(), _mandantId.ToString());
            table = _dbManager.GetDataTable(sql, "KHKLagerplaetze");
            if (table == null) { return retVal = false; }
            // A NULL LetztesInventurjahr counts as never counted and falls through to the stock
            // check.
            if (table.Rows.Count > 0 && table.Rows[0].IsNull("LetztesInventurjahr") == false)
            {
                // Unboxing to Int16 needs the column to come back as a smallint; any other CLR
                // type throws InvalidCastException.
                Int16 letztesInventurjahr = (Int16) table.Rows[0]["LetztesInventurjahr"];
                
                // If the last inventory year equals the configured document year, the location
                // already counts as counted this year and passes.
                if (letztesInventurjahr == _konfigurator.Settings.BelegJahr)
                {
                    return retVal = true;
                }

            }

            // SUM over several stock rows gives one total. SUM over no rows still gives one row
            // holding NULL, which the next lines read as 0.
            sql = "SELECT SUM(Bestand) as Bestand from KHKLagerplatzbestaende WITH(READUNCOMMITTED) ";
            sql += " WHERE PlatzID = {0} and Mandant = {1}";
            sql = String.Format(sql, zielLP.ToString(), _mandantId.ToString());
            table = null;
            table = _dbManager.GetDataTableFromPublisher(sql, "KHKLagerplatzbestaende");
            if (table == null) { return retVal = false; }
            if (table.Rows.Count > 0)
            {
                // A NULL sum becomes 0, so a location without stock rows is treated like an empty
                // one.
                decimal Bestand = (table.Rows[0].IsNull("Bestand")) ? 0 : (decimal)table.Rows[0]["Bestand"];
                if (Bestand == 0)
                {

                    DialogResult dlgResult = Messages.ZeigeMeldung(Enumerations.MessageNr.FrageLagerplaetzeBestatdNull);
                    if (dlgResult == DialogResult.Yes)
                    {
                        // Writes the server's current time into both dates and stores the document
                        // year. A later call then leaves at the year comparison above.
                        sql = "UPDATE KHKLagerplaetze set LetztesInventurUebernahmedatum = getdate() , LetztesInventurZaehldatum = getdate(), LetztesInventurjahr = {2} " +
                                 " WHERE PlatzID = {0} and Mandant = {1}";
                        sql = String.Format(sql, zielLP.ToString(), _mandantId.ToString(), _konfigurator.Settings.BelegJahr.ToString());
                        int retval = _dbManager.ExecuteNonQueryPublisher(sql);
                        // Only -1 from ExecuteNonQueryPublisher counts as failure; any other
                        // count, including 0 rows, keeps true.
                        if (retval == -1) { retVal = false; }
                    }
                }
                else
                {
                    // A location that still holds stock needs no marking and passes.
                    return retVal;
                }
            }
            return retVal;
        }

        /// <summary>
        /// Removes pos from the current document when its location is blocked and the document type
        /// does not allow blocked locations. The source location HerkunftsLPKennung is checked when
        /// set, otherwise LagerplatzID; for example source 12 and location 7 checks 12.
        /// </summary>
        private void chekGeschperteLagerfuerPosition(BelegPosition pos)
        {
            if (pos == null) { return; }
            if (_session.aktuellerBeleg.Belegart.GesperrteLagerplaetzeZulaessig) { return; }

            int lagerId = 0;
            if (pos.HerkunftsLPKennung != 0)
            {
                lagerId = pos.HerkunftsLPKennung;
            }
            else
            {
                lagerId = pos.LagerplatzID;
            }
            // A position with neither a source nor a location has nothing to check.
            if (lagerId == 0) { return; }
            // istLagerGesperrt already shows the matching message, so this method only removes the
            // position.
            bool pruefe = istLagerGesperrt(lagerId);
            if (pruefe == true)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }
        /// <summary>
        /// Reads the location through Lager.ReadLagerPlatzID and returns true when it is
        /// hard-blocked, or inventory-blocked while the document is not an inventory. The matching
        /// message is shown here. A location that cannot be read (IsInitialize false) counts as not
        /// blocked.
        /// </summary>
        private bool istLagerGesperrt(int platzId)
        {
            if (platzId == 0) { return false; }
            // Repeats the caller's document-type guard, so direct callers get the same exemption.
            if (_session.aktuellerBeleg.Belegart.GesperrteLagerplaetzeZulaessig) { return false; }
           
            Lager lager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            lager.ReadLagerPlatzID(platzId.ToString());
            if (lager.IsInitialize == false) { return false; }
            bool retVal = false;
            // The hard block is tested first. A location flagged both ways therefore shows only
            // the LagerIstGesperrt message.
            if (lager.IstGesperrt)
            {
                Messages.ZeigeMeldung(Enumerations.MessageNr.LagerIstGesperrt);
                retVal = true;
            }
            else if (lager.IstGesperrtInventur)
            {
                // Inventory documents may use locations that are blocked for inventory; for them
                // retVal stays false and no message is shown.
                retVal = (_session.aktuellerBeleg.Belegart.IstInventur == false);
                if (retVal == true)
                {
                    Messages.ZeigeMeldung(Enumerations.MessageNr.LagerIstGesperrtInventur);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Reads the Lagerkennung of location lager and returns true, after showing a message, when
        /// that text occurs in verboteneLagerorte. IndexOf is a plain substring search, so no
        /// separator is needed: "LB" is found in "LA,LB" at index 3.
        /// </summary>
        private bool istLagerortVerboten(String verboteneLagerorte, int lager)
        {
            if (lager== 0) { return false; }
            if (verboteneLagerorte == string.Empty) { return false; }
            bool retVal = false;
            string lagerkennung = string.Empty;
            string lagerKurzbezeichnung = string.Empty;
            DataTable table = null;
            string sql = "SELECT Lagerkennung, Kurzbezeichnung FROM KHKLagerplaetze WHERE PlatzID = " + lager.ToString() + " AND Mandant = " + _mandant.MandantID.ToString();
            table = _dbManager.GetDataTable(sql, "KHKLagerplaetze");
            // If the query returns null or no row, both values stay empty strings.
            if (table != null && table.Rows.Count > 0)
            {
                lagerkennung = (table.Rows[0].IsNull("Lagerkennung")) ? "" : (string)table.Rows[0]["Lagerkennung"];
                lagerKurzbezeichnung = (table.Rows[0].IsNull("Kurzbezeichnung")) ? "" : (string)table.Rows[0]["Kurzbezeichnung"];
            }

            if (verboteneLagerorte.IndexOf(lagerkennung) != -1)
            {
                Messages.ZeigeMeldung(Enumerations.MessageNr.UmbuchungInVerbotesLager, lagerkennung);
                retVal = true;
            }

            return retVal;
        }

        /// <summary>
        /// Compares the source location of the current position with target lager. The move is
        /// refused when exactly one of the two is a pallet location, and a MessageBox explains
        /// this. Returns true when lager is 0, there is no current position, or that position has
        /// no source.
        /// </summary>
        private bool istPalettenLagerOK(int lager)
        {
            bool retVal = true ;
            if (lager == 0) { return retVal; }
            if (_aktuelleBelegPosition == null ) { return retVal; }
            if (  _aktuelleBelegPosition.HerkunftsLPKennung == 0) { return retVal; }
            int herkunftsLynkeID = _aktuelleBelegPosition.HerkunftsLPKennung;
            Lager herkunftsLager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            Lager zielLager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            // The pallet flags are used as the Lager objects report them after reading.
            herkunftsLager.ReadLagerPlatzID(herkunftsLynkeID.ToString());
            zielLager.ReadLagerPlatzID(lager.ToString());
            // Together the two branches amount to "flags differ": both pallet locations, or both
            // not, keeps true.
            if (herkunftsLager.IstPalettenlager== false&& zielLager.IstPalettenlager )
            {
                retVal = false;
            }
            else if (herkunftsLager.IstPalettenlager && zielLager.IstPalettenlager == false)
            {
                retVal = false;
            }

            if (retVal == false)
            {
                string meldung= "Achtung! Umbuchung nicht möglich.\nUmbuchungen von Artikel-Lager in VE-Lager oder umgekehrt sind nicht zulässig!";
                System.Windows.Forms.MessageBox.Show(meldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }


            return retVal;
        }
        /// <summary>
        /// For a collective document, checks every position already in the document against the
        /// target zeilLager with istPaletteLagerOK. It stops at the first mismatch and names that
        /// position in the message. Returns true when the check is off, the target is 0 or cannot
        /// be resolved, or the document has no positions.
        /// </summary>
        private bool istPalettenLagerInSammelBelegOK(int zeilLager)
        {
            bool retVal = true;
            if (_session.aktuellerBeleg.Belegart.MitPalettenlagerInZiellLagerPruefen == Enumerations.MitPruefungLagerInZiel.None) { return retVal; }
            if (_session.aktuellerBeleg.Belegart.IstSammelbeleg == false) { return retVal; }
            if (zeilLager == 0) { return retVal; }
            Lager zielLager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            zielLager.ReadLagerPlatzID(zeilLager.ToString());
            // A target that reads back with PlatzID 0 is not checked.
            if (zielLager.PlatzID == 0) { return retVal; }
            if (_session.aktuellerBeleg.BelPosList.Count == 0) { return retVal; }
            int Index = -1;
            for (int i = 0; i < _session.aktuellerBeleg.BelPosList.Count; i++)
            {
                BelegPosition pos = _session.aktuellerBeleg.BelPosList[i];      
                // retVal is overwritten on each pass. After the loop it is false only when break
                // was taken, and true when every position passed.
                retVal = istPaletteLagerOK(zielLager, pos);
                if (retVal == false)
                {
                    // The reported number is one-based: a failure at BelPosList[2] shows
                    // "Position-3".
                    Index = i + 1;
                    break;
                }
            }

            if (retVal == false)
            {
                string meldung = "Achtung! Umbuchung nicht möglich.\nUmbuchungen von Artikel-Lager in VE-Lager oder umgekehrt sind nicht zulässig!\nFalsche Lagerplatz in der Position-{0}.";
                meldung = String.Format(meldung, Index.ToString());
                System.Windows.Forms.MessageBox.Show(meldung, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }


            return retVal;
        }

        /// <summary>
        /// Applies the same pallet-versus-non-pallet rule as istPalettenLagerOK to a given target
        /// and position without showing anything, so the caller decides how to report. Positions
        /// without a source, and targets with PlatzID 0, pass.
        /// </summary>
        private bool istPaletteLagerOK(Lager zielLager, BelegPosition pos)
        {
            bool retVal = true;
            if (zielLager.PlatzID == 0) { return retVal; }
            if (pos == null) { return retVal; }
            if (pos.HerkunftsLPKennung == 0) { return retVal; }
            int herkunftsLynkeID = pos.HerkunftsLPKennung;
            Lager herkunftsLager = new Lager(_dbManager, _tools, _mandantId, string.Empty);
            herkunftsLager.ReadLagerPlatzID(herkunftsLynkeID.ToString());
            if (herkunftsLager.IstPalettenlager == false && zielLager.IstPalettenlager)
            {
                retVal = false;
            }
            else if (herkunftsLager.IstPalettenlager && zielLager.IstPalettenlager == false)
            {
                retVal = false;
            }
            return retVal;
        }

        /// <summary>
        /// Returns true (pass) whenever the stock check on the target does not apply: location 0,
        /// offline, check switched off, a document that is not Ausfassung, or the target being the
        /// current position's own location. Otherwise it returns the result of
        /// chekBestandAufZielLagerFuerBeleg.
        /// </summary>
        private bool istLagerBestandLehr(int lagerId)
        {
            bool retval = true;
            if (lagerId == 0) { return retval; }
            // The online flag is read here through _dbManager.Konfiguration, not through
            // _konfigurator as in the other checks.
            if (_dbManager.Konfiguration.Settings.Online == false) { return retval; }
            if (_session.aktuellerBeleg.Belegart.MitPruefBestandAufZielLager == Enumerations.MitPruefungBestandAufZielLager.MitPruefNone) { return retval; }
            // Bestandswirkung is stored as an int, so it is compared against the enum value cast
            // to int.
            if (_session.aktuellerBeleg.Belegart.Bestandswirkung != (int)Enumerations.Bestandswirkung.Ausfassung) { return retval; }
            if (_aktuelleBelegPosition != null && _aktuelleBelegPosition.LagerplatzID == lagerId) { return retval; }
            retval=chekBestandAufZielLagerFuerBeleg(lagerId);
            return retval;

        }

        /// <summary>
        /// When the document type requires it, checks that the position's article is a resource of
        /// a production order at the target location, where the order has IstEingelastet -1 and
        /// IstBeendet 0. If no such order exists the user is asked, and any answer but Yes removes
        /// the position.
        /// </summary>
        private void chekArtikel2FertigungAuftragPosition(BelegPosition pos)
        {
            if (_session.aktuellerBeleg.Belegart.IstArtikelZuProduktionPruefen == false) { return; }
            if (_konfigurator.Settings.Online == false) { return; }
            if (pos == null) { return; }
            if (pos.ZielLPKennung == 0 && _session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID == 0) { return; }


            int lagerId = 0;
            // The position's own target wins; the document type's default target is used only when
            // ZielLPKennung is not above 0. For example, ZielLP 0 and default 33 gives 33.
            if (pos.ZielLPKennung > 0)
            {
                lagerId = pos.ZielLPKennung;
            }
            else if (_session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID > 0)
            {
                lagerId = _session.aktuellerBeleg.Belegart.DefaultZiellagerplatzID;
            }


            string sql = string.Empty;
            sql = "SELECT COUNT(*) as [COUNT] FROM KHKPpsFaBelege WITH(READUNCOMMITTED) ";
            sql += " INNER JOIN KHKPpsFaBelegePositionen WITH(READUNCOMMITTED) ON (KHKPpsFaBelege.BelID = KHKPpsFaBelegePositionen.BelID  AND KHKPpsFaBelege.Mandant = KHKPpsFaBelegePositionen.Mandant) ";
            sql += " WHERE KHKPpsFaBelege.IstEingelastet = - 1 AND KHKPpsFaBelege.IstBeendet = 0 ";
            sql += " AND KHKPpsFaBelegePositionen.Mandant = " + _mandant.MandantID.ToString();
            sql += " AND KHKPpsFaBelegePositionen.RessourceNummer = " + Tools.Str2Sql(pos.Artikelnummer);
            sql += " AND KHKPpsFaBelegePositionen.PlatzID = " + lagerId.ToString();
            DataTable table = _dbManager.GetDataTableFromPublisher(sql, "KHKPpsFaBelegePositionen");
            // When the query fails the check is skipped and the position is kept.
            if (table == null) { return; }
            // COUNT(*) always returns exactly one row, so Rows[0] exists whenever a table comes
            // back, and its SQL int unboxes to int.
            int rowscount = (int)table.Rows[0]["COUNT"];
            if (rowscount == 0)
            {
                DialogResult dResult = Messages.ZeigeMeldung(Enumerations.MessageNr.FrageArtikelKeineAktiveFARegistiert, pos.Artikelnummer);
                if (dResult != DialogResult.Yes)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                    _aktuelleBelegPosition = null;
                    return;
                }

            }
        }
        /// <summary>
        /// Enforces the USER_MaxAnzahlArtikel limit of the target location. The articles this
        /// document already assigns to that location are merged with the article numbers of
        /// existing stock rows there. If the merged count exceeds the limit, the document type's
        /// mode decides whether the position is removed.
        /// </summary>
        private void chekMaximalAnzahlVerschiedenenArtikel(BelegPosition pos)
        {
            if (_session.aktuellerBeleg.Belegart.MaxAnzahlArtikelProLagerplatz == Enumerations.AnzahlArtikelProLagerplatz.KeinCheck) { return; }
            if (_konfigurator.Settings.Online == false) { return; }
            if (pos == null) { return; }
            if (pos.Artikel == null) { return; }
            if (pos.Artikel.IsInitialize == false) { return; }
            if (pos.ZielLPKennung == 0) { return; }
            try
            {
                string sql = "SELECT USER_MaxAnzahlArtikel FROM KHKLagerplaetze WHERE PlatzID = " + pos.ZielLPKennung.ToString() + " AND Mandant = " + _mandant.MandantID.ToString();
                DataTable table = _dbManager.GetDataTable(sql, "KHKLagerplaetze");
                if (table == null) { return; }
                if (table.Rows.Count == 0) { return; }

                // NULL and 0 both mean no limit for this location.
                Int16 maxAnzahlArtikel = (table.Rows[0].IsNull("USER_MaxAnzahlArtikel")) ? (Int16)0 : (Int16)table.Rows[0]["USER_MaxAnzahlArtikel"];
                if (maxAnzahlArtikel == 0) { return; }
                // Grouping also by AuspraegungID can give several rows for one article number.
                // Rows count no matter what BestandProLP sums to, so a zero-stock row still adds
                // its article.
                sql = "Select Sum(KHKLagerplatzbestaende.Bestand) as BestandProLP, KHKLagerplatzbestaende.PlatzID, KHKLagerplatzbestaende.Lagerkennung, " +
                    "  KHKLagerplatzbestaende.Artikelnummer, KHKLagerplatzbestaende.AuspraegungID, KHKLagerplatzbestaende.Mandant " +
                    "From KHKLagerplatzbestaende where KHKLagerplatzbestaende.PlatzID = " + pos.ZielLPKennung.ToString() + " And KHKLagerplatzbestaende.Mandant = " + _mandant.MandantID.ToString() +
                    " Group by KHKLagerplatzbestaende.Artikelnummer, KHKLagerplatzbestaende.AuspraegungID, KHKLagerplatzbestaende.PlatzID, KHKLagerplatzbestaende.LagerKennung " +
                    ", KHKLagerplatzbestaende.Mandant";
                table = _dbManager.GetDataTable(sql, "KHKLagerplatzbestaende");
                if (table == null) { return; }
                Hashtable articleList = _session.aktuellerBeleg.GetArtikelisteFuerLager(pos.ZielLPKennung);
                for (int i = 0; i < table.Rows.Count; i++)
                {
                    string artikelnummer = table.Rows[i].IsNull("Artikelnummer") ? string.Empty : (string)table.Rows[i]["Artikelnummer"];
                    // Only new keys are added, because Hashtable.Add throws on a duplicate key.
                    // Several rows with the same article number therefore add one entry.
                    if (articleList.ContainsKey(artikelnummer) == false)
                    {
                        articleList.Add(artikelnummer, artikelnummer);
                    }
                }
                // The limit is inclusive: with a maximum of 3, three entries pass and four go on
                // to the mode handling.
                if (maxAnzahlArtikel >= articleList.Count) { return; }

                // Any mode other than the three handled below leaves this false, so the position
                // is kept.
                bool mussEntferntWerden = false;
                // What happens next depends on the mode. A plain message always removes the
                // position. A yes/no question removes it only on No. The "not allowed" mode shows
                // a message and removes the position.
                if ((_session.aktuellerBeleg.Belegart.MaxAnzahlArtikelProLagerplatz == Enumerations.AnzahlArtikelProLagerplatz.mitMeldung))
                {
                    Messages.ZeigeMeldung(Enumerations.MessageNr.FrageKeineArtikelviehfaltInAnLagerplatz);
                    mussEntferntWerden = true;
                }
                else if ((_session.aktuellerBeleg.Belegart.MaxAnzahlArtikelProLagerplatz == Enumerations.AnzahlArtikelProLagerplatz.mitJaNeinFrage))
                {
                    DialogResult dlgResult = Messages.ZeigeMeldung(Enumerations.MessageNr.NachFrageKeineArtikelviehfaltAnLagerplatz);
                    if (dlgResult == DialogResult.No) { mussEntferntWerden = true; }

                }
                else if (_session.aktuellerBeleg.Belegart.MaxAnzahlArtikelProLagerplatz == Enumerations.AnzahlArtikelProLagerplatz.mitUnzulässig)
                {
                    Messages.ZeigeMeldung(Enumerations.MessageNr.KeineArtikelviehfaltAnLagerplatz);
                    mussEntferntWerden = true;
                }
                if (mussEntferntWerden)
                {
                    _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                    _aktuelleBelegPosition = null;
                }
            }
            catch (Exception ex)
            {
                // A failure anywhere in the check is shown and logged, and the position stays in
                // the document.
                System.Windows.Forms.MessageBox.Show("chekMaximalAnzahlVerschiedenenArtikel\n" + ex.Message, "belnetor MDE", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                Log.Save("chekMaximalAnzahlVerschiedenenArtikel\n " + ex.Message);
            }          
        }


        /// <summary>
        /// Warns once per document when this device has processed-but-failed documents of the same
        /// document type. It shows the MdeFehler text of one matching row and then clears the
        /// document's IstMeldungUnverarbeiteBelegeMDEGeraet flag so that later calls return early.
        /// </summary>
        private void chekUnverarbeiteteBelegeMitEinemFehler()
        {
            
            if (_session == null) { return; }
            if (_session.aktuellerBeleg == null) { return; }
            if (_konfigurator.Settings.Online == false) { return; }
            if (_session.aktuellerBeleg.Belegart.IstMeldungUnverarbeiteBelegeMDEGeraet == false) { return; }
            if (_session.aktuellerBeleg.IstMeldungUnverarbeiteBelegeMDEGeraet == false) { return; }


            string sql = "SELECT MdeFehler FROM abaMdeBelege ";
            // Only rows with Status above 0 that are not processed and carry an error text count.
            sql += "WHERE  [Status] > 0 ";
            sql += "AND IstVerarbeitet = 0 AND MdeFehler IS NOT NULL ";
            sql += "AND MachineID = " + Tools.Str2Sql(_konfigurator.MachineID);
            sql += " AND MdeBelegkennzeichen = " + Tools.Str2Sql(_session.aktuellerBeleg.Belegart.Kennzeichen);

            DataTable table = _dbManager.GetDataTableFromPublisher(sql, "abaMdeBelege");
            if (table == null) { return; }
            if (table.Rows.Count == 0) { return; }
            // Only the first row is shown. Without ORDER BY the server decides which row comes
            // first.
            string mdeFehler = (table.Rows[0].IsNull("MdeFehler")) ? string.Empty : (String)table.Rows[0]["MdeFehler"] ;
            Messages.ZeigeMeldung(Enumerations.MessageNr.MeldungUnverarbeitetBelegeMitFehler, mdeFehler);
            // The flag is cleared only after a message was shown. If the query fails or finds
            // nothing, the check runs again on the next call.
            _session.aktuellerBeleg.IstMeldungUnverarbeiteBelegeMDEGeraet = false;

        }
        /// <summary>
        /// Shows a message when the FAIL folder under DML and the configured ServerDatabase, below
        /// the current directory, exists and contains at least one file. The files themselves are
        /// not read.
        /// </summary>
        private void chekFailBelege()
        {
            string path = string.Format("{0}\\DML\\{1}\\FAIL",Konfigurator.GetCurrentDirectory(), _konfigurator.ServerDatabase);
            if (System.IO.Directory.Exists(path) == false) { return; }
            string[] files = System.IO.Directory.GetFiles(path);
            if (files.Length == 0) { return; }
            Messages.ZeigeMeldung(Enumerations.MessageNr.MeldungFailQueries);
        }
        /// <summary>
        /// Calls the stored procedure for this client and machine. It goes through the publisher
        /// only when both the setting and IstOnline report online, and locally otherwise. The
        /// return value is not checked.
        /// </summary>
        private void entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege()
        {
            string sql = "exec abaMDEsp_entferneTmpGescanntePositionenZuNichtGeschpeicherteBelege " + _mandant.MandantID.ToString() + ", " + Tools.Str2Sql(_konfigurator.MachineID) + ";";
            if (_konfigurator.Settings.Online && _dbManager.IstOnline())
            {

                _dbManager.ExecuteNonQueryPublisher(sql);
            }
            else
            {
                _dbManager.ExecuteNonQuery(sql);
            }

        }
        /// <summary>
        /// For a goods position whose article has initialized remaining-shelf-life data, tests
        /// every batch with CheckChargeRestlaufzeit and lists the failing ones in one question. Yes
        /// keeps the position; any other answer removes it.
        /// </summary>
        private void chekPaletteChargeRestlaufzeit(BelegPosition pos)
        {
            if (pos == null) { return; }
            if (pos.Artikel == null) { return; }
            if (pos.Artikel.IsInitialize == false) { return; }
            if (pos.Typ != Enumerations.PositionTyp.Ware) { return; }
            if (_session.aktuellerBeleg.Belegart.RestlaufzeitPruefen == Enumerations.RestLaufzeitPruefen.None) { return; }
            if (pos.Artikel.ArtikelRestlaufzeit == null) { return; }
            if (pos.Artikel.ArtikelRestlaufzeit.IsInitialize == false) { return; }

            string chargenfuerUngueltig = string.Empty;
            bool artikelOK = true;
            for (int i = 0; i < pos.ChargenListe.Count; i++)
            {
                string charge = pos.ChargenListe[i].Charge;
                if (pos.Artikel.ArtikelRestlaufzeit.CheckChargeRestlaufzeit(charge) == false)
                {
                    artikelOK = false;
                    // Failing batches are joined with commas, for example "A1" and then "B2" gives
                    // "A1,B2".
                    if (chargenfuerUngueltig == string.Empty)
                    {chargenfuerUngueltig = charge;}
                    else 
                    {chargenfuerUngueltig += "," + charge;}
                }
            }
            // A position with no batches, or with only valid ones, passes without a question.
            if (artikelOK) { return; }
            DialogResult dlgResult = Messages.ZeigeMeldung(Enumerations.MessageNr.NachFragePositionBeibehaltenOderEntfernen, chargenfuerUngueltig);
            if (dlgResult == DialogResult.Yes) { return; }
            _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
            _aktuelleBelegPosition = null;
        }
        /// <summary>
        /// Counts MDE documents that reference the same production order and are neither target
        /// documents nor edited nor processed, for this client and document type. The mode comes
        /// from _session.Belegart, not from the current document's type. Returns false to stop the
        /// caller from using the order.
        /// </summary>
        private bool chekFAZuUnverarbeitetenBelegen(Beleg beleg)
        {
            bool retVal = true;
            if (_session.Belegart.FAZuUnverarbeitetenBelegenPruefen == Enumerations.FAZuUnverarbeitetenBelegenPruefen.none) { return retVal; }
            if (beleg.FaBelID == 0) { return retVal; }

            // When the device is offline a warning is shown but true is returned, so the order is
            // accepted unchecked.
            if (_konfigurator.Settings.Online == false)
            {
                string message = "Achtung! \nGerät ist nicht online! \nBeleg kann nicht geprüft werden!";
                System.Windows.Forms.MessageBox.Show(message, "belnetor MDE");
                return true;
            }
            string sql = "SELECT COUNT(*) FROM abaMdeBelege WHERE abaMdeBelege.FaBelID = {0} AND abaMdeBelege.IstSollBeleg = 0 AND abaMdeBelege.IstBearbeitet = 0 AND abaMdeBelege.IstVerarbeitet = 0 AND abaMdeBelege.Mandant = {1} AND abaMdeBelege.MdeBelegkennzeichen = {2}";
            sql = String.Format(sql, beleg.FaBelID.ToString(), _mandantId.ToString(), Tools.Str2Sql(_session.Belegart.Kennzeichen));
            DataSet dataset = _dbManager.GetDataSetFromPublisher(sql, "abaMdeBelege");
            // A failed publisher query shows the same offline text but returns false, so the order
            // is refused.
            if (dataset == null)
            {
                string message = "Achtung! \nGerät ist nicht online! \nBeleg kann nicht geprüft werden!";
                System.Windows.Forms.MessageBox.Show(message, "belnetor MDE");
                return false;
            }
            // COUNT(*) gives one row, so the first cell of the first table holds the count.
            int count = (int)dataset.Tables[0].Rows[0][0];
            if (count == 0) { return true; }
            // With a mode other than withMessage or withJaNeinFrage, a positive count still
            // returns true.
            if (count > 0)
            {
                if (_session.Belegart.FAZuUnverarbeitetenBelegenPruefen == Enumerations.FAZuUnverarbeitetenBelegenPruefen.withMessage)
                {
                    string message = "Der Fertigungauftrag\n'" + beleg.FaBelID.ToString() + "'\nist noch in unverarbeiteten MDE-Belegen vorhanden.";
                    System.Windows.Forms.MessageBox.Show(message, "belnetor MDE");
                    retVal = false;
                }
                else if (_session.Belegart.FAZuUnverarbeitetenBelegenPruefen == Enumerations.FAZuUnverarbeitetenBelegenPruefen.withJaNeinFrage)
                {
                    string message = "Der Fertigungauftrag|''{0}''|ist noch in unverarbeiteten MDE-Belegen vorhanden. Wollen Sie der FA '" + beleg.FaBelID.ToString() + "' |trotzdem verwenden?";
                    DialogResult dlgResult = System.Windows.Forms.MessageBox.Show(message, "belnetor MDE",
                                                                                  MessageBoxButtons.YesNo,
                                                                                  MessageBoxIcon.Question,
                                                                                  MessageBoxDefaultButton.Button1);
                    if (dlgResult != DialogResult.Yes) { retVal = false; }
                }
            }
            return retVal;
         }
        /// <summary>
        /// Sends two counts for the position's shipping unit NVE in one batch. The first finds
        /// pallet references in documents that are neither edited nor processed. The second finds
        /// scans of the same unit and document type on other machines that are not yet in such
        /// references. Each positive count leads to a message or a question, per the document
        /// type's mode.
        /// </summary>
        private void chekPaletteZuUnverarbeitetenBelegen(BelegPosition pos)
        {
            if (pos == null) { return; }
            if (pos.Typ != Enumerations.PositionTyp.Ware && pos.Typ != Enumerations.PositionTyp.MischPalette) { return; }
            if (_session.Belegart.VeZuUnverarbeitetenBelegenPruefen == Enumerations.VeZuUnverarbeitetenBelegenPruefen.none) { return; }
            if (_konfigurator.Settings.Online == false) { return; }
            if (pos.NVE == 0) { return; }

            string sql = "SELECT COUNT(*) FROM abaMdeBelegePositionenReferenzPal INNER JOIN abaMdeBelege ";
            sql += "ON (abaMdeBelege.Mandant = abaMdeBelegePositionenReferenzPal.Mandant ";
            sql += "AND abaMdeBelege.MachineID = abaMdeBelegePositionenReferenzPal.MachineID ";
            sql += "AND abaMdeBelege.SessionID = abaMdeBelegePositionenReferenzPal.SessionID ";
            sql += "AND abaMdeBelege.MdeBelID = abaMdeBelegePositionenReferenzPal.MdeBelID) ";
            sql += "WHERE abaMdeBelege.IstBearbeitet = 0 ";
            sql += "AND abaMdeBelege.IstVerarbeitet = 0 ";
            sql += "AND abaMdeBelege.Mandant = {0} ";
            sql += "AND abaMdeBelegePositionenReferenzPal.Versandeinheit = {1} ";
            // The semicolon ends the first SELECT, so the DataSet returns two tables that are read
            // below in this order.
            sql += ";";

            sql += "SELECT COUNT(*) FROM abaTmpMDEGescanntePositionen ";
            sql += "WHERE  Mandant = {0} ";
            // Scans from the position's own machine are excluded, so only other devices count as
            // external.
            sql += "AND MachineID <> {3} ";
            sql += "AND Versandeinheit = {1} ";
            sql += "AND MdeBelegKennzeichen = {2} ";
            sql += "AND  Versandeinheit NOT IN( ";
            sql += "SELECT Versandeinheit FROM abaMdeBelegePositionenReferenzPal INNER JOIN abaMdeBelege ";
            sql += "ON (abaMdeBelege.Mandant = abaMdeBelegePositionenReferenzPal.Mandant ";
            sql += "AND abaMdeBelege.MachineID = abaMdeBelegePositionenReferenzPal.MachineID ";
            sql += "AND abaMdeBelege.SessionID = abaMdeBelegePositionenReferenzPal.SessionID ";
            sql += "AND abaMdeBelege.MdeBelID = abaMdeBelegePositionenReferenzPal.MdeBelID) ";
            sql += "WHERE abaMdeBelege.IstBearbeitet = 0 ";
            sql += "AND abaMdeBelege.IstVerarbeitet = 0 ";
            sql += "AND abaMdeBelege.Mandant =  {0} ";
            sql += "AND abaMdeBelege.MdeBelegkennzeichen = {2} ";
            sql += "AND abaMdeBelegePositionenReferenzPal.Versandeinheit = {1})";

            // A string[] passed to String.Format's params object[] parameter is taken as that
            // array through array covariance, so its four items fill {0} to {3}.
            sql = String.Format(sql, new string[]{ _mandantId.ToString()
                ,pos.NVE.ToString()
                ,Tools.Str2Sql(pos.ParentBeleg.Belegart.Kennzeichen)
                ,Tools.Str2Sql(pos.MachineID) });
            DataSet dataset = _dbManager.GetDataSetFromPublisher(sql, "abaMdeBelegePositionenReferenzPal");
            if (dataset == null)
            {
                // When the check cannot run, the position is treated as rejected and removed.
                Messages.ZeigeMeldung(Enumerations.MessageNr.MeldungKeinCheckMoeglich);
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                return;
            }

            int count = (int)dataset.Tables[0].Rows[0][0];
            int countExtern= (int)dataset.Tables[1].Rows[0][0];
            
            if(count == 0 && countExtern == 0) { return; }

            bool mussEntferntWerden = false;
            // With a mode other than withMessage or withJaNeinFrage, a positive count removes
            // nothing.
            if (count > 0)
            {
                if (_session.Belegart.VeZuUnverarbeitetenBelegenPruefen == Enumerations.VeZuUnverarbeitetenBelegenPruefen.withMessage)
                {
                    Messages.ZeigeMeldung(Enumerations.MessageNr.VeZuUnverarbeitetenBelegenMitFehler, pos.NVE.ToString());
                    mussEntferntWerden = true;
                }
                else if (_session.Belegart.VeZuUnverarbeitetenBelegenPruefen == Enumerations.VeZuUnverarbeitetenBelegenPruefen.withJaNeinFrage)
                {
                    DialogResult dlgResult = Messages.ZeigeMeldung(Enumerations.MessageNr.NachFrageVeZuUnverarbeitetenBelegenMitFehler, pos.NVE.ToString());
                    if (dlgResult != DialogResult.Yes) { mussEntferntWerden = true; }
                }
            }
            // The external count is looked at only when the first result has not already decided
            // on removal. The user may therefore answer two questions but sees at most one
            // removing message.
            if (mussEntferntWerden == false && countExtern > 0)
            {
                if (_session.Belegart.VeZuUnverarbeitetenBelegenPruefen == Enumerations.VeZuUnverarbeitetenBelegenPruefen.withMessage)
                {
                    Messages.ZeigeMeldung(Enumerations.MessageNr.VeZuUnverarbeitetenExtern, pos.NVE.ToString());
                    mussEntferntWerden = true;
                }
                else if (_session.Belegart.VeZuUnverarbeitetenBelegenPruefen == Enumerations.VeZuUnverarbeitetenBelegenPruefen.withJaNeinFrage)
                {
                    DialogResult dlgResult = Messages.ZeigeMeldung(Enumerations.MessageNr.NachFrageVeZuUnverarbeitetenExtern, pos.NVE.ToString());
                    if (dlgResult != DialogResult.Yes) { mussEntferntWerden = true; }
                }
            }

            if (mussEntferntWerden)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// For a goods position on an initialized pallet in a document tied to a production order,
        /// requires a reservation of this shipping unit and pallet year for that order. When none
        /// exists, the mode shows a message or asks, and the position is removed unless the answer
        /// is Yes.
        /// </summary>
        private void checkVeZuFertigungsauftragReservierung(BelegPosition pos)
        {
            if (_konfigurator.Settings.Online == false) { return; }
            if (pos == null) { return; }
            if (pos.Typ != Enumerations.PositionTyp.Ware) { return; }
            if (pos.Palette == null) { return; }
            if (pos.Palette.IsInitialize == false) { return; }
            if (_session.aktuellerBeleg.FaBelID == 0) { return; }
            if (_session.Belegart.VeZuFertigungsauftragReservierungPruefen == Enumerations.VeZuFertigungsauftragReservierungPruefen.None) { return; }
            if (pos.NVE == 0) { return; }

            string sql = "SELECT COUNT(*) FROM  abaReservierungen ";
            // The client here comes from pos.Mandant, while most other queries use _mandant or
            // _mandantId.
            sql += " WHERE Mandant = " + pos.Mandant.ToString() + " AND Versandeinheit = " + pos.Palette.Versandeinheit.ToString() + " AND Belegjahr = " + pos.Palette.BelegJahr.ToString() + " AND BelId = " + _session.aktuellerBeleg.FaBelID.ToString();

            DataTable table = _dbManager.GetDataTableFromPublisher(sql, "abaMdeBelegePositionenReferenzPal");
            // A failed query counts as rejection, as in chekPaletteZuUnverarbeitetenBelegen.
            if (table == null) 
            {
                Messages.ZeigeMeldung(Enumerations.MessageNr.MeldungKeinCheckMoeglich);
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
                return;
            }

            // A non-zero count means a reservation exists and the position is accepted.
            int count = (int)table.Rows[0][0];
            if (count != 0) { return; }
            
            bool mussEntferntWerden = false;
            if (_session.Belegart.VeZuFertigungsauftragReservierungPruefen == Enumerations.VeZuFertigungsauftragReservierungPruefen.WitMeldung)
            {
                Messages.ZeigeMeldung(Enumerations.MessageNr.VeZuFertigungsauftragOhneReservierungMitMeldung, new string[] { pos.NVE.ToString(), _session.aktuellerBeleg.FaBelID.ToString() });
                mussEntferntWerden = true;
            }
            else if (_session.Belegart.VeZuFertigungsauftragReservierungPruefen == Enumerations.VeZuFertigungsauftragReservierungPruefen.WitJaNeinFrage)
            {
                DialogResult dlgResult = Messages.ZeigeMeldung(Enumerations.MessageNr.VeZuFertigungsauftragOhneReservierungNachFrage, new string[] { pos.NVE.ToString(), _session.aktuellerBeleg.FaBelID.ToString() });
                if (dlgResult != DialogResult.Yes) { mussEntferntWerden = true; }
            }

            if (mussEntferntWerden)
            {
                _session.aktuellerBeleg.DeleteBelegPosition(pos.Index);
                _aktuelleBelegPosition = null;
            }
        }

        /// <summary>
        /// Runs the shared guards and then hands a mixed pallet to checkVeReservierungMischPalette,
        /// and a goods position to checkVeReservierungPalette.
        /// </summary>
        private void checkVeReservierung(BelegPosition pos)
        {
            if (_konfigurator.Settings.Online == false) { return; }
            if (pos == null) { return; }
            if (pos.Typ != Enumerations.PositionTyp.Ware && pos.Typ != Enumerations.PositionTyp.MischPalette) { return; }
            if (pos.Palette == null) { return; }
            if (pos.Palette.IsInitialize == false) { return; }
            if (_session.Belegart.VeReservierungPruefen == Enumerations.VeReservierungPruefen.none) { return; }
            if (pos.Typ == Enumerations.PositionTyp.MischPalette)
            {
                checkVeReservierungMischPalette(pos);
                return;
            }
            checkVeReservierungPalette(pos);
        }
        /// <summary>
        /// Looks for reservations that are not deleted and match the pallet's shipping unit, pallet
        /// year and its master position's StID, article and variant. Reservations of the document's
        /// own production order are excluded. If one is found, its BelID goes to
        /// checkVeReservierungMeldung.
        /// </summary>
        private void checkVeReservierungPalette(BelegPosition pos)
        {
            if (_konfigurator.Settings.Online == false) { return; }
            if (pos == null) { return; }
            if (pos.Typ != Enumerations.PositionTyp.Ware) { return; }
            if (pos.Palette == null) { return; }
            if (pos.Palette.IsInitialize == false) { return; }
            if (_session.Belegart.VeReservierungPruefen == Enumerations.VeReservierungPruefen.none) { return; }
            string belFilter = string.Empty;
            // With FaBelID 0 no order is excluded, so any reservation of the unit counts.
            if (_session.aktuellerBeleg.FaBelID != 0)
            {
                belFilter = " AND BelID <> " + _session.aktuellerBeleg.FaBelID.ToString();
            }
            string sql = "SELECT Artikelnummer, AuspraegungID, StID, BelID FROM abaReservierungen ";
            sql += " WHERE  Mandant = " + _mandant.MandantID.ToString() + " AND Versandeinheit = " + pos.Palette.Versandeinheit.ToString();
            sql += " AND Belegjahr = " + pos.Palette.BelegJahr.ToString();
            sql += " AND StID = " + pos.Palette.MasterPosition.StID.ToString();
            sql += " AND Artikelnummer = " + Tools.Str2Sql(pos.Palette.MasterPosition.Artikelnummer);
            sql += " AND AuspraegungID = " + pos.Palette.MasterPosition.AuspraegungID.ToString();
            sql += belFilter;
            sql += " AND IstGeloescht = 0";
            // The wait cursor is shown only during the publisher query, and the previous cursor is
            // put back right after.
            Cursor cursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor; 
            DataTable table = _dbManager.GetDataTableFromPublisher(sql, "abaReservierungen");
            Cursor.Current = cursor;

            if (table == null) { return; }
            if (table.Rows.Count == 0) { return; }
            
            // Only the first row's BelID is passed on, even when several reservations match.
            int belID = (int)table.Rows[0]["BelID"];
            checkVeReservierungMeldung(pos, belID);
        }

        #endregion Private Methoden
    }
}
