/*
 * Reads and writes rows of abaGeplanteAufgaben for one Mandant through Dapper on a connection the
 * caller supplies. Loaded rows get the connection name as an extra column and are turned into
 * trigger objects by Properties2Trigger, while Save does the reverse with Trigger2Properties
 * before it writes. Save inserts or updates the full task definition; SaveExecution writes only
 * the run-outcome columns after a task has run.
 */
using belnetor.Shared.Data;
using Dapper;
using NLog;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace belnetor.GeplanteAufgaben
{
    /// <summary>
    ///     This helper class access database with purpose. It is specially useful with Dapper, since its API requires the set connection.
    /// </summary>
    class TaskData
    {
        private static NLog.Logger logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        ///     Get all tasks
        /// </summary>
        public static List<Task> Get(IDbConnection cnn, string connectionName, short manId)
        {
            // The connection name is not a table column: it is passed as a parameter and selected
            // as a constant, so Dapper fills Task.ConnectionName on every row. A Mandant with no
            // tasks yields an empty list.
            var sql = "SELECT *, @connectionName as ConnectionName FROM abaGeplanteAufgaben WHERE Mandant = @manId";
            var result = cnn.Query<Task>(sql, new { manId, connectionName }).ToList();
            // After loading, the trigger settings exist only as column properties, so each Task
            // builds its trigger from them before it is used.
            result.ForEach(x => x.Properties2Trigger());
            return result;
        }

        public static Task Get(IDbConnection cnn, string connectionName, short manId, string taskName) {
            var sql = "SELECT *, @connectionName as ConnectionName FROM abaGeplanteAufgaben WHERE Mandant = @manId AND Name = @taskName";
            // QueryFirst throws when no row matches the Mandant and name, so a missing task
            // surfaces as an exception rather than null.
            var result = cnn.QueryFirst<Task>(sql, new { manId, taskName, connectionName });
            result.Properties2Trigger();
            return result;
        }

        public static void Save(IDbConnection cnn, Task task)
        {
            // Copies the trigger back into the column properties first, since the SQL below reads
            // only those properties. StartDatum must have a value here, or reading Value throws.
            task.Trigger2Properties();
            task.StartDatum = task.StartDatum.Value.ToLocalTime();
            var sb = new StringBuilder();
            // Upsert keyed on Name and Mandant: a new pair is inserted with all columns, and an
            // existing pair gets every column except the key updated.
            sb.Append("if not exists(select 1 from abaGeplanteAufgaben where Name = @Name and Mandant = @Mandant)");
            sb.Append(" begin ");
            sb.Append(" insert into abaGeplanteAufgaben ");
            sb.Append(" (Name, Mandant, Bezeichnung, Handler, MandantModus ");
            sb.Append(", Parameter, TriggerType, TriggerMonat, TriggerWoche, TriggerTag");
            sb.Append(", TriggerTagType, TriggerMinute, StartDatum, Verarbeitungszeitueberschreitung, DeaktivierungAbwaertszaehler");
            sb.Append(", Memo, istAktiv, Prioritaet, LizenzModus, EndExecutionPeriodTime)");
            sb.Append(" VALUES ");
            sb.Append(" (@Name, @Mandant, @Bezeichnung, @Handler, @MandantModus ");
            sb.Append(", @Parameter, @TriggerType, @TriggerMonat, @TriggerWoche, @TriggerTag");
            sb.Append(", @TriggerTagType, @TriggerMinute, @StartDatum, @Verarbeitungszeitueberschreitung, @DeaktivierungAbwaertszaehler");
            sb.Append(", @Memo, @istAktiv, @Prioritaet, @LizenzModus, @EndExecutionPeriodTime)");
            sb.Append(" end ");
            sb.Append(" else ");
            sb.Append(" begin ");
            sb.Append(" Update abaGeplanteAufgaben ");
            sb.Append(" SET Bezeichnung=@Bezeichnung, Handler=@Handler, MandantModus=@MandantModus ");
            sb.Append(", Parameter=@Parameter, TriggerType=@TriggerType, TriggerMonat=@TriggerMonat, TriggerWoche=@TriggerWoche, TriggerTag=@TriggerTag");
            sb.Append(", TriggerTagType=@TriggerTagType, TriggerMinute=@TriggerMinute, StartDatum=@StartDatum, Verarbeitungszeitueberschreitung=@Verarbeitungszeitueberschreitung, DeaktivierungAbwaertszaehler=@DeaktivierungAbwaertszaehler");
            sb.Append(", Memo=@Memo, istAktiv=@istAktiv, Prioritaet=@Prioritaet, LizenzModus=@LizenzModus, EndExecutionPeriodTime=@EndExecutionPeriodTime");
            sb.Append(" where Name = @Name and Mandant = @Mandant");
            sb.Append(" end ");
            cnn.Execute(sb.ToString(), task);
        }

        public static void SaveExecution(IDbConnection cnn, Task task)
        {
            var sb = new StringBuilder();
            // Updates only the outcome columns and inserts nothing, so a task whose row is missing
            // changes no row.
            sb.Append(" UPDATE abaGeplanteAufgaben SET Memo = @Memo, LetzteAusfuerung = @LetzteAusfuerung, Status = @Status");
            sb.Append(", IstAktiv=@IstAktiv, Dauer = @Dauer, DeaktivierungAbwaertszaehler=@DeaktivierungAbwaertszaehler");
            sb.Append(" WHERE Mandant = @Mandant AND Name = @Name");
            cnn.Execute(sb.ToString(), task);
        }

        /// <summary>
        ///     Deletes the task given by name.
        /// </summary>
        public static void Delete(IDbConnection cnn, string name, short manId)
        {
            var sql = "delete from abaGeplanteAufgaben where Mandant = @mandant and Name = @name";
            // The statement returns no value; ExecuteScalar only runs it, and deleting a name that
            // is not there does nothing.
            cnn.ExecuteScalar(sql, new { mandant = manId, name });
        }
    }
}
