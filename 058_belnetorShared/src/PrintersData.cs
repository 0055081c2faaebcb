using System.Collections.Generic;
using System.Drawing.Printing;

namespace belnetor.Shared
{
    public static class PrintersData
    {
        /// <summary>
        /// The names of the printers installed on this machine.
        /// </summary>
        public static List<string> GetPrinterList()
        {
            var list = new List<string>();
            foreach (string printer in PrinterSettings.InstalledPrinters)
                list.Add(printer);
            return list;
        }
    }
}
