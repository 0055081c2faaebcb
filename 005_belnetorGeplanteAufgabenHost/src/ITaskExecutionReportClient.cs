/*
 * Declares the method that hub broadcasts call on each connected client to deliver execution
 * reports.
 */
namespace belnetor.GeplanteAufgaben.Host
{
    public interface ITaskExecutionReportClient
    {
        void ExecutionReport(TaskExecutionReportDto report);
    }
}
