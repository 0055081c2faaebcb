/*
 * Launches external Windows CE programs through P/Invoke calls into coredll.dll and blocks until
 * each one exits. Install runs the system CAB installer on a given CAB path, and execute runs any
 * executable with an empty command line. Both follow the same sequence: create the process, wait
 * on its handle with no timeout, then close the thread and process handles. The bool they return
 * only reports whether the process could be started, not how it ended.
 */
using System;
using System.Runtime.InteropServices;

namespace belnetor.MDE.Device.App
{
    public static class InstallCAB
    {
        /// <summary>
        /// Sequential layout keeps the field order hProcess, hThread, ProcessId, ThreadId, so the
        /// native PROCESS_INFORMATION structure matches it. Because it is a class, it is marshalled
        /// by reference and CreateProcess fills it in place.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public class ProcessInfo
        {
            public IntPtr hProcess;
            public IntPtr hThread;
            public Int32 ProcessId;
            public Int32 ThreadId;
            public ProcessInfo()
            {
            }
        }
        /// <summary>
        /// The native call writes the started process's handles and ids into pi. SetLastError keeps
        /// the native error code available to the managed caller.
        /// </summary>
        [DllImportAttribute("coredll.dll", EntryPoint = "CreateProcess", SetLastError = true)]
        extern static bool CreateProcess(
            string imageName,
            string cmdLine,
            IntPtr lpProcessAttributes,
            IntPtr lpThreadAttributes,
            bool boolInheritHandles,
            int dwCreationFlags,
            IntPtr lpEnvironment,
            IntPtr lpszCurrentDir,
            byte[] si,
            ProcessInfo pi
        );
        [DllImportAttribute("coredll.dll", EntryPoint = "CloseHandle", SetLastError = true)]
        extern static bool CloseHandle(IntPtr handle);
        [DllImportAttribute("coredll.dll", EntryPoint = "WaitForSingleObject", SetLastError = true)]
        extern static Int32 WaitForSingleObject(IntPtr Handle, UInt32 Wait);
        /// <summary>
        /// The output buffer is a plain byte array; BytesReturned is passed by ref so the native
        /// side can report how many bytes it wrote.
        /// </summary>
        [DllImportAttribute("coredll.dll", EntryPoint = "KernelIoControl", SetLastError = true)]
        extern static bool KernelIoControl(Int32 IoControlCode, IntPtr InputBuffer, Int32 InputBufferSize, Byte[]
        OutputBuffer, Int32 OutputBufferSize, ref Int32 BytesReturned);
        static readonly IntPtr HWND_TOPMOST = new IntPtr(-1);
        static readonly IntPtr HWND_NOTOPMOST = new IntPtr(-2);
        static readonly IntPtr HWND_TOP = new IntPtr(0);
        static readonly IntPtr HWND_BOTTOM = new IntPtr(1);
        [DllImportAttribute("coredll.dll", EntryPoint = "EnableWindow", SetLastError = true)]
        extern static bool EnableWindow(IntPtr hWnd, bool enabled);
        [DllImportAttribute("coredll.dll", EntryPoint = "FindWindow", SetLastError = true)]
        extern static IntPtr FindWindow(string lpClassName, string lpWindowName);
        [DllImportAttribute("coredll.dll", EntryPoint = "SetWindowPos", SetLastError = true)]
        extern static bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, Int32 X, Int32 Y,
 Int32 cx, Int32 cy, UInt32 uFlags);
        const UInt32 SWP_NOSIZE             = 0x0001; 
        const UInt32 SWP_NOMOVE             = 0x0002; 
        const UInt32 SWP_NOZORDER           = 0x0004; 
        const UInt32 SWP_NOREDRAW           = 0x0008; 
        const UInt32 SWP_NOACTIVATE         = 0x0010; 
        const UInt32 SWP_FRAMECHANGED       = 0x0020;  /* The frame changed: send WM_NCCALCSIZE */
        const UInt32 SWP_SHOWWINDOW         = 0x0040; 
        const UInt32 SWP_HIDEWINDOW         = 0x0080; 
        const UInt32 SWP_NOCOPYBITS         = 0x0100; 
        const UInt32 SWP_NOOWNERZORDER      = 0x0200;
        const UInt32 SWP_NOSENDCHANGING     = 0x0400;  /* Don't send WM_WINDOWPOSCHANGING */
        [DllImportAttribute("coredll.dll", EntryPoint = "ShowWindow", SetLastError = true)]
        extern static bool ShowWindow(IntPtr hWnd, Int32 nCmdShow);
        [DllImportAttribute("coredll.dll", EntryPoint = "GetLastError", SetLastError = true)]
        extern static Int32 GetLastError();

        static readonly Int32 FILE_DEVICE_HAL = 0x101;
        static readonly Int32 FILE_ANY_ACCESS = 0x0000;
        static readonly Int32 METHOD_BUFFERED = 0x0000;
        const int INVALID_HANDLE_VALUE = -1;
        const UInt32 INFINITE = 0xFFFFFFFF;
        /// <summary>
        /// Define CTL_CODE
        /// </summary>
        static Int32 CTL_CODE(Int32 DeviceType, Int32 Function, Int32 Method, Int32 Access)
        {
            return (((DeviceType) << 16) | ((Access) << 14) | ((Function) << 2) | (Method));
        }
        /// <summary>
        /// insatll (auspacken) , eine gewünschte Datei aud dem MDE-Zwischenspeicher in den Hauptspeicher
        /// </summary>
        /// <param name="cabFileNameAndPath">gewünschten Datei aud dem MDE-Zwischenspeicher </param>
        /// <returns></returns>
        public static bool Install(string cabFileNameAndPath)
        {
            ProcessInfo pi = new ProcessInfo();
            // The zero-filled 128-byte buffer is passed in the startup-info parameter slot of
            // CreateProcess.
            byte[] Bytes = new byte[128];
            string file = @"\Windows\WCELoad.exe";
            // The quotes keep a path that contains spaces together as a single argument. /noui
            // suppresses installer prompts, and /delete 0 tells wceload to keep the CAB file after
            // installation.
            string args = "/delete 0 /noui " + '"'+ cabFileNameAndPath+'"';
            
            bool b = CreateProcess(file, args, IntPtr.Zero, IntPtr.Zero,
            false, 0, IntPtr.Zero, IntPtr.Zero, Bytes, pi);
            if (b)
            {
                // The INFINITE wait blocks the calling thread until the installer exits, so the
                // method returns only after the unpacking has finished.
                WaitForSingleObject(pi.hProcess, INFINITE);
                // The handles are closed only when creation succeeded, because pi holds no valid
                // handles after a failed call.
                CloseHandle(pi.hThread);
                CloseHandle(pi.hProcess);
            }
            return b;
        }

        /// <summary>
        /// execute
        /// </summary>
        public static bool execute(string exeFileNameAndPath)
        {
            ProcessInfo pi = new ProcessInfo();
            byte[] Bytes = new byte[128];

            // An empty command line starts the executable with no arguments; as in Install, the
            // caller is blocked until it exits.
            bool b = CreateProcess(exeFileNameAndPath, "", IntPtr.Zero, IntPtr.Zero,
            false, 0, IntPtr.Zero, IntPtr.Zero, Bytes, pi);
            if (b)
            {
                WaitForSingleObject(pi.hProcess, INFINITE);
                CloseHandle(pi.hThread);
                CloseHandle(pi.hProcess);
            }
            return b;
        }
    }
}
