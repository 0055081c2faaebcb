// Stand-in for the network scale (Waage) that belnetor.Waage.Core talks to: listens on 127.0.0.1 at the
// port of the scale's abaWaage row and answers the core's line protocol from the load put on it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace WaageSimulator
{
    public class Simulator : IDisposable
    {
        private readonly TcpListener _listener;
        private readonly object _lock = new object();
        private readonly Dictionary<string, decimal> _referenzen = new Dictionary<string, decimal>(StringComparer.OrdinalIgnoreCase);
        private decimal _gewicht, _tara, _referenz, _letzteWaegung;
        private int _anfragen;

        public static Simulator Start(int port)
        {
            return new Simulator(port);
        }

        private Simulator(int port)
        {
            _listener = new TcpListener(IPAddress.Loopback, port);
            _listener.Start();
            new Thread(accept) { IsBackground = true, Name = "WaageSimulator" }.Start();
        }

        public int Port { get { return ((IPEndPoint)_listener.LocalEndpoint).Port; } }

        /// <summary>The load on the platform (gross weight).</summary>
        public decimal Gewicht
        {
            get { lock (_lock) return _gewicht; }
            set { lock (_lock) _gewicht = value; }
        }

        /// <summary>Requests answered so far.</summary>
        public int Anfragen { get { lock (_lock) return _anfragen; } }

        private void accept()
        {
            while (true)
            {
                TcpClient client;
                try { client = _listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(delegate { serve(client); });
            }
        }

        private void serve(TcpClient client)
        {
            using (client)
            {
                try
                {
                    NetworkStream s = client.GetStream();
                    var reader = new StreamReader(s, Encoding.UTF8);
                    var writer = new StreamWriter(s, new UTF8Encoding(false)) { NewLine = "\n", AutoFlush = true };
                    string line;
                    while ((line = reader.ReadLine()) != null)
                        writer.WriteLine(Answer(line));
                }
                catch (IOException) { }
            }
        }

        /// <summary>The answer to one request line.</summary>
        public string Answer(string line)
        {
            string[] f = line.Trim().Split(new[] { ' ' }, 4);
            lock (_lock)
            {
                _anfragen++;
                try
                {
                    switch (f[0].ToUpperInvariant())
                    {
                        case "STATUS":
                            return ok(true, _referenz);
                        case "TARA":
                            _tara = num(f[1]);
                            return ok(true, _referenz);
                        case "WIEGEN":
                            _letzteWaegung = _gewicht;
                            return ok(f[1] == "1", 0);
                        case "ZUWIEGEN":
                            if (f[1] == "1") _tara = num(f[2]);
                            decimal zu = _gewicht - _letzteWaegung;
                            _letzteWaegung = _gewicht;
                            return "OK " + n(_gewicht) + " " + n(zu) + " " + n(_tara) + " 0 0";
                        case "ZAEHLEN":
                            {
                                string name = f.Length > 2 ? line.Trim().Split(new[] { ' ' }, 3)[2] : "";
                                decimal r;
                                if (!_referenzen.TryGetValue(name, out r) && !decimal.TryParse(name, NumberStyles.Number, CultureInfo.InvariantCulture, out r))
                                    return "ERROR Referenz '" + name + "' unbekannt";
                                if (r <= 0) return "ERROR Referenzgewicht 0";
                                _referenz = r;
                                _letzteWaegung = _gewicht;
                                return ok(f[1] == "1", r);
                            }
                        case "REFERENZ":
                            {
                                decimal anzahl = num(f[1]);
                                string name = f.Length > 3 ? f[3] : "";
                                decimal last = f[2] == "1" ? _gewicht - _tara : _gewicht;
                                if (anzahl <= 0 || last <= 0) return "ERROR keine Last fuer die Referenz";
                                _referenz = last / anzahl;
                                _referenzen[name] = _referenz;
                                return ok(f[2] == "1", _referenz);
                            }
                        default:
                            return "ERROR unbekannter Befehl " + f[0];
                    }
                }
                catch (Exception ex) when (ex is FormatException || ex is IndexOutOfRangeException)
                {
                    return "ERROR " + line;
                }
            }
        }

        /// <summary>"OK brutto netto tara referenz anzahl": net of the tare when <paramref name="netto"/>, else gross and no tare.</summary>
        private string ok(bool netto, decimal referenz)
        {
            decimal tara = netto ? _tara : 0;
            decimal last = _gewicht - tara;
            int anzahl = referenz > 0 ? (int)Math.Round(last / referenz) : 0;
            return "OK " + n(_gewicht) + " " + n(last) + " " + n(tara) + " " + n(referenz) + " " + anzahl.ToString(CultureInfo.InvariantCulture);
        }

        private static decimal num(string s) { return decimal.Parse(s, NumberStyles.Number, CultureInfo.InvariantCulture); }

        private static string n(decimal d) { return d.ToString(CultureInfo.InvariantCulture); }

        public void Dispose()
        {
            _listener.Stop();
        }
    }
}
