/*
 * Drives the scheduler end to end. Each test adds a task through the fixture's AddTask, then waits
 * for the hub reports, mails and database rows the scheduler produces, and reads the task's state
 * back over the REST API. The cases are a mail task run by the timer and again on enqueue, an
 * unknown handler that fails until the task is deactivated, the timeout watcher ending a silent
 * handler (also one that turns the abort into its own exception), and the handler catalogue
 * search. All tests share one scheduler through the "Scheduler" collection, and each uses its own
 * task name. HangingJob and AbortCatchingJob are handlers the scheduler loads from this test
 * assembly by type name.
 */
using System;
using System.Linq;
using System.Net;
using System.Threading;
using belnetor.GeplanteAufgaben;
using belnetor.GeplanteAufgaben.Extensibility;
using Dapper;
using Newtonsoft.Json.Linq;
using Xunit;
using static GeplanteAufgaben.Tests.SchedulerFixture;

namespace GeplanteAufgaben.Tests
{
    /// <summary>
    /// The scheduler's jobs through 049's REST API and TaskExecutionReportHub.
    /// </summary>
    [Collection("Scheduler")]
    public class SchedulerJobTests
    {
        /// <summary>
        /// Handler strings are written as assembly name, comma, full type name, the same form the
        /// test handlers below use; the catalogue test expects exactly this string back.
        /// </summary>
        private const string EmailHandler = "belnetor.GeplanteAufgaben, belnetor.GeplanteAufgaben.Jobs.EmailSenderJob";

        /// <summary>
        /// WaitForReport is given the status as the enum's integer value written as text, so the
        /// cast to int comes before ToString.
        /// </summary>
        private static string status(ExecutionStatusEnum s)
        {
            return ((int)s).ToString();
        }

        [Fact]
        public void A_minutely_email_task_is_run_by_the_timer_and_on_enqueue_sends_its_mail_and_reports_to_the_hub()
        {
            // Minutely with triggerMinute 1 puts the next run one minute after the last, as
            // TriggerConfigTests shows for TriggerMinute.
            AddTask(new { name = "Mail1", bezeichnung = "Tagesbericht", parameter = "Hallo Welt", handler = EmailHandler,
                triggerType = (int)TriggerTypeEnum.Minutely, triggerMinute = 1, istAktiv = true, deaktivierungAbwaertszaehler = 3 });

            // Never ran: due at once, the timer runs it.
            var mail = WaitForMail("Tagesbericht");
            Assert.Equal("scheduler@localhost", mail.From);
            Assert.Equal(new[] { "admin@localhost" }, mail.To);
            Assert.Equal("Hallo Welt", mail.Body.TrimEnd());
            WaitForReport("Mail1", status(ExecutionStatusEnum.Running), 2); // both progress reports of the handler
            var done = WaitForReport("Mail1", status(ExecutionStatusEnum.OK));
            // The final report names the connection the task belongs to, which must be the
            // fixture's Conn.
            Assert.Equal(Conn, (string)done["connectionName"]);

            // Next run a minute later; enqueue runs it now.
            var task = GetTask("Mail1");
            Assert.Equal((int)ExecutionStatusEnum.OK, (int)task["status"]);
            // After the run the next date must lie at least 30 s ahead: the run moved the schedule
            // on by a minute instead of leaving the task due.
            Assert.True((DateTime)task["nextExecutionDate"] > DateTime.Now.AddSeconds(30));
            // The enqueue route is api/tasks/enqueue/{connection}/{name}; it answers 200 and
            // queues a run outside the schedule.
            Assert.Equal(HttpStatusCode.OK, Client.PostAsync("api/tasks/enqueue/" + Conn + "/Mail1", null).Result.StatusCode);
            // The counts are totals for the task since it was added, so 2 waits for the enqueued
            // run's InQueue and OK on top of the timer run's.
            WaitForReport("Mail1", status(ExecutionStatusEnum.InQueue), 2);
            WaitForReport("Mail1", status(ExecutionStatusEnum.OK), 2);
            // A second mail with the same subject shows the enqueued run sent its own mail.
            WaitForMail("Tagesbericht", 2);

            using (var db = Db.GetDbConnection())
            {
                // The row is selected by task name and Mandant 1; the column name LetzteAusfuerung
                // is used as the table spells it.
                var row = db.QueryFirst("SELECT Status, LetzteAusfuerung, Handler FROM abaGeplanteAufgaben WHERE Name = 'Mail1' AND Mandant = 1");
                Assert.Equal((int)ExecutionStatusEnum.OK, (int)row.Status);
                Assert.NotNull(row.LetzteAusfuerung);
                // The handler's DB log (NLog rule TaskExecutionLogger, level Info).
                var log = db.Query("SELECT Level, Message FROM abaGeplanteAufgabenLog WHERE TaskName = 'Mail1'").ToList();
                // After the two runs the log holds exactly two rows; Level is stored as an int, so
                // it is compared with NLog's Info ordinal.
                Assert.Equal(2, log.Count);
                Assert.Equal(NLog.LogLevel.Info.Ordinal, (int)log[0].Level);
                Assert.Contains("admin@localhost", (string)log[0].Message);
            }

            // Deleting goes through api/tasks/{connection}/{name}; both the API and the table must
            // then no longer know the task.
            Assert.Equal(HttpStatusCode.OK, Client.DeleteAsync("api/tasks/" + Conn + "/Mail1").Result.StatusCode);
            Assert.Null(GetTask("Mail1"));
            // Counting in the table shows the delete removed the row and did not only hide it from
            // GetTask.
            using (var db = Db.GetDbConnection())
                Assert.Equal(0, db.ExecuteScalar<int>("SELECT COUNT(*) FROM abaGeplanteAufgaben WHERE Name = 'Mail1'"));
        }

