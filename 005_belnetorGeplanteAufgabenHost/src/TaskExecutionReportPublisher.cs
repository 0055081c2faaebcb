/*
 * Turns task manager events into TaskExecutionReportDto messages and broadcasts them to every
 * connected SignalR client. The constructor subscribes to the completion, progress and queue
 * events of the TaskManager singleton. Because the publisher is registered as a single instance,
 * these handlers are attached once per container. Each handler silently drops its report while no
 * hub connection has supplied the client proxy.
 */
using belnetor.GeplanteAufgaben.Extensibility;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;

namespace belnetor.GeplanteAufgaben.Host
{
    public class TaskExecutionReportPublisher
    {
        /// <summary>
        /// Set by the hub on each connection and null until the first one.
        /// </summary>
        public IHubCallerConnectionContext<ITaskExecutionReportClient> TaskExecutionReportClient { get; set; }

        public TaskExecutionReportPublisher()
        {
            TaskManager.Instance.TaskExecutionComplete += (h) => ProcessingComplete(h);
            TaskManager.Instance.TaskExecutionProgress += (h) => ReportProgress(h);
            TaskManager.Instance.TaskExecutionInQueue += (h) => ReportProgressInQueue(h);
        }

        /// <summary>
        /// Reports a queued task with status InQueue and zero steps, using the task memo as the
        /// message.
        /// </summary>
        private void ReportProgressInQueue(Task task)
        {
            if (TaskExecutionReportClient == null)
                return;

            TaskExecutionReportDto dto = new TaskExecutionReportDto
            {
                connectionName = task.ConnectionName,
                taskName = task.Name,
                message = task.Memo,
                step = 0,
                steps = 0,
                status = ExecutionStatusEnum.InQueue,
                letzteAusfuerung = task.LetzteAusfuerung.GetValueOrDefault()
            };

            TaskExecutionReportClient.All.ExecutionReport(dto);
        }

        /// <summary>
        /// Forwards the task's own status after completion with zero step counts; a missing last
        /// execution time becomes DateTime.MinValue.
        /// </summary>
        public void ProcessingComplete(Task task)
        {
            if (TaskExecutionReportClient == null)
                return;

            TaskExecutionReportDto dto = new TaskExecutionReportDto
            {
                connectionName = task.ConnectionName,
                taskName = task.Name,
                message = task.Memo,
                step = 0,
                steps = 0,
                status = task.Status,
                letzteAusfuerung = task.LetzteAusfuerung.GetValueOrDefault()
            };

            TaskExecutionReportClient.All.ExecutionReport(dto);
        }

        /// <summary>
        /// Sends running progress, for example step 3 of 10 with the report's message;
        /// letzteAusfuerung is never set here, so it keeps DateTime's default value.
        /// </summary>
        public void ReportProgress(TaskExecutionProgressReport report)
        {
            if (TaskExecutionReportClient == null)
                return;

            TaskExecutionReportDto dto = new TaskExecutionReportDto
            {
                connectionName = report.Task.ConnectionName,
                taskName = report.Task.Name,
                message = report.Message,
                step = report.Step,
                steps = report.Steps,
                status = ExecutionStatusEnum.Running
            };

            TaskExecutionReportClient.All.ExecutionReport(dto);
        }
    }
}
