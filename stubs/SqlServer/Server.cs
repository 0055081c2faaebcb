// SQL Server stand-in: stands in for Microsoft SQL Server. Listens on 127.0.0.1 and answers the TDS requests that
// System.Data.SqlClient sends (prelogin without encryption, login7, SQL batch, RPC, transaction manager); Session runs the T-SQL.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SqlServerStandIn
{
    /// <summary>
    /// Accepts TCP connections on the loopback address and gives each its own thread. That thread
    /// reads TDS messages, dispatches them by packet type to a Session, and writes the replies
    /// through TdsWriter. All connections share one lock and one set of SQLite connections.
    /// </summary>
    public sealed class Server : IDisposable
    {
        readonly TcpListener listener;
        readonly List<TcpClient> clients = new List<TcpClient>();
        public int Port { get; }
        public string DataDir { get; }
        internal readonly object Lock = new object();
        internal readonly Dictionary<string, Mono.Data.Sqlite.SqliteConnection> Dbs = new Dictionary<string, Mono.Data.Sqlite.SqliteConnection>(StringComparer.OrdinalIgnoreCase);

        Server(int port, string dataDir)
        {
            DataDir = Path.GetFullPath(dataDir);
            Directory.CreateDirectory(DataDir);
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            new Thread(Accept) { IsBackground = true, Name = "SqlServerStandIn" }.Start();
        }

        /// <summary>Starts the stand-in on 127.0.0.1 (port 0 = any free port); each database is an SQLite file in dataDir.</summary>
        public static Server Start(int port, string dataDir) => new Server(port, dataDir);

        public string ConnectionString(string database) =>
            $"Data Source=127.0.0.1,{Port};Initial Catalog={database};User ID=sa;Password=x";

        public void Dispose()
        {
            listener.Stop();
            lock (clients) foreach (var c in clients) c.Close();
            lock (Lock) { foreach (var db in Dbs.Values) db.Close(); Dbs.Clear(); }
        }

        static int Main(string[] args)
        {
            int port = 14330; string data = "data";
            for (int i = 0; i + 1 < args.Length; i++)
                if (args[i] == "--port") port = int.Parse(args[++i]);
                else if (args[i] == "--data") data = args[++i];
            using (var s = Start(port, data))
            {
                Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{s.Port}, data in {s.DataDir}");
                Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }

        void Accept()
        {
            try
            {
                while (true)
                {
                    var c = listener.AcceptTcpClient();
                    lock (clients) clients.Add(c);
                    new Thread(() => Serve(c)) { IsBackground = true }.Start();
                }
            }
            catch (Exception) { } // listener stopped
        }

        void Serve(TcpClient client)
        {
            Session session = null;
            try
            {
                client.NoDelay = true;
                var net = client.GetStream();
                while (true)
                {
                    var msg = Read(net);
                    if (msg == null) break;
                    var w = new TdsWriter();
                    var r = new TdsReader(msg.Payload);
                    switch (msg.Type)
                    {
                        case 0x12: w.PreLoginResponse(); break;
                        case 0x10:
                            try { session = new Session(this, Login7Database(msg.Payload)); }
                            catch (SqlError e)
                            {
                                w.Error(e.Number, e.Class, e.Message);
                                w.Done(0xFD, 0x02, 0, 0);
                                w.Send(net);
                                return;
                            }
                            w.LoginResponse(session.Database);
                            break;
                        case 0x01:
                            if ((msg.Status & 0x18) != 0) session.Reset(); // connection reused from the pool
                            r.SkipAllHeaders();
                            Run(w, session, () => session.Batch(r.String(r.Remaining / 2), new TdsOutput(w, false)), false);
                            break;
                        case 0x03:
                            if ((msg.Status & 0x18) != 0) session.Reset(); // connection reused from the pool
                            r.SkipAllHeaders();
                            Rpc(w, session, r);
                            break;
                        case 0x0E:
                            if ((msg.Status & 0x18) != 0) session.Reset(); // connection reused from the pool
                            r.SkipAllHeaders();
                            TransactionRequest(w, session, r);
                            break;
                        case 0x06: w.Done(0xFD, 0x20, 0, 0); break; // attention: everything already ran
                        default: throw new InvalidDataException("TDS packet type " + msg.Type);
                    }
                    w.Send(net);
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
            catch (ThreadAbortException) { }
            catch (Exception e) { Console.Error.WriteLine("SQL Server stand-in: " + e); }
            finally
            {
                try { session?.Close(); } catch (Exception) { } // the server may be stopping
                client.Close();
                lock (clients) clients.Remove(client);
            }
        }

        // Runs one request; an error ends it with an ERROR token, like a batch-aborting error.
        void Run(TdsWriter w, Session s, Action body, bool rpc)
        {
            // The shared Lock lets only one request from any connection run at a time. SQL Server
            // runs sessions concurrently and blocks only on conflicting locks.
            try { lock (Lock) body(); w.Done(rpc ? (byte)0xFE : (byte)0xFD, 0, 0, 0); }
            catch (Exception e)
            {
                var err = e as SqlError;
                w.Error(err?.Number ?? 50000, err?.Class ?? 16, e.Message);
                w.Done(rpc ? (byte)0xFE : (byte)0xFD, 0x02, 0, 0);
            }
        }

        void Rpc(TdsWriter w, Session s, TdsReader r)
        {
            string proc;
            int nameLen = r.UShort();
            if (nameLen == 0xFFFF)
            {
                int id = r.UShort();
                // Only the sp_executesql proc id is accepted here. SQL Server also accepts ids for
                // other system procedures, such as sp_prepare and sp_execute.
                proc = id == 10 ? "sp_executesql" : throw new NotSupportedException("RPC proc id " + id);
            }
            else proc = r.String(nameLen);
            r.UShort(); // option flags
            var ps = new List<RpcParam>();
            while (r.Remaining > 0)
            {
                byte b = r.Peek();
                // Several RPCs in one request are refused here, though SQL Server runs them in
                // turn.
                if (b == 0xFF || b == 0x80) throw new NotSupportedException("batched RPC");
                ps.Add(r.Param());
            }
            Run(w, s, () =>
            {
                var o = new TdsOutput(w, true);
                w.ReturnStatus(s.Rpc(proc, ps, o));
                for (int i = 0; i < ps.Count; i++)
                    if (ps[i].Output) w.ReturnValue(i, ps[i]);
            }, true);
        }

        void TransactionRequest(TdsWriter w, Session s, TdsReader r)
        {
            int type = r.UShort();
            Run(w, s, () =>
            {
                switch (type)
                {
                    case 5: s.Begin(); w.EnvTransaction(8, s.TransactionId); break;
                    case 7: s.Commit(); w.EnvTransaction(9, s.TransactionId); break;
                    case 8: s.Rollback(); w.EnvTransaction(10, s.TransactionId); break;
                    default: throw new NotSupportedException("transaction request " + type);
                }
            }, false);
        }

        static string Login7Database(byte[] p)
        {
            // Only the database name is read from the login packet. The user name and password are
            // ignored, so any credentials connect, unlike SQL Server, which checks them.
            int off = BitConverter.ToUInt16(p, 68), len = BitConverter.ToUInt16(p, 70);
            return len == 0 ? "master" : Encoding.Unicode.GetString(p, off, len * 2);
        }

        sealed class Message { public byte Type, Status; public byte[] Payload; }

        static Message Read(Stream s)
        {
            var body = new MemoryStream();
            var head = new byte[8];
            Message m = null;
            while (true)
            {
                if (!ReadFull(s, head, 8)) return null;
                int len = (head[2] << 8) | head[3];
                var data = new byte[len - 8];
                if (!ReadFull(s, data, data.Length)) return null;
                body.Write(data, 0, data.Length);
                if (m == null) m = new Message { Type = head[0], Status = head[1] };
                if ((head[1] & 0x01) != 0) break;
            }
            m.Payload = body.ToArray();
            return m;
        }

        static bool ReadFull(Stream s, byte[] buf, int n)
        {
            for (int got = 0; got < n;)
            {
                int k = s.Read(buf, got, n - got);
                if (k <= 0) return false;
                got += k;
            }
            return true;
        }
    }

    /// <summary>A T-SQL error sent to the client as an ERROR token (SqlException there).</summary>
    public sealed class SqlError : Exception
    {
        public int Number { get; }
        public byte Class { get; }
        public SqlError(string message, int number = 50000, byte cls = 16) : base(message) { Number = number; Class = cls; }
    }

    /// <summary>A parameter of an RPC request (sp_executesql or a stored-procedure call).</summary>
    public sealed class RpcParam
    {
        public string Name;
        public bool Output;
        public object Value;
        public ColType Type;
        public byte Scale;
    }

    /// <summary>Where the session's results go: result sets and row counts.</summary>
    public interface IOutput
    {
        void Rows(IList<Column> columns, IList<object[]> rows);
        void Count(long count, bool select);
        void Message(string text);
        void Database(string now, string old);
    }

    sealed class TdsOutput : IOutput
    {
        readonly TdsWriter w; readonly bool rpc;
        public TdsOutput(TdsWriter w, bool rpc) { this.w = w; this.rpc = rpc; }
        public void Rows(IList<Column> columns, IList<object[]> rows)
        {
            w.ColMetadata(columns);
            foreach (var row in rows) w.Row(columns, row);
        }
        public void Count(long count, bool select) =>
            w.Done(rpc ? (byte)0xFF : (byte)0xFD, (ushort)(0x01 | (count >= 0 ? 0x10 : 0)), (ushort)(select ? 0xC1 : 0xC3), Math.Max(count, 0));
        public void Message(string text) => w.Info(text);
        public void Database(string now, string old) => w.EnvString(1, now, old);
    }
}
