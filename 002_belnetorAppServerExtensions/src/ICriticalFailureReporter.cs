/*
 * Exposes an event that carries the exception for each critical failure an implementation reports.
 */
using System;
using Autofac;

namespace belnetor.App.Server.Extensions
{
    public interface ICriticalFailureReporter
    {
        event Action<Exception> CriticalException;
    }
}
