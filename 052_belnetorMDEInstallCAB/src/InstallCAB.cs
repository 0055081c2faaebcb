/*
 * Starts external programs on Windows CE through coredll.dll and blocks until they exit. Install
 * runs the system CAB installer \Windows\WCELoad.exe on a given CAB path, and execute runs any
 * executable with an empty command line. Both create the process, wait on its handle with no
 * timeout, then close the thread and process handles. Their result reports only whether the
 * process could be created, never how it ended.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace belnetor.MDE.InstallCAB
{
    public static class InstallCAB
    {
        #region Platform Builder P/Invokes

        /// <summary>
        /// Mirrors the native process information record field by field in declaration order;
        /// CreateProcess fills in the two handles and the two IDs, and the caller must close both
        /// handles.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class ProcessInfo
        {
            public IntPtr hProcess;
            public IntPtr hThread;
            public int ProcessId;
            public int ThreadId;
        }

        readonly static IntPtr HWND_TOPMOST = new IntPtr(-1);
        readonly static IntPtr HWND_NOTOPMOST = new IntPtr(-2);
        readonly static IntPtr HWND_TOP = new IntPtr(0);
        readonly static IntPtr HWND_BOTTOM = new IntPtr(1);

        readonly static int FILE_DEVICE_HAL = 0x00000101;

        readonly static int FILE_ANY_ACCESS = 0x00000000;
        readonly static int METHOD_BUFFERED = 0x00000000;

        const int INVALID_HANDLE_VALUE = -1;
        /// <summary>
        /// Passed to WaitForSingleObject to wait with no timeout.
        /// </summary>
        const UInt32 INFINITE = 0xFFFFFFFF;
        const UInt32 SWP_NOSIZE = 0x0001;
        const UInt32 SWP_NOMOVE = 0x0002;
        const UInt32 SWP_NOZORDER = 0x0004;
        const UInt32 SWP_NOREDRAW = 0x0008;
        const UInt32 SWP_NOACTIVATE = 0x0010;
        const UInt32 SWP_FRAMECHANGED = 0x0020;
        const UInt32 SWP_SHOWWINDOW = 0x0040;
        const UInt32 SWP_HIDEWINDOW = 0x0080;
        const UInt32 SWP_NOCOPYBITS = 0x0100;
        const UInt32 SWP_NOOWNERZORDER = 0x0200;
        const UInt32 SWP_NOSENDCHANGING = 0x0400;

        [DllImport("coredll.dll", EntryPoint = "CreateProcess", SetLastError = true)]
        static extern bool CreateProcess(
                                                string imageName,
                                                string cmdLine,
                                                IntPtr lpProcessAttributes,
                                                IntPtr lpThreadAttributes,
                                                bool boolInheritHandles,
                                                int dwCreationFlags,
                                                IntPtr lpEnvironment,
                                                IntPtr lpszCurrentDir,
                                                byte[] si,
                                                InstallCAB.ProcessInfo pi);

        [DllImport("coredll.dll", EntryPoint = "CloseHandle", SetLastError = true)]
        static extern bool CloseHandle(IntPtr handle);

        [DllImport("coredll.dll", EntryPoint = "WaitForSingleObject", SetLastError = true)]
        static extern int WaitForSingleObject(IntPtr Handle, uint Wait);

		[DllImport("coredll.dll", EntryPoint="KernelIoControl", SetLastError=true)]
		static extern bool KernelIoControl (int IoControlCode, IntPtr InputBuffer,
		                                  int InputBufferSize, byte[] OutputBuffer,
		                                  int OutputBufferSize,
		                                  ref int BytesReturned);

		/// <summary>
		/// Packs an I/O control code from its four parts: device type in the upper 16 bits, access
		/// at bit 14, function at bit 2 and method in the low two bits. For example,
		/// FILE_DEVICE_HAL (0x101) with function 5, METHOD_BUFFERED and FILE_ANY_ACCESS gives
		/// 0x01010000 | 0x14 = 0x01010014.
		/// </summary>
		static int CTL_CODE (int DeviceType, int Function, 
		                              int Method, int Access)
		{
			return ((DeviceType) << 16) | ((Access) << 14) |
			       ((Function) << 2)| (Method);
		}

        [DllImport("coredll.dll", EntryPoint = "EnableWindow", SetLastError = true)]
        static extern bool EnableWindow(IntPtr hWnd, bool enabled);

        [DllImport("coredll.dll", EntryPoint = "FindWindow", SetLastError = true)]
        static extern IntPtr FindWindow(string lpClassName, string lpWindowName);

        [DllImport("coredll.dll", EntryPoint = "SetWindowPos", SetLastError = true)]
        static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int X, int Y, int cx, int cy, uint uFlags);

        [DllImport("coredll.dll", EntryPoint = "ShowWindow", SetLastError = true)]
        static extern bool ShowWindow(IntPtr hWnd, int nCmdShow);

        [DllImport("coredll.dll", EntryPoint = "GetLastError", SetLastError = true)]
        static extern int GetLastError();

        #endregion

        public static bool Install(string cabFileNameAndPath)
        {
            InstallCAB.ProcessInfo pi   =   new InstallCAB.ProcessInfo();
            // Zeroed buffer handed over as the startup information argument.
            byte[] si                   =   new byte[128];
            string wceLoad              =   @"\Windows\WCELoad.exe";
            // The CAB path is wrapped in double quotes so a path with spaces stays one argument;
            // for \mde_belege.cab the command line becomes /delete 1 /noui "\mde_belege.cab".
            string parameters           =   @"/delete 1 /noui " + '\"' + cabFileNameAndPath + '\"';

            // Anwendung ausfuehren
            bool result = CreateProcess(wceLoad, parameters, 
                                         IntPtr.Zero, IntPtr.Zero, 
                                         false, 0, IntPtr.Zero, 
                                         IntPtr.Zero, si, pi);

            if (result)
            {
                // Blocks the calling thread until the installer exits; when called from a form's
                // event handler, the form processes no messages meanwhile.
                WaitForSingleObject(pi.hProcess, INFINITE);
                // Both handles from CreateProcess are closed only on success, since a failed call
                // returns none.
                CloseHandle(pi.hThread);
                CloseHandle(pi.hProcess);
            }
      		// True means the installer started and finished, not that the installation succeeded,
      		// since the exit code is never read.
      		return result;
        }

        public static bool execute(string exeFileNameAndPath)
        {
            InstallCAB.ProcessInfo pi   =   new InstallCAB.ProcessInfo();
            byte[] si                   =   new byte[128];
           
            // Anwendung ausfuehren
            bool result = CreateProcess(exeFileNameAndPath, "",
                                         IntPtr.Zero, IntPtr.Zero,
                                         false, 0, IntPtr.Zero,
                                         IntPtr.Zero, si, pi);

            if (result)
            {
                WaitForSingleObject(pi.hProcess, INFINITE);
                CloseHandle(pi.hThread);
                CloseHandle(pi.hProcess);
            }
            return result;
        }

    }
}
