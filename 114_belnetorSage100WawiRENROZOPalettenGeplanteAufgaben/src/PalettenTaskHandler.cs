/*
 * Bridges the scheduler to pallet jobs. Each concrete handler, registered through its attribute,
 * only picks its job class. The shared Execute casts the stored company to Mandant, creates the
 * job, and runs Prepare then Execute, reporting progress as step 0 of 1 before and 1 of 1 after.
 */
using System;
using System.Threading;
using belnetor.GeplanteAufgaben;
using belnetor.GeplanteAufgaben.Extensibility;
using belnetor.Sage100.Integration;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Paletten.GeplanteAufgaben
{
    /// <summary>
    /// Runs a pallet job of the scheduled task's company: Prepare, then Execute.
    /// </summary>
    public abstract class PalettenTaskHandler : TaskHandlerWithDBLoggerBase
    {
        /// <summary>
        /// Called once per run with the task's company; every override returns a new job.
        /// </summary>
        protected abstract PrepareExecuteProcessBase CreateJob(Mandant man);

        public override void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress)
        {
            // _man and _task come from the base class; the cast throws if _man is not a Mandant.
            var job = CreateJob((Mandant)_man);
            // The job's class name serves as the progress text.
            progress.Report(new TaskExecutionProgressReport(_task, job.GetType().Name, steps: 1, step: 0));
            job.Prepare();
            job.Execute();
            // Reached only when both job steps return; an exception from the job skips this
            // report.
            progress.Report(new TaskExecutionProgressReport(_task, job.GetType().Name, steps: 1, step: 1));
        }
    }

    [TaskHandlerArtibute(true, "PalettenApplikatorImport", "Paletten vom Applikator importieren")]
    public class ApplicatorTaskHandler : PalettenTaskHandler
    {
        protected override PrepareExecuteProcessBase CreateJob(Mandant man) => new Jobs.ApplicatorJob(man);
    }

    [TaskHandlerArtibute(true, "PalettenVerarbeitenFM", "Gescannte Paletten fertigmelden")]
    public class VerarbeitenFmTaskHandler : PalettenTaskHandler
    {
        protected override PrepareExecuteProcessBase CreateJob(Mandant man) => new Jobs.VerarbeitenJobPpsFM(man);
    }

    [TaskHandlerArtibute(true, "PalettenVerarbeitenGesFM", "Gescannte Paletten gesamt fertigmelden")]
    public class VerarbeitenGesFmTaskHandler : PalettenTaskHandler
    {
        protected override PrepareExecuteProcessBase CreateJob(Mandant man) => new Jobs.VerarbeitenJobPpsGesFm(man);
    }
}
