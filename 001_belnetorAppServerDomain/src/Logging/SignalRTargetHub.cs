/*
 * SignalR hub whose only job is to publish its client set into the shared holder when a client
 * connects, which turns on log broadcasting in SignalRTarget.
 */
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;

namespace belnetor.App.Server.Domain.Logging
{
    [HubName("SignalRTargetHub")]
    public class SignalRTargetHub : Hub<ILoggingHubClient>
    {
        private SignalRHubContextHolder _ctxHolder;

        public SignalRTargetHub(SignalRHubContextHolder contextHolder)
        {
            _ctxHolder = contextHolder;
        }

        public override Task OnConnected()
        {
            var res = base.OnConnected();
            _ctxHolder.LoggingHubClient = Clients;
            _ctxHolder.ClientConnected = true;
            return res;
        }
    }
}
