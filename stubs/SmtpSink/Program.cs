// Stand-in for a mail server: starts the SMTP sink (SmtpSinkServer.cs) as its own process.
// Usage: SmtpSink.exe [--port 2525] [--dir folder-for-eml-files]
using System;
using System.Threading;

namespace SmtpSink
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            int port = 2525;
            string dir = null;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--dir") dir = args[i + 1];
            }
            using (var server = Server.Start(port, dir))
            {
                Console.WriteLine("SMTP sink listening on 127.0.0.1:{0}{1}", server.Port, dir == null ? "" : ", mails to " + dir);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
