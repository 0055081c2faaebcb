using System;
using System.Linq;
using Sagede.Core.Data;
using Sagede.Core.Tools;
using Sagede.Shared.RealTimeData;
using Sagede.Shared.RealTimeData.Common;
using Sagede.OfficeLine.Shared.RealTimeData.MacroProcess;
using Sagede.OfficeLine.Wawi.Tools;
using Sagede.OfficeLine.Shared;
using belnetor.OfficeLine.Wawi.WiederBelege;
using static belnetor.OfficeLine.Wawi.WiederBelege.abaEnum;
using belnetor.Sage100.Integration;
using belnetor.Sage100.Integration.Data;


namespace belnetor.Sage100.Wawi.WiederBelege.RealTimeData.MacroProcesses
{   
    /// <summary>
    /// MacroProcess wird in einem eigenen assembly abgelegt.
    /// Nachdem Sie den MacroProcess mit der Buildaktion kompiliert haben, können Sie den MacroProcess beim
    /// MacroWorker mit Hilfe des MacroProcessLaunchers anhand des ProcessAliasnames auf Ausführung einplanen.
    /// </summary>
    public class MacroProcessIntervall : MacroProcessBase
    {
        /// <summary>
        /// Name initializes.
        /// </summary>
        /// <value>The name.</value>
        protected override string Name
        {
            get { return "MacroProcessIntervall"; }
        }

        /// <summary>
        /// Diese Methode wird beim planmäßigen Starten eines Macros aufgerufen.
        /// </summary>
        /// <param name="parameters">NamedParameters der aufrufenden Anwendung. Die Parameter werden vom Typ her geprüft. Es werden Parameter ignoriert, die im eigenen MacroProcess nicht vorhanden sind.</param>
        /// <param name="cancel">Setzen Sie dieses Property auf TRUE um das Ausführen von EndeDerBearbeitung zu verhindern.</param>
        /// <param name="cancelMessage">Dieses Property wird in einer Dialogbox angezeigt, wenn das Macro mit Cancel beendet wird.</param>
        /// <returns>Liefert die im Macroprocess veränderten Parameter zurück.</returns> 
        protected override NamedParameters Execute(NamedParameters parameters, ref bool cancel, ref string cancelMessage)
        {
            NamedParameters retParams;

            // VORSICHT! Exceptions die der MacroProcess zurückliefert, führen zum Abbruch des MacroWorkerProzesses!

            try
            {
                // Every call must name its operation in "_Method"; a missing entry throws, but an
                // unknown name falls through to the default branch and returns the parameters
                // untouched.
                if (!parameters.Any(p => p.Name == "_Method")) throw new ArgumentNullException("Method");
                string fromArgs = ConversionHelper.ToString(parameters.TryGetItem("_Method").Value);
                switch (fromArgs)
                {
                    case "CalculateFirstBelegdatum":
                        retParams = HandleCalculateFirstBelegdatum(parameters, ref cancel, ref cancelMessage);
                        break;

                    case "CalculateNextBelegdatum":
                        retParams = HandleCalculateNextBelegdatum(parameters, ref cancel, ref cancelMessage);
                        break;

                    default:
                        retParams = parameters;
                        break;
                }
            }

            catch (Exception exception)
            {
                // Cancel and message are set before the rethrow so the caller still sees the
                // reason when the exception aborts the worker.
                cancel = true;
                cancelMessage = exception.Message;

                TraceLog.LogException(exception);
                throw exception;
            }

            return retParams;
        }


        /// <summary>
        /// Prepares this instance and is called before the execute method. This method is called within this class and can be used to prepare data.
        /// </summary>
        protected override void Prepare()
        {
        }

