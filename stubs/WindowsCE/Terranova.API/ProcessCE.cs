// Stand-in for Terranova.API (ProcessCE / ProcessInfo), a Windows CE process helper library.
// Lists, finds and kills processes through System.Diagnostics. A process's FullPath is its main
// module's file name; a Mono program shows as "mono" there, so its first argument (the .exe) is
// taken from /proc/<pid>/cmdline where that exists.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using SysProcess = System.Diagnostics.Process;

namespace Terranova.API
{
    public class ProcessInfo
    {
        private readonly int _pid;
        private readonly string _fullPath;

        internal ProcessInfo(int pid, string fullPath)
        {
            _pid = pid;
            _fullPath = fullPath;
        }

        public int Pid { get { return _pid; } }

        public string FullPath { get { return _fullPath; } }

        public void Kill()
        {
            try
            {
                using (SysProcess p = SysProcess.GetProcessById(_pid)) p.Kill();
            }
            catch (ArgumentException)
            {
                // already gone
            }
            catch (InvalidOperationException)
            {
            }
        }
    }

    public static class ProcessCE
    {
        public static ProcessInfo[] GetProcesses()
        {
            List<ProcessInfo> result = new List<ProcessInfo>();
            foreach (SysProcess p in SysProcess.GetProcesses())
            {
                string path = PathOf(p);
                if (path.Length > 0) result.Add(new ProcessInfo(p.Id, path));
                p.Dispose();
            }
            return result.ToArray();
        }

        public static bool IsRunning(string fullPath)
        {
            return FindProcessPID(fullPath) != 0;
        }

        /// <summary>Process id of the first process with this full path, 0 if none runs.</summary>
        public static int FindProcessPID(string fullPath)
        {
            foreach (ProcessInfo p in GetProcesses())
            {
                if (string.Equals(p.FullPath, fullPath, StringComparison.OrdinalIgnoreCase)) return p.Pid;
            }
            return 0;
        }

        public static bool FindAndKill(string fullPath)
        {
            int pid = FindProcessPID(fullPath);
            if (pid == 0) return false;
            new ProcessInfo(pid, fullPath).Kill();
            return true;
        }

        private static string PathOf(SysProcess p)
        {
            string cmdline = "/proc/" + p.Id + "/cmdline";
            try
            {
                if (File.Exists(cmdline))
                {
                    string[] args = File.ReadAllText(cmdline, Encoding.UTF8).Split('\0');
                    if (args.Length > 1 && Path.GetFileNameWithoutExtension(args[0]).StartsWith("mono", StringComparison.Ordinal))
                    {
                        foreach (string a in args)
                        {
                            if (a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase)) return Path.GetFullPath(a);
                        }
                    }
                    if (args[0].Length > 0) return args[0];
                }
                return p.MainModule.FileName;
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }
    }
}
