/*
 * Registers the report publisher as one shared Autofac instance and exposes the task manager
 * singleton as the critical-failure reporter.
 */
using belnetor.App.Server.Extensions;
using Autofac;

namespace belnetor.GeplanteAufgaben.Host
{
    public class Bootstrapper : IBootstrapper
    {
        public void Build(ContainerBuilder builder)
        {
            builder.RegisterType<TaskExecutionReportPublisher>().SingleInstance();
            builder.RegisterInstance(TaskManager.Instance).As<ICriticalFailureReporter>();
        }
    }
}