        /// <summary>
        /// Methode, um das nächste Belegdatum und den Ausgabetext zu berechnen und in die Parameter zu schreiben
        /// </summary>
        /// <param name="parameters">NamedParameters der aufrufenden Anwendung. Die Parameter werden vom Typ her geprüft. Es werden Parameter ignoriert, die im eigenen MacroProcess nicht vorhanden sind.</param>
        /// <param name="cancel">Setzen Sie dieses Property auf TRUE um das Ausführen von EndeDerBearbeitung zu verhindern.</param>
        /// <param name="cancelMessage">Dieses Property wird in einer Dialogbox angezeigt, wenn das Macro mit Cancel beendet wird.</param>
        /// <returns>Liefert die im Macroprocess veränderten Parameter zurück.</returns> 
        private NamedParameters HandleCalculateNextBelegdatum(NamedParameters parameters, ref bool cancel, ref string cancelMessage)
        {
            try
            {
                // Every expected parameter must be present, even if empty; the exception names it
                // without the leading underscore.
                if (!parameters.Any(p => p.Name == "_Erfassungsart")) throw new ArgumentNullException("Erfassungsart");
                Erfassungsart erfassungsart = (Erfassungsart)parameters.TryGetItem("_Erfassungsart").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_BelID")) throw new ArgumentNullException("BelID");
                int belId = parameters.TryGetItem("_BelID").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_LastBelegdatum")) throw new ArgumentNullException("LastBelegdatum");
                DateTime lastBelegdatum = parameters.TryGetItem("_LastBelegdatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_IntervallIndex")) throw new ArgumentNullException("IntervallIndex");
                INTERVALL_INDEX intervallIndex = (INTERVALL_INDEX)parameters.TryGetItem("_IntervallIndex").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Detail1")) throw new ArgumentNullException("Detail1");
                int detail1 = (int)parameters.TryGetItem("_Detail1").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Detail2")) throw new ArgumentNullException("Detail2");
                int detail2 = (int)parameters.TryGetItem("_Detail2").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Detail3")) throw new ArgumentNullException("Detail3");
                int detail3 = (int)parameters.TryGetItem("_Detail3").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Vertragsbeginn")) throw new ArgumentNullException("Vertragsbeginn");
                DateTime vertragsbeginn = parameters.TryGetItem("_Vertragsbeginn").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_Vertragsende")) throw new ArgumentNullException("Vertragsende");
                DateTime vertragsende = parameters.TryGetItem("_Vertragsende").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_EndeDatum")) throw new ArgumentNullException("EndeDatum");
                DateTime endeDatum = parameters.TryGetItem("_EndeDatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_Zeitperiode")) throw new ArgumentNullException("Zeitperiode");
                ZEIT_BEGIN zeitperiode = (ZEIT_BEGIN)parameters.TryGetItem("_Zeitperiode").Value.ToInt16();

                if (!parameters.Any(p => p.Name == "_Ausgabetext")) throw new ArgumentNullException("Ausgabetext");
                string ausgabetext = ConversionHelper.ToString(parameters.TryGetItem("_Ausgabetext").Value);

                if (!parameters.Any(p => p.Name == "_NextBelegdatum")) throw new ArgumentNullException("NextBelegdatum");
                DateTime? nextBelegdatum = parameters.TryGetItem("_NextBelegdatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_IstAutoBelegtext")) throw new ArgumentNullException("IstAutoBelegtext");
                bool istAutoBelegtext  = parameters.TryGetItem("_IstAutoBelegtext").Value.ToBoolean();

                if (!parameters.Any(p => p.Name == "_DateEnd")) throw new ArgumentNullException("DateEnd");
                DateTime dateEnd  = parameters.TryGetItem("_DateEnd").Value.ToDateTime();

                ApplicationStateInfo appInfo = new ApplicationStateInfo();
                abaWiederBelege wiederBelegeAll = new abaWiederBelege();

                // Only when a last date exists but no next date is the next date computed; if both
                // exist it is only checked against dateEnd, and without a valid last date both
                // values are returned as they came in.
                if (!nextBelegdatum.IsValidDate() && lastBelegdatum.IsValidDate())
                {
                    //lastDate gefüllt und nextDate noch leer: nextDate berechnen
                    nextBelegdatum = wiederBelegeAll.GetPrintDate(Mandant, erfassungsart, true, lastBelegdatum, intervallIndex, belId,  detail1,  detail2,  detail3, vertragsbeginn, vertragsende, endeDatum, null, appInfo);

                    // Wenn nächstes Belegdatum kleiner gleich Enddatum
                    if (nextBelegdatum <= dateEnd)
                    {
                        //Wenn Haken gesetzt ist, dann wird der Belegtext aus dem überarbeiteten Layout ausgelesen.
                        //Wenn Haken nicht gesetzt ist, dann bleibt der Ausgabetext leer
                        if (nextBelegdatum > lastBelegdatum)
                        {
                            // With the auto text flag off, the position text is deliberately left
                            // empty rather than keeping the incoming text.
                            ausgabetext = istAutoBelegtext ? wiederBelegeAll.GetBelegPostext(Mandant, nextBelegdatum.Value, intervallIndex, zeitperiode, detail1, detail2, detail3) : string.Empty;
                        }

                        else
                        {
                            nextBelegdatum = new DateTime?();
                            ausgabetext = string.Empty;
                        }
                    }

                    else
                    {
                        nextBelegdatum = new DateTime?();
                        ausgabetext = string.Empty;
                    }
                }

                else if (nextBelegdatum.IsValidDate() && lastBelegdatum.IsValidDate())
                {
                    // Same inclusive rule as above: a stored next date past dateEnd is dropped
                    // together with its text.
                    if (dateEnd < nextBelegdatum)
                    {
                        nextBelegdatum = new DateTime?();
                        ausgabetext = string.Empty;
                    }
                }

