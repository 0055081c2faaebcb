/*
 * Loads active event rules from the local database once, at construction, in Priority order. It
 * runs them when a caller fires a named control event for either a document position or a
 * RueckMeldung. ExecuteEvents keeps the rules whose Kennzeichen fits the current document type (or
 * is "*") and whose name matches, and runs them in order until one reports false. A rule of
 * SqlAbfrageTyp "S" calls a stored procedure with parameters built from its comma-separated name
 * list, taken from the session, the position or RueckMeldung, or the caller's external parameter.
 * The first result row fills a message box, and the user's answer can stop the chain; for
 * positions, an @ReturnValue string is parsed back into the position and the external parameter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;

using static belnetor.MDE.Device.App.Structurs;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    public class Events
    {
        /// <summary>
        /// Its aktuellerBeleg supplies the Kennzeichen filter and most procedure values; Sollbeleg
        /// and Mandant are read for some parameter names.
        /// </summary>
        private Session _session;
        /// <summary>
        /// Used both to read the event table at construction and to execute each event's stored
        /// procedure.
        /// </summary>
        private DBManager _dbManager;
        /// <summary>
        /// Overwritten by every ExecuteEvents call and read later by parameter building and
        /// setOutParameter; a listed name equal to its name, ignoring case, is passed as this same
        /// object, so a value written back here is visible to the caller holding it.
        /// </summary>
        public SqlParameter ExternParameter;

        /// <summary>
        /// Active events in Priority order; loadEvents replaces the whole list, and only entries
        /// whose IsInitialize is true are kept.
        /// </summary>
        private List<Event> _events = new List<Event>();

        /// <summary>
        /// Application.Exit does not leave the constructor, so initEvents still runs; with a null
        /// manager the resulting exception is caught inside loadEvents and the list stays empty.
        /// </summary>
        public Events(DBManager dbManager, Session session)
        {
            this._dbManager = dbManager;
            this._session = session;

            if (this._dbManager == null)
            {
                MessageBox.Show("Database Manager ist nicht initialisiert! \nProgramm wird beendet.", "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                Application.Exit();
            }

            initEvents();
        }

        private void initEvents()
        {
            string sql;

            // Only rows with Aktiv equal to -1 are loaded, and ORDER BY Priority fixes the order
            // in which ExecuteEvents tries them, so an earlier event can stop later ones.
            sql = "SELECT * FROM abaMdeBelegartenEventsSQL WHERE Aktiv = -1 ORDER BY Priority";

            loadEvents(sql);
        }

        private void loadEvents(string sql)
        {
            // Resetting first means a failed read leaves an empty list, or only the rows read
            // before the failure, never events from an earlier load.
            this._events = new List<Event>();
            try
            {
                using (SqlCeDataReader reader = this._dbManager.ExecuteReader(sql))
                {
                    while (reader.Read())
                    {
                        int id = (int)reader["EventID"];

                        // Event builds itself from the current reader row; rows whose IsInitialize
                        // is false are skipped without notice.
                        Event evt = new Event(reader);

                        if (evt.IsInitialize)
                        {
                            this._events.Add(evt);
                        }
                    }
                    if (!reader.IsClosed)
                    {
                        reader.Close();
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns true when no event matches. Matching events run in list order; an exception
        /// counts as false, and the first false ends the loop and is returned. Example: if events
        /// A, B and C match and B returns false, C never runs and the result is false.
        /// </summary>
        public bool ExecuteEvents(BelegPosition pos, string controlEvent, SqlParameter externParameter)
        {
            Boolean result = true;
            // Stored in the field because getSqlParameters and setOutParameter read it from there
            // rather than taking it as an argument; it stays set after the call returns.
            this.ExternParameter = externParameter;
            for (int i = 0; i < this._events.Count; i++)
            {
                Event evt = this._events[i];
                // Matching is by substring: an event Kennzeichen "LA,WE" contains the document
                // type Kennzeichen "WE" at index 3 and so matches, while "*" matches every type.
                // The event name must equal controlEvent exactly, case included.
                if (evt.Kennzeichen.IndexOf(this._session.aktuellerBeleg.Belegart.Kennzeichen) > -1 || evt.Kennzeichen == "*")
                {
                    if (evt.EventName == controlEvent)
                    {
                        try
                        {
                            result = executeEvent(pos, evt);
                        }
                        catch (Exception)
                        {
                            result = false;
                        }
                        if (result == false)
                        {
                            break;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Same loop and stop rule as the position overload, still filtered by the current
        /// document's Kennzeichen; only the executeEvent overload called differs.
        /// </summary>
        public bool ExecuteEvents(RueckMeldung rueckMeldung, string controlEvent, SqlParameter externParameter)
        {
            bool result = true;
            this.ExternParameter = externParameter;

            for (int i = 0; i < this._events.Count; i++)
            {
                Event evt = this._events[i];
                if (evt.Kennzeichen.IndexOf(this._session.aktuellerBeleg.Belegart.Kennzeichen) > -1 || evt.Kennzeichen == "*")
                {
                    if (evt.EventName == controlEvent)
                    {
                        try
                        {
                            result = executeEvent(rueckMeldung, evt);
                        }
                        catch
                        {
                            result = false;
                        }
                        if (result == false)
                        {
                            break;
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns false to stop the chain in two cases: the procedure returned no DataSet, or the
        /// user's answer equals MeldungProperty. An event whose SqlAbfrageTyp is not "S", or whose
        /// first table has no rows, shows nothing and returns true.
        /// </summary>
        private bool executeEvent(BelegPosition pos, Event myEvent)
        {
            bool result = true;
            bool stop = false;
            DialogResult myResult = DialogResult.None;

            if (myEvent.SqlAbfrageTyp == "S")
            {
                // For positions, executeSp also applies any @ReturnValue output to pos before the
                // message is built.
                DataSet ds = this.executeSp(pos, myEvent);

                if (ds == null)
                {
                    // A null DataSet from ExecuteProcedure is taken as a stop signal, without any
                    // message.
                    stop = true;
                }
                else if ((ds != null) && (ds.Tables.Count > 0) && (ds.Tables[0].Rows.Count > 0))
                {
                    DataTable table = ds.Tables[0];

                    // Each column of the first row becomes one string, with null as empty, so
                    // column i fills placeholder {i} in Meldung; further rows are ignored.
                    // Example: columns holding "4711" and null give {"4711", ""}.
                    string[] msgParameters = new string[table.Columns.Count];
                    for (int i = 0; i < table.Columns.Count; i++)
                    {
                        msgParameters[i] = (table.Rows[0].IsNull(i) ? string.Empty : table.Rows[0][i].ToString());
                    }
                    myResult = this.openMessageBox(myEvent, msgParameters);
                }
            }

            if (myResult != DialogResult.None)
            {
                // MeldungProperty holds the DialogResult value that means stop; if it equals
                // (int)DialogResult.No and the user answers No, the event returns false. None,
                // from a skipped box or a failed Show, never stops.
                if (myEvent.MeldungProperty == (int)myResult)
                {
                    stop = true;
                }
            }

            if (stop == true)
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Mirrors the position overload, except that executeSp for a RueckMeldung writes no output
        /// back.
        /// </summary>
        private bool executeEvent(RueckMeldung rueckMeldung, Event myEvent)
        {
            bool result = true;
            bool stop = false;
            DialogResult myResult = DialogResult.None;

            if (myEvent.SqlAbfrageTyp == "S")
            {
                DataSet ds = this.executeSp(rueckMeldung, myEvent);

                if (ds == null)
                {
                    stop = true;
                }
                else if ((ds != null) && (ds.Tables.Count > 0) && (ds.Tables[0].Rows.Count > 0))
                {
                    DataTable table = ds.Tables[0];

                    string[] msgParameters = new string[table.Columns.Count];
                    for (int i = 0; i < table.Columns.Count; i++)
                    {
                        msgParameters[i] = (table.Rows[0].IsNull(i) ? string.Empty : table.Rows[0][i].ToString());
                    }
                    myResult = this.openMessageBox(myEvent, msgParameters);
                }
            }

            if (myResult != DialogResult.None)
            {
                if (myEvent.MeldungProperty == (int)myResult)
                {
                    stop = true;
                }
            }

            if (stop == true)
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Formats Meldung with the row values and shows it with the event's buttons, icon and
        /// default button; a failure in the casts or in Show yields DialogResult.None, which
        /// executeEvent treats as no stop.
        /// </summary>
        private DialogResult openMessageBox(Event myEvent, string[] msgParameters)
        {
            string meldung = myEvent.Meldung;
            try
            {
                // If Meldung names a placeholder beyond the array, such as {3} with three columns,
                // string.Format throws and the raw text is shown instead.
                meldung = string.Format(meldung, msgParameters);
            }
            catch
            {
                meldung = myEvent.Meldung;
            }

            try
            {
                byte type = (byte)myEvent.MeldungTyp;
                byte icon = (byte)myEvent.MeldungIcon;

                // The stored numbers are cast straight to the enum types without range checks, so
                // they must hold MessageBoxButtons, MessageBoxIcon and MessageBoxDefaultButton
                // values.
                MessageBoxButtons button = (MessageBoxButtons)type;
                MessageBoxIcon myIcon = (MessageBoxIcon)icon;
                MessageBoxDefaultButton paBtn = (MessageBoxDefaultButton)myEvent.MeldungDefaultButton;

                string caption = "belnetor MDE";

                // The sound starts before the blocking Show, so it accompanies the message rather
                // than following the answer.
                playSoundMessage(myEvent.MessageAudioDateiName);

                DialogResult myResult = MessageBox.Show(meldung, caption, button, myIcon, paBtn);

                return myResult;
            }
            catch
            {
                return DialogResult.None;
            }
        }

        private void playSoundMessage(string MessageAudioDateiName)
        {
            // Nothing is played for a null or empty name; otherwise the file is looked up under
            // Constanten.InstallDir, and any playback error is ignored so the message still
            // appears.
            if (string.IsNullOrEmpty(MessageAudioDateiName))
            {
                return;
            }
            try
            {
                Tools.Sound.Play(Constanten.InstallDir + @"\" + MessageAudioDateiName);
            }
            catch
            {
            }
        }

        private DataSet executeSp(BelegPosition pos, Event myEvent)
        {
            DataSet ds = null;

            List<SqlParameter> paramList = null;
            // setOutParameter later reads @ReturnValue from these same objects, which relies on
            // ExecuteProcedure leaving output values in them.
            paramList = getSqlParameters(pos, myEvent.SqlParameter);

            ds = this._dbManager.ExecuteProcedure(myEvent.SqlAbfrage, paramList);

            this.setOutParameter(pos, paramList);

            return ds;
        }

        private DataSet executeSp(RueckMeldung rueckMeldung, Event myEvent)
        {
            DataSet ds = null;
            List<SqlParameter> paramList = null;

            // No setOutParameter step follows, so no @ReturnValue is parsed for RueckMeldung
            // events.
            paramList = getSqlParameters(rueckMeldung, myEvent.SqlParameter);

            ds = this._dbManager.ExecuteProcedure(myEvent.SqlAbfrage, paramList);

            return ds;
        }

        private List<SqlParameter> getSqlParameters(BelegPosition pos, string sqlParameters)
        {
            List<SqlParameter> paramList = new List<SqlParameter>();

            if (string.IsNullOrEmpty(sqlParameters))
            {
                return paramList;
            }

            List<string> parameters = sqlParameters.Split(',').ToList<string>();
            if (parameters.Count == 0)
            {
                return paramList;
            }

            for (int i = 0; i < parameters.Count; i++)
            {
                string parameter = parameters[i].ToString().Replace(" ", "").ToLower();

                if (!string.IsNullOrEmpty(parameter))
                {
                    if ((this.ExternParameter != null) && (this.ExternParameter.ParameterName.ToLower() == parameter))
                    {
                        paramList.Add(this.ExternParameter);
                        continue;
                    }

                    #region OF2Lib-Parameter
                    // The blocks are separate ifs, not else-ifs, but their names differ, so at
                    // most one block fires per name.
                    if (parameter == "@Mandant".ToLower())
                    {
                        SqlParameter paraM = new SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
                        // Here @Mandant comes from aktuellerBeleg.MandantID, while the
                        // RueckMeldung overload reads Session.Mandant.MandantID.
                        paraM.Value = this._session.aktuellerBeleg.MandantID;
                        paramList.Add(paraM);
                    }
                    if (parameter == "@SessionID".ToLower())
                    {
                        SqlParameter paraS = new SqlParameter("@SessionID", System.Data.SqlDbType.Int);
                        paraS.Value = this._session.aktuellerBeleg.SessionID;
                        paramList.Add(paraS);
                    }
                    if (parameter == "@MachineID".ToLower())
                    {
                        SqlParameter paraM = new SqlParameter("@MachineID", System.Data.SqlDbType.VarChar);
                        paraM.Value = this._session.aktuellerBeleg.MachineID;
                        paramList.Add(paraM);
                    }
                    if (parameter == "@MdeBelID".ToLower())
                    {
                        SqlParameter paraM = new SqlParameter("@MdeBelID", System.Data.SqlDbType.BigInt);
                        paraM.Value = this._session.aktuellerBeleg.MdeBelID;
                        paramList.Add(paraM);
                    }
                    if (parameter == "@Geschaeftsjahr".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@Geschaeftsjahr", System.Data.SqlDbType.SmallInt);
                        // @Geschaeftsjahr takes Session.Mandant.BelegIahr, not the position's
                        // BelegJahr used for @Belegjahr.
                        para.Value = this._session.Mandant.BelegIahr;
                        paramList.Add(para);
                    }
                    if (parameter == "@FaBelID".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@FaBelID", System.Data.SqlDbType.Int);
                        para.Value = this._session.aktuellerBeleg.FaBelID;
                        paramList.Add(para);
                    }
                    if (parameter == "@Empfaenger".ToLower())
                    {
                        SqlParameter paraV = new SqlParameter("@Empfaenger", System.Data.SqlDbType.VarChar);
                        paraV.Value = this._session.aktuellerBeleg.Empfaenger;
                        paramList.Add(paraV);
                    }
                    // Position-based names are skipped when pos is null, so events fired without a
                    // position cannot receive them.
                    if (parameter == "@MdeBelPosID".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@MdeBelPosID", System.Data.SqlDbType.Int);
                        para.Value = pos.MdeBelPosID;
                        paramList.Add(para);
                    }
                    if (parameter == "@Artikelnummer".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@Artikelnummer", System.Data.SqlDbType.VarChar);
                        para.Value = pos.Artikelnummer;
                        paramList.Add(para);
                    }
                    if (parameter == "@AuspraegungID".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@AuspraegungID", System.Data.SqlDbType.VarChar);
                        para.Value = pos.AuspraegungID;
                        paramList.Add(para);
                    }
                    if (parameter == "@Versandeinheit".ToLower() && pos != null)
                    {
                        SqlParameter paraV = new SqlParameter("@Versandeinheit", System.Data.SqlDbType.BigInt);
                        paraV.Value = pos.NVE;
                        paramList.Add(paraV);
                    }
                    if (parameter == "@Belegjahr".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@Belegjahr", System.Data.SqlDbType.SmallInt);
                        para.Value = pos.BelegJahr;
                        paramList.Add(para);
                    }
                    if (parameter == "@Menge".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@Menge", System.Data.SqlDbType.Money);
                        para.Value = pos.Menge;
                        paramList.Add(para);
                    }
                    if (parameter == "@IstMenge".ToLower() && pos != null)
                    {
                        // @IstMenge is computed, not stored: aktuellerBeleg.GetMenge2Artikel sums
                        // by the position's identifying and unit fields, with a null Einzelpreis
                        // passed as 0.
                        decimal ist = this._session.aktuellerBeleg.GetMenge2Artikel(pos.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);

                        SqlParameter para = new SqlParameter("@IstMenge", System.Data.SqlDbType.Money);
                        para.Value = ist;
                        paramList.Add(para);
                    }
                    // The Soll names need Session.Sollbeleg; without it they are omitted from the
                    // list.
                    if (parameter == "@SollMachineID".ToLower() && this._session.Sollbeleg != null)
                    {
                        SqlParameter para = new SqlParameter("@SollMachineID", System.Data.SqlDbType.VarChar);
                        para.Value = this._session.Sollbeleg.MachineID;
                        paramList.Add(para);
                    }
                    if (parameter == "@SollSessionID".ToLower() && this._session.Sollbeleg != null)
                    {
                        SqlParameter para = new SqlParameter("@SollSessionID", System.Data.SqlDbType.BigInt);
                        para.Value = this._session.Sollbeleg.SessionID;
                        paramList.Add(para);
                    }
                    if (parameter == "@SollMdeBelID".ToLower() && this._session.Sollbeleg != null)
                    {
                        SqlParameter para = new SqlParameter("@SollMdeBelID", System.Data.SqlDbType.BigInt);
                        para.Value = this._session.Sollbeleg.MdeBelID;
                        paramList.Add(para);
                    }
                    // These also need pos.ReferenzBelegPositionSoll, and take their values from
                    // that linked position instead of pos.
                    if (parameter == "@SollMdeBelPosID".ToLower() && pos != null && pos.ReferenzBelegPositionSoll != null)
                    {
                        SqlParameter para = new SqlParameter("@SollMdeBelPosID", System.Data.SqlDbType.Int);
                        para.Value = pos.ReferenzBelegPositionSoll.MdeBelPosID;
                        paramList.Add(para);
                    }
                    if (parameter == "@SollArtikelnummer".ToLower() && pos != null && pos.ReferenzBelegPositionSoll != null)
                    {
                        SqlParameter para = new SqlParameter("@SollArtikelnummer", System.Data.SqlDbType.VarChar);
                        para.Value = pos.ReferenzBelegPositionSoll.Artikelnummer;
                        paramList.Add(para);
                    }
                    if (parameter == "@SollAuspraegungID".ToLower() && pos != null && pos.ReferenzBelegPositionSoll != null)
                    {
                        SqlParameter para = new SqlParameter("@SollAuspraegungID", System.Data.SqlDbType.VarChar);
                        para.Value = pos.ReferenzBelegPositionSoll.AuspraegungID;
                        paramList.Add(para);
                    }
                    // @RestMenge is always sent for a position, but stays 0 unless both Sollbeleg
                    // and the reference position exist.
                    if (parameter == "@RestMenge".ToLower() && pos != null)
                    {
                        decimal menge_rest = 0;
                        decimal menge_soll;
                        decimal menge_ist;
                        decimal menge_verarbeitet;

                        if (this._session.Sollbeleg != null && pos.ReferenzBelegPositionSoll != null)
                        {
                            menge_soll = this._session.Sollbeleg.GetMenge2Artikel(pos.ReferenzBelegPositionSoll.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
                            menge_ist = this._session.aktuellerBeleg.GetMenge2Artikel(pos.ReferenzBelegPositionSoll.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);
                            menge_verarbeitet = this._session.Sollbeleg.GetMengeVerarbeitet2Artikel(pos.ReferenzBelegPositionSoll.MdeBelPosID, pos.Artikelnummer, pos.AuspraegungID, pos.MengeArt, pos.Mengeneinheit, pos.MengeUmrechnung, pos.FarbeID, pos.Einzelpreis.GetValueOrDefault(), pos.MdeBelPosStID);

                            // Remaining is soll minus ist minus verarbeitet, e.g. 10 - 3 - 2 = 5;
                            // it goes negative when more was recorded than the soll. All three
                            // lookups use the reference position's MdeBelPosID with the current
                            // position's article fields.
                            menge_rest = menge_soll - menge_ist - menge_verarbeitet;
                        }

                        SqlParameter para = new SqlParameter("@RestMenge", System.Data.SqlDbType.Money);
                        para.Value = menge_rest;
                        paramList.Add(para);
                    }
                    if (parameter == "@LagerPlatzID".ToLower() && pos != null)
                    {
                        SqlParameter paraLP = new SqlParameter("@LagerPlatzID", System.Data.SqlDbType.Int);
                        paraLP.Value = pos.LagerplatzID;
                        paramList.Add(paraLP);
                    }
                    if (parameter == "@HerkunftsLPKennung".ToLower() && pos != null)
                    {
                        SqlParameter paraLP = new SqlParameter("@HerkunftsLPKennung", System.Data.SqlDbType.Int);
                        paraLP.Value = pos.HerkunftsLPKennung;
                        paramList.Add(paraLP);
                    }

                    // An output VarChar of size 255 with no input value; setOutParameter parses
                    // what comes back as "key:=value" pairs separated by semicolons.
                    if (parameter == "@ReturnValue".ToLower())
                    {
                        SqlParameter paraS = new SqlParameter("@ReturnValue", System.Data.SqlDbType.VarChar, 255);
                        paraS.Direction = System.Data.ParameterDirection.Output;
                        paramList.Add(paraS);
                    }
                    #endregion
                    if (parameter == "@PosType".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@PosType", System.Data.SqlDbType.SmallInt);
                        // Convert.ToInt16 throws OverflowException for values outside the Int16
                        // range; the exception travels up to ExecuteEvents, which counts it as
                        // false.
                        para.Value = Convert.ToInt16(pos.PosType);
                        paramList.Add(para);
                    }
                    if (parameter == "@ColliGewicht".ToLower() && pos != null)
                    {
                        SqlParameter para = new SqlParameter("@ColliGewicht", System.Data.SqlDbType.Money);
                        para.Value = pos.ColliGewicht;
                        paramList.Add(para);
                    }
                }
            }

            return paramList;
        }

        private List<SqlParameter> getSqlParameters(RueckMeldung rueckMeldung, string sqlParameters)
        {
            List<SqlParameter> paramList = new List<SqlParameter>();

            if (string.IsNullOrEmpty(sqlParameters))
            {
                return paramList;
            }

            List<string> parameters = sqlParameters.Split(',').ToList<string>();
            if (parameters.Count == 0)
            {
                return paramList;
            }

            for (int i = 0; i < parameters.Count; i++)
            {
                string parameter = parameters[i].ToString().Replace(" ", "").ToLower();

                if (!string.IsNullOrEmpty(parameter))
                {
                    if ((this.ExternParameter != null) && (this.ExternParameter.ParameterName.ToLower() == parameter))
                    {
                        paramList.Add(this.ExternParameter);
                        continue;
                    }

                    #region OF2Lib-Parameter
                    if (parameter == "@Mandant".ToLower())
                    {
                        SqlParameter para1 = new SqlParameter("@Mandant", System.Data.SqlDbType.SmallInt);
                        para1.Value = this._session.Mandant.MandantID;
                        paramList.Add(para1);
                    }
                    if (parameter == "@Mitarbeiternummer".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@Mitarbeiternummer", System.Data.SqlDbType.VarChar);
                        para.Value = rueckMeldung.Mitarbeiter;
                        paramList.Add(para);
                    }
                    if (parameter == "@Arbeitsplatznummer".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@Arbeitsplatznummer", System.Data.SqlDbType.VarChar);
                        para.Value = rueckMeldung.Arbeitsplatznummer;
                        paramList.Add(para);
                    }
                    if (parameter == "@ReferenzBelID".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@ReferenzBelID", System.Data.SqlDbType.Int);
                        para.Value = rueckMeldung.ReferenzBelID;
                        paramList.Add(para);
                    }
                    if (parameter == "@ReferenzBelPosID".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@ReferenzBelPosID", System.Data.SqlDbType.Int);
                        para.Value = rueckMeldung.ReferenzBelPosID;
                        paramList.Add(para);
                    }
                    if (parameter == "@Typ".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@Typ", System.Data.SqlDbType.SmallInt);
                        para.Value = rueckMeldung.Typ;
                        paramList.Add(para);
                    }
                    if (parameter == "@Menge".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@Menge", System.Data.SqlDbType.Money);
                        para.Value = rueckMeldung.Menge;
                        paramList.Add(para);
                    }
                    if (parameter == "@MengeGut".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@MengeGut", System.Data.SqlDbType.Money);
                        para.Value = rueckMeldung.MengeGut;
                        paramList.Add(para);
                    }
                    if (parameter == "@RessourceNummer".ToLower())
                    {
                        SqlParameter para = new SqlParameter("@RessourceNummer", System.Data.SqlDbType.VarChar);
                        para.Value = rueckMeldung.RessourceNummer;
                        paramList.Add(para);
                    }
                    #endregion
                }
            }

            return paramList;
        }

        private void setOutParameter(BelegPosition pos, List<SqlParameter> paramList)
        {
            if (pos == null)
            {
                return;
            }

            if (paramList == null)
            {
                return;
            }

            if (paramList.Count == 0)
            {
                return;
            }

            string returnValue = string.Empty;

            for (int i = 0; i < paramList.Count; i++)
            {
                if (paramList[i].ParameterName == "@ReturnValue")
                {
                    // A DBNull value gives an empty string from ToString, so the method then
                    // returns without changes.
                    returnValue = paramList[i].Value.ToString();
                }
            }

            if (string.IsNullOrEmpty(returnValue))
            {
                return;
            }

            // Example: "Menge:=5;LagerPlatzID:=12" yields key "@Menge" with value "5" and key
            // "@LagerPlatzID" with value "12"; empty pieces, such as after a trailing semicolon,
            // are skipped.
            List<string> parameters = returnValue.Split(';').ToList<string>();
            if (parameters.Count == 0)
            {
                return;
            }

            for (int i = 0; i < parameters.Count; i++)
            {
                string parameter = parameters[i].ToString();

                if (!string.IsNullOrEmpty(parameter))
                {
                    // A piece without ":=" makes the key Substring throw, which ExecuteEvents
                    // turns into false after earlier pairs were already applied.
                    string value = parameter.Substring(parameter.IndexOf(":=") + 2);
                    string key = "@" + parameter.Substring(0, parameter.IndexOf(":="));

                    // The external parameter takes the raw string, even when empty, and only on an
                    // exact, case-sensitive name match.
                    if ((this.ExternParameter != null) && (this.ExternParameter.ParameterName == key))
                    {
                        this.ExternParameter.Value = value;
                        continue;
                    }

                    // An empty value for any other key ends the whole parse, so later pairs are
                    // not applied; "Menge:=;LagerPlatzID:=3" leaves LagerplatzID unchanged.
                    if (string.IsNullOrEmpty(value))
                    {
                        return;
                    }

                    // Only these three keys change the position; others are ignored. Parsing uses
                    // the current culture, and a value that does not parse throws, which
                    // ExecuteEvents turns into false.
                    if (key == "@Menge")
                    {
                        pos.Menge = decimal.Parse(value);
                    }
                    else if (key == "@LagerPlatzID")
                    {
                        pos.LagerplatzID = int.Parse(value);
                    }
                    else if (key == "@HerkunftsLPKennung")
                    {
                        pos.HerkunftsLPKennung = int.Parse(value);
                    }
                }
            }
        }
    }
}
