/*
 * Keeps the hub's client set so code outside a hub call can push messages.
 */
using Microsoft.AspNet.SignalR.Hubs;

namespace belnetor.Mde.Host
{
  public class MdeActivityContextHolder
  {
    public IHubCallerConnectionContext<IMdeActivityClient> MdeActivityHubClient { get; set; }
  }
}
