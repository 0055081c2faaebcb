using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;

namespace belnetor.Shared.Tools
{
    public static class RegistryHelper
    {
        /// <summary>
        /// The "Shared" folders of the installed ERP versions: for each subkey of
        /// HKLM\SOFTWARE\Sage\Office Line with a Root value, Root\Shared. None when the key is absent.
        /// </summary>
        public static List<string> GetOlPaths()
        {
            var paths = new List<string>();
            using (var olKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\Office Line"))
            {
                if (olKey == null) return paths;
                foreach (var subKeyName in olKey.GetSubKeyNames())
                {
                    using (var version = olKey.OpenSubKey(subKeyName))
                    {
                        var root = version?.GetValue("Root") as string;
                        if (!string.IsNullOrWhiteSpace(root)) paths.Add(Path.Combine(root, "Shared"));
                    }
                }
            }
            return paths;
        }
    }
}
