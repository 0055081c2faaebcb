using System;
using System.Threading;
using System.Net.Mail;
using Dapper;
using belnetor.Shared;
using belnetor.Shared.Data;
using belnetor.GeplanteAufgaben.Extensibility;
using SmtpClient = System.Net.Mail.SmtpClient;

namespace belnetor.GeplanteAufgaben.Jobs
{
    /// <summary>
    /// The attribute lets TaskHandlerData list this type; "EMail" is the name shown to the user.
    /// </summary>
    [TaskHandlerArtibute(true, "Email", "EMail")]
    public class EmailSenderJob : TaskHandlerWithDBLoggerBase
    {
        private TaskExecutionProgressReport progressReport = null;

        public override void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress)
        {
            // Only creates a progress report; the report is not passed to progress.
            progressReport = new TaskExecutionProgressReport(_task, "Initialisiere Prozess MDE-Belege verarbeiten...", steps: 1, step: 0);
        }
    }
}
