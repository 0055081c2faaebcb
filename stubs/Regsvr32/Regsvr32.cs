// Stand-in for Windows' regsvr32.exe ("regsvr32 [/u] [/s] file"). Windows runs the file's own
// DllRegisterServer/DllUnregisterServer; native DLLs cannot be loaded here, so this stand-in
// handles .NET COM servers and writes (or removes) what their registration holds: the type
// library (assembly Guid, version, file), the COM-visible classes with Guid (CLSID, InprocServer32,
// ProgId) and interfaces with Guid (Interface\{iid}\TypeLib). Exit codes are regsvr32's:
// 0 done, 1 bad arguments, 3 file cannot be loaded.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;

static class Regsvr32
{
    static int Main(string[] args)
    {
        bool unregister = args.Any(a => a.Equals("/u", StringComparison.OrdinalIgnoreCase));
        // Only one file is taken: the last argument that does not start with a slash, or that
        // names an existing file. Every switch but /u is ignored, /s included, whereas regsvr32
        // itself handles each file named and acts on /s, /i and /n.
        string file = args.LastOrDefault(a => !a.StartsWith("/") || File.Exists(a));
        if (file == null) { Console.Error.WriteLine("regsvr32 [/u] [/s] file"); return 1; }

        Assembly assembly;
        try { assembly = Assembly.LoadFrom(Path.GetFullPath(file)); }
        catch (Exception ex)
        {
            Console.Error.WriteLine("LoadLibrary(\"{0}\") failed: {1}", file, ex.Message);
            return 3;
        }

        var root = Registry.ClassesRoot;
        string libId = Braced(assembly.GetCustomAttribute<GuidAttribute>());
        Version version = assembly.GetName().Version;
        string libKey = string.Format(@"TypeLib\{0}\{1}.{2}", libId, version.Major, version.Minor);
        bool comVisible = assembly.GetCustomAttribute<ComVisibleAttribute>()?.Value ?? true;

        if (libId != null)
        {
            if (unregister)
            {
                root.DeleteSubKeyTree(libKey, false);
                // Like UnRegisterTypeLib: the library key goes once no version is left under it.
                using (var lib = root.OpenSubKey(@"TypeLib\" + libId))
                    if (lib != null && lib.SubKeyCount == 0) root.DeleteSubKey(@"TypeLib\" + libId);
            }
            else
            {
                root.CreateSubKey(libKey).SetValue("", assembly.GetName().Name);
                root.CreateSubKey(libKey + @"\0\win32").SetValue("", assembly.Location);
                root.CreateSubKey(libKey + @"\FLAGS").SetValue("", "0");
                root.CreateSubKey(libKey + @"\HELPDIR").SetValue("", Path.GetDirectoryName(assembly.Location));
            }
        }

        foreach (Type type in assembly.GetExportedTypes())
        {
            string guid = Braced(type.GetCustomAttribute<GuidAttribute>());
            if (guid == null || !(type.GetCustomAttribute<ComVisibleAttribute>()?.Value ?? comVisible)) continue;
            if (type.IsInterface)
            {
                string key = @"Interface\" + guid;
                if (unregister) { root.DeleteSubKeyTree(key, false); continue; }
                root.CreateSubKey(key).SetValue("", type.Name);
                root.CreateSubKey(key + @"\ProxyStubClsid32").SetValue("", "{00020424-0000-0000-C000-000000000046}");
                if (libId != null) root.CreateSubKey(key + @"\TypeLib").SetValue("", libId);
            }
            else if (type.IsClass && !type.IsAbstract)
            {
                string key = @"CLSID\" + guid;
                string progId = type.GetCustomAttribute<ProgIdAttribute>()?.Value ?? type.FullName;
                if (unregister) { root.DeleteSubKeyTree(key, false); root.DeleteSubKeyTree(progId, false); continue; }
                root.CreateSubKey(key).SetValue("", type.FullName);
                var server = root.CreateSubKey(key + @"\InprocServer32");
                server.SetValue("", "mscoree.dll");
                server.SetValue("ThreadingModel", "Both");
                server.SetValue("Class", type.FullName);
                server.SetValue("Assembly", assembly.FullName);
                server.SetValue("RuntimeVersion", assembly.ImageRuntimeVersion);
                server.SetValue("CodeBase", new Uri(assembly.Location).AbsoluteUri);
                root.CreateSubKey(key + @"\ProgId").SetValue("", progId);
                if (libId != null) root.CreateSubKey(key + @"\TypeLib").SetValue("", libId);
                root.CreateSubKey(progId).SetValue("", type.FullName);
                root.CreateSubKey(progId + @"\CLSID").SetValue("", guid);
            }
        }

        // The result goes to the console even with /s, and failures go only to standard error;
        // regsvr32 itself reports in message boxes, which /s suppresses.
        Console.WriteLine("{0} in {1} succeeded.", unregister ? "DllUnregisterServer" : "DllRegisterServer", file);
        return 0;
    }

    static string Braced(GuidAttribute attribute)
    {
        return attribute == null ? null : new Guid(attribute.Value).ToString("B").ToUpperInvariant();
    }
}
