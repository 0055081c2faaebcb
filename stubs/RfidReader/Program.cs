// Stand-in for the RFID reader hardware (054 ZensaLix, 055 UHFdevices): start command of the reader simulator.
using System;
using System.Threading;

namespace RfidReaderSimulator
{
    internal static class Program
    {
        /// <summary>
        /// RfidReaderSimulator.exe --kind hexframe|asciihf|uhf [--port N] [--pty] [--serial S]
        /// Puts one tag in the field and serves until killed.
        /// </summary>
        static int Main(string[] args)
        {
            var kind = ReaderKind.AsciiHf;
            int port = 10001;
            bool pty = false;
            string serial = "0000A1B2";
            for (int i = 0; i < args.Length; i++)
            {
                switch (args[i])
                {
                    case "--kind": kind = (ReaderKind)Enum.Parse(typeof(ReaderKind), args[++i], true); break;
                    case "--port": port = int.Parse(args[++i]); break;
                    case "--pty": pty = true; break;
                    case "--serial": serial = args[++i]; break;
                    default: Console.Error.WriteLine("usage: RfidReaderSimulator.exe --kind hexframe|asciihf|uhf [--port N] [--pty] [--serial S]"); return 2;
                }
            }
            var sim = new RfidReaderSim(kind, serial);
            if (kind == ReaderKind.Uhf)
                sim.UhfTags.Add(new UhfTag("300833B2DDD9014000000001", "E2801105200030000000"));
            else
                sim.HfTags.Add(new HfTag("E004010012345678"));
            Console.WriteLine("RFID reader simulator ({0}) on 127.0.0.1:{1}", kind, sim.ListenTcp(port));
            if (pty) Console.WriteLine("serial line: {0}", sim.OpenPty());
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
