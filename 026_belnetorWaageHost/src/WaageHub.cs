/*
 * Lets SignalR clients subscribe a connection to one scale's live status stream and unsubscribe
 * again. Each subscription joins a group named connection:mandant:scale, the same key the
 * publisher uses when it broadcasts. The publisher records the client and starts the scale when
 * first needed, and disconnects run the unsubscribe path.
 */
using belnetor.Shared.Data;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using System.Threading.Tasks;

namespace belnetor.Waage.Host {
    [HubName("WaageHub")]
    public class WaageHub : Hub<IWaageHubClient> {
        private const string SubscribeWaageStreamMethod = "SubscribeWaageStream";
        private const string UnsubscribeWaageStreamMethod = "UnsubscribeWaageStream";

        WaageContextHolder _contextHolder;
        WaageStatusPublisher _publisher;

        public WaageHub(WaageContextHolder contextHolder, WaageStatusPublisher publisher) {
            _contextHolder = contextHolder;
            _publisher = publisher;
        }

        [HubMethodName("SubscribeWaageStream")]
        public async Task SubscribeWaageStream(WaageSubscriptionRequestDto request) {
            var conn = ConnectionsManager.Instance.GetDataConnection(request.connectionName);
            var groupName = $"{conn.Name}:{conn.ManId}:{request.waageId}";

            // Stored before AttachClient so the publisher has a client proxy when the newly
            // started scale raises its first notification.
            _contextHolder.WaageHubClient = Clients;
            // Leaves the previously subscribed group first; without this, a client switching
            // scales would keep getting the old stream.
            await Groups.Remove(Context.ConnectionId, _publisher.GetClientGroup(Context.ConnectionId));
            _publisher.AttachClient(Context.ConnectionId, conn.Name, conn.ManId, request.waageId);
            await Groups.Add(Context.ConnectionId, groupName);

        }

        [HubMethodName("UnsubscribeWaageStream")]
        public void UnsubscribeWaageStream() {
            var groupName = _publisher.GetClientGroup(Context.ConnectionId);
            Groups.Remove(Context.ConnectionId, groupName);
            _publisher.DeleteClient(Context.ConnectionId);
        }


        /// <summary>
        /// Dropped connections release their subscription, which stops the scale when no other
        /// client is watching it.
        /// </summary>
        public override Task OnDisconnected(bool StopCall) {
            UnsubscribeWaageStream();

            return base.OnDisconnected(StopCall);
        }
    }

    public class WaageStateDto {
        public WeightReplyDto readweightReply;
        public bool error;
        public string message;
    }

    public class WeightReplyDto {
        public decimal bruttoWeight;
        public decimal nettoWeight;
        public decimal taraWeight;
        public decimal unitWeight;
        public decimal anzahl;
        public int waageId;
    }
}
