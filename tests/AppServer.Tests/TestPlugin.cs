using System;
using Autofac;
using belnetor.App.Server.Extensions;

namespace AppServer.Tests
{
    /// <summary>
    /// A plug-in as 005/009/026 are: the host finds this assembly by its name (*.Host.dll) and runs
    /// the bootstrapper, which registers a critical-failure reporter.
    /// </summary>
    public class TestBootstrapper : IBootstrapper
    {
        public void Build(ContainerBuilder builder)
        {
            builder.RegisterInstance(TestFailureReporter.Instance).As<ICriticalFailureReporter>();
        }
    }

    public class TestFailureReporter : ICriticalFailureReporter
    {
        public static readonly TestFailureReporter Instance = new TestFailureReporter();

        private Action<Exception> _handlers;

        /// <summary>
        /// With APPSERVER_TEST_FATAL=1 in the environment, a failure is reported as soon as the
        /// host subscribes (used when 049 itself loads this plug-in).
        /// </summary>
        public event Action<Exception> CriticalException
        {
            add
            {
                _handlers += value;
                if (Environment.GetEnvironmentVariable("APPSERVER_TEST_FATAL") == "1")
                    value(new InvalidOperationException("test plug-in failure"));
            }
            remove { _handlers -= value; }
        }

        public void Report(Exception e)
        {
            _handlers?.Invoke(e);
        }
    }
}
