/*
 * Singleton state through which the logging hub tells the log target whether to broadcast and to
 * whom.
 */
using Microsoft.AspNet.SignalR.Hubs;

namespace belnetor.App.Server.Domain.Logging
{
    public class SignalRHubContextHolder
    {
        public bool ClientConnected { get; set; }

        public IHubCallerConnectionContext<ILoggingHubClient> LoggingHubClient { get; set; }
    }
}
