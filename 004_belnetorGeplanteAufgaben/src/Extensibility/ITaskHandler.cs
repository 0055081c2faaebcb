/*
 * Contract every scheduled job implements: Initialize hands over the task, mandant and connection
 * that Execute then works with, honoring cancellation and reporting progress.
 */
using System;
using System.Data;
using System.Threading;

namespace belnetor.GeplanteAufgaben.Extensibility {
	public interface ITaskHandler {
		void Initialize(Task task, IDisposable mandant, IDbConnection conn);

		void Execute(CancellationToken token, IProgress<TaskExecutionProgressReport> progress);
	}
}
