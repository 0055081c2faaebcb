/*
 * A SignalR hub through which clients follow one device's activity. Subscribing adds the
 * connection to a group named after the device, stores the hub's client set in the shared holder,
 * and re-publishes that device's last activity so the newcomer sees the current state at once.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;

namespace belnetor.Mde.Host
{
  [HubName("MdeActivityHub")]
  public class MdeActivityHub : Hub<IMdeActivityClient>
  {
    public const string SubscribeMdeActivityStream = "SubscribeMdeActivityStream";
    public const string UnsubscribeMdeActivityStream = "UnsubscribeMdeActivityStream";

    private MdeActivityContextHolder _contextHolder;                      
    private MdeActivityPublisher _publisher;
 
    public MdeActivityHub(MdeActivityContextHolder contextHolder, MdeActivityPublisher publisher)
    {
      _contextHolder = contextHolder;
      _publisher = publisher;
    }

    [HubMethodName(SubscribeMdeActivityStream)]
    public async Task Subscribe(string mdeDevice) 
    {
      await Groups.Add(Context.ConnectionId, mdeDevice);
      // The publisher drops every event until this is set, so nothing is pushed before the first
      // subscription.
      _contextHolder.MdeActivityHubClient = Clients;                             
      // Sent to the whole device group, so existing subscribers receive it again; a device with no
      // history gets a noActivitySinceStart event.
      _publisher.Publish(_publisher.LastActivity(mdeDevice));
    }

    [HubMethodName(UnsubscribeMdeActivityStream)]
    public async Task Unsubscribe(string mdeDevice)
    {
      await Groups.Remove(Context.ConnectionId, mdeDevice);
    }

    public override Task OnDisconnected(bool StopCall)
    {
      return base.OnDisconnected(StopCall);
    }
  }
}
