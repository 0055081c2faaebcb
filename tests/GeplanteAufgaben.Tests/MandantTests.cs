/*
 * Two scheduler tests about the Mandant a task is handed. A task on mandant1 with MandantModus
 * InstantinateUndCache runs MandantJob, which keeps the Mandant, and the test waits for the OK
 * report before checking its Id and session database. A task on ohnesage, whose OLDatabase does
 * not exist, must produce a MandantInstantinateException naming that connection in FatalFailures
 * within 30 s. MandantJob keeps the Mandant in a static field, so every run overwrites the one
 * before.
 */
using System;
using System.Threading;
using belnetor.GeplanteAufgaben;
using belnetor.GeplanteAufgaben.Extensibility;
using belnetor.Sage100.Integration;
using Xunit;
using static GeplanteAufgaben.Tests.SchedulerFixture;

namespace GeplanteAufgaben.Tests
{
    /// <summary>
    /// Tasks whose MandantModus asks for the ERP company: it comes from the Sage stand-in; when it
    /// cannot be opened the pipeline reports a critical failure to the host (049 exits with 2).
    /// </summary>
    [Collection("Scheduler")]
    public class MandantTests
    {
        [Fact]
        public void A_task_that_needs_the_Mandant_gets_the_one_of_its_connection()
        {
            // The handler is given as "assembly, type name"; prioritaet, mandantModus and
            // triggerType are sent as the enums' numeric values.
            AddTask(new { name = "MitMandant", handler = "GeplanteAufgaben.Tests, " + typeof(MandantJob).FullName, prioritaet = (int)PrioritaetEnum.High,
                mandantModus = (int)MandantModeEnum.InstantinateUndCache, triggerType = (int)TriggerTypeEnum.Minutely, triggerMinute = 60, istAktiv = true });

            // The status is passed as the enum's number in text form, because WaitForReport
            // compares the status as a string.
            WaitForReport("MitMandant", ((int)ExecutionStatusEnum.OK).ToString());
            Assert.Equal((short)1, MandantJob.Mandant.Id);
            Assert.Equal("aufgaben", MandantJob.Mandant.Session.Database);
            // Deleting the task stops it from running again during later tests; the response
            // status is not checked.
            Client.DeleteAsync("api/tasks/" + Conn + "/MitMandant").Wait();
        }

        [Fact]
        public void A_Mandant_that_cannot_be_opened_is_a_critical_failure()
        {
            AddTask(new { name = "OhneSage", handler = "GeplanteAufgaben.Tests, " + typeof(MandantJob).FullName, prioritaet = (int)PrioritaetEnum.High,
                mandantModus = (int)MandantModeEnum.Instantinate, triggerType = (int)TriggerTypeEnum.Minutely, triggerMinute = 60, istAktiv = true,
                deaktivierungAbwaertszaehler = 5 }, ConnOhneSage);

            // Polls every 100 ms for up to 30 s and locks the list, which server threads fill; the
            // test returns on the first matching exception.
            for (var until = DateTime.Now.AddSeconds(30); DateTime.Now < until; Thread.Sleep(100))
                lock (FatalFailures)
                    if (FatalFailures.Exists(e => e is MandantInstantinateException && e.Message.Contains(ConnOhneSage)))
                        return;
            // Reached only when no matching exception appeared within the 30 s.
            throw new Xunit.Sdk.XunitException("no critical failure reported");
        }
    }

    /// <summary>A handler that keeps the Mandant it is handed.</summary>
    public class MandantJob : ITaskHandler
    {
        /// <summary>
        /// Holds the last Mandant handed to any MandantJob.
        /// </summary>
        public static Sagede.OfficeLine.Engine.Mandant Mandant;

        public void Initialize(belnetor.GeplanteAufgaben.Task task, IDisposable mandant, System.Data.IDbConnection conn)
        {
            // The cast throws InvalidCastException if the handed object is not a
            // Sagede.OfficeLine.Engine.Mandant.
            Mandant = (Sagede.OfficeLine.Engine.Mandant)mandant;
        }

        /// <summary>
        /// Execute does nothing, so a run that got its Mandant ends with status OK.
        /// </summary>
        public void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress)
        {
        }
    }
}
