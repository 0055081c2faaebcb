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
        Error = 1,
        ERROR = Error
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
        /// scale. A closed connection is opened for the read and closed again; the scale keeps it
        /// to write its weighings to abaWaageProtokoll.
        /// </summary>
        public static Waage GetWaage(string user, IDbConnection connection, int manId, int waageId)
        {
            bool opened = connection.State != ConnectionState.Open;
            if (opened) connection.Open();
            try
            {
                return Read(user, connection, manId, waageId);
            }
            finally
            {
                if (opened) connection.Close();
            }
        }

        static Waage Read(string user, IDbConnection connection, int manId, int waageId)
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
                        Connection = connection,
                        Decimalstellen = Convert.ToInt16(r["Decimalstellen"]),
                        Masseneinheit = Convert.ToString(r["Masseneinheit"]),
                        MaxGewicht = Convert.ToDecimal(r["MaxGewicht"])
                    };
                }
            }
        }

        internal static void AddParameter(IDbCommand cmd, string name, object value)
        {
            IDbDataParameter p = cmd.CreateParameter();
            p.ParameterName = name;
            p.Value = value;
            cmd.Parameters.Add(p);
        }
    }

    /// <summary>
    /// A scale on the network. Protocol (one line per request and per answer over one TCP connection,
    /// UTF-8, invariant numbers): requests "TARA t" (set the tare, 0 clears it), "WIEGEN f" (read;
    /// f 1 = net of the tare, 0 = gross), "ZAEHLEN f ref" (count by the reference ref), "REFERENZ n f ref"
    /// (n pieces lie on the scale: their piece weight becomes reference ref), "ZUWIEGEN f t" (the
    /// weight added since the last reading; f 1 = set tare t first), "STATUS" (the display);
    /// ref is the rest of the line: a name the scale keeps a piece weight under, or a piece weight.
    /// Answer "OK brutto netto tara referenzgewicht anzahl" or "ERROR message".
    /// Weighings (WIEGEN, ZAEHLEN, ZUWIEGEN) are written to abaWaageProtokoll.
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
        public short Decimalstellen { get; set; }
        public string Masseneinheit { get; set; }
        public decimal MaxGewicht { get; set; }

        /// <summary>Where the weighings are logged (abaWaageProtokoll); none without.</summary>
        internal IDbConnection Connection { get; set; }

        public event EventHandler<WaageNotificationEventArgs> NotificationRecieved;

        public WaageReply Tara(decimal tara)
        {
            return Send("TARA " + Num(tara));
        }

        /// <summary>Reads the weight: net of the tare with <paramref name="tara"/>, else gross; logged under <paramref name="protokolId"/> (the memory slot of the scale code).</summary>
        public WaageReply Wiegen(bool tara, int protokolId, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            return Protokollieren(Send("WIEGEN " + Flag(tara)), protokolId, memo, machineID, mdeBelID, mdeBelPosID);
        }

        /// <summary>Counts pieces by the reference <paramref name="referenzGewicht"/> (its name, or the weight of one piece).</summary>
        public WaageReply Zaehlen(string referenzGewicht, bool tara, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            return Protokollieren(Send("ZAEHLEN " + Flag(tara) + " " + Referenz(referenzGewicht)), 0, memo, machineID, mdeBelID, mdeBelPosID);
        }

        /// <summary>Sets the reference: the <paramref name="referenzAnzahl"/> pieces on the scale give the piece weight kept as <paramref name="referenzGewicht"/>.</summary>
        public WaageReply ReferenzAnzahl(decimal referenzAnzahl, string referenzGewicht, bool tara)
        {
            return Send("REFERENZ " + Num(referenzAnzahl) + " " + Flag(tara) + " " + Referenz(referenzGewicht));
        }

        public WaageReply Zuwiegen(bool tara, decimal taraWert, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            return Protokollieren(Send("ZUWIEGEN " + Flag(tara) + " " + Num(taraWert)), 0, memo, machineID, mdeBelID, mdeBelPosID);
        }

        /// <summary>Logs a weighing the scale answered; the log's errors reach the caller.</summary>
        private WaageReply Protokollieren(WaageReply reply, int speicherplatz, string memo, string machineID, long mdeBelID, int mdeBelPosID)
        {
            if (Connection == null || reply.MessageType != MessageType.OK) return reply;
            bool opened = Connection.State != ConnectionState.Open;
            if (opened) Connection.Open();
            try
            {
                using (IDbCommand cmd = Connection.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO abaWaageProtokoll (WaageId, MachineId, Speicherplatz, MdeBelID, MdeBelPosID, Memo, Benutzer, Bruttogewicht, Nettogewicht, Taragewicht, ReferenzGewicht, Anzahl, Datum) " +
                        "VALUES (@WaageId, @MachineId, @Speicherplatz, @MdeBelID, @MdeBelPosID, @Memo, @Benutzer, @Brutto, @Netto, @Tara, @Referenz, @Anzahl, GETDATE())";
                    GewichtLesenReply g = reply.GewichtLesenReply;
                    WaageProviderFactory.AddParameter(cmd, "@WaageId", WaageId);
                    WaageProviderFactory.AddParameter(cmd, "@MachineId", machineID ?? string.Empty);
                    WaageProviderFactory.AddParameter(cmd, "@Speicherplatz", speicherplatz);
                    WaageProviderFactory.AddParameter(cmd, "@MdeBelID", mdeBelID);
                    WaageProviderFactory.AddParameter(cmd, "@MdeBelPosID", mdeBelPosID);
                    WaageProviderFactory.AddParameter(cmd, "@Memo", memo ?? string.Empty);
                    WaageProviderFactory.AddParameter(cmd, "@Benutzer", _user ?? string.Empty);
                    WaageProviderFactory.AddParameter(cmd, "@Brutto", g.Bruttogewicht);
                    WaageProviderFactory.AddParameter(cmd, "@Netto", g.Nettogewicht);
                    WaageProviderFactory.AddParameter(cmd, "@Tara", g.Taragewicht);
                    WaageProviderFactory.AddParameter(cmd, "@Referenz", g.ReferenzGewicht);
                    WaageProviderFactory.AddParameter(cmd, "@Anzahl", g.Anzahl);
                    cmd.ExecuteNonQuery();
                }
            }
            finally
            {
                if (opened) Connection.Close();
            }
            return reply;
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

        /// <summary>A reference as sent: a piece weight typed in the user's culture goes invariant, a name as it is (on one line).</summary>
        static string Referenz(string s)
        {
            decimal d;
            if (string.IsNullOrEmpty(s)) return string.Empty;
            if (decimal.TryParse(s, NumberStyles.Number, CultureInfo.CurrentCulture, out d)) return Num(d);
            return s.Replace('\r', ' ').Replace('\n', ' ');
        }

        private WaageReply Send(string request)
        {
            try
            {
                using (TcpClient client = new TcpClient(_host, _port))
                using (NetworkStream s = client.GetStream())
                {
                    s.ReadTimeout = 10000;
                    StreamWriter w = new StreamWriter(s, new UTF8Encoding(false)) { NewLine = "\n" };
                    w.WriteLine(request);
                    w.Flush();
                    return Parse(new StreamReader(s, Encoding.UTF8).ReadLine());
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
