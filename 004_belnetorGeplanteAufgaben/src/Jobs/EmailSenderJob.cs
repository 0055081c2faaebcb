/*
 * Job listed under "Email" that sends one mail per run. It reports step 0 of 1 and loads the SMTP
 * settings from the global connection. It then sends the mail, logs the recipient and reports step
 * 1 of 1. An exception from loading or sending ends Execute before the log entry and the final
 * report.
 */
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
    [TaskHandlerArtibute(true, "Email", "EMail")]
    public class EmailSenderJob : TaskHandlerWithDBLoggerBase
    {
        /// <summary>
        /// Each report replaces the previous instance instead of incrementing it.
        /// </summary>
        private TaskExecutionProgressReport progressReport = null;

        public override void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress)
        {
            progressReport = new TaskExecutionProgressReport(_task, "Initialisiere Prozess E-Mail senden...", steps: 1, step: 0);
            progress.Report(progressReport);

            // The mail goes out with the SMTP settings of the global connection: subject is the
            // task's Bezeichnung, body its Parameter.
            SmtpConfigItem config = SmtpConfigData.Get(ConnectionsManager.Instance.GlobalConnection.GetDbConnection());
            // Without SMTP settings the job fails instead of skipping silently, so the caller sees
            // an error.
            if (config == null)
                throw new InvalidOperationException("Keine SMTP-Einstellungen hinterlegt.");

            // The using block disposes the client right after the send.
            using (SmtpClient smtp = new SmtpClient(config.Host) {
                Port = config.Port,
                Credentials = new System.Net.NetworkCredential(config.User, config.Password),
                EnableSsl = config.EnableSsl,
            })
            {
                // A null Parameter is sent as an empty body.
                smtp.Send(config.From, config.To, _task.Bezeichnung, _task.Parameter ?? "");
            }
            LogEvent(_task, NLog.LogLevel.Info, "E-Mail an " + config.To + " gesendet.", null);

            progressReport = new TaskExecutionProgressReport(_task, "E-Mail gesendet.", steps: 1, step: 1);
            progress.Report(progressReport);
        }
    }
}
