using System.Collections.Generic;

namespace belnetor.MDE.Interface
{
    /// <summary>
    /// Machine services of the MDE app that differ per platform; the app loads the implementation
    /// by name ("belnetor.MDE.Sys", class belnetor.MDE.Sys.Utility).
    /// </summary>
    public interface IUtility
    {
        string GetProcessorID();

        List<string> GetMACAddress();

        /// <summary>Unpacks the zip <paramref name="sourceFile"/> into the folder of <paramref name="destinationFile"/>; returns the unpacked file.</summary>
        string DecompressFile(string sourceFile, string destinationFile);
    }
}
