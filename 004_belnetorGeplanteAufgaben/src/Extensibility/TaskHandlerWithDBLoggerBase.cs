/*
 * Base for task handlers. Initialize stores the task, mandant and connection in protected fields
 * that subclasses read in Execute. LogEvent passes task events to a TaskExecutionLogger.
 */
using NLog;
using NLog.Common;
using NLog.Targets;
using System;
using System.Data;
using System.Threading;

namespace belnetor.GeplanteAufgaben.Extensibility
{
    public abstract class TaskHandlerWithDBLoggerBase : ITaskHandler
    {
        /// <summary>
        /// The logger is requested as a TaskExecutionLogger so that LogEvent can call SendEvent
        /// with the task.
        /// </summary>
        private readonly TaskExecutionLogger _logger = LogManager.GetCurrentClassLogger(typeof(TaskExecutionLogger)) as TaskExecutionLogger;
        
        protected Task _task;
        protected IDisposable _man;
        protected IDbConnection _conn;

        public abstract void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress);

        /// <summary>
        /// Overrides must call this base method, or the protected fields stay null.
        /// </summary>
        public virtual void Initialize(Task task, IDisposable mandant, IDbConnection conn)
        {
            _task = task;
            _man = mandant;
            _conn = conn;
        }

        public void LogEvent(Task task, LogLevel level, string message, Exception exception, string memberName = null)
        {
            this._logger.SendEvent(task, level, message, exception, memberName);
        }
    }
}
