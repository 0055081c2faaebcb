/*
 * Carries one row for abaGeplanteAufgabenLog, filled by TaskExecutionLogger and written through
 * Dapper parameters.
 */
using System;

namespace belnetor.GeplanteAufgaben
{
    public class TaskProtocolItem
    {
        public string TaskName { get; set; }
        public int Level { get; set; }
        public DateTime LogTime { get; set; }
        public string Message { get; set; }
        public short Mandant { get; set; }
    }
}
