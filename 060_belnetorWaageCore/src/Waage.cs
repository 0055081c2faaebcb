using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace belnetor.Waage.Core
{
    /// <summary>Kind of a scale's answer.</summary>
    public enum MessageType
    {
        OK = 0,
        Error = 1
    }

    /// <summary>Weights of one reading.</summary>
    public class GewichtLesenReply
    {
        public decimal Bruttogewicht { get; set; }
        public decimal Nettogewicht { get; set; }
        public decimal Taragewicht { get; set; }
        public decimal ReferenzGewicht { get; set; }
        public int Anzahl { get; set; }
    }

    public class WaageReply
    {
        public MessageType MessageType { get; set; }
        public string Message { get; set; }
        public GewichtLesenReply GewichtLesenReply { get; set; }
    }

    public class WaageNotificationEventArgs : EventArgs
    {
        public WaageNotificationEventArgs(WaageReply reply) { WaageReply = reply; }
        public WaageReply WaageReply { get; private set; }
    }

    public static class WaageProviderFactory
    {
        /// <summary>
        /// The scale <paramref name="waageId"/> of the client from abaWaage; null if there is no such
        /// scale. The connection must be open; it is used only here.
        /// </summary>
        public static Waage GetWaage(string user, IDbConnection connection, int manId, int waageId)
        {
            using (IDbCommand cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT WaageId, IPAdresse, Port, Decimalstellen, Masseneinheit, MaxGewicht FROM abaWaage WHERE Mandant = @ManId AND WaageId = @WaageId";
                AddParameter(cmd, "@ManId", manId);
                AddParameter(cmd, "@WaageId", waageId);
                using (IDataReader r = cmd.ExecuteReader())
                {
                    if (!r.Read()) return null;
                    return new Waage(user, Convert.ToInt32(r["WaageId"]), Convert.ToString(r["IPAdresse"]), Convert.ToInt32(r["Port"]))
                    {
                        Decimalstellen = Convert.ToInt32(r["Decimalstellen"]),
                        Masseneinheit = Convert.ToString(r["Masseneinheit"]),
                        MaxGewicht = Convert.ToDecimal(r["MaxGewicht"])
                    };
                }
            }
        }

        static void AddParameter(IDbCommand cmd, string name, object value)
        {
            IDbDataParameter p = cmd.CreateParameter();
            p.ParameterName = name;
            p.Value = value;
            cmd.Parameters.Add(p);
        }
    }

    /// <summary>
    /// A scale on the network. Protocol (one line per request and per answer, ASCII, invariant
    /// numbers): requests "TARA t", "WIEGEN f", "ZAEHLEN ref f", "REFERENZ n ref f", "ZUWIEGEN f t"
    /// (t a weight, f 1 = tare first),
    /// "STATUS"; answer "OK brutto netto tara referenzgewicht anzahl" or "ERROR message".
    /// </summary>
    public class Waage
    {
        private readonly string _user;
        private readonly string _host;
        private readonly int _port;
        private Timer _statusTimer;

        public Waage(string user, int waageId, string host, int port)
        {
            _user = user;
            WaageId = waageId;
            _host = host;
            _port = port;
        }

        public int WaageId { get; private set; }
        public int Decimalstellen { get; set; }
        public string Masseneinheit { get; set; }
        public decimal MaxGewicht { get; set; }

        public event EventHandler<WaageNotificationEventArgs> NotificationRecieved;

        public WaageReply Tara(decimal tara)
        {
            return Send("TARA " + Num(tara));
        }

        /// <summary>Reads the weight; with <paramref name="tara"/> the scale tares first.</summary>
        public WaageReply Wiegen(bool tara, int protokolId, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            return Send("WIEGEN " + Flag(tara));
        }

        /// <summary>Counts pieces by <paramref name="referenzGewicht"/> (weight of one piece, text in the user's culture).</summary>
        public WaageReply Zaehlen(string referenzGewicht, bool tara, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            return Send("ZAEHLEN " + Num(ParseNumber(referenzGewicht)) + " " + Flag(tara));
        }

        /// <summary>Sets the reference: <paramref name="referenzAnzahl"/> pieces weigh <paramref name="referenzGewicht"/>.</summary>
        public WaageReply ReferenzAnzahl(decimal referenzAnzahl, string referenzGewicht, bool tara)
        {
            return Send("REFERENZ " + Num(referenzAnzahl) + " " + Num(ParseNumber(referenzGewicht)) + " " + Flag(tara));
        }

        public WaageReply Zuwiegen(bool tara, decimal taraWert, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            return Send("ZUWIEGEN " + Flag(tara) + " " + Num(taraWert));
        }

        /// <summary>Reads the scale every <paramref name="intervalMs"/> ms and raises NotificationRecieved.</summary>
        public void ShowStatus(int intervalMs)
        {
            StopNotifyStatus();
            _statusTimer = new Timer(delegate
            {
                EventHandler<WaageNotificationEventArgs> h = NotificationRecieved;
                if (h != null) h(this, new WaageNotificationEventArgs(Send("STATUS")));
            }, null, 0, intervalMs);
        }

        public void StopNotifyStatus()
        {
            if (_statusTimer != null) _statusTimer.Dispose();
            _statusTimer = null;
        }

        static string Num(decimal d) { return d.ToString(CultureInfo.InvariantCulture); }

        static string Flag(bool b) { return b ? "1" : "0"; }

        static decimal ParseNumber(string s)
        {
            decimal d;
            if (string.IsNullOrEmpty(s)) return 0;
            return decimal.TryParse(s, NumberStyles.Number, CultureInfo.CurrentCulture, out d) ? d : decimal.Parse(s, CultureInfo.InvariantCulture);
        }

        private WaageReply Send(string request)
        {
            try
            {
                using (TcpClient client = new TcpClient(_host, _port))
                using (NetworkStream s = client.GetStream())
                {
                    s.ReadTimeout = 10000;
                    StreamWriter w = new StreamWriter(s, Encoding.ASCII) { NewLine = "\n" };
                    w.WriteLine(request);
                    w.Flush();
                    return Parse(new StreamReader(s, Encoding.ASCII).ReadLine());
                }
            }
            catch (Exception ex)
            {
                return new WaageReply { MessageType = MessageType.Error, Message = ex.Message };
            }
        }

        internal static WaageReply Parse(string line)
        {
            if (line == null) return new WaageReply { MessageType = MessageType.Error, Message = "no answer" };
            if (!line.StartsWith("OK", StringComparison.Ordinal))
                return new WaageReply { MessageType = MessageType.Error, Message = line.StartsWith("ERROR ", StringComparison.Ordinal) ? line.Substring(6) : line };
            string[] f = line.Split(' ');
            Func<int, decimal> d = i => decimal.Parse(f[i], CultureInfo.InvariantCulture);
            return new WaageReply
            {
                MessageType = MessageType.OK,
                Message = string.Empty,
                GewichtLesenReply = new GewichtLesenReply
                {
                    Bruttogewicht = d(1), Nettogewicht = d(2), Taragewicht = d(3), ReferenzGewicht = d(4),
                    Anzahl = int.Parse(f[5], CultureInfo.InvariantCulture)
                }
            };
        }
    }
}