        [Fact]
        public void A_task_with_an_unknown_handler_ends_in_Error_and_is_deactivated_with_a_mail_after_enough_failures()
        {
            // The handler type does not exist. Secondly with triggerMinute 1 reruns it every
            // second, so the two failures allowed by deaktivierungAbwaertszaehler = 2 come
            // quickly.
            AddTask(new { name = "Unbekannt", bezeichnung = "Fehlt", handler = "belnetor.GeplanteAufgaben, belnetor.GeplanteAufgaben.Jobs.NoSuchJob",
                triggerType = (int)TriggerTypeEnum.Secondly, triggerMinute = 1, istAktiv = true, deaktivierungAbwaertszaehler = 2 });

            // The first Error report's message names the type that could not be found.
            var first = WaitForReport("Unbekannt", status(ExecutionStatusEnum.Error));
            Assert.Contains("NoSuchJob", (string)first["message"]);
            WaitForReport("Unbekannt", status(ExecutionStatusEnum.Error), 2);

            // Reaching the failure limit sends a mail with this subject whose body names the task
            // and its connection.
            var mail = WaitForMail("Geplante Aufgabe deaktiviert.");
            Assert.Contains("'Unbekannt' für Verbindung '" + Conn + "' deaktiviert!", mail.Body);
            var task = GetTask("Unbekannt");
            Assert.False((bool)task["istAktiv"]);
            // The failure counter stops at 2, the task's deaktivierungAbwaertszaehler.
            Assert.Equal(2, (int)task["failureCounter"]);
            // The memo text is matched as stored, with this spelling.
            Assert.Contains("Deaktivated!", (string)task["memo"]);
            using (var db = Db.GetDbConnection())
                Assert.False(db.ExecuteScalar<bool>("SELECT IstAktiv FROM abaGeplanteAufgaben WHERE Name = 'Unbekannt'"));

            // Deactivated: the timer leaves it alone.
            Thread.Sleep(2500);
            // The 2.5 s wait spans more than two one-second intervals; an unchanged counter shows
            // no further run was started.
            Assert.Equal(2, (int)GetTask("Unbekannt")["failureCounter"]);
        }

        [Fact]
        public void A_task_silent_longer_than_its_time_limit_is_aborted_as_Error()
        {
            // triggerMinute 60 keeps a second run an hour away, so only the first run is seen;
            // verarbeitungszeitueberschreitung 1000 is the limit the watcher applies, and its
            // message below ends in "ms.".
            AddTask(new { name = "Haengt", bezeichnung = "Haengt", handler = "GeplanteAufgaben.Tests, " + typeof(HangingJob).FullName,
                triggerType = (int)TriggerTypeEnum.Minutely, triggerMinute = 60, istAktiv = true, deaktivierungAbwaertszaehler = 5,
                verarbeitungszeitueberschreitung = 1000 });

            // The Error report comes from the timeout watcher: a fixed German sentence at the
            // start and a duration in milliseconds at the end.
            var report = WaitForReport("Haengt", status(ExecutionStatusEnum.Error));
            Assert.StartsWith("Ausführung wurde vom Timeout-Ueberwacher als abgebrochen gemeldet.", (string)report["message"]);
            Assert.EndsWith("ms.", (string)report["message"]);
            // Finished is still false, so the Error was reported before the handler's 30 s sleep
            // ran out.
            Assert.False(HangingJob.Finished);
            // The timeout counts as one failure.
            Assert.Equal(1, (int)GetTask("Haengt")["failureCounter"]);
            // Wait blocks until the delete has been answered.
            Client.DeleteAsync("api/tasks/" + Conn + "/Haengt").Wait();
        }

