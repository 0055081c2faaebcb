/*
 * Gets scale args[2] for the current user and company args[1], weighs once for machine args[3] and
 * prints the net weight or the error, then prints status notifications for about 1.2 seconds. Exit
 * codes: 0 weighed, 1 no scale, 2 weighing error.
 */
using System;
using System.Data.SqlClient;
using System.Threading;
using belnetor.Waage.Core;

namespace Waage.Example
{
    /// <summary>Usage: Waage.Example.exe "connection string" mandant waageId machineId</summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            var connection = new SqlConnection(args[0]);
            var waage = WaageProviderFactory.GetWaage(Environment.UserName, connection, short.Parse(args[1]), int.Parse(args[2]));
            if (waage == null)
            {
                Console.WriteLine("no scale " + args[2]);
                return 1;
            }

            WaageReply reply = waage.Wiegen(false, 0, "example", args[3], 0, 0);
            Console.WriteLine(reply.MessageType == MessageType.OK
                ? "weighed " + reply.GewichtLesenReply.Nettogewicht + " " + waage.Masseneinheit
                : "error: " + reply.Message);

            // Attached after Wiegen, so only notifications raised from here on are printed.
            waage.NotificationRecieved += (s, e) => Console.WriteLine("status " + (e.WaageReply.GewichtLesenReply != null ? e.WaageReply.GewichtLesenReply.Nettogewicht.ToString() : e.WaageReply.Message));
            waage.ShowStatus(500);
            Thread.Sleep(1200);
            waage.StopNotifyStatus();
            return reply.MessageType == MessageType.OK ? 0 : 2;
        }
    }
}
