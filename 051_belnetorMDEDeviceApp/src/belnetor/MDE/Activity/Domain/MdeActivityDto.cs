/*
 * Plain data carriers for one device activity message. MdeActivityDto names the device, connection
 * and event type and holds one MdeActivityEventDto. That event carries the machine, session,
 * document and position keys, article data, quantity, message, a parameter dictionary and a list
 * of MdeActivityCharge entries with quantity and optional date.
 */
using System;
using System.Collections.Generic;

namespace belnetor.Mde.Activity.Domain
{
    public class MdeActivityDto
    {
        public string mdeDevice;
        public string connectionName;
        public MdeActivityEventType eventType;

        public MdeActivityEventDto activityEvent;
    }

    public class MdeActivityCharge
    {
        public string charge;
        public decimal menge;
        /// <summary>
        /// The default is zero ticks with UTC kind, the earliest DateTime value, so a new charge
        /// carries that value rather than null.
        /// </summary>
        public DateTime? mhd = new DateTime(0L, DateTimeKind.Utc);
    }

    public class MdeActivityEventDto
    {
        public string mdeMaschineId;
        public int mdeSessionId;
        public long mdeBelId;
        public int mdeBelPosId;

        public int listId;

        private Dictionary<string, object> _params = null;
        private List<MdeActivityCharge> _chargen = null;
        

        public string parametersEncoded;
        public string artikelnummer;
        public int auspraegungId;
        public long versandeinheit;
        public string nveString;
        public Int16 belegJahr;
        public int waageId;

        public decimal menge;
        public string message;

        /// <summary>
        /// The getter never returns null: a missing or null-set dictionary is replaced by a new
        /// empty one on the next read, and chargen does the same for its list.
        /// </summary>
        public Dictionary<string,object> parameters
        {
            get
            {
                if(_params == null)
                {
                    _params = new Dictionary<string, object>();
                }
                return _params;
            }
            set
            {
                this._params = value;
            }
        }

        public List<MdeActivityCharge> chargen
        {
            get
            {
                if (_chargen == null)
                {
                    _chargen = new List<MdeActivityCharge>();
                }
                return _chargen;
            }
            set
            {
                _chargen = value;
            }
        }
    }
}