                //Out parameter in Name Value Paar setzen
                parameters.TryGetItem("_NextBelegdatum").Value = nextBelegdatum.IsValidDate() == true ? nextBelegdatum.ToString() : string.Empty;
                parameters.TryGetItem("_Ausgabetext").Value = ausgabetext.ToString();
            }

            catch (Exception exception)
            {
                cancel = true;
                cancelMessage = exception.Message;

                TraceLog.LogException(exception);
                throw exception;
            }

            return parameters;
        }


        /// <summary>
        /// Methode, um das erste Belegdatum und die Texte zu berechnen und in die Parameter zu schreiben
        /// </summary>
        /// <param name="parameters">NamedParameters der aufrufenden Anwendung. Die Parameter werden vom Typ her geprüft. Es werden Parameter ignoriert, die im eigenen MacroProcess nicht vorhanden sind.</param>
        /// <param name="cancel">Setzen Sie dieses Property auf TRUE um das Ausführen von EndeDerBearbeitung zu verhindern.</param>
        /// <param name="cancelMessage">Dieses Property wird in einer Dialogbox angezeigt, wenn das Macro mit Cancel beendet wird.</param>
        /// <returns>Liefert die im Macroprocess veränderten Parameter zurück.</returns> 
        private NamedParameters HandleCalculateFirstBelegdatum(NamedParameters parameters, ref bool cancel, ref string cancelMessage)
        {
            string queryExists;
            bool newInsertRecord;
            bool changedRecordParam;

            try
            {
                if (!parameters.Any(p => p.Name == "_Erfassungsart")) throw new ArgumentNullException("Erfassungsart");
                Erfassungsart erfassungsart = (Erfassungsart)parameters.TryGetItem("_Erfassungsart").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_BelID")) throw new ArgumentNullException("BelID");
                int belId = parameters.TryGetItem("_BelID").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Belegdatum")) throw new ArgumentNullException("Belegdatum");
                DateTime dateofPrintDate = parameters.TryGetItem("_Belegdatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_LastBelegdatum")) throw new ArgumentNullException("LastBelegdatum");
                DateTime? lastBelegdatum = parameters.TryGetItem("_LastBelegdatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_IntervallIndex")) throw new ArgumentNullException("IntervallIndex");
                INTERVALL_INDEX intervallIndex = (INTERVALL_INDEX)parameters.TryGetItem("_IntervallIndex").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Detail1")) throw new ArgumentNullException("Detail1");
                int detail1 = parameters.TryGetItem("_Detail1").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Detail2")) throw new ArgumentNullException("Detail2");
                int detail2 = parameters.TryGetItem("_Detail2").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Detail3")) throw new ArgumentNullException("Detail3");
                int detail3 = parameters.TryGetItem("_Detail3").Value.ToInt32();

                if (!parameters.Any(p => p.Name == "_Vertragsbeginn")) throw new ArgumentNullException("Vertragsbeginn");
                DateTime vertragsbeginn = parameters.TryGetItem("_Vertragsbeginn").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_Vertragsende")) throw new ArgumentNullException("Vertragsende");
                DateTime vertragsende = parameters.TryGetItem("_Vertragsende").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_EndeDatum")) throw new ArgumentNullException("EndeDatum");
                DateTime endeDatum = parameters.TryGetItem("_EndeDatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_Zeitperiode")) throw new ArgumentNullException("Zeitperiode");
                ZEIT_BEGIN? zeitperiode = (ZEIT_BEGIN)parameters.TryGetItem("_Zeitperiode").Value.ToInt16();

                if (!parameters.Any(p => p.Name == "_Ausgabetext")) throw new ArgumentNullException("Ausgabetext");
                string ausgabetext = ConversionHelper.ToString(parameters.TryGetItem("_Ausgabetext").Value);

                if (!parameters.Any(p => p.Name == "_Standardtext")) throw new ArgumentNullException("Standardtext");
                string standardtext = ConversionHelper.ToString(parameters.TryGetItem("_Standardtext").Value);

                if (!parameters.Any(p => p.Name == "_NextBelegdatum")) throw new ArgumentNullException("NextBelegdatum");
                DateTime? nextBelegdatum = parameters.TryGetItem("_NextBelegdatum").Value.ToDateTime();

                if (!parameters.Any(p => p.Name == "_IstAutoBelegtext")) throw new ArgumentNullException("IstAutoBelegtext");
                bool istAutoBelegtext = parameters.TryGetItem("_IstAutoBelegtext").Value.ToBoolean();

                // The document type picks the table: outgoing invoices use the sales table, every
                // other type uses the purchase table.
                queryExists = erfassungsart == Erfassungsart.Ausgangsrechnung ? "SELECT 1 FROM abaVKBelegeDatum" : "SELECT 1 FROM abaEKBelegeDatum";
                queryExists += " WHERE Mandant = @Mandant AND BelegId = @BelID ";
                // True when no row exists yet for this client and document, so the first date has
                // never been computed.
                newInsertRecord = !GenericDeviceDapper.Exists(Mandant.MainDevice, queryExists, new { Mandant = Mandant.Id, BelID = belId });

                // Extends the same query, so it only matches an existing row whose stored date,
                // interval, period, details or standard text differ from the incoming values.
                queryExists += " AND (Belegdatum <> @Belegdatum OR IntervallIndex <> @IntervallIndex OR Periode <> @Periode OR Detail1 <> @Detail1 " +
                               "OR Detail2 <> @Detail2 OR Detail3 <> @Detail3 OR Standardtext <> @Standardtext)";
                changedRecordParam = GenericDeviceDapper.Exists(Mandant.MainDevice, queryExists, new { Mandant = Mandant.Id, BelID = belId, Erfassungsart = (int)erfassungsart,
                                                                                                       Belegdatum = dateofPrintDate, IntervallIndex = intervallIndex, Periode = (int)zeitperiode,
                                                                                                       Detail1 = detail1, Detail2 = detail2, Detail3 = detail3, Standardtext = standardtext});

                // The first date is recomputed only for a new or changed contract setup; otherwise
                // the incoming dates and texts are written back unchanged.
                if ((newInsertRecord) || (changedRecordParam))
                {
                    TraceLog.LogVerbose("New Record or Update Record");

                    abaWiederBelege wiederBelegeAll = new abaWiederBelege();

                    ApplicationStateInfo appInfo = new ApplicationStateInfo();

                    // Passing an empty last date makes the computation start from the contract
                    // data instead of from a previous document.
                    nextBelegdatum = wiederBelegeAll.GetPrintDate(Mandant, erfassungsart, true, ConversionHelper.ToDateTime((object)null), intervallIndex, belId, detail1, detail2, detail3, 
                                                                  vertragsbeginn, vertragsende, endeDatum, null, appInfo);
                    
                    if (nextBelegdatum.IsValidDate())
                    {
                        // The position text is built from the computed date and interval settings
                        // when the auto text flag is set, otherwise it is emptied.
                        ausgabetext = istAutoBelegtext ? wiederBelegeAll.GetBelegPostext(Mandant, nextBelegdatum.Value, intervallIndex, zeitperiode.Value, detail1, detail2, detail3) : (ausgabetext = string.Empty);
                        // Recomputing always discards the standard text, so the generated position
                        // text takes its place.
                        standardtext = string.Empty;

                        if (!nextBelegdatum.IsValidDate()) nextBelegdatum = new DateTime?();
                        if (!lastBelegdatum.IsValidDate()) lastBelegdatum = new DateTime?();
                    }

                    else
                    {
                        standardtext = string.Empty;
                        ausgabetext = string.Empty;
                        lastBelegdatum = new DateTime?();
                        nextBelegdatum = new DateTime?();
                    }
                }

                // Month-first formatting is used here only for the trace output and does not
                // affect the values written back.
                string lastTextBeforFormat = lastBelegdatum.ToDateTime().ToString("MM.dd.yyyy");
                string nextTextBeforFormat = nextBelegdatum.ToDateTime().ToString("MM.dd.yyyy");
                TraceLog.LogVerbose($"Nächstes Belegdatum: {nextTextBeforFormat} " + "\n" +  $"Letztes Belegdatum: {lastTextBeforFormat} ");

                // The last date is returned as well, because the recompute branch may have reset
                // it to empty.
                parameters.TryGetItem("_LastBelegdatum").Value = lastBelegdatum.IsValidDate() == true ? lastBelegdatum.ToString() : string.Empty;
                parameters.TryGetItem("_NextBelegdatum").Value = nextBelegdatum.IsValidDate() == true ? nextBelegdatum.ToString() : string.Empty;
                // The period is written back through the enum's ToString, so the caller receives
                // its name, or the number when the value has no defined name.
                parameters.TryGetItem("_Zeitperiode").Value = zeitperiode.HasValue == true ? zeitperiode.Value.ToString() : string.Empty;
                parameters.TryGetItem("_Ausgabetext").Value = ausgabetext.ToString();
                parameters.TryGetItem("_Standardtext").Value = standardtext.ToString();
            }

            catch (Exception exception)
            {
                cancel = true;
                cancelMessage = exception.Message;

                TraceLog.LogException(exception);
                throw exception;
            }

            return parameters;
        }
    }
}
