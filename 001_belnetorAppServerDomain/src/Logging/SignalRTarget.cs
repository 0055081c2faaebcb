/*
 * NLog target that renders each event and broadcasts it to all clients connected to the logging
 * hub. It does nothing until the container exists and a client has connected.
 */
using belnetor.App.Server.Domain.Configuration;
using Autofac;
using Microsoft.AspNet.SignalR.Hubs;
using NLog;
using NLog.Targets;

namespace belnetor.App.Server.Domain.Logging
{
    [Target("SignalRTarget")]
    public class SignalRTarget : TargetWithLayout
    {
        private static SignalRHubContextHolder _signalRContext;

        protected override void Write(LogEventInfo logEvent)
        {
            var message = Layout.Render(logEvent);

            // Resolved lazily because logging can start before the container is built, and each
            // write retries while the holder is still null.
            if (_signalRContext == null)
                _signalRContext = GlobalConfig.DependancyContainer?.Resolve<SignalRHubContextHolder>();

            //No container and no context, nothing else to do
            if (_signalRContext == null)
                return;

            //No connected client, nothing left to do
            if (!_signalRContext.ClientConnected)
                return;

            logEvent.MessageFormatter = null;
            
            _signalRContext.LoggingHubClient.All.BroadcastEvent(logEvent, message);
        }
    }
}
