/*
 * Tracks which hub client watches which scale and keeps one live scale object per scale key,
 * shared by all of that scale's clients. Keys have the form connName:manId:waageId, e.g.
 * "main:1:4", and double as SignalR group names. A scale is loaded and its notifications wired on
 * the first attach and stopped on the last detach. Each notification is converted to a
 * WaageStateDto and sent to the key's group through the shared hub context, and all map access is
 * guarded by one lock.
 */
using belnetor.Shared.Data;
using belnetor.Waage.Core;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace belnetor.Waage.Host {
    public class WaageStatusPublisher {
        WaageContextHolder _contextHolder;
        /// <summary>
        /// Maps a client connection id to a scale key; each client watches at most one scale.
        /// </summary>
        Dictionary<string, string> _waageClients;
        Dictionary<string, Waage.Core.Waage> _waagen;
        readonly object _lock = new object();
        public WaageStatusPublisher(WaageContextHolder contextHolder) {
            _contextHolder = contextHolder;
            _waageClients = new Dictionary<string, string>();
            _waagen = new Dictionary<string, Waage.Core.Waage>();
        }

        public void AttachClient(string clientId, string connName, short manId, int waageId) {
            lock (_lock) {
            var waageKey = $"{connName}:{manId}:{waageId}";

            // falls der client schon registriert ist aber auf einer anderen Waage,
            // so muss der alte Waageclient abgemeldet werden
            if (_waageClients.ContainsKey(clientId)) {
                string prev_waageKey = _waageClients[clientId];
                // Re-subscribing to the same scale does nothing, which also keeps the Add below
                // from throwing on a duplicate key.
                if (prev_waageKey == waageKey)
                    return;
                // DeleteClient takes the same lock again, which a C# lock allows on the same
                // thread.
                DeleteClient(clientId);
            }

            //neuer client, waageId muss angemeldet werden, falls neue waageId:
            if (!_waagen.ContainsKey(waageKey)) {
                var waage = WaageData.GetWaage(connName, waageId);
                // The handler captures waageKey, so every reply from this scale goes to that key's
                // group.
                waage.NotificationRecieved += (s, e) => {
                    publish(waageKey, waage, e.WaageReply);
                };
                waage.ShowStatus(500);
                _waagen.Add(waageKey, waage);
            }

            _waageClients.Add(clientId, waageKey);
            }
        }

        public void DeleteClient(string clientId) {
            lock (_lock) {
            if (!_waageClients.ContainsKey(clientId))
                return;

            string waageKey = _waageClients[clientId];

            // Counted before removal, so a count of 1 means this client is the scale's last
            // watcher.
            var count = _waageClients.Values.Where(wKey => wKey == waageKey).Count();

            // falls einzige verbindung, wird waage requests abschliessen und waage löschen
            if (count == 1)
                RemoveWaage(waageKey);

            _waageClients.Remove(clientId);
            }
        }

        public string GetClientGroup(string clientId) {
            lock (_lock) {
            if (!_waageClients.ContainsKey(clientId))
                return "";

            return _waageClients[clientId];
            }
        }

        /// <summary>
        /// Called only from DeleteClient while the lock is held.
        /// </summary>
        private void RemoveWaage(string key) {
            var waage = _waagen[key];
            waage.StopNotifyStatus();
            waage = null;
            _waagen.Remove(key);
        }

        WaageStateDto convertReply2Dto(Waage.Core.Waage waage, WaageReply reply) {
            WaageStateDto dto = new WaageStateDto {
                message = reply.Message
            };

            // Weights are filled only for non-error replies; an error reply carries just the
            // message, with error set.
            if (reply.MessageType != Core.MessageType.ERROR) {
                dto.error = false;
                dto.readweightReply = new WeightReplyDto {
                    bruttoWeight = reply.GewichtLesenReply.Bruttogewicht,
                    nettoWeight = reply.GewichtLesenReply.Nettogewicht,
                    taraWeight = reply.GewichtLesenReply.Taragewicht,
                    unitWeight = reply.GewichtLesenReply.ReferenzGewicht,
                    anzahl = reply.GewichtLesenReply.Anzahl,
                    waageId = waage.WaageId
                };
            }
            else {
                dto.error = true;
            }

            return dto;
        }

        void publish(string groupName, Waage.Core.Waage waage, WaageReply waageReply) {
            Debug.WriteLine("publish waage status group '{0}'", groupName);

            var dto = convertReply2Dto(waage, waageReply);

            //send to group. goup get NewWaageState
            _contextHolder.WaageHubClient.Group(groupName).NewWaageState(dto);

        }
    }
}
