/*
 * Supplies device-identifying data and zip unpacking to the MDE app from the operating system:
 * /proc/cpuinfo where it exists, the network adapter list, and System.IO.Compression. No method
 * keeps state, so they can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Net.NetworkInformation;
using belnetor.MDE.Interface;

namespace belnetor.MDE.Sys
{
    /// <summary>Machine services of the MDE app on a desktop (loaded by name by the app).</summary>
    public class Utility : IUtility
    {
        /// <summary>Processor signature: vendor, family, model and stepping of the first CPU.</summary>
        public string GetProcessorID()
        {
            Dictionary<string, string> cpu = new Dictionary<string, string>();
            if (File.Exists("/proc/cpuinfo"))
            {
                foreach (string line in File.ReadAllLines("/proc/cpuinfo"))
                {
                    // A blank line ends the first processor's block in /proc/cpuinfo, so only the
                    // first CPU's fields are read.
                    if (line.Trim().Length == 0) break;
                    int i = line.IndexOf(':');
                    if (i > 0) cpu[line.Substring(0, i).Trim()] = line.Substring(i + 1).Trim();
                }
            }
            string id = string.Empty;
            foreach (string key in new[] { "vendor_id", "cpu family", "model", "stepping" })
            {
                string v;
                // Example: vendor_id GenuineIntel, cpu family 6, model 158 and stepping 10 give
                // GenuineIntel-6-158-10; missing keys are skipped without leaving a gap.
                if (cpu.TryGetValue(key, out v)) id += (id.Length > 0 ? "-" : "") + v;
            }
            // Without /proc/cpuinfo, or without any of the four keys, the logical processor count
            // (for example 8) is returned instead.
            return id.Length > 0 ? id : Environment.ProcessorCount.ToString();
        }

        /// <summary>MAC addresses ("00:11:22:...") of the network adapters other than loopback.</summary>
        public List<string> GetMACAddress()
        {
            List<string> result = new List<string>();
            foreach (NetworkInterface nic in NetworkInterface.GetAllNetworkInterfaces())
            {
                if (nic.NetworkInterfaceType == NetworkInterfaceType.Loopback) continue;
                byte[] mac = nic.GetPhysicalAddress().GetAddressBytes();
                if (mac.Length == 0) continue;
                // BitConverter gives 00-11-22-33-44-55, and the dashes become colons.
                result.Add(BitConverter.ToString(mac).Replace('-', ':'));
            }
            return result;
        }

        /// <summary>Writes the first file of the zip <paramref name="sourceFile"/> to <paramref name="destinationFile"/>.</summary>
        public string DecompressFile(string sourceFile, string destinationFile)
        {
            using (ZipArchive zip = ZipFile.OpenRead(sourceFile))
            {
                foreach (ZipArchiveEntry entry in zip.Entries)
                {
                    // Directory entries have an empty Name and are skipped.
                    if (entry.Name.Length == 0) continue;
                    // Only the first file entry is written, overwriting any existing destination
                    // file.
                    entry.ExtractToFile(destinationFile, true);
                    return destinationFile;
                }
            }
            throw new InvalidDataException(sourceFile + ": the archive holds no file");
        }
    }
}
