/*
 * Runs a macro process that creates one document from a recurring document template and then moves
 * that template's schedule forward. Execute reads four required parameters. It looks up the
 * template's document type, due date and output text in the sales or purchase schedule table, and
 * passes them to abaWiederBelege.CreateBeleg with a job number. Only when creation succeeds does
 * SetNextPrintDate reread the schedule row, compute the next due date and text, and write both
 * dates back. Messages collected in ApplicationStateInfo become a cancel with their summary, and
 * the job number used is returned in the _JobID parameter.
 */
using Sagede.OfficeLine.Shared.RealTimeData.MacroProcess;
using Sagede.Shared.RealTimeData.Common;
using System;
using System.Linq;
using System.Data;
using Sagede.Core.Tools;
using Sagede.Core.Data;
using Sagede.OfficeLine.Wawi.Tools;
using Sagede.OfficeLine.Shared;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;
using belnetor.OfficeLine.Wawi.WiederBelege;

namespace belnetor.Sage100.Wawi.WiederBelege.RealTimeData.MacroProcesses
{
    public class MacroProcessCreateBelege : MacroProcessBase
    {
        /// <summary>
        /// Also prefixes the trace messages written by SetNextPrintDate.
        /// </summary>
        protected override string Name
        {
            get { return "MacroProcessCreateBelege"; }
        }

        /// <summary>
        /// Each required parameter is checked by name before it is converted. A missing one raises
        /// ArgumentNullException, which the catch below turns into a cancel and a rethrow.
        /// </summary>
        protected override NamedParameters Execute(NamedParameters parameters, ref bool cancel, ref string cancelMessage)
        {
            try
            {
                // Mandant ist von der Basis-Klasse schon gesetzt, der löst sich aus dem übergebenen Jobkonto auf
                if (!parameters.Any(p => p.Name == "_Erfassungsart"))
                    throw new ArgumentNullException("Erfassungsart");

                // The integer value is cast straight to Erfassungsart. Only Verkauf selects the
                // sales table abaVkBelegeDatum; any other value selects abaEkBelegeDatum.
                Erfassungsart erfassungsart = (Erfassungsart)ConversionHelper.ToInt32(parameters.TryGetItem("_Erfassungsart").Value);

                if (!parameters.Any(p => p.Name == "_DatumBelegerstellung"))
                    throw new ArgumentNullException("DatumBelegerstellung");

                DateTime datumBelegerstellung = ConversionHelper.ToDateTime(parameters.TryGetItem("_DatumBelegerstellung").Value);

                if (!parameters.Any(p => p.Name == "_JobID"))
                    throw new ArgumentNullException("JobID");

                int jobid = ConversionHelper.ToInt32(parameters.TryGetItem("_JobID").Value);

                if (!parameters.Any(p => p.Name == "_BelID"))
                    throw new ArgumentNullException("BelID");

                int belid = ConversionHelper.ToInt32(parameters.TryGetItem("_BelID").Value);

                string quellKennzeichen = string.Empty;
                string posText = string.Empty;
                short steuersatz = DateFunctions.ManJahr;
                // The column aliases give the names read below: BelegArt becomes the target marker
                // passed to CreateBeleg, and naechstesBelegdatum becomes the fallback creation
                // date.
                string sql = "select BelegID AS QUellBelID, BelegArt AS ZielKennzeichen, naechstesBelegdatum AS Belegdatum, Ausgabetext AS PosText FROM ";
                sql += erfassungsart == Erfassungsart.Verkauf ? "abaVkBelegeDatum" : "abaEkBelegeDatum";
                sql += " WHERE Mandant = @Mandant AND BelegId = @QuellBelID";
                // If several rows match, the values of the last row read win. If none match, the
                // marker and text stay empty and the passed date is kept.
                using (IDataReader dr = this.Mandant.MainDevice.ExecuteReader(sql, new { Mandant = this.Mandant.Id, QuellBelID = belid }))
                {
                    while (dr.Read())
                    {
                        quellKennzeichen = ConversionHelper.ToString(dr["ZielKennzeichen"]);
                        // A passed creation date counts only if it is valid; otherwise the stored
                        // next due date is used. A caller can therefore pass an invalid
                        // _DatumBelegerstellung to create the document for its scheduled date.
                        if (!DateTimeHelper.IsValidDate(datumBelegerstellung))
                            datumBelegerstellung = ConversionHelper.ToDateTime(dr["Belegdatum"]);
                        posText = ConversionHelper.ToString(dr["PosText"]);
                    }
                }

                // A job number of zero means the caller supplied none, so a new one is drawn with
                // GetTan. It is written back to _JobID at the end.
                if (jobid == 0)
                    jobid = this.Mandant.GetTan("abaTmpBelegeFehler");

                ApplicationStateInfo info = new ApplicationStateInfo();

                belnetor.OfficeLine.Wawi.WiederBelege.abaWiederBelege manager = new belnetor.OfficeLine.Wawi.WiederBelege.abaWiederBelege();

                bool created = manager.CreateBeleg(this.Mandant, erfassungsart, belid, quellKennzeichen, datumBelegerstellung, steuersatz, posText, jobid, null, info);

                if (created)
                    // nur wenn der Datensatz vorher in den Jobbereich verschoben wurde, kann er auch zurück geschrieben werden
                    SetNextPrintDate(this.Mandant, manager, erfassungsart, belid);

                // Any collected message cancels the process, even when the document was created
                // and the schedule advanced. Execution still goes on to return the job number.
                if (info.Count > 0)
                {
                    cancel = true;
                    cancelMessage = info.GetDescriptionSummary();
                }

                parameters.TryGetItem("_JobID").Value = jobid.ToString();
            }
            catch (Exception ex)
            {
                // The cancel flags are set before the rethrow, so the caller gets the message
                // either way.
                cancel = true;
                cancelMessage = ex.Message;
                TraceLog.LogException(ex);
                throw ex;
            }

            return parameters;
        }

