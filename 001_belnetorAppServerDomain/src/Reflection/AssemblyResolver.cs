/*
 * Resolves assemblies the runtime cannot find by searching a list of directories for a matching
 * .dll file, and supplies candidate directory lists. Initialize stores the paths and hooks
 * AppDomain.AssemblyResolve. ResolveAssembly then scans the paths in order, loads the first exact
 * file match, and caches it by file name so later requests get the same Assembly. GetPluginsPaths
 * and GetOlPaths build directory lists from a local plugins folder and from registry subkeys.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace belnetor.App.Server.Domain.Reflection
{
    static class AssemblyResolver
    {
        public static void Initialize(List<string> searchPaths)
        {
            // Unsubscribing first keeps repeated calls from attaching the handler twice. A null or
            // empty list leaves resolution unhooked.
            _loadedAssemblies.Clear();
            AppDomain.CurrentDomain.AssemblyResolve -= ResolveAssembly;
            if (searchPaths == null || searchPaths.Count == 0)
            {
                return;
            }
            _searchPaths = searchPaths;
            AppDomain.CurrentDomain.AssemblyResolve += ResolveAssembly;
        }
        static List<string> _searchPaths;
        static Assembly ResolveAssembly(object sender, ResolveEventArgs args)
        {            
            var name = args.Name.Split(',')[0];            
            name = new AssemblyName(args.Name).Name + ".dll";
            Assembly ret;
            if (_loadedAssemblies.ContainsKey(name)) ret = _loadedAssemblies[name];
            else
            {
                // Stays null when no path holds the file, so the runtime reports the failure.
                ret = null;
                foreach (var searchPath in _searchPaths)
                {
                    logger.Trace("trying resolve assembly " + name + " search path " + searchPath);
                    // GetFiles treats the name as a pattern, so the comparison keeps only an exact
                    // match.
                    var fi = new DirectoryInfo(searchPath).GetFiles(name).FirstOrDefault(fileInfo => fileInfo.Name == name);
                    if (fi == null) continue;
                    ret = Assembly.LoadFrom(fi.FullName);
                    _loadedAssemblies.Add(name, ret);
                    break;
                }
            }
            return ret;
        }
        static Dictionary<string, Assembly> _loadedAssemblies = new Dictionary<string, Assembly>();
        static Logger logger = LogManager.GetCurrentClassLogger();

        public static string AssemblyDirectory
        {
            get
            {
                string codeBase = Assembly.GetExecutingAssembly().CodeBase;
                UriBuilder uri = new UriBuilder(codeBase);
                string path = Uri.UnescapeDataString(uri.Path);
                return Path.GetDirectoryName(path);
            }
        }
        public static List<string> GetPluginsPaths()
        {
            var fi = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            fi = Path.Combine(fi, "plugins");
            if (!Directory.Exists(fi)) return new List<string>();
            // Returns only the immediate subdirectories of "plugins".
            return Directory.GetDirectories(fi).ToList();
        }
        public static List<string> GetOlPaths()
        {
            var u = new List<string>();
            var olKey= Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\Office Line");
            if (olKey == null) return u;
            foreach (var subKeyName in olKey.GetSubKeyNames())
            {
                var r = olKey.OpenSubKey(subKeyName);
                // Each subkey's Root value yields its "Shared" subfolder. Blank roots are skipped.
                var root = (string)r.GetValue("Root");
                if (string.IsNullOrWhiteSpace(root)) continue;
                var fi= Path.Combine(root,"Shared");
                if (!string.IsNullOrWhiteSpace(root)) u.Add(fi);                
            }
            return u;
            
        }
    }
}
