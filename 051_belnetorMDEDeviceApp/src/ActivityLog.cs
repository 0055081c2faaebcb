/*
 * Records device activity events and sends each one on its own background thread, so the caller
 * never waits for the send. Two static fields set by SetIP and SetKonfigurator hold the shared
 * configuration. Every event method first checks that a service IP is set and that the
 * configuration is online, and returns silently if not. It then fills an MdeActivityEventDto with
 * the ids from the receipt, position or machine and hands it to Write together with its event
 * type.
 */
using System;

namespace belnetor.MDE.Device.App {
    internal class ActivityLog {
        /// <summary>
        /// Function to set IP
        /// </summary>
        /// <param name="ip"></param>
        public static void SetIP(String ip) {
            // A null or empty value makes every event method return without logging, so logging
            // stays off until this is called with a real address.
            _serviceIP = ip;
        }
        /// <summary>
        /// Function to set Konfigurator
        /// </summary>
        /// <param name="k"></param>
        public static void SetKonfigurator(Konfigurator k) {
            // Must be called before any event method runs with a non-empty IP, because each method
            // reads _konfigurator.Settings.Online and would throw on a null configuration.
            _konfigurator = k;
        }

        /// <summary>
        /// Logs opening the receipt list for one receipt type; there is no receipt or position yet,
        /// so both ids are sent as 0.
        /// </summary>
        public static void SollBelegeForm(String mdeBelegkennzeichen) {
            // The same two guards open every event method; Write itself does not check them, so
            // calling Write directly skips them.
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.sollBelegList;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto = null;
            dto = new Mde.Activity.Domain.MdeActivityEventDto();
            dto.mdeBelId = 0;
            dto.mdeBelPosId = 0;
            dto.mdeMaschineId = _konfigurator.MachineID;
            // The receipt type travels only in the parameters collection, under the key
            // mdeBelegkennzeichen, not in a dedicated field.
            dto.parameters.Add("mdeBelegkennzeichen", mdeBelegkennzeichen);
            Write(t, dto);
        }
        /// <summary>
        /// Function to SollBeleg
        /// </summary>
        /// <param name="beleg"></param>
        public static void SollBeleg(Beleg beleg) {
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.sollBeleg;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto= null;
            // Session, receipt and machine ids come from the receipt itself, not from the
            // configuration. The position id is 0 because the event covers the whole receipt.
            dto = new Mde.Activity.Domain.MdeActivityEventDto() {
                mdeSessionId = beleg.SessionID,
                mdeBelId = beleg.MdeBelID,
                mdeBelPosId = 0,
                mdeMaschineId = beleg.MachineID
            };
            Write(t, dto);
        }
        /// <summary>
        /// SollBelegDone
        /// </summary>
        /// <param name="beleg"></param>
        public static void SollBelegDone(Beleg beleg) {
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.sollBelegDone;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto= null;
            dto = new Mde.Activity.Domain.MdeActivityEventDto() {
                mdeSessionId = beleg.SessionID,
                mdeBelId = beleg.MdeBelID,
                mdeBelPosId = 0,
                mdeMaschineId = beleg.MachineID
            };
            Write(t, dto);
        }

        /// <summary>
        /// Function to SollPosition
        /// </summary>
        /// <param name="beleg"></param>
        /// <param name="sollPos"></param>
        /// <param name="istPos"></param>
        /// <param name="restMenge"></param>
        public static void SollPosition(Beleg beleg, BelegPosition sollPos, BelegPosition istPos, decimal restMenge) {
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.sollPosition;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto = null; 
            {
                dto = new Mde.Activity.Domain.MdeActivityEventDto();
                dto.mdeSessionId = beleg.SessionID;
                dto.mdeBelId = beleg.MdeBelID;
                dto.mdeBelPosId = sollPos.MdeBelPosID;
                dto.mdeMaschineId = beleg.MachineID;
                // menge carries the remaining quantity passed in by the caller, not a quantity
                // read from either position.
                dto.menge = restMenge;
                dto.artikelnummer = sollPos.Artikelnummer;
                // Shipping-unit fields are filled only when there is an actual position with a
                // pallet; otherwise they keep the DTO's defaults. nveString is the string form of
                // the same Versandeinheit value.
                if (istPos != null && istPos.Palette != null) {
                    dto.versandeinheit = istPos.Palette.Versandeinheit;
                    dto.nveString = istPos.Palette.Versandeinheit.ToString();
                    dto.belegJahr = istPos.Palette.BelegJahr;
                }
                // Batch data is taken from the actual position whenever one exists, even without a
                // pallet.
                if (istPos != null) {
                    dto.chargen = istPos.ActivityChargenListe;
                }
            };
            Write(t, dto);
        }

        /// <summary>
        /// Function to SollBelegDelete
        /// </summary>
        /// <param name="beleg"></param>
        public static void SollBelegDelete(Beleg beleg) {
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.sollBelegDelete;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto= null; 
            {
                // Delete events carry only the receipt and machine ids; no session id is set.
                dto = new Mde.Activity.Domain.MdeActivityEventDto();
                dto.mdeBelId = beleg.MdeBelID;
                dto.mdeMaschineId = beleg.MachineID;
            };
            Write(t, dto);
        }

        /// <summary>
        /// Function to SollBelegPositionDelete
        /// </summary>
        /// <param name="beleg"></param>
        /// <param name="pos"></param>
        public static void SollBelegPositionDelete(Beleg beleg, BelegPosition pos) {
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.sollBelegPositionDelete;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto= null; 
            {
                dto = new Mde.Activity.Domain.MdeActivityEventDto();
                dto.mdeBelId = beleg.MdeBelID;
                dto.mdeBelPosId = pos.MdeBelPosID;
                dto.mdeMaschineId = beleg.MachineID;
            };
            Write(t, dto);
        }

        public static void Message(String message) {
            if (String.IsNullOrEmpty(_serviceIP)) {
                return;
            }
            if (!_konfigurator.Settings.Online) {
                return;
            }
            var t = belnetor.Mde.Activity.Domain.MdeActivityEventType.message;
            belnetor.Mde.Activity.Domain.MdeActivityEventDto dto= null; 
            // A free-text message carries no session, receipt or machine id, only the text.
            dto = new Mde.Activity.Domain.MdeActivityEventDto();
            dto.message = message;
            Write(t, dto);
        }

        /// <summary>
        /// Fire-and-forget: the caller returns at once, and events sent close together have no
        /// guaranteed order. Exceptions in the sending thread never reach the caller.
        /// </summary>
        public static void Write(belnetor.Mde.Activity.Domain.MdeActivityEventType t, belnetor.Mde.Activity.Domain.MdeActivityEventDto dto) {
            // Each event gets a new wrapper holding the configuration and IP as they are right
            // now, so a later SetIP does not affect threads already started.
            var th = new ActivityLogWraper(_konfigurator, _serviceIP);
            th.Init(t, dto);
            var ts = new System.Threading.ThreadStart(th.Write);
            // A new thread per event, with no pooling and no join.
            var tr = new System.Threading.Thread(ts);
            tr.Start();
        }

        /// <summary>
        /// Shared by all callers. Starting empty keeps logging off until SetIP is called.
        /// </summary>
        private static String _serviceIP = String.Empty;
        private static Konfigurator _konfigurator = null;
    }
}
