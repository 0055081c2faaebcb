/*
 * Lists the running processes through the Toolhelp snapshot API and turns each entry into a
 * Process object. GetProcesses takes a process snapshot and prepares a byte buffer whose first
 * field holds the entry size. Process32First and Process32Next then overwrite that same buffer for
 * each process in turn. PROCESSENTRY32 decodes the buffer at fixed byte offsets, and the private
 * constructor copies the ID, name, thread count and base address out of it, which Kill later
 * relies on.
 */
using System;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace belnetor.MDE.InstallCAB
{
    public class Process
    {
        private const int TH32CS_SNAPPROCESS = 2;
        private const int PROCESS_TERMINATE = 0x0001;
        private const int INVALID_HANDLE_VALUE = -1;

        public string processName;
        /// <summary>
        /// Filled by GetProcesses with the process ID from the snapshot, cast through int.
        /// </summary>
        public IntPtr handle;
        public int threadCount;
        public int baseAddress;

        /// <summary>
        /// Managed view of the native process entry, read and written as a raw byte array rather
        /// than through marshalling.
        /// </summary>
        public class PROCESSENTRY32
        {
            private const int SizeOffset = 0 * sizeof(uint);
            private const int UsageOffset = 1 * sizeof(uint);
            private const int ProcessIDOffset = 2 * sizeof(uint);
            private const int DefaultHeapIDOffset = 3 * sizeof(uint);
            private const int ModuleIDOffset = 4 * sizeof(uint);
            private const int ThreadsOffset = 5 * sizeof(uint);
            private const int ParentProcessIDOffset = 6 * sizeof(uint);
            private const int PriClassBaseOffset = 7 * sizeof(uint);
            private const int dwFlagsOffset = 8 * sizeof(uint);
            /// <summary>
            /// Every field before the name is four bytes, so the name starts at 9 × 4 = 36. The
            /// name holds 260 two-byte characters, which puts MemoryBase at 36 + 520 = 556,
            /// AccessKey at 560 and the whole entry at 564 bytes.
            /// </summary>
            private const int ExeFileOffset = 9 * sizeof(uint);
            private const int MemoryBaseOffset = 9 * sizeof(uint) + 260 * sizeof(char);
            private const int AccessKeyOffset = 9 * sizeof(uint) + 260 * sizeof(char) + 1 * sizeof(uint);
            private const int Size = 9 * sizeof(uint) + 260 * sizeof(char) + 2 * sizeof(uint);
            private const int MAX_PATH = 260;

            public uint dwSize;
            public uint cntUsage;
            public uint th32ProcessID;
            public uint th32DefaultHeapID;
            public uint th32ModuleID;
            public uint cntThreads;
            public uint th32ParentProcessID;
            public int pcPriClassBase;
            public uint dwFlags;
            public string szExeFile;
            public uint th32MemoryBase;
            public uint th32AccessKey;

            public PROCESSENTRY32()
            {
            }

            /// <summary>
            /// Decodes an entry from a buffer that Process32First or Process32Next has filled; the
            /// buffer must be at least Size bytes long or the reads at the later offsets throw.
            /// </summary>
            public PROCESSENTRY32(byte[] aData)
            {
                dwSize = GetUInt(aData, SizeOffset);
                cntUsage = GetUInt(aData, UsageOffset);
                th32ProcessID = GetUInt(aData, ProcessIDOffset);
                th32DefaultHeapID = GetUInt(aData, DefaultHeapIDOffset);
                th32ModuleID = GetUInt(aData, ModuleIDOffset);
                cntThreads = GetUInt(aData, ThreadsOffset);
                th32ParentProcessID = GetUInt(aData, ParentProcessIDOffset);
                // The field is declared int, so its four bytes are cast unchecked from uint;
                // 0xFFFFFFFF would become -1.
                pcPriClassBase = (int)GetUInt(aData, PriClassBaseOffset);
                dwFlags = GetUInt(aData, dwFlagsOffset);
                // GetString receives MAX_PATH as a byte count, so it decodes 260 bytes, that is
                // 130 UTF-16 characters, including whatever follows the terminating zero.
                szExeFile = GetString(aData, ExeFileOffset, MAX_PATH);
                th32MemoryBase = GetUInt(aData, MemoryBaseOffset);
                th32AccessKey = GetUInt(aData, AccessKeyOffset);
            }

            /// <summary>
            /// Builds the zero-filled buffer passed to the snapshot calls, with only dwSize set to
            /// 564; the Toolhelp functions read that size to learn how large the caller's record
            /// is.
            /// </summary>
            public byte[] ToByteArray()
            {
                byte[] Result = new byte[Size];
                SetUInt(Result, SizeOffset, Size);
                return Result;
            }

            private static uint GetUInt(byte[] aData, int Offset)
            {
                return BitConverter.ToUInt32(aData, Offset);
            }

            private static void SetUInt(byte[] aData, int Offset, int Value)
            {
                byte[] Data = BitConverter.GetBytes(Value);
                Buffer.BlockCopy(Data, 0, aData, Offset, Data.Length);
            }

            private static ushort GetUShort(byte[] aData, int Offset)
            {
                return BitConverter.ToUInt16(aData, Offset);
            }

            private static void SetUShort(byte[] aData, int Offset, int Value)
            {
                byte[] Data = BitConverter.GetBytes((short)Value);
                Buffer.BlockCopy(Data, 0, aData, Offset, Data.Length);
            }
            private static string GetString(byte[] aData, int Offset, int Length)
            {
                string Result = Encoding.Unicode.GetString(aData, Offset, Length);
                return Result;
            }

            private static void SetString(byte[] aData, int Offset, string Value)
            {
                byte[] Data = Encoding.ASCII.GetBytes(Value);
                Buffer.BlockCopy(Data, 0, aData, Offset, Data.Length);
            }

            public string Name
            {
                get
                {
                    // Cuts the name at the first zero character; if none occurs within the decoded
                    // characters, IndexOf returns -1 and Substring throws
                    // ArgumentOutOfRangeException.
                    return szExeFile.Substring(0, szExeFile.IndexOf('\0'));
                }
            }

            public ulong PID
            {
                get
                {
                    return th32ProcessID;
                }
            }

            public ulong BaseAddress
            {
                get
                {
                    return th32MemoryBase;
                }
            }

            public ulong ThreadCount
            {
                get
                {
                    return cntThreads;
                }
            }
        }

        [DllImport("toolhelp.dll", EntryPoint = "CreateToolhelp32Snapshot")]
        public static extern IntPtr CreateToolhelp32Snapshot(
            uint flags,
            uint processid);

        [DllImport("toolhelp.dll", EntryPoint = "CloseToolhelp32Snapshot")]
        public static extern int CloseToolhelp32Snapshot(
            IntPtr handle);

        [DllImport("toolhelp.dll", EntryPoint = "Process32First")]
        public static extern int Process32First(
            IntPtr handle,
            byte[] pe);

        [DllImport("toolhelp.dll", EntryPoint = "Process32Next")]
        public static extern int Process32Next(
            IntPtr handle,
            byte[] pe);

        [DllImport("coredll.dll", EntryPoint = "OpenProcess")]
        private static extern IntPtr OpenProcess(
            Int32 flags,
            bool fInherit,
            Int32 PID);

        [DllImport("coredll.dll", EntryPoint = "TerminateProcess")]
        private static extern bool TerminateProcess(
      IntPtr hProcess,
      uint ExitCode);

        [DllImport("coredll.dll", EntryPoint = "CloseHandle")]
        private static extern bool CloseHandle(
            IntPtr handle);

		[DllImport("coredll.dll", EntryPoint = "GetExitCodeProcess")]
		private static extern bool GetExitCodeProcess(
			IntPtr handle,
			ref UInt32 lpExitCode);

        [DllImport("coredll.dll", EntryPoint = "BringWindowToTop")]
        private static extern bool BringWindowToTop(
            IntPtr handle,
            int nCmdShow);

        public Process()
        {
        }

        private Process(IntPtr id, string procname, int threadcount, int baseaddress)
        {
            handle = id;
            processName = procname;
            threadCount = threadcount;
            baseAddress = baseaddress;
        }

        public static Process[] GetProcesses()
        {
            ArrayList Result = new ArrayList();

            IntPtr Handle = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS, 0);
            // A snapshot handle that is zero or negative, including INVALID_HANDLE_VALUE (-1),
            // counts as failure and leads to the exception below.
            if (Handle.ToInt32() > 0)
            {
                try
                {
                    PROCESSENTRY32 pe;
                    PROCESSENTRY32 pe0 = new PROCESSENTRY32();
                    // One buffer serves every call and keeps dwSize between calls; each entry is
                    // decoded into a new PROCESSENTRY32 before the next call overwrites the
                    // buffer.
                    byte[] data = pe0.ToByteArray();
                    int Succ = Process32First(Handle, data);
                    // The loop continues only while the call returns exactly 1 and stops at the
                    // first other value, which ends the list.
                    while (Succ == 1)
                    {
                        pe = new PROCESSENTRY32(data);
                        Process p = new Process(new IntPtr((int)pe.PID), pe.Name, (int)pe.ThreadCount, (int)pe.BaseAddress);
                        Result.Add(p);
                        Succ = Process32Next(Handle, data);
                    }

                }
                catch (Exception e)
                {
                    // Any error while decoding is rethrown as a plain Exception carrying only the
                    // message, so the original type and stack trace are lost.
                    throw new Exception("Exception: " + e.Message);
                }

                CloseToolhelp32Snapshot(Handle);

                // Copies the collected objects into a typed array in snapshot order; if the first
                // call already failed, the array is empty.
                return (Process[])Result.ToArray(typeof(Process));
            }
            else
            {
                throw new Exception("Unable to create snapshot");
            }
        }

		/// <summary>
		/// Reads the exit code for the handle field and passes it to TerminateProcess; the results
		/// of both calls are ignored, so a failure goes unreported.
		/// </summary>
		public void Kill()
		{
			UInt32 exitcode = 0;
			GetExitCodeProcess(handle, ref exitcode);
			TerminateProcess(handle, exitcode);
		}
    }
}
