/*
 * Carries a hub subscription request naming the connection and scale; the interface declares the
 * single callback pushed to subscribed clients.
 */
namespace belnetor.Waage.Host {
    public class WaageSubscriptionRequestDto {
        public string connectionName;
        public int waageId;
        public string machineId;
    }
}

////////////////////
// WaageHubClient
///////////////////

namespace belnetor.Waage.Host {
    public interface IWaageHubClient {
        void NewWaageState(WaageStateDto execution);
    }
}
