/*
 * Opens one RFID reader of the class named in the first argument, prints what it reports and the
 * id of one tag, and returns 0, or 2 on a missing or unknown class. DeskID_UHF takes its own path
 * with an EPC read; every other class is created by the switch, used through IRfidReader and
 * disposed afterwards.
 */
using System;
using UHFdevices;
using ZensaLix;

namespace RfidExample
{
    /// <summary>
    /// The host's part for the RFID drivers: open a reader, print its serial number and the tag in its field.
    /// RfidExample.exe QuasarMR1|QuasarSR|QuasarMX|QR15 127.0.0.1 PORT
    /// RfidExample.exe DeskID_ISO SERIALPORT
    /// RfidExample.exe DeskID_UHF 127.0.0.1 PORT
    /// </summary>
    internal static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: RfidExample.exe READERCLASS ADDRESS [PORT]");
                return 2;
            }
            // With only two arguments the port is 0, as in the DeskID_ISO form, whose second
            // argument is a serial port and not a host.
            int port = args.Length > 2 ? int.Parse(args[2]) : 0;
            if (args[0] == "DeskID_UHF")
            {
                using (var uhf = new DeskID_UHF(args[1], port, "ETSI"))
                {
                    uhf.EPCRead(false, false);
                    Console.WriteLine("tag " + uhf.FetchNextTagRead().EPC);
                }
                return 0;
            }
            IRfidReader reader;
            switch (args[0])
            {
                case "QuasarMR1": reader = new QuasarMR1(args[1], port); break;
                case "QuasarSR": reader = new QuasarSR(args[1], port); break;
                case "QuasarMX": reader = new QuasarMX(args[1], port); break;
                case "QR15": reader = new QR15(args[1], port); break;
                case "DeskID_ISO": reader = new DeskID_ISO(args[1]); break;
                default: Console.Error.WriteLine("unknown reader class " + args[0]); return 2;
            }
            using ((IDisposable)reader)
            {
                Console.WriteLine("serial " + reader.ReaderSerialNumber());
                // Auto is requested only if the reader reports that it supports it; otherwise ISO
                // 15693 is used.
                reader.ReadSingleTagId(reader.TagTypeSupported(ZensaLix.TagType.Auto) ? ZensaLix.TagType.Auto : ZensaLix.TagType.ISO15693ASK100);
                Console.WriteLine("tag " + reader.FetchNextTag().TagId);
            }
            return 0;
        }
    }
}
