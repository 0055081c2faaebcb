// Scale simulator program: stands in for the network scale; the load is set by lines on stdin (a weight, e.g. 1.25).
using System;
using System.Globalization;
using System.Threading;

namespace WaageSimulator
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = 4001;
            decimal gewicht = 0;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = int.Parse(args[i + 1]);
                else if (args[i] == "--gewicht") gewicht = decimal.Parse(args[i + 1], CultureInfo.InvariantCulture);
            }
            using (var sim = Simulator.Start(port))
            {
                sim.Gewicht = gewicht;
                Console.WriteLine("Waage simulator on 127.0.0.1:" + sim.Port + ", load " + gewicht + " (type a new load and Enter)");
                string line;
                while ((line = Console.ReadLine()) != null)
                {
                    decimal d;
                    if (decimal.TryParse(line.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out d))
                    {
                        sim.Gewicht = d;
                        Console.WriteLine("load " + d);
                    }
                }
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
