/*
 * Records time feedback for production orders in table abaMdeRueckMeldungen: ending positions,
 * pausing and resuming them, and starting and ending machine standstills. Each write is built as
 * SQL text and run first on the local SQL Server CE store, whose affected-row count is the
 * returned result. It is then sent either to the publisher when the configuration is online (in
 * most methods also when IstOnline holds) or through ExecuteNonQuery otherwise. Open records are
 * the rows with DatumZeitEnde NULL, filtered by Mandant, reference order, position, employee
 * number and Typ. PositionSave is the only insert path and is shared by PauseEnde and
 * StillstandBegin, while the order and operation checks at the end query only the publisher.
 */
using System;
using System.Data;
using System.Data.SqlServerCe;
using System.Text;
using System.Windows.Forms;
using System.Globalization;
using belnetor.MDE.Shared;
namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Klasse PPSZeitErfassung 
    /// </summary>
    public class PPSZeitErfassung
    {

        public DBManager _dbManager;
        public Mandant _mandant;
        public string _erfasser;
        public Session _session;
        /// <summary>
        /// Taken from the session's current document once, at construction.
        /// </summary>
        public Belegart _belegart;
        IFormatProvider _dateFormat;

        public PPSZeitErfassung(Mandant mandant, string erfasser, DBManager DBManager, Session session)
        {
            _dbManager = DBManager;
            _mandant = mandant;
            _erfasser = erfasser;
            _session = session;
            _belegart = session.aktuellerBeleg.Belegart;
            // A fixed en-US culture formats all dates and the generated record ID, so the SQL text
            // does not depend on the device locale.
            _dateFormat = new CultureInfo("en-US", true);
        }

        /// <summary>
        /// öffnet formPPSZeitErfassung2 zur Erfassung einer Rückmeldung in abaMdeRueckMeldungen
        /// </summary>
        public void OpenPPSZeiterfassungForm()
        {
            // The form receives this instance, ShowDialog blocks until it closes, and the form is
            // disposed afterwards.
            frmPPSZeitErfassung2 m_frmZeitErfasung = new frmPPSZeitErfassung2(this);
            m_frmZeitErfasung.ShowDialog();
            m_frmZeitErfasung.Dispose();
        }

        /// <summary>
        /// Liest die Startzeit einer Position um die Gesamtzeit für diese berechnen zu können
        /// </summary>
        /// <param name="ReferenzBelID">Referenzfertiungsauftrgsbelegnummer</param>
        /// <param name="ReferenyBelPosID">Referenzpositionsnummer</param>
        /// <param name="mitarbeiternummer">Mitarbeiternummer um die eigenen Rückmeldungen auszuwählen</param>
        /// <returns>Startzeit</returns>
        public DateTime GetPositionDatumZeitStart(int ReferenzBelID, int ReferenyBelPosID, string mitarbeiternummer)
        {
            // Looks for the employee's open time record for this order position.
            string SQLCmd =
            " select DatumZeitStart from abaMdeRueckMeldungen " +
            "WHERE " +
            " Mandant = " + _mandant.MandantID +
            " AND ReferenzBelID = " + ReferenzBelID.ToString() +
            " AND ReferenzBelPosID = " + ReferenyBelPosID.ToString() +
            " AND Mitarbeiternummer = " + Tools.Str2Sql(mitarbeiternummer) +
            " AND DatumZeitEnde IS NULL " +
            " AND Typ = " + (int)Typ_MDeRueckmeldungen.Zeit;

            DataTable dataTable = null;
            // The publisher is read only when the configuration is online and the connection check
            // passes; otherwise the local CE copy is read.
            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                dataTable = _dbManager.GetDataTableFromPublisher(SQLCmd, "abaMdeRueckMeldungen");

            }
            else
            {
                dataTable = _dbManager.getDataTableFromCE(SQLCmd, "abaMdeRueckMeldungen");
            }

            // A default DateTime (DateTime.MinValue) is returned when there is no row or the
            // column is NULL, so callers can compare against new DateTime().
            DateTime datumZeitStart = new DateTime();
            if (dataTable != null && dataTable.Rows.Count > 0)
            {
                // If several open records match, only the first row returned is used.
                DataRow dataRow = dataTable.Rows[0];
                datumZeitStart = dataRow.IsNull("DatumZeitStart") ? new DateTime() : (DateTime)dataRow["DatumZeitStart"];
            }
            return datumZeitStart;
        }

        /// <summary>
        /// writes the end time of a position in  abaMdeRueckMeldungen an sets the IstEnde flag to the passed value.
        /// one entry is matched by ReferenzBelID,ReferenceBelPosID, Mitrbeiternr, DatumZeitEnde is null und der Typ == Zeit
        /// </summary>
        /// <param name="ReferenzBelID">Referenzfertiungsauftrgsbelegnummer</param>
        /// <param name="ReferenyBelPosID">Referenzpositionsnummer</param>
        /// <param name="IstEnde">Merker ob der Auftrag Komplett abgearbeitet ist</param>
        /// <param name="IstRusten">Merker ob es sich um die Rüstphase handelt</param>
        /// <param name="Mitarbeiternummer">um die eigenen Rückmeldungen auszuwählen</param>
        /// <param name="Menge"></param>
        /// <param name="MengeGut"></param>
        /// <returns>nummber of affected abaMdeRueckMeldungen</returns>
        public int PositionEnde(int ReferenzBelID, int ReferenyBelPosID, bool IstEnde, bool IstRusten, string Mitarbeiternummer, decimal Menge, decimal MengeGut, DateTime datumZeitEnd)
        {
            // Only the local CE count is returned; the result of the second execution is not used.
            int RowsAffected = 0;

            // IstRuesten is part of the filter, so closing the setup phase leaves an open
            // production record of the same position untouched, and vice versa.
            string Update =
            "UPDATE abaMdeRueckMeldungen SET " +
            " MdeErfasserEnde = " + Tools.Str2Sql(_erfasser, true) +
            " ,DatumZeitEnde = " + Tools.DateTime2SQl(datumZeitEnd, "d", _dateFormat, true) +
            " ,Menge = " + Tools.Decimal2SqlString(Menge.ToString()) +
            " ,MengeGut = " + Tools.Decimal2SqlString(MengeGut.ToString()) +
            " ,IstEnde = " + Tools.BoolToKHKbool(IstEnde) +
            " WHERE " +
            " Mandant = " + _mandant.MandantID +
            " AND ReferenzBelID = " + ReferenzBelID.ToString() +
            " AND ReferenzBelPosID = " + ReferenyBelPosID.ToString() +
            " AND Mitarbeiternummer = " + Tools.Str2Sql(Mitarbeiternummer) +
            " AND DatumZeitEnde IS NULL " +
            " AND Typ = " + (int)Typ_MDeRueckmeldungen.Zeit +
            " AND IstRuesten = " + Tools.BoolToKHKbool(IstRusten);

            RowsAffected = _dbManager.ExecuteNonQueryCE(Update, false);
            
            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                _dbManager.ExecuteNonQueryPublisher(Update);
            }
            else
            {
                _dbManager.ExecuteNonQuery(Update);
            }

            return RowsAffected;
        }

        /// <summary>
        /// markiert Zeiterfassungsauftrag als besonders
        /// </summary>
        /// <param name="ReferenzBelID"></param>
        /// <param name="Mitarbeiternummer"></param>
        /// <returns></returns>
        public int PauseBegin(int ReferenzBelID, string Mitarbeiternummer)
        {

            // Closes every open record of the order for this employee, across all positions and
            // types, because there is no ReferenzBelPosID or Typ filter. PauseStart IS NULL skips
            // rows that are already paused.
            string Update;
            int RowsAffected;
            // One timestamp is used for both DatumZeitEnde and PauseStart, so a paused row ends
            // exactly when its pause starts.
            DateTime zeitpunkt = DateTime.Now;


            Update =
            "UPDATE abaMdeRueckMeldungen SET " +
            " DatumZeitEnde = " + Tools.DateTime2SQl(zeitpunkt, "G", _dateFormat, true) +
            " ,PauseStart = " + Tools.DateTime2SQl(zeitpunkt, "G", _dateFormat, true) +
            " ,MdeErfasserEnde = " + Tools.Str2Sql(_erfasser) +
            " WHERE " +
            " Mandant = " + _mandant.MandantID +
            " AND ReferenzBelID = " + ReferenzBelID.ToString() +
            " AND Mitarbeiternummer = " + Tools.Str2Sql(Mitarbeiternummer) +
            " AND DatumZeitEnde IS NULL" +
            " AND PauseStart IS NULL";

            Cursor.Current = Cursors.WaitCursor;  //Lebenszeichen

            RowsAffected = _dbManager.ExecuteNonQueryCE(Update, false);

            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                _dbManager.ExecuteNonQueryPublisher(Update);
            }
            else
            {
                _dbManager.ExecuteNonQuery(Update);
            }

            Cursor.Current = Cursors.Default;

            return RowsAffected;
        }

        /// <summary>
        /// markiert Zeiterfassungsauftrag als besonders
        /// </summary>
        /// <param name="ReferenzBelID"></param>
        /// <param name="Mitarbeiternummer"></param>
        /// <returns></returns>
        public int PauseEnde(int ReferenzBelID, string Mitarbeiternummer)
        {
            // Resumes a pause: for each paused row it inserts a new open time record with the same
            // position, setup flag, workplace and starter, beginning now, and then stamps
            // PauseEnde on the paused rows. It finds the rows left by PauseBegin: ended, pause
            // started, pause not yet ended.
            int RowsAffected = 0;
            string SQLCmd;
            DataTable dataTable;
            // Stays true while every insert affects a row, and only then does the PauseEnde update
            // run.
            bool fehler = true;
            Cursor.Current = Cursors.WaitCursor;  //Lebenszeichen

            SQLCmd =
            "SELECT * " +
            "FROM abaMdeRueckMeldungen " +
            "WHERE " +
            " Mandant = " + _mandant.MandantID +
            " AND ReferenzBelID = " + ReferenzBelID.ToString() +
            " AND Mitarbeiternummer = " + Tools.Str2Sql(Mitarbeiternummer) +
            " AND DatumZeitEnde IS NOT NULL" +
            " AND PauseStart IS NOT NULL" +
            " AND PauseEnde IS NULL " +
            " ORDER BY MdeRueckMeldungID";

            // Unlike most other methods, only the configured online flag is checked here, not
            // IstOnline.
            if (_dbManager.Konfiguration.Settings.Online)
            {
                dataTable = _dbManager.GetDataTableFromPublisher(SQLCmd, "abaMdeRueckMeldungen");
            }
            else
            {
                dataTable = _dbManager.getDataTableFromCE(SQLCmd, "abaMdeRueckMeldungen");
            }


            // A null table skips everything and returns 0. An empty table skips the loop, runs the
            // update on no rows, and also returns 0.
            if (dataTable != null)
            {
                // One moment serves as the start of every new record and as the PauseEnde of the
                // old ones, so the gap between them is zero.
                DateTime zeitpunkt = DateTime.Now;

                for (int i = 0; i < dataTable.Rows.Count; i++)
                {
                    DataRow dataRow = dataTable.Rows[i];
                    Structurs.RueckMeldung rueckMeldung = new Structurs.RueckMeldung();
                    rueckMeldung.ReferenzBelID = ReferenzBelID;
                    rueckMeldung.ReferenzBelPosID = (int)dataRow["ReferenzBelPosID"];
                    rueckMeldung.MdeErfasserStart = dataRow.IsNull("MdeErfasserStart") ? "" : (string)dataRow["MdeErfasserStart"];
                    rueckMeldung.MdeErfasserEnde = "";
                    rueckMeldung.Mitarbeiter = Mitarbeiternummer;
                    rueckMeldung.DatumZeitStart = zeitpunkt;
                    // Ticks 0 equals DateTime.MinValue, the value PositionSave's summary describes
                    // as not stored as a date on the host.
                    rueckMeldung.DatumZeitEnde = new DateTime(0);
                    rueckMeldung.PauseStart = new DateTime(0);
                    rueckMeldung.PauseEnde = new DateTime(0);
                    rueckMeldung.IstRuesten = Tools.KHKBooleanToBool((short)dataRow["IstRuesten"]);
                    rueckMeldung.Typ = (int)Typ_MDeRueckmeldungen.Zeit;
                    rueckMeldung.Arbeitsplatznummer = dataRow.IsNull("Arbeitsplatznummer") ? "" : (string)dataRow["Arbeitsplatznummer"];
                    RowsAffected = this.PositionSave(rueckMeldung);
                    if (RowsAffected == 0)
                    {
                        // Stopping here leaves the remaining rows without new records and skips
                        // the PauseEnde update, so every paused row stays paused and a later call
                        // finds them again.
                        fehler = false;
                        break;
                    }
                }

                if (fehler)
                {
                    SQLCmd =
                    "UPDATE abaMdeRueckMeldungen SET " +
                    " PauseEnde = " + Tools.DateTime2SQl(zeitpunkt, "G", _dateFormat, true) +
                    " ,MdeErfasserEnde = " + Tools.Str2Sql(_erfasser) +
                    " WHERE " +
                    " Mandant = " + _mandant.MandantID +
                    " AND ReferenzBelID = " + ReferenzBelID.ToString() +
                    " AND Mitarbeiternummer = " + Tools.Str2Sql(Mitarbeiternummer) +
                    " AND DatumZeitEnde IS NOT NULL" +
                    " AND PauseStart IS NOT NULL" +
                    " AND PauseEnde IS NULL";

                    // RowsAffected is overwritten, so on this path the return value is the number
                    // of rows resumed locally, not the number of inserts.
                    RowsAffected = _dbManager.ExecuteNonQueryCE(SQLCmd, false);

                    if (_dbManager.Konfiguration.Settings.Online)
                    {
                        _dbManager.ExecuteNonQueryPublisher(SQLCmd);
                    }
                    else
                    {
                        _dbManager.ExecuteNonQuery(SQLCmd);
                    }

                    if (RowsAffected == 0)
                    {
                        fehler = false;
                    }
                }
            }

            Cursor.Current = Cursors.Default;
            return RowsAffected;
        }

        /// <summary>
        /// Writes an open standstill record (Typ Stillstand) starting now, with the given
        /// standstill number and workplace. Fields not set here keep their defaults, and the count
        /// returned by PositionSave is discarded.
        /// </summary>
        public void StillstandBegin(int ReferenzBelID, int ReferenzBelPosID, bool IstRusten, string Mitarbeiternummer, string Stillstandnummer, string Arbeitspaltznummer)
        {

            Structurs.RueckMeldung rueckMeldung = new Structurs.RueckMeldung();
            rueckMeldung.ReferenzBelID = ReferenzBelID;
            rueckMeldung.ReferenzBelPosID = ReferenzBelPosID;
            rueckMeldung.MdeErfasserStart = _erfasser;
            rueckMeldung.DatumZeitStart = DateTime.Now;
            rueckMeldung.Mitarbeiter = Mitarbeiternummer;
            rueckMeldung.Stillstandnummer = Stillstandnummer;
            rueckMeldung.Typ = (int)Typ_MDeRueckmeldungen.Stillstand;
            rueckMeldung.IstRuesten = IstRusten;
            rueckMeldung.Arbeitsplatznummer = Arbeitspaltznummer;
            this.PositionSave(rueckMeldung);
        }

        /// <summary>
        /// Closes the matching open standstill. Requiring Stillstandnummer IS NOT NULL limits it to
        /// records written by StillstandBegin.
        /// </summary>
        public int StillstandEnde(int ReferenzBelID, int ReferenzBelPosID, bool IstRusten, string Mitarbeiternummer)
        {
            string Update;
            int RowsAffected = 0;
            short iRuesten = Tools.BoolToKHKbool(IstRusten);

            // The end time comes from GETDATE(), so the local store and the server each fill it
            // from their own clock instead of the device time.
            Update =
            "UPDATE abaMdeRueckMeldungen SET " +
            " MdeErfasserEnde = " + Tools.Str2Sql(_erfasser) +
            " ,DatumZeitEnde = GETDATE()" +
            " WHERE " +
            " Mandant = " + _mandant.MandantID +
            " AND ReferenzBelID = " + ReferenzBelID.ToString() +
            " AND ReferenzBelPosID = " + ReferenzBelPosID.ToString() +
            " AND Mitarbeiternummer = " + Tools.Str2Sql(Mitarbeiternummer) +
            " AND DatumZeitEnde IS NULL " +
            " AND Typ = " + (int)Typ_MDeRueckmeldungen.Stillstand +
            " AND Stillstandnummer IS NOT NULL " +
            " AND IstRuesten = " + iRuesten.ToString();
            RowsAffected = _dbManager.ExecuteNonQueryCE(Update, false);
            
            if (_dbManager.Konfiguration.Settings.Online)
            {
                _dbManager.ExecuteNonQueryPublisher(Update);
            }
            else
            {
                _dbManager.ExecuteNonQuery(Update);
            }

            return RowsAffected;
        }

        /// <summary>
        /// Checks for a matching record of the given Typ and setup flag. When mitDatumZeitEnde is
        /// true, only records without an end time count, so the method then answers whether such a
        /// record is still open.
        /// </summary>
        public bool IstPositionExist(int ReferenzBelID, int ReferenzBelPosID, string Mitarbeiternummer, short Typ, bool IstRuesten, bool mitDatumZeitEnde)
        {
            string selectCmd;
            DataTable dataTable;
            bool istExis = false;

            selectCmd =
            "SELECT * " +
            "FROM abaMdeRueckMeldungen " +
            "WHERE " +
            " Mandant = " + _mandant.MandantID +
            " AND ReferenzBelID = " + ReferenzBelID.ToString() +
            " AND ReferenzBelPosID = " + ReferenzBelPosID.ToString() +
            " AND Mitarbeiternummer = " + Tools.Str2Sql(Mitarbeiternummer) +
            " AND Typ = " + Typ +
            " AND IstRuesten = " + Tools.BoolToKHKbool(IstRuesten);
            if (mitDatumZeitEnde)
            {
                selectCmd += " AND DatumZeitEnde IS NULL";
            }

            // The source is chosen by the configured online flag alone; a null table yields false.
            if (_dbManager.Konfiguration.Settings.Online)
            {
                dataTable = _dbManager.GetDataTableFromPublisher(selectCmd, "abaMdeRueckMeldungen");
            }
            else
            {
                dataTable = _dbManager.getDataTableFromCE(selectCmd, "abaMdeRueckMeldungen");
            }

            if (dataTable != null)
            {
                if (dataTable.Rows.Count > 0)
                {
                    istExis = true;
                }
            }

            return istExis;
        }

        /// <summary>
        /// Rückmeldungen speichern. Datum und Zeit vom MDE-Gerät können nicht 
        /// annehmen, da es keine Möglichkeiten gibt, das Datum und die Zeit vom MDE-Gerät an die Host 
        /// anzupassen. Wird aber MDE online genutzt, kann man von den Host bei der Host-Zeitzone(+ 1 h)
        /// gespeichert. Die einheitliche Zeitzone der MDE-Rückmeldungen ist Windows-Zeitzone am Host.
        /// DatumZeitEnde, DatumZeitStart, PauseStart, PauseEnde wird me der Windows entsprechenden Datum 
        /// <see cref="DateTime.MinValue"/> am Host nicht gespeichert
        /// </summary>
        /// <param name="rueckMeldung"></param>
        /// <returns></returns>
        public int PositionSave(Structurs.RueckMeldung rueckMeldung)
        {
            int RowsAffected;

            // The record ID is the current time written as two-digit year, month, day, hour,
            // minute, second and three-digit millisecond, read as one 15-digit number that fits in
            // a long. Together with MachineID, this makes the ID depend on the device clock at
            // millisecond resolution.
            long MdeRueckMeldungID = long.Parse(DateTime.Now.ToString("yyMMddHHmmssfff", _dateFormat));
            StringBuilder insertCmd = new StringBuilder("INSERT INTO abaMdeRueckMeldungen ");
            insertCmd.Append("(Mandant,MachineID,MdeRueckMeldungID,ReferenzBelID,ReferenzBelPosID,");
            insertCmd.Append(" MdeErfasserStart,MdeErfasserEnde,Typ,Arbeitsplatznummer");
            insertCmd.Append(",Mitarbeiternummer,IstRuesten,DatumZeitStart,DatumZeitEnde");
            insertCmd.Append(",PauseStart,PauseEnde,Menge,MengeGut,IstEnde,Stillstandnummer");
            insertCmd.Append(") VALUES (");
            insertCmd.Append(_mandant.MandantID);
            // The MachineID from the configuration ties the row to this device, which
            // IstArbeitsgangExist later filters on.
            insertCmd.Append("," + Tools.Str2Sql(_dbManager.Konfiguration.MachineID));
            insertCmd.Append("," + MdeRueckMeldungID.ToString());
            insertCmd.Append("," + rueckMeldung.ReferenzBelID.ToString());
            insertCmd.Append("," + rueckMeldung.ReferenzBelPosID.ToString());

            insertCmd.Append("," + Tools.Str2Sql(rueckMeldung.MdeErfasserStart, true));
            insertCmd.Append("," + Tools.Str2Sql(rueckMeldung.MdeErfasserEnde, true));
            insertCmd.Append("," + rueckMeldung.Typ.ToString());
            insertCmd.Append("," + Tools.Str2Sql(rueckMeldung.Arbeitsplatznummer, true));
            
            insertCmd.Append("," + Tools.Str2Sql(rueckMeldung.Mitarbeiter, true));
            insertCmd.Append("," + Tools.BoolToKHKbool(rueckMeldung.IstRuesten));
            insertCmd.Append("," + Tools.DateTime2SQl(rueckMeldung.DatumZeitStart, "G", _dateFormat, true));
            insertCmd.Append("," + Tools.DateTime2SQl(rueckMeldung.DatumZeitEnde, "G", _dateFormat, true));

            insertCmd.Append("," + Tools.DateTime2SQl(rueckMeldung.PauseStart, "G", _dateFormat, true));
            insertCmd.Append("," + Tools.DateTime2SQl(rueckMeldung.PauseEnde, "G", _dateFormat, true));

            insertCmd.Append("," + Tools.Decimal2SqlString(rueckMeldung.Menge.ToString()));
            insertCmd.Append("," + Tools.Decimal2SqlString(rueckMeldung.MengeGut.ToString()));
            insertCmd.Append("," + Tools.BoolToKHKbool(rueckMeldung.IstEnde));
            insertCmd.Append("," + Tools.Str2Sql(rueckMeldung.Stillstandnummer, true));
            insertCmd.Append(")");


            // The local insert count is the result; the second execution follows the same online
            // or offline choice as PositionEnde.
            RowsAffected = _dbManager.ExecuteNonQueryCE(insertCmd.ToString(), false);
               
            

            if (_dbManager.Konfiguration.Settings.Online && _dbManager.IstOnline())
            {
                _dbManager.ExecuteNonQueryPublisher(insertCmd.ToString());
            }
            else
            {
                _dbManager.ExecuteNonQuery(insertCmd.ToString());
            }

            return RowsAffected;
        }

        public bool IstFaBelIdExist(int faBelId)
        {
            string selectQuery = string.Empty;


            // When the document type demands it, the query also requires IstBeendet = 0, so a
            // finished order counts as not found.
            if (_belegart.IstFertigungsauftragIDPruefen)
            {
                selectQuery = 
                    "SELECT BeliD, Matchcode " +
                    "FROM KHKPpsFaBelege WITH(READUNCOMMITTED) " +
                    "WHERE " +
                    " BeliD = " + faBelId + 
                    " AND Mandant = " + _mandant.MandantID.ToString() +
                    " AND IstBeendet = 0";
            }
            else
            {
                selectQuery =
                    "SELECT BeliD, Matchcode " +
                    "FROM KHKPpsFaBelege WITH(READUNCOMMITTED) " +
                    "WHERE " +
                    " BeliD = " + faBelId +
                    " AND Mandant = " + _mandant.MandantID.ToString();
            }

            // Asked only of the publisher; a null table gives false.
            DataTable dataTable = _dbManager.GetDataTableFromPublisher(selectQuery, "KHKPpsFaBelege");

            if (dataTable == null)
            {
                return false;
            }

            if (dataTable.Rows.Count > 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Überprüfen über Server, ob Eingabe an Server die richtigen Referenzbelnummer und 
        /// AG-Nummern gibt, um abaMdeRueckmeldungen nichteindetiete einträge vom Server zu verhindern
        /// </summary>
        /// <param name="faBelId">Referenzbelnummer</param>
        /// <param name="arbeitsgangNummer">AG-Nummer</param>
        /// <returns></returns>
        public bool IstArbeitsgangNummerExist(int faBelId, string arbeitsgangNummer)
        {
            // The order is joined by BelID and Mandant, so any row means the step number exists for this
            // order; positions are optional via the LEFT JOIN.
            string selectQuery =
                    "SELECT KHKPpsArbeitsgaenge.Arbeitsgangnummer, KHKPpsFaBelege.BelID, KHKPpsFaBelegePositionen.BelPosid, KHKPpsArbeitsgaenge.Arbeitsgangnummer AS RessourceNummer, COALESCE(KHKPpsFaBelegePositionen.Matchcode, KHKPpsFaBelege.Matchcode) AS Matchcode, KHKPpsFaBelegePositionen.Dimensionstext " +                    
                    "FROM KHKPpsArbeitsgaenge WITH(READUNCOMMITTED) " +
                    "INNER JOIN KHKPpsFaBelege WITH(READUNCOMMITTED) " +
                    	"ON (KHKPpsFaBelege.BelID = " + faBelId + " AND KHKPpsFaBelege.Mandant = " + _mandant.MandantID + ") " +                    
                    "LEFT JOIN KHKPpsFaBelegePositionen WITH(READUNCOMMITTED) " +
			            "ON (KHKPpsFaBelegePositionen.BelID = KHKPpsFaBelege.BelID AND " +
				        "KHKPpsFaBelegePositionen.Mandant = KHKPpsFaBelege.Mandant AND " +
				        "KHKPpsFaBelegePositionen.RessourceNummer = KHKPpsArbeitsgaenge.Arbeitsgangnummer AND " +
				        "KHKPpsFaBelegePositionen.RessourceTyp = 'AG') " +
                    "WHERE " +                    
                        " KHKPpsArbeitsgaenge.Arbeitsgangnummer = " + Tools.Str2Sql(arbeitsgangNummer) + " AND KHKPpsArbeitsgaenge.Mandant = " + _mandant.MandantID;

            // Asked only of the publisher; a null table gives false, and any joined row gives
            // true.
            DataTable dataTable = _dbManager.GetDataTableFromPublisher(selectQuery, "KHKPpsFaBelegePositionen");

            if (dataTable == null)
            {
                return false;
            }

            if (dataTable.Rows.Count > 0)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Sucht auf dem Server nach einer vorhandenen Rückmeldung dieses Geräts zum Arbeitsgang.
        /// </summary>
        /// <param name="referenzBelID"></param>
        /// <param name="referenzBelPosID"></param>
        /// <returns></returns>
        public bool IstArbeitsgangExist(int referenzBelID, int referenzBelPosID)
        {
            // Matches any record this device wrote for the position, of any type and whether open
            // or closed.
            string selectSQL = "SELECT MdeRueckMeldungID FROM abaMdeRueckmeldungen WHERE " +
                "Mandant = " + _mandant.MandantID.ToString() + " AND " +
                "MachineID = " + Tools.Str2Sql(_dbManager.Konfiguration.MachineID) + " AND " +
                "ReferenzBelID = " + referenzBelID.ToString() + " AND " +
                "ReferenzBelPosID = " + referenzBelPosID.ToString();

            DataTable dataTable = _dbManager.GetDataTableFromPublisher(selectSQL, "abaMdeRueckmeldungen");

            if (dataTable == null)
            {
                return false;
            }

            if (dataTable.Rows.Count > 0)
            {
                return true;
            }
            return false;
        }
    }
}
