/*
 * Carries one task execution report to hub clients: the connection and task names, a message, step
 * progress, the status and the last execution time.
 */
using System;

namespace belnetor.GeplanteAufgaben.Host
{
    public class TaskExecutionReportDto
    {
        public string connectionName { get; set; }
        public string taskName { get; set; }
        public string message { get; set; }
        public int step { get; set; }
        public int steps { get; set; }
        public ExecutionStatusEnum status { get; set; }
        public DateTime letzteAusfuerung { get; set; }
    }
}
