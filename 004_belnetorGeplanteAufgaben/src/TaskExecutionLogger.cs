/*
 * Writes task log events straight into abaGeplanteAufgabenLog instead of passing them to NLog
 * targets. An event is written only when the NLog configuration has a rule named after this class
 * and that rule's levels include the event's level.
 */
using Dapper;
using belnetor.GeplanteAufgaben.Extensibility;
using NLog;
using NLog.Config;
using System;
using System.Linq;
using belnetor.Shared.Data;

namespace belnetor.GeplanteAufgaben
{
    class TaskExecutionLogger : Logger
    {
        private static LoggingRule _rule;
        private static bool _ruleInitialized;

        private LoggingRule GetRule()
        {
            // The lookup runs once per process and is cached even when no rule is found, so a rule
            // added to the configuration later is not seen.
            if (_ruleInitialized) return _rule;
            _rule = LogManager.Configuration?.LoggingRules?.FirstOrDefault(e => e.LoggerNamePattern.ToLower() == typeof(TaskExecutionLogger).Name.ToLower());
            _ruleInitialized = true;
            return _rule;
        }

        /// <summary>
        ///     Write outcome to database
        /// </summary>
        private void Log2Db(LogEventInfo logEvent)
        {
            var t = logEvent.Properties["Task"] as Task;
            // The row goes to the data connection named by the task, so each log entry lands in
            // the database the task came from.
            var conn = ConnectionsManager.Instance.GetDataConnection(t.ConnectionName);
            var ti = new TaskProtocolItem
            {
                Level = logEvent.Level.Ordinal,
                Message = logEvent.Message,
                TaskName = (string)logEvent.Properties["TaskName"],
                LogTime = logEvent.TimeStamp,
                Mandant = t.Mandant
            };
            // When the event carries an exception, the message is replaced by the exception's full
            // text, including the stack trace.
            if (logEvent.Exception != null) ti.Message = logEvent.Exception.ToString();
            conn.GetDbConnection().Execute(@"insert into abaGeplanteAufgabenLog (Mandant, TaskName, LogTime, Level, Message) values (@Mandant, @TaskName, @LogTime, @Level, @Message)", ti);
        }

        public void SendEvent(Task task, LogLevel level, string message, Exception exception, string memberName = null)
        {
            var le = new LogEventInfo(level, task.Name, message) { Exception = exception };
            le.Properties.Add("TaskName", task.Name);
            le.Properties.Add("Task", task);
            _rule = GetRule();
            if (_rule == null) return;
            if (_rule.Levels.Contains(le.Level)) Log2Db(le);
        }
    }
}
