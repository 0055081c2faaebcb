/*
 * Hosts three WCF services in one console process. It opens each host, prints its endpoint
 * addresses and the machine's IP addresses, and keeps the services running until Enter is pressed,
 * then closes them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.ServiceModel.Description;
using belnetor.MDE.BelegeServices;

namespace belnetor.MDE.ConsoleHost
{
    class Program
    {
        static void Main(string[] args)
        {


            // Each host gets its endpoints and base addresses from the application configuration,
            // since none are added in code.
            ServiceHost zentraleDa = new ServiceHost(typeof(ZentraleService));
            ServiceHost fileTransferService = new ServiceHost(typeof(FileTransferService));
            ServiceHost serviceHost = new ServiceHost(typeof(BelegService));

            zentraleDa.Open();
            fileTransferService.Open();
            serviceHost.Open();

            Console.WriteLine("MDE Belege Service läuft...");
            Console.WriteLine();

            zentraleDa.Description.Endpoints.ToList().ForEach(sep => Console.WriteLine(sep.Address));
            fileTransferService.Description.Endpoints.ToList().ForEach(sep => Console.WriteLine(sep.Address));
            serviceHost.Description.Endpoints.ToList().ForEach(sep => Console.WriteLine(sep.Address));
            Console.WriteLine();

            // Lists every address the local host name resolves to, which can include IPv6 and
            // loopback entries.
            var ipAddress = new List<IPAddress>(Dns.GetHostAddresses(Dns.GetHostName()));
            ipAddress.ForEach(adr => Console.WriteLine("Available IP: {0}", adr));

            Console.WriteLine();
            // Blocks the main thread while the opened hosts keep serving requests.
            Console.ReadLine();

            zentraleDa.Close();
            fileTransferService.Close();
            serviceHost.Close();
        }
    }
}
