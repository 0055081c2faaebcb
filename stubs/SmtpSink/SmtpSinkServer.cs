// Stand-in for a mail server: an SMTP sink on 127.0.0.1. It answers the SMTP dialogue of a
// client (HELO/EHLO, MAIL FROM, RCPT TO, DATA, RSET, NOOP, QUIT), keeps every received mail
// and, given a folder, writes each one there as a .eml file. Nothing is relayed.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace SmtpSink
{
    public class ReceivedMail
    {
        public string From { get; set; }
        public List<string> To { get; set; } = new List<string>();
        /// <summary>The message as sent after DATA (headers and body), dot-stuffing removed.</summary>
        public string Data { get; set; }

        public string Subject { get { return Header("Subject"); } }

        /// <summary>The value of the header (first occurrence), or null.</summary>
        public string Header(string name)
        {
            foreach (var line in Data.Split(new[] { "\r\n" }, StringSplitOptions.None))
            {
                if (line.Length == 0) break;
                if (line.StartsWith(name + ":", StringComparison.OrdinalIgnoreCase)) return line.Substring(name.Length + 1).Trim();
            }
            return null;
        }

        /// <summary>The text after the headers, decoded from base64 or quoted-printable (UTF-8).</summary>
        public string Body
        {
            get
            {
                var start = Data.IndexOf("\r\n\r\n", StringComparison.Ordinal);
                var body = start < 0 ? "" : Data.Substring(start + 4);
                var encoding = (Header("Content-Transfer-Encoding") ?? "").ToLowerInvariant();
                if (encoding == "base64") return Encoding.UTF8.GetString(Convert.FromBase64String(body.Replace("\r\n", "")));
                if (encoding != "quoted-printable") return body;
                var bytes = new List<byte>();
                body = body.Replace("=\r\n", "");
                for (int i = 0; i < body.Length; i++)
                {
                    if (body[i] == '=' && i + 2 < body.Length) { bytes.Add(Convert.ToByte(body.Substring(i + 1, 2), 16)); i += 2; }
                    else bytes.AddRange(Encoding.UTF8.GetBytes(body[i].ToString()));
                }
                return Encoding.UTF8.GetString(bytes.ToArray());
            }
        }
    }

    public class Server : IDisposable
    {
        private readonly TcpListener _listener;
        private readonly string _dir;
        private readonly List<ReceivedMail> _mails = new List<ReceivedMail>();
        private int _count;

        public int Port { get; private set; }

        /// <summary>Raised for each mail received.</summary>
        public event Action<ReceivedMail> MailReceived;

        private Server(int port, string dir)
        {
            _dir = dir;
            if (dir != null) Directory.CreateDirectory(dir);
            _listener = new TcpListener(IPAddress.Loopback, port);
            _listener.Start();
            Port = ((IPEndPoint)_listener.LocalEndpoint).Port;
            new Thread(accept) { IsBackground = true, Name = "SmtpSink" }.Start();
        }

        /// <summary>Listens on 127.0.0.1:port (0 = any free port); dir may be null (memory only).</summary>
        public static Server Start(int port, string dir = null)
        {
            return new Server(port, dir);
        }

        public List<ReceivedMail> Mails
        {
            get { lock (_mails) return new List<ReceivedMail>(_mails); }
        }

        private void accept()
        {
            while (true)
            {
                TcpClient client;
                try { client = _listener.AcceptTcpClient(); }
                catch (Exception) { return; }
                new Thread(() => session(client)) { IsBackground = true }.Start();
            }
        }

        private void session(TcpClient client)
        {
            using (client)
            using (var stream = client.GetStream())
            {
                var reader = new StreamReader(stream, new UTF8Encoding(false));
                var writer = new StreamWriter(stream, new UTF8Encoding(false)) { NewLine = "\r\n", AutoFlush = true };
                writer.WriteLine("220 localhost SMTP sink ready");
                var mail = new ReceivedMail();
                try
                {
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        var verb = line.Length >= 4 ? line.Substring(0, 4).ToUpperInvariant() : line.ToUpperInvariant();
                        switch (verb)
                        {
                            case "EHLO":
                                writer.WriteLine("250-localhost");
                                // Only 8BITMIME is advertised, with no AUTH or STARTTLS, so a
                                // client set to require either cannot go on here.
                                writer.WriteLine("250 8BITMIME");
                                break;
                            case "HELO":
                                writer.WriteLine("250 localhost");
                                break;
                            case "MAIL":
                                mail = new ReceivedMail { From = address(line) };
                                writer.WriteLine("250 OK");
                                break;
                            case "RCPT":
                                // RCPT is accepted before MAIL FROM and every address gets 250,
                                // whereas an SMTP server answers 503 to commands out of sequence.
                                mail.To.Add(address(line));
                                writer.WriteLine("250 OK");
                                break;
                            case "DATA":
                                writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                                // DATA is accepted with no recipients and no size limit, unlike a
                                // standard server, which rejects DATA until a recipient has been
                                // accepted.
                                mail.Data = readData(reader);
                                store(mail);
                                mail = new ReceivedMail();
                                writer.WriteLine("250 OK queued");
                                break;
                            case "RSET":
                                mail = new ReceivedMail();
                                writer.WriteLine("250 OK");
                                break;
                            case "NOOP":
                                writer.WriteLine("250 OK");
                                break;
                            case "QUIT":
                                writer.WriteLine("221 Bye");
                                return;
                            default:
                                writer.WriteLine("502 Command not implemented");
                                break;
                        }
                    }
                }
                catch (IOException)
                {
                }
            }
        }

        private static string address(string line)
        {
            var a = line.Substring(line.IndexOf(':') + 1).Trim();
            int lt = a.IndexOf('<'), gt = a.IndexOf('>');
            // Addresses are taken as written, with no syntax check; a real server rejects a
            // malformed address with a 5xx reply.
            return lt >= 0 && gt > lt ? a.Substring(lt + 1, gt - lt - 1) : a.Split(' ')[0];
        }

        private static string readData(StreamReader reader)
        {
            var sb = new StringBuilder();
            string line;
            while ((line = reader.ReadLine()) != null && line != ".")
                sb.Append(line.StartsWith("..") ? line.Substring(1) : line).Append("\r\n");
            return sb.ToString();
        }

        private void store(ReceivedMail mail)
        {
            lock (_mails)
            {
                _mails.Add(mail);
                if (_dir != null)
                    File.WriteAllText(Path.Combine(_dir, string.Format("{0:yyyyMMddHHmmss}-{1:D4}.eml", DateTime.Now, ++_count)), mail.Data);
            }
            Console.WriteLine("mail from {0} to {1}: {2}", mail.From, string.Join(", ", mail.To), mail.Subject);
            MailReceived?.Invoke(mail);
        }

        public void Dispose()
        {
            _listener.Stop();
        }
    }
}
