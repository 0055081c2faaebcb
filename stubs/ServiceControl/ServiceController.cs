// Stands in for the Windows service control manager behind System.ServiceProcess.ServiceController.
// A service is installed by a file <name>.service in the services folder (setting SERVICECONTROL_DIR,
// default <temp>/servicecontrol) whose first line is the program (an .exe runs under mono).
// Start runs it in its folder with a named pipe as console input (<name>.stdin) and the output in
// <name>.log, and keeps its process id in <name>.pid; Stop sends Enter to the console, which ends
// a console host; the status is Running while that process lives.
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus
    {
        Stopped = 1,
        StartPending = 2,
        StopPending = 3,
        Running = 4,
        ContinuePending = 5,
        PausePending = 6,
        Paused = 7
    }

    public class ServiceController
    {
        private readonly string _name;
        private readonly string _machineName;

        public ServiceController(string name, string machineName)
        {
            _name = name;
            _machineName = machineName;
        }

        public string ServiceName { get { return _name; } }
        public string MachineName { get { return _machineName; } }

        private static string ServicesDir
        {
            get
            {
                string dir = Environment.GetEnvironmentVariable("SERVICECONTROL_DIR");
                return string.IsNullOrEmpty(dir) ? Path.Combine(Path.GetTempPath(), "servicecontrol") : dir;
            }
        }

        private string FileOf(string extension)
        {
            return Path.Combine(ServicesDir, _name + extension);
        }

        private string ProgramPath()
        {
            string file = FileOf(".service");
            string program = File.Exists(file) ? File.ReadAllLines(file)[0].Trim() : null;
            if (string.IsNullOrEmpty(program))
                throw new InvalidOperationException(string.Format("Service {0} was not found on computer '{1}'.", _name, _machineName));
            return program;
        }

        public ServiceControllerStatus Status
        {
            get
            {
                ProgramPath();
                return IsRunning() ? ServiceControllerStatus.Running : ServiceControllerStatus.Stopped;
            }
        }

        private bool IsRunning()
        {
            string pidFile = FileOf(".pid");
            if (!File.Exists(pidFile))
                return false;
            string stat = "/proc/" + File.ReadAllText(pidFile).Trim() + "/stat";
            if (File.Exists(stat))
            {
                string text = File.ReadAllText(stat);
                // the state letter follows the program name in parentheses; a zombie has ended
                if (text.Substring(text.LastIndexOf(')') + 2, 1) != "Z")
                    return true;
            }
            File.Delete(pidFile);
            return false;
        }

        public void Start()
        {
            string program = ProgramPath();
            if (IsRunning())
                throw new InvalidOperationException(string.Format("An instance of the service {0} is already running.", _name));
            string fifo = FileOf(".stdin");
            if (!File.Exists(fifo))
                Run("mkfifo", Quote(fifo));
            string command = program.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) ? "mono \\\"$0\\\"" : "\\\"$0\\\"";
            // "<>" opens the pipe for reading and writing, so the program never sees its end
            ProcessStartInfo start = new ProcessStartInfo("/bin/sh",
                "-c \"exec " + command + " <> \\\"$1\\\" >> \\\"$2\\\" 2>&1\" " + Quote(program) + " " + Quote(fifo) + " " + Quote(FileOf(".log")))
            {
                UseShellExecute = false,
                WorkingDirectory = Path.GetDirectoryName(program)
            };
            Process process = Process.Start(start);
            File.WriteAllText(FileOf(".pid"), process.Id.ToString());
        }

        public void Stop()
        {
            ProgramPath();
            if (!IsRunning())
                throw new InvalidOperationException(string.Format("The service {0} is not running.", _name));
            using (FileStream console = new FileStream(FileOf(".stdin"), FileMode.Open, FileAccess.Write))
            {
                console.WriteByte((byte)'\n');
            }
        }

        public void WaitForStatus(ServiceControllerStatus desiredStatus, TimeSpan timeout)
        {
            DateTime end = DateTime.Now + timeout;
            while (Status != desiredStatus)
            {
                if (DateTime.Now > end)
                    throw new TimeoutException(string.Format("Time out has expired and the operation has not been completed ({0}).", _name));
                Thread.Sleep(250);
            }
        }

        private static string Quote(string text)
        {
            return "\"" + text + "\"";
        }

        private static void Run(string program, string arguments)
        {
            using (Process process = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false }))
            {
                process.WaitForExit();
            }
        }
    }
}
