/*
 * Wraps Windows CE RAS functions from coredll.dll to list active dial-up connections, hang them
 * up, test whether a named entry is connected, and dial an entry. GetAllConnections is the base
 * for every hang-up and state method and throws on any RAS error. CloseAllConnections swallows
 * those errors, while ConnectionState and CloseConnection show them in a message box. RasDial
 * builds its parameter block as a raw byte buffer instead of marshaling a struct.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace belnetor.MDE.Device.App
{
    class RAS
    {
        #region RAS

        /// <summary>
        /// Return codes compared against RAS results; ERROR_BUFFER_TOO_SMALL works out to 600 + 3 =
        /// 603.
        /// </summary>
        private const int SUCCESS = 0;
        private const int ERROR_NOT_ENOUGH_MEMORY = 8;
        private const int RASBASE = 600;
        private const int ERROR_BUFFER_TOO_SMALL = RASBASE + 3;
        private const int ERROR_INVALID_SIZE = 632;

        /// <summary>
        /// With 20 here, szEntryName in RASCONN holds 21 characters, including the terminating
        /// zero.
        /// </summary>
        private const int RAS_MaxEntryName = 20;
        public struct RASDIALPARAMS
        {
            public int dwSize;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256 + 1)]
            public string szEntryName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128 + 1)]
            public string szPhoneNumber;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128 + 1)]
            public string szCallbackNumber;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256 + 1)]
            public string szUserName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256 + 1)]
            public string szPassword;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 15 + 1)]
            public string szDomain;
        };

        /// <summary>
        /// dwSize must be set to Marshal.SizeOf(RASCONN) before enumerating; otherwise RAS returns
        /// ERROR_INVALID_SIZE.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        public struct RASCONN
        {
            public int dwSize;
            public IntPtr hrasconn;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = RAS_MaxEntryName + 1)]
            public string szEntryName;
        };


        [DllImport("coredll.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern uint RasEnumConnections(
        [In, Out] RASCONN[] rasconn, [In, Out] ref int cb, out int connections);

        [DllImport("coredll.dll")]
        private static extern uint RasHangUp(IntPtr pRasConn);

        [DllImport("coredll.dll")]
        private static extern uint RasDial(IntPtr dialExtensions, IntPtr phoneBookPath, IntPtr rasDialParam, uint NotifierType, IntPtr notifier, ref IntPtr pRasConn);

        #region FindAllConnections
        /// <summary>
        /// First tries a one-element array. On ERROR_BUFFER_TOO_SMALL, cb holds the needed bytes,
        /// so with three connections cb is three struct sizes and a three-element array is
        /// allocated and the call repeated. Throws on a size mismatch, any other nonzero code, or a
        /// count larger than the array.
        /// </summary>
        public static RASCONN[] GetAllConnections()
        {
            RASCONN[] rasResult = new RASCONN[1];
            RASCONN[] ret = rasResult;

            rasResult[0].dwSize = Marshal.SizeOf(typeof(RASCONN));
            int cb = rasResult[0].dwSize;
            int connections = 0;
            uint rc = RasEnumConnections(rasResult, ref cb, out connections);
            if (rc == ERROR_INVALID_SIZE)
            {
                throw (new Exception("RAS: RASCONN data structure has invalid format"));
            }
            if (rc == ERROR_BUFFER_TOO_SMALL && cb != 0)
            {
                ret = new RASCONN[cb / Marshal.SizeOf(typeof(RASCONN))];
                // Copies the first element so the resized array starts with the dwSize value RAS
                // checks.
                ret[0] = rasResult[0];
                rc = RasEnumConnections(ret, ref cb, out connections);
            }
            if (rc != SUCCESS)
            {
                throw (new Exception("RAS returns error: " + rc.ToString()));
            }
            if (connections > ret.Length)
            {
                throw (new Exception("RAS: error retrieving correct connection count"));
            }
            // With no connections the one-element array would still hold an empty entry, so an
            // empty array is returned and callers' loops do nothing.
            if (connections == 0)
            {
                ret = new RASCONN[0];
            }
            return ret;
        }
        #endregion

        /// <summary>
        /// Open reuses SUCCESS (0) and Close is 1; ConnectionState uses these only as its return
        /// values.
        /// </summary>
        public enum RASCONNECTIONSTATE
        {
            Open = SUCCESS,
            Close = 1,
        }

        /// <summary>
        /// Close All RAS connection
        /// </summary>
        public static void CloseAllConnections()
        {
            // Hangs up every enumerated connection; any exception, including one from enumeration,
            // is discarded.
            try
            {
                RASCONN[] rasConnection = GetAllConnections();

                for (int index = 0; index < rasConnection.Length; index++)
                {
                    RasHangUp(rasConnection[index].hrasconn);
                }

            }
            catch
            {
            }
        }

        /// <summary>
        /// Check RAS connection state
        /// </summary>
        /// <param name="EntryName">RAS Name</param>
        /// <returns>
        /// RASCONNECTIONSTATE.Open : RAS Open state
        /// RASCONNECTIONSTATE.Close :RAS Close state
        /// </returns>
        public static RASCONNECTIONSTATE ConnectionState(string EntryName)
        {
            // Starts as Close and becomes Open if any active connection's entry name equals
            // EntryName exactly (case-sensitive); after an error it stays Close.
            RASCONNECTIONSTATE status = RASCONNECTIONSTATE.Close;

            try
            {
                foreach (RAS.RASCONN ras in RAS.GetAllConnections())
                {
                    if (ras.szEntryName == EntryName)
                        status = RAS.RASCONNECTIONSTATE.Open;
                }
            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show(e.Message);
            }
            return status;
        }

        /// <summary>
        /// Disconnect RAS connection
        /// </summary>
        /// <param name="EntryName">RAS Entryname</param>
        public static void CloseConnection(string EntryName)
        {
            // Hangs up every connection whose entry name matches, so duplicates are all closed.
            try
            {
                RAS.RASCONN[] rasConnection = RAS.GetAllConnections();

                for (int index = 0; index < rasConnection.Length; index++)
                {
                    RAS.RASCONN rasConn = rasConnection[index];
                    if (rasConn.szEntryName == EntryName)
                    {
                        RasHangUp(rasConnection[index].hrasconn);
                    }

                }

            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show(e.Message);
            }

        }

        /// <returns>0 if TRUE</returns>
        public static unsafe uint RasDial(string EntryName, string UserName, string Password, string Domain, out IntPtr RasConn)
        {
            // Fills a zeroed 1464-byte buffer: its length goes in the first 4 bytes, then the
            // Unicode entry name, user name, password and domain at byte offsets 4, 402, 916 and
            // 1430. The zeros that follow terminate each string. The result is the native return
            // code, where 0 means success.
            uint cResult = 0;
            RasConn = IntPtr.Zero;
            byte[] rasDialParam = new byte[1464];
            // Pinning keeps the buffer at a fixed address while the native call reads it.
            fixed (byte* pbRasDialParam = rasDialParam)
            {
                byte* pb = pbRasDialParam;

                Marshal.WriteInt32(new IntPtr(pb), rasDialParam.Length);

                pb += 4;
                foreach (byte e in Encoding.Unicode.GetBytes(EntryName))
                {
                    Marshal.WriteByte(new IntPtr(pb), e);
                    pb++;
                }

                pb = (byte*)pbRasDialParam + 402;
                foreach (byte u in Encoding.Unicode.GetBytes(UserName))
                {
                    Marshal.WriteByte(new IntPtr(pb), u);
                    pb++;
                }
                pb = (byte*)pbRasDialParam + 916;
                foreach (byte p in Encoding.Unicode.GetBytes(Password))
                {
                    Marshal.WriteByte(new IntPtr(pb), p);
                    pb++;
                }
                pb = (byte*)pbRasDialParam + 1430;
                // Only Domain tolerates null; a null EntryName, UserName or Password makes
                // GetBytes throw ArgumentNullException.
                foreach (byte d in Encoding.Unicode.GetBytes(Domain ?? string.Empty))
                {
                    Marshal.WriteByte(new IntPtr(pb), d);
                    pb++;
                }
                // Passes no phonebook path and no notifier, so the call returns only after dialing
                // completes or fails; RasConn receives the connection handle.
                cResult = RasDial(IntPtr.Zero, IntPtr.Zero, new IntPtr(pbRasDialParam), 0, IntPtr.Zero, ref RasConn);


            }
            return cResult;


        }
        #endregion
    }
}