        [Fact]
        public void A_task_over_its_time_limit_whose_handler_catches_the_abort_is_still_ended_as_a_timeout()
        {
            AddTask(new { name = "Faengt", bezeichnung = "Faengt", handler = "GeplanteAufgaben.Tests, " + typeof(AbortCatchingJob).FullName,
                triggerType = (int)TriggerTypeEnum.Minutely, triggerMinute = 60, istAktiv = true, deaktivierungAbwaertszaehler = 5,
                verarbeitungszeitueberschreitung = 1000 });

            // Although the handler replaces the abort with its own InvalidOperationException, the
            // report still carries the watcher's message and not the handler's.
            var report = WaitForReport("Faengt", status(ExecutionStatusEnum.Error));
            Assert.StartsWith("Ausführung wurde vom Timeout-Ueberwacher als abgebrochen gemeldet.", (string)report["message"]);
            // The rewrapped abort is still counted as exactly one failure.
            Assert.Equal(1, (int)GetTask("Faengt")["failureCounter"]);
            Client.DeleteAsync("api/tasks/" + Conn + "/Faengt").Wait();
        }

        [Fact]
        public void The_handler_catalogue_is_searched_by_name_and_id()
        {
            // "*" as the name lists the whole catalogue.
            var all = JArray.Parse(Client.GetStringAsync("api/taskhandlers/name/*").Result);
            Assert.Contains(all, h => (string)h["handler"] == EmailHandler);

            // "MAIL" finds the handler named "Email" although neither its name nor its handler
            // string contains it in upper case, so the name search ignores case; exactly one entry
            // must be that handler.
            var byName = JArray.Parse(Client.GetStringAsync("api/taskhandlers/name/MAIL").Result);
            var email = Assert.Single(byName.Where(h => (string)h["handler"] == EmailHandler));
            Assert.Equal("Email", (string)email["name"]);
            // A name that matches nothing gives an empty JSON array, not an error.
            Assert.Empty(JArray.Parse(Client.GetStringAsync("api/taskhandlers/name/keinhandler").Result));

            // The id is the full handler string, escaped because it contains a comma and a space.
            var byId = JObject.Parse(Client.GetStringAsync("api/taskhandlers/id/" + Uri.EscapeDataString(EmailHandler)).Result);
            Assert.Equal(EmailHandler, (string)byId["handler"]);
            // An unknown id is answered with the JSON literal null as the body.
            Assert.Equal("null", Client.GetStringAsync("api/taskhandlers/id/" + Uri.EscapeDataString(EmailHandler + "X")).Result);
        }
    }

    /// <summary>A handler that never reports progress nor returns within the tests' time limit.</summary>
    public class HangingJob : ITaskHandler
    {
        /// <summary>
        /// Static, so the test can read it without the scheduler's handler instance; only set when
        /// Execute runs to its end.
        /// </summary>
        public static bool Finished;

        public void Initialize(belnetor.GeplanteAufgaben.Task task, IDisposable mandant, System.Data.IDbConnection conn)
        {
        }

        public void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress)
        {
            // Sleeps 30 s without reporting progress or checking the token, far past the 1000 ms
            // limit of its test.
            Thread.Sleep(30000);
            Finished = true;
        }
    }

    /// <summary>A handler whose own code turns the abort into its own exception, as SmtpClient does.</summary>
    public class AbortCatchingJob : ITaskHandler
    {
        public void Initialize(belnetor.GeplanteAufgaben.Task task, IDisposable mandant, System.Data.IDbConnection conn)
        {
        }

        public void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress)
        {
            // The try exists only to catch the abort the watcher raises during the sleep.
            try
            {
                Thread.Sleep(30000);
            }
            catch (ThreadAbortException ex)
            {
                // Replaces the abort with an ordinary exception; the test checks that the run is
                // still reported as a timeout.
                throw new InvalidOperationException("Message could not be sent.", ex);
            }
        }
    }
}