        protected override void Prepare()
        {
        }

        /// <summary>
        /// Berechnung und Eintrag des Datums für nächste Ausführung
        /// </summary>
        /// <param name="mandant"></param>
        /// <param name="wbManager"></param>
        /// <param name="erfassungsart"></param>
        /// <param name="belid"></param>
        private void SetNextPrintDate(Sagede.OfficeLine.Engine.Mandant mandant, belnetor.OfficeLine.Wawi.WiederBelege.abaWiederBelege wbManager, Erfassungsart erfassungsart, int belid)
        {
            try
            {
                TraceLog.LogVerbose(Name + ".SetNextPrintDate BEGIN");

                ApplicationStateInfo info = new ApplicationStateInfo();
                string postext = string.Empty;
                // Both dates start at DateTime.MinValue. If no row matches, the UPDATE below uses
                // the same filter and changes nothing.
                DateTime? lastExecuteDate = new DateTime();
                DateTime? nextExecuteDate = new DateTime();
                string sql = "SELECT * FROM ";
                sql += erfassungsart == Erfassungsart.Verkauf ? "abaVkBelegeDatum" : "abaEkBelegeDatum";
                sql += " WHERE Mandant = @Mandant AND BelegId = @BelID";
                using (IDataReader dr = mandant.MainDevice.ExecuteReader(sql, new { Mandant = this.Mandant.Id, BelID = belid }))
                {
                    while (dr.Read())
                    {
                        lastExecuteDate = ConversionHelper.ToDateTime(dr["naechstesBelegdatum"]);
                        abaEnum.INTERVALL_INDEX INTERVALL_INDEX = (abaEnum.INTERVALL_INDEX)ConversionHelper.ToInt32(dr["IntervallIndex"]);
                        int DETAIL1 = ConversionHelper.ToInt32(dr["Detail1"]);
                        int DETAIL2 = ConversionHelper.ToInt32(dr["Detail2"]);
                        int DETAIL3 = ConversionHelper.ToInt32(dr["Detail3"]);
                        DateTime Vertragsbeginn = ConversionHelper.ToDateTime(dr["Vertragsbeginn"]);
                        DateTime Vertragsende = ConversionHelper.ToDateTime(dr["Vertragsende"]);
                        DateTime EndeDatum = ConversionHelper.ToDateTime(dr["EndeDatum"]);
                        abaEnum.ZEIT_BEGIN Periode = (abaEnum.ZEIT_BEGIN)ConversionHelper.ToInt16(dr["Periode"]);

                        // An invalid stored due date becomes null, so NULL is written back as the
                        // last date; GetPrintDate then gets no date and returns the series' first date.
                        if (!DateTimeHelper.IsValidDate(lastExecuteDate))
                            lastExecuteDate = null;

                        // A null last date reaches GetPrintDate as DateTime.MinValue through
                        // GetValueOrDefault.
                        DateTime nextDate = wbManager.GetPrintDate(mandant, erfassungsart, false, lastExecuteDate.GetValueOrDefault(), INTERVALL_INDEX, belid, DETAIL1, DETAIL2, DETAIL3, Vertragsbeginn, Vertragsende, EndeDatum, null, info);

                        // When GetPrintDate returns the date just used, the schedule is not
                        // advanced: naechstesBelegdatum becomes NULL and the output text empty.
                        // With a null last date the comparison is always unequal, so the computed
                        // date is stored.
                        if (lastExecuteDate != nextDate)
                        {
                            nextExecuteDate = nextDate;
                            postext = wbManager.GetBelegPostext(mandant, nextDate, INTERVALL_INDEX, Periode, DETAIL1, DETAIL2, DETAIL3);
                        }
                        else
                        {
                            nextExecuteDate = (DateTime?)null;
                            postext = string.Empty;
                        }
                    }
                }

                // The date just used moves to letztesBelegdatum and the computed one to
                // naechstesBelegdatum, so the next run of Execute's query reads the advanced date.
                sql = "UPDATE ";
                sql += erfassungsart == Erfassungsart.Verkauf ? "abaVkBelegeDatum" : "abaEkBelegeDatum";
                sql += " SET letztesBelegdatum = @letztesBelegdatum, naechstesBelegdatum = @naechstesBelegdatum, Ausgabetext = @Ausgabetext";
                sql += " WHERE Mandant = @Mandant AND BelegId = @BelID ";
                mandant.MainDevice.Execute(sql, new { Mandant = this.Mandant.Id, BelID = belid, letztesBelegdatum = lastExecuteDate, naechstesBelegdatum = nextExecuteDate, Ausgabetext = postext });

                TraceLog.LogVerbose(Name + ".SetNextPrintDate END");
            }
            catch (Exception ex)
            {
                // Errors are logged here and rethrown to Execute, whose catch logs them again and
                // sets cancel.
                TraceLog.LogException(ex);
                throw ex;
            }
        }

    }
}
