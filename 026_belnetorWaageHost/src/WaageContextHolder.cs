/*
 * Holds the hub's client proxy so the publisher can push outside hub calls.
 */
using Microsoft.AspNet.SignalR.Hubs;

namespace belnetor.Waage.Host {
    public class WaageContextHolder {
        public IHubCallerConnectionContext<IWaageHubClient> WaageHubClient { get; set; }
    }
}
