/*
 * Declares a callback that receives an NLog event together with its rendered message text.
 */
using NLog;

namespace belnetor.App.Server.Domain.Logging
{
    public interface ILoggingHubClient 
    {
        void BroadcastEvent(LogEventInfo logEvent, string rendererMessage);
    }
}
