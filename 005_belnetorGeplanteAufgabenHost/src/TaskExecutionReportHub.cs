/*
 * SignalR hub whose connections hand the hub's client proxy to the shared publisher. Until a
 * client connects, the publisher has no proxy and sends nothing.
 */
using Microsoft.AspNet.SignalR;

namespace belnetor.GeplanteAufgaben.Host
{
    public class TaskExecutionReportHub : Hub<ITaskExecutionReportClient>
    {
        public TaskExecutionReportHub(TaskExecutionReportPublisher publisher)
        {
            _publisher = publisher;
        }

        public override System.Threading.Tasks.Task OnConnected()
        {
            var ret = base.OnConnected();

            // Each new connection overwrites the same reference; broadcasts go to all clients
            // either way.
            _publisher.TaskExecutionReportClient = Clients;

            return ret;
        }

        TaskExecutionReportPublisher _publisher;
    }
}
