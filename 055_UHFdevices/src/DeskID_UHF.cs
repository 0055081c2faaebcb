/*
 * Controls a UHF RFID reader through an ICommunicationInterface, using a line-based text protocol
 * in which most commands and replies end with a space and four hex CRC digits made by _computeCRC
 * and checked by _checkCRC. A constructor opens the link, resets and identifies the reader,
 * selects the radio standard and turns on EPC reporting. A named Mutex serialises traffic: command
 * methods take it with a 10 ms wait and fail as busy otherwise. Tag operations run once on the
 * caller's thread or continuously on a background worker that _continue stops, and results land in
 * four FIFO queues announced by events.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;

namespace UHFdevices
{
    /// <summary>
    /// Handles DeskID_UHF reader objects
    /// </summary>
    public class DeskID_UHF : IDisposable , IUHFReader
    {

        #region use_variables

        /// <summary>
        /// Upper bound used by RFPower(int): a request of 25 is clamped to 17 and a negative one to
        /// 0 before it is sent.
        /// </summary>
        internal const int _MaxPower = 17;
        internal const int _MinPower = 0;
        /// <summary>
        /// Empty unless the serial constructor stored the port name; IsSerialBased tests its
        /// length, so any name longer than two characters, such as COM1, counts as serial. The IP
        /// constructor leaves it empty.
        /// </summary>
        internal string _COMPort = "";
        /// <summary>
        /// Empty unless the IP constructor stored the address; IsIPBased reports true once it holds
        /// more than two characters.
        /// </summary>
        internal string _IPAddress = "";
        /// <summary>
        /// Defaults only; the IP constructor overwrites _TCPPort, and the serial constructor sets
        /// _baudrate to the same 460800 it passes to SerialDevice.
        /// </summary>
        internal int _TCPPort = 10001;
        internal int _baudrate = 460800;
        /// <summary>
        /// Both pin counts stay 0; SetOutputPinHigh and GetInputPinIsHigh throw regardless of the
        /// pin number passed.
        /// </summary>
        internal int _numberInputPins = 0;
        internal int _numberOutputPins = 0;
        internal ReaderType _ReaderType = ReaderType.DeskID_UHF;
        /// <summary>
        /// Assumed on at start and changed only after the reader acknowledges RFFieldEnabled(bool);
        /// RFFieldEnabled() just returns it without asking the reader.
        /// </summary>
        internal bool _RF_Flag = true;
        /// <summary>
        /// Stays 1: AntennaSelected(int) ignores its argument and returns this value.
        /// </summary>
        internal int _antennaSelected = 1;
        /// <summary>
        /// Filled by EPCRead and ReadDataFromTag, both single-shot and continuous, and drained by
        /// FetchNextTagRead. Background workers enqueue under a lock on the queue object itself,
        /// the same object FetchNextTagRead and EmptyReadTagQueue lock.
        /// </summary>
        internal Queue<RfidTag> _ReadTagQueue = new Queue<RfidTag>();
        /// <summary>
        /// The locked, killed and written queues follow the same pattern for SetTagBlockLockState,
        /// KillTag and WriteDataOnTag, but receive a tag only while _tagReporting is true.
        /// </summary>
        internal Queue<RfidTag> _LockedTagQueue = new Queue<RfidTag>();
        internal Queue<RfidTag> _KilledTagQueue = new Queue<RfidTag>();
        internal Queue<RfidTag> _WrittenTagQueue = new Queue<RfidTag>();
        /// <summary>
        /// Named system mutex (named after the IP address or port name) that marks the link as in
        /// use. Each exchange waits on it and releases it in a finally block; because a Mutex
        /// belongs to the thread that acquired it, background workers take and release it on their
        /// own thread.
        /// </summary>
        private Mutex _mutex;
        /// <summary>
        /// The open link; created by a constructor and closed by Close, Dispose, a failed
        /// constructor or a failed SetTagReporting.
        /// </summary>
        internal ICommunicationInterface _devicehandle;
        /// <summary>
        /// Holds the most recently started worker; each continuous start overwrites it with a new
        /// thread, and nothing in the class joins it.
        /// </summary>
        private Thread _AsyncRead;
        /// <summary>
        /// Break flag handed to the next worker, which copies it at start; in CNR commands it
        /// inserts BAR after CNR, and the write worker also uses it to stop after a round in which
        /// a tag was written.
        /// </summary>
        internal bool _BAR;
        /// <summary>
        /// When true the reader is expected to follow each tag result with an RSSI line; the
        /// parsers then read one extra line and take its first three characters as a decimal
        /// number, and most also require the line to be eight characters long.
        /// </summary>
        internal bool _RSSI;
        /// <summary>
        /// Set by SetAccessPasswordToUse: false after OFF, true after an eight-digit password is
        /// accepted by the reader.
        /// </summary>
        internal bool _APS;
        /// <summary>
        /// Set by SetMask before the command is sent: _MSK is true for any mask type other than
        /// OFF, and _MASK holds the mask string.
        /// </summary>
        internal bool _MSK;
        /// <summary>
        /// Mirrors the reader's EPC reporting setting; when true each tag result is followed by one
        /// more line, and every parser reads that extra line only if this flag is set, so it must
        /// match what the reader was told or the parsers fall out of step with the replies.
        /// </summary>
        internal bool _tagReporting;
        /// <summary>
        /// Last power accepted by the reader through RFPower(int); 0 until that succeeds.
        /// </summary>
        internal int _RFPower;
        /// <summary>
        /// Hand-over fields for workers: offset and block count for the read worker, offset for the
        /// write worker. Each worker copies what it needs into locals when it starts, and its
        /// parsing loop uses those copies.
        /// </summary>
        internal int _OFS;
        internal int _NBK;
        /// <summary>
        /// _BLK names the block for both the lock worker and the write worker (PCLENGTH already
        /// mapped to LEN), _KPW is the kill password, _MBLK the read block (LEN for PCLENGTH), _DTW
        /// the data to write and _MOD the lock mode.
        /// </summary>
        internal string _BLK;
        internal string _MASK;
        internal string _KPW;
        internal string _MBLK;
        internal string _DTW;
        internal int _MOD;
        /// <summary>
        /// Single stop flag shared by all five workers: each continuous start sets it true and
        /// every Cancel method clears it, so any of them stops whichever worker is running.
        /// </summary>
        internal bool _continue = true;
        /// <summary>
        /// Expected tag count; only the value 1 matters, adding SSL after the command word in LCK,
        /// INV, RDT, WDT and KIL commands. Default 2.
        /// </summary>
        internal int _CNT = 2;
        /// <summary>
        /// Set by Dispose(bool) on any call so its body runs at most once.
        /// </summary>
        private bool isDisposed;
        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that a tag was locked
        /// </summary>
        public event EventHandler TagBlockLockStateChangedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that the LCK action terminated
        /// </summary>
        public event EventHandler TagBlockLockStateChangeCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that a tag was read (INV)
        /// </summary>
        public event EventHandler EPCReadEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that an INV inventory round terminated
        /// </summary>
        public event EventHandler EPCReadInventoryCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that the INV action terminated
        /// </summary>
        public event EventHandler EPCReadCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that a tag was read (RDT)
        /// </summary>
        public event EventHandler DataReadEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that an RDT inventory round terminated
        /// </summary>
        public event EventHandler DataReadInventoryCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that the RDT terminated
        /// </summary>
        public event EventHandler ReadDataCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that a tag was written (WDT)
        /// </summary>
        public event EventHandler DataWrittenEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that the WDT action terminated
        /// </summary>
        public event EventHandler WriteDataCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that a tag was killed
        /// </summary>
        public event EventHandler TagKilledEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that the KIL action terminated
        /// </summary>
        public event EventHandler KillTagCompletedEvent;

        /// <summary>
        /// Note: This event is raised by an asynchronous external thread, make sure to marshal calls correctly.
        /// Notifies that an exception was received from the cammunication thread
        /// </summary>
        public event AsyncExceptionEventHandler AsynchronousExceptionEvent;

        #endregion
        #region use_member_functions

        #region object_constructors_destructors_and_port_helper_functions

        /// <summary>
        /// Creates an object to control a rfid reader over an IP connection.
        /// Throws an exception if it fails.
        /// </summary>
        /// <param name="ipAddress">IP address of the reader as a string</param>
        /// <param name="tcpPort">Port number the reader is listening to</param>
        /// <param name="standard">"ETSI" or "FCC"</param>
        public DeskID_UHF(string ipAddress, int tcpPort, string standard)
        {
            // Tracks whether this thread holds _mutex so the catch and finally blocks release it
            // exactly once.
            bool MutexLocked = false;
            // These checks run before the mutex is created, so a bad port or standard leaves
            // nothing to clean up.
            if (tcpPort > 65535 || tcpPort < 1) { throw new ArgumentOutOfRangeException("tcpPort", "tcpPort has to be between 1 and 65535!"); }
            // ETSI and FCC are accepted in any case; the upper-cased form is what MOD STD later
            // sends.
            if (!(standard.ToUpper() == "ETSI" || standard.ToUpper() == "FCC")) { throw new ArgumentOutOfRangeException("standard", "standard has to be either ETSI or FCC!"); }
            try
            {
                // The mutex is named after the IP address. While this handle is open, a second
                // object for the same address finds createdNew false and fails here. Once the object
                // is created, the handle is only closed by Close or Dispose, which keeps the name
                // reserved for the object's lifetime.
                bool createdNew;
                _mutex = new Mutex(false, ipAddress, out createdNew);
                if (!createdNew) throw new InvalidOperationException("Reader is already being used by other software");
                // The new mutex is held for the whole handshake and released in finally, so a
                // constructed object starts unlocked and ready for the command methods.
                MutexLocked = _mutex.WaitOne(10);
                if (!MutexLocked) throw new InvalidOperationException("Couldn't acquire port");
                // The connection object and these fields are set before any traffic, so the catch
                // block can close the link if the handshake fails.
                _devicehandle = new IPBasedDevice(ipAddress, tcpPort);
                _IPAddress = ipAddress;
                _TCPPort = tcpPort;
            //with our own implementation for the ip-based communication, we sometimes have the issue
            //that reading the first responses doesn't work for some reason. Do a dummy read first.
#region do_some_dummy_reads_so_my_implementation_knows_what_is_going_on
                _devicehandle.setnewline("\r");
                // The reset goes out as a fixed string rather than through _computeCRC. If its
                // first reply fails the CRC check a bare RST follows; lines are then discarded
                // until one begins with OK!, with no limit on how many are read.
                _devicehandle.send("RST 1653");
                string read = _devicehandle.read();
                if (!_checkCRC(read)) _devicehandle.send("RST");
                while (!read.StartsWith("OK!")) { read = _devicehandle.read(); }
#endregion
                //Init reader
                _devicehandle.send("CON 819E");
#region tosync_may_cause_trouble
                // CON is sent as a fixed string; any line starting with BRA triggers a resend,
                // other non-OK lines are skipped, and the loop ends at the first OK! line.
                read = _devicehandle.read();
                while(!read.StartsWith("OK!"))
                {
                    if(read.StartsWith("BRA"))
                    {
                        _devicehandle.send("CON 819E");
                    }
                    read = _devicehandle.read();
                }
#endregion
                // Only this exact acknowledgement is accepted; any other OK! line closes the link
                // and fails the constructor.
                if(read != "OK! 9356")
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Could not create valid reader object!");
                }
                //identify reader
                _devicehandle.send("REV " + _computeCRC("REV "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("DESKID_UHF"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Wrong reader type connected!");
                }
                //turn on rf-band
                _devicehandle.send("MOD STD " + standard.ToUpper() + " " + _computeCRC("MOD STD " + standard.ToUpper() + " "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't set radio frequency standard!");
                }
                //set verbeosity to parseable mode
                _devicehandle.send("VBL 1 " + _computeCRC("VBL 1 "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't set reader verbosity level!");
                }
                // EPC reporting is switched on so that _tagReporting can start as true; every
                // parser relies on the two agreeing.
                _devicehandle.send("SET EPC ON " + _computeCRC("SET EPC ON "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't turn on EPC reporting!");
                }
                _tagReporting = true;
            }
            catch (Exception ex)
            {
                // Cleanup for any failure above: close the link, release the mutex if held and
                // close the handle so the name is free for a new attempt. MutexLocked is cleared
                // first so finally does not release a second time; the original exception is kept
                // as the inner exception.
                if (_devicehandle != null) _devicehandle.CloseConnection();
                if (_mutex != null)
                {
                    if (MutexLocked) _mutex.ReleaseMutex();
                    MutexLocked = false;
                    _mutex.Close();
                }
                throw new InvalidOperationException("Reader object could not be created", ex);
            }
            finally
            {
                // Normal path: the handshake is done, so the mutex is released while the handle
                // stays open to keep the name reserved.
                if (MutexLocked)
                {
                    _mutex.ReleaseMutex();
                }
                MutexLocked = false;
            }
        }


        /// <summary>
        /// Creates an object to control a UHF rfid reader over a serial connection
        /// Throws an exception if it fails.
        /// </summary>
        /// <param name="portName">Port the reader is on</param>
        /// <param name="standard">ETSI or FCC</param>
        public DeskID_UHF(string portName, string standard)
        {
            // Same handshake as the IP constructor, over a serial port at a fixed 460800 baud;
            // only the standard is checked up front, and the mutex is named after the port name.
            if (!(standard.ToUpper() == "ETSI" || standard.ToUpper() == "FCC")) { throw new ArgumentOutOfRangeException("standard", "standard has to be either ETSI or FCC!"); }
            bool MutexLocked = false;
            try
            {
                bool createdNew;
                _mutex = new Mutex(false, portName, out createdNew);
                if (!createdNew) throw new InvalidOperationException("Reader is already being used by other software");
                MutexLocked = _mutex.WaitOne(10);
                if (!MutexLocked) throw new InvalidOperationException("Couldn't acquire port");
                _devicehandle = new SerialDevice(460800, portName);
                _COMPort = portName;
                _baudrate = 460800;
            //do a dummy read to know where we stand with the reader
#region dummy_reads
                _devicehandle.setnewline("\r");
                // Reset as in the IP constructor: fixed RST string, a bare RST if the reply fails
                // the CRC check, then lines discarded until one begins with OK!.
                _devicehandle.send("RST 1653");
                string read = _devicehandle.read();
                if (!_checkCRC(read)) _devicehandle.send("RST");
                while (!read.StartsWith("OK!")) { read = _devicehandle.read(); }
#endregion
                //Init reader
                _devicehandle.send("CON 819E");
#region tosync_may_cause_trouble
                // Handshake loop as in the IP constructor: resend CON on BRA, finish on the first
                // OK! line, which must then match exactly.
                read = _devicehandle.read();
                while (!read.StartsWith("OK!"))
                {
                    if (read.StartsWith("BRA"))
                    {
                        _devicehandle.send("CON 819E");
                    }
                    read = _devicehandle.read();
                }
#endregion
                if (read != "OK! 9356")
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Could not create valid reader object!");
                }
                //identify reader
                _devicehandle.send("REV " + _computeCRC("REV "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("DESKID_UHF"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Wrong reader type connected!");
                }
                //turn on rf-band
                _devicehandle.send("MOD STD " + standard.ToUpper() + " " + _computeCRC("MOD STD " + standard.ToUpper() + " "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't set radio frequency standard!");
                }
                //set verbeosity to parseable mode
                _devicehandle.send("VBL 1 " + _computeCRC("VBL 1 "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't set reader verbosity level!");
                }
                _devicehandle.send("SET EPC ON " + _computeCRC("SET EPC ON "));
                read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't turn on EPC reporting!");
                }
                _tagReporting = true;
            }
            catch (Exception ex)
            {
                // Cleanup mirrors the IP constructor: close the link, release if held, clear the
                // flag so finally skips its release, close the mutex handle and wrap the cause.
                if (_devicehandle != null) _devicehandle.CloseConnection();
                if (_mutex != null)
                {
                    if (MutexLocked) _mutex.ReleaseMutex();
                    MutexLocked = false;
                    _mutex.Close();
                }
                throw new InvalidOperationException("Reader object could not be created", ex);
            }
            finally
            {
                if (MutexLocked)
                {
                    _mutex.ReleaseMutex();
                }
                MutexLocked = false;
            }
        }

        /// <summary>
        /// Dispose(false) only sets isDisposed; the link and mutex are closed only on the disposing
        /// path or by Close.
        /// </summary>
        ~DeskID_UHF()
        {
            Dispose(false);
        }
        #endregion // constructors, destructors & port helper functions
        #region intra_and_caller_staff
        /// <summary>
        /// Turns the reporting of the tag EPC on or off
        /// </summary>
        /// <param name="on">true if you want to turn it on, false otherwise</param>
        public void SetTagReporting(bool on)
        {
            // Tells the reader to send or omit the EPC line after each tag result and updates
            // _tagReporting to match.
            bool MutexLocked = false;
            if (_mutex.WaitOne(10))
            {
                MutexLocked = true;
            }
            else
            {
                throw new InvalidOperationException("Reader is busy");
            }
            try
            {
                // Stale input and output are thrown away first so that a line left over from an
                // earlier exchange is not read as this command's reply; the other command methods
                // do the same, except ReaderDirectSend and ReaderDirectRead.
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                // E.g. on = false sends SET EPC OFF plus the CRC of "SET EPC OFF ".
                _devicehandle.send("SET EPC " + (on ? "ON " : "OFF ") + _computeCRC("SET EPC " + (on ? "ON " : "OFF ")));
                string read = _devicehandle.read();
                if (!_checkCRC(read) || !read.StartsWith("OK!"))
                {
                    // A rejected or corrupted reply closes the link before throwing, and
                    // _tagReporting keeps its old value.
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Couldn't turn on EPC reporting!");
                }
                _tagReporting = on;
            }
            catch (Exception ex)
            {
                // Failures inside the exchange, including the one above, surface as
                // InvalidOperationException with the cause as inner exception; the busy check
                // above throws directly.
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                // Released on every path; the flag ties the release to a successful wait.
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Turns optimizing the readers physical layer parameter settings on or off.
        /// </summary>
        /// <param name="on">true if you want to turn it on, false otherwise</param>
        public void OptimizeReaderParameterSettings(bool on)
        {
            // Sends SET OPS ON or OFF; nothing is stored locally, and a CRC failure and a refusal
            // are told apart only by the inner exception's message.
            bool MutexLocked = false;
            if (_mutex.WaitOne(10)) MutexLocked = true; else throw new InvalidOperationException("Reader is busy");
            try
            {
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                _devicehandle.send("SET OPS " + (on ? "ON" : "OFF") + " " + _computeCRC("SET OPS " + (on ? "ON" : "OFF") + " "));
                string read = _devicehandle.read();
                if (!_checkCRC(read)) throw new InvalidOperationException("Communication error");
                if (!read.StartsWith("OK!")) throw new InvalidOperationException("Setting optimal parameter settings on reader failed");
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Sets the amount of tags which are expected to be found in the field for
        /// reducing the communication overhead on data transmission
        /// </summary>
        /// <param name="count">
        /// The number of tags expected in the RF field which should be between 1 and 999
        /// If set to 1, the reader shall optimize for one single tag in the field at a time
        /// if set to n > 1, the reader shall optimize for n tags in the field at a time.
        /// se to 1 if you know your have around 1-15 tags, use the default 2 otherwise
        /// </param>
        public void SetExpectedTagCount(int count)
        {
            // Stores the value without checking the 1 to 999 range or contacting the reader; it
            // takes effect on the next tag command, where 1 adds SSL.
            _CNT = count;
        }
        /// <summary>
        /// Sets the access password of the currently used tag
        /// </summary>
        /// <param name="password">The 8 digit hex password as a string or "OFF"/"off" to stop using passwords</param>
        public void SetAccessPasswordToUse(string password)
        {
            // Accepts either exactly eight hex digits or OFF in any case; anything else, including
            // null, fails before the mutex is touched.
            bool MutexLocked = false;
            if (password == null) throw new ArgumentNullException("password", "password passed was null");
            if (password.Length == 8)
            {
                try
                {
                    // Parsing only validates: with HexNumber, eight digits always fit an int
                    // (values from 80000000 up come out negative), so the length check plus a
                    // successful parse is the whole test.
                    int.Parse(password, System.Globalization.NumberStyles.HexNumber);
                }
                catch
                {
                    throw new ArgumentOutOfRangeException("password", "password has to be 8 hex digits");
                }
            }
            else if (password.ToUpper() != "OFF") throw new ArgumentOutOfRangeException("password", "password has to be 8 hex digits or \"OFF\"");
            if (_mutex.WaitOne(10)) MutexLocked = true; else throw new InvalidOperationException("Reader is busy");
            try
            {
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                // The password text goes out as given, so "off" is sent in lower case; _APS
                // changes only after the reader's OK!.
                _devicehandle.send("SET ACP " + password + " " + _computeCRC("SET ACP " + password + " "));
                string read = _devicehandle.read();
                if (!_checkCRC(read)) throw new InvalidOperationException("Communication error");
                if (!read.StartsWith("OK!")) throw new InvalidOperationException("Setting access password on reader failed");
                if (password.ToUpper() == "OFF") _APS = false; else _APS = true;
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        
        /// <summary>
        /// Turns on or off the power level measurement of the backscattered signal
        /// </summary>
        /// <param name="on">true if you want to turn it on, false otherwise</param>
        public void ActivateRSSIMeasurement(bool on)
        {
            bool MutexLocked = false;
            if (_mutex.WaitOne(10)) MutexLocked = true; else throw new InvalidOperationException("Reader is busy");
            try
            {
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                // Sends SET TRS ON or OFF and, after OK!, sets _RSSI so every parser starts or
                // stops expecting the RSSI line after each tag.
                _devicehandle.send("SET TRS " + (on ? "ON" : "OFF") + " " + _computeCRC("SET TRS " + (on ? "ON" : "OFF") + " "));
                string read = _devicehandle.read();
                if (!_checkCRC(read)) throw new InvalidOperationException("Communication error");
                if (!read.StartsWith("OK!")) throw new InvalidOperationException("Activating RSSI measurement failed");
                _RSSI = on;
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Set a masking to use for further actions
        /// </summary>
        /// <param name="mask">A mask to use for additional filtering</param>
        /// <exception cref="ArgumentNullException">mask passed was null</exception>
        public void SetMask(SelectionMask mask)
        {
            bool MutexLocked = false;
            if (mask == null) throw new ArgumentNullException("mask", "mask passed was null");
            if (_mutex.WaitOne(10)) MutexLocked = true; else throw new InvalidOperationException("Reader is busy");
            try
            {
                // _MSK and _MASK are updated before the command is sent, so they hold the new mask
                // even if the reader then rejects it.
                _MSK = mask.masktype != "OFF";
                _MASK = mask.maskstring;
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                _devicehandle.send("SET MSK " + mask.masktype + " " + (_MSK ? _MASK + " " + (mask.offset > 0 ? mask.offset.ToString() + " " : "") : "") + _computeCRC("SET MSK " + mask.masktype + " " + (_MSK ? _MASK + " " + (mask.offset > 0 ? mask.offset.ToString() + " " : "") : "")));
                string read = _devicehandle.read();
                if (!_checkCRC(read)) throw new InvalidOperationException("Communication error");
                if (!read.StartsWith("OK!")) throw new InvalidOperationException("Setting up masking failed");
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Name of the COM port the reader is listening to if connected to a 
        /// RS232 interface
        /// </summary>
        /// <returns>COM port name as a string, e.g. "COM1"</returns>
        public string GetCOMPort()
        {
            return _COMPort;
        }
        /// <summary>
        /// IP address of the reader in the network (if it's connected to an Ethernet interface) 
        /// </summary>
        /// <returns>IPv4 or IPv6 address of the reader in RFC3986 representation, e.g. "169.254.205.163"</returns>
        public string GetIPAddress()
        {
            return _IPAddress;
        }
        /// <summary>
        /// Gets the tcp port the reader is listening to, if it's connected to an
        /// Ethernet interface
        /// </summary>
        /// <returns>the port number as integer</returns>
        public int GetTCPPort()
        {
            return _TCPPort;
        }
        /// <summary>
        /// Gets the baudrate to use with a serial communication if used
        /// </summary>
        /// <returns>the baudrate as an integer</returns>
        public int GetBaudRate()
        {
            return _baudrate;
        }
        /// <summary>
        /// Gets the reader type, given by the ReaderType enumeration
        /// </summary>
        /// <returns>The ReaderType enumeration value</returns>
        public ReaderType GetReaderType()
        {
            return _ReaderType;
        }
        
        /// <summary>
        /// Returns true if an IP address is available for this reader (tcp connection is in use)
        /// </summary>
        /// <returns>Flag value</returns>
        public bool IsIPBased()
        {
            // True only when _IPAddress holds more than two characters, which only the IP
            // constructor sets.
            return _IPAddress.Length > 2;
        }
        /// <summary>
        /// Returns true if a COM port is available for this reader (serial connection is in use)
        /// </summary>
        /// <returns>Flag vlaue</returns>
        public bool IsSerialBased()
        {
            return _COMPort.Length > 2;
        }
        /// <summary>
        /// Gets the amount of input pins on the reader
        /// </summary>
        /// <returns>the number of input pins as an integer</returns>
        public int GetNumberInputPins()
        {
            return _numberInputPins;
        }
        /// <summary>
        /// Gets the number of output pins on the reader
        /// </summary>
        /// <returns>the number of pins as an integer</returns>
        public int GetNumberOutputPins()
        {
            return _numberOutputPins;
        }
        /// <summary>
        /// Gets the flag if the RF field is activated
        /// </summary>
        /// <returns>true if the RF field is enabled, false otherwise</returns>
        public bool RFFieldEnabled()
        {
            return _RF_Flag;
        }
        /// <summary>
        /// Turns the RF field on or off
        /// </summary>
        /// <param name="on">on if you want turn RF power on, off if not</param>
        /// <returns>true/false if power is enabled / disabled (reader busy, can be delayed)</returns>
        public bool RFFieldEnabled(bool on)
        {
            // Sends SRI ON or SRI OFF; _RF_Flag changes only after OK!, and the returned value is
            // simply the requested state.
            bool MutexLocked = false;
            if (_mutex.WaitOne(10)) MutexLocked = true; else throw new InvalidOperationException("Reader is busy");
            try
            {
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                _devicehandle.send("SRI " + (on ? "ON " : "OFF ") + _computeCRC("SRI " + (on ? "ON " : "OFF ")));
                string read = _devicehandle.read();
                if (!_checkCRC(read)) throw new InvalidOperationException("Communication error");
                if (!read.StartsWith("OK!")) throw new InvalidOperationException("Setting RF power enabled mode failed");
                _RF_Flag = on;
                return _RF_Flag;
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Gets the maximum RF power level of the reader
        /// </summary>
        /// <returns>The RF power level as an integer</returns>
        public int RFPower()
        {
            return _RFPower;
        }
        /// <summary>
        /// Set the power of the readers RF field
        /// </summary>
        /// <param name="powerSetting">In milliwatts</param>
        /// <returns>RF power the reader was set to (if setting out of range, best fit within borders is chosen)</returns>
        public int RFPower(int powerSetting)
        {
            bool MutexLocked = false;
            // Out-of-range requests are clamped rather than rejected: -3 becomes 0 and 25 becomes
            // 17, so the return value shows what was actually sent.
            if (powerSetting < 0)
            {
                powerSetting = 0;
            }
            if (powerSetting > _MaxPower)
            {
                powerSetting = _MaxPower;
            }
            if (_mutex.WaitOne(10))
            {
                MutexLocked = true;
            }
            else
            {
                throw new InvalidOperationException("Reader is busy");
            }
            try
            {
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                // E.g. 10 sends SRI PWR 10 plus the CRC of "SRI PWR 10 "; _RFPower changes only
                // after OK!.
                _devicehandle.send("SRI PWR " + powerSetting.ToString() + " " + _computeCRC("SRI PWR " + powerSetting.ToString() + " "));
                string read = _devicehandle.read();
                if (!_checkCRC(read)) throw new InvalidOperationException("Communication error");
                if (!read.StartsWith("OK!")) throw new InvalidOperationException("Setting RF power failed");
                _RFPower = powerSetting;
                return _RFPower;
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reader / computer communication error", ex);
            }
            finally
            {
                if (MutexLocked)              
                    _mutex.ReleaseMutex();
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Tells whether the reader is busy executing another task
        /// </summary>
        /// <returns>true if it is busy, false otherwise</returns>
        public bool IsBusy()
        {
            // Probes without waiting and releases at once if it got the mutex. Because Mutex is
            // re-entrant for its owner, a thread already holding it sees false.
            if (_mutex.WaitOne(0))
            {
                _mutex.ReleaseMutex();
                return false;
            }
            else
            {
                return true;
            }
        }
        /// <summary>
        /// the antenna selected, always returns 1 for this type of reader
        /// </summary>
        /// <returns></returns>
        public int AntennaSelected()
        {
            return _antennaSelected;
        }
        /// <summary>
        /// antenna can only be set to 1 for this type of reader
        /// </summary>
        /// <param name="setting"></param>
        /// <returns></returns>
        public int AntennaSelected(int setting)
        {
            // The argument is ignored; the return is always 1.
            return _antennaSelected;
        }
        /// <summary>
        /// Sets an output pin high or low
        /// </summary>
        /// <param name="pinNo">0 - _numInputPins-1</param>
        /// <param name="isHigh">true to set input to a logical 1, false to set it to logical 0</param>
        public void SetOutputPinHigh(int pinNo, bool isHigh) 
        {
            throw new InvalidOperationException("Reader does not have output pins");
        }
        /// <summary>
        /// Gets if an input pin is logical 1
        /// </summary>
        /// <param name="pinNo">0 - _numOutputPins-1</param>
        /// <returns>true if pin state is logical 1 / high, false otherwise</returns>
        public bool GetInputPinIsHigh(int pinNo)
        {
            throw new InvalidOperationException("Reader does not have input pins");
        }
        /// <summary>
        /// Gets the EPC (96 bit) / TID (variable number of words) of the selected tag in operation
        /// </summary>
        /// <returns>the EPC or the TID of the tag as a string as hexadecimal characters</returns>
        public string GetTagHandle()
        {
            return "Not implemented yet";
        }
        /// <summary>
        /// Sends a string without corresponding to the reader
        /// </summary>
        /// <param name="toSend">the string to pass to the _device</param>
        public void ReaderDirectSend(string toSend)
        {
            bool MutexLocked = false;
            if (toSend == null)
            {
                throw new ArgumentNullException("toSend", "String to send to reader was null");
            }
            if (_mutex.WaitOne(10))
            {
                MutexLocked = true;
            }
            else
            {
                throw new InvalidOperationException("Reader is busy");
            }
            try
            {
                // Appends a space and the CRC of the text plus that space, then returns without
                // reading; the reply stays in the input buffer for ReaderDirectRead, and any
                // command method called first discards it.
                _devicehandle.send(toSend + " " + _computeCRC(toSend + " "));
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Sending failed", ex);
            }
            finally
            {
                if (MutexLocked)
                {
                    _mutex.ReleaseMutex();
                }
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Receives a string that is tryped to read from the reader
        /// </summary>
        /// <returns>the string that was read</returns>
        public string ReaderDirectRead()
        {
            bool MutexLocked = false;
            if (_mutex.WaitOne(10))
            {
                MutexLocked = true;
            }
            else
            {
                throw new InvalidOperationException("Reader is busy");
            }
            try
            {
                // Reads one line, requires a valid CRC and strips the trailing five characters
                // (space and four CRC digits), so a reply of OK! plus its CRC is returned as
                // "OK!".
                string toRead = _devicehandle.read();
                if (!_checkCRC(toRead)) throw new InvalidOperationException("CRC error detected");
                return toRead.Substring(0, toRead.Length - 5);
            }
            catch (TimeoutException ex)
            {
                // Timeouts keep their type so callers can tell a silent reader from a bad line;
                // everything else becomes InvalidOperationException.
                throw new TimeoutException("A reading timeout occurred", ex);
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Reading failed", ex);
            }
            finally
            {
                if (MutexLocked)
                {
                    _mutex.ReleaseMutex();
                }
                MutexLocked = false;
            }
        }
        /// <summary>
        /// Closes the connection, checks whether busy and waits for encapsulation on
        /// timeout
        /// </summary>
        public void Close()
        {
            // If the mutex is not free at once a worker may be running, so
            // CancelContinuousWriteData clears the shared _continue flag, which stops any worker
            // type, and waits up to two seconds. The link and mutex handle are then closed after a
            // further wait of up to two seconds, and any exception is swallowed.
            if (!_mutex.WaitOne(0))
            {
                CancelContinuousWriteData();
            }
            try
            {
                _mutex.WaitOne(2000);
                _devicehandle.CloseConnection();
                _mutex.Close();
            }
            catch { }
        }
        /// <summary>
        /// Dispose for finalizer
        /// </summary>
        public void Dispose()
        {
            // Dispose of unmanaged resources.
            Dispose(true);
            // Suppress finalization.
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Dispose for finalizer usage
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Runs once; on the disposing path it stops a running worker and closes the link and
            // mutex the same way Close does, while the finalizer path only marks the object
            // disposed.
            if (!isDisposed)
            {
                // If disposing equals true, dispose all managed
                // and unmanaged resources.
                if (disposing)
                {
                    // Dispose managed resources.
                    if (!_mutex.WaitOne(0))
                    {
                        CancelContinuousWriteData();
                    }
                    _mutex.WaitOne(2000);
                    _devicehandle.CloseConnection();
                    _mutex.Close();
                }
            }
            isDisposed = true;
        }
        #endregion
        #region specialized_functions

        /// <summary>
        /// Allows to lock or unlock a specific block of a tag
        /// Note: This event is raised by an asynchronous external thread if continuous is true;
        /// make sure to marshal calls correctly.
        /// </summary>
        /// <param name="blockToLock">"EPC", "TID", "USR", "ACP", or "KLP"</param>
        /// <param name="mode">Refer to BLF command page in manual</param>
        /// <param name="continuously">continuously or "on the fly" action</param>
        /// <param name="breakAtLock">if true locks first found tag, if not, locks all tags with current selection</param>
        public void SetTagBlockLockState(string blockToLock, int mode, bool continuously, bool breakAtLock)
        {
            // Locks or unlocks a memory block, once or on a worker. Validation accepts block names
            // by prefix in any case but sends blockToLock unchanged.
            bool MutexLocked = false;
            if (blockToLock == null) throw new ArgumentNullException("blockToLock", "No information on which block to lock was passed");
            if (!blockToLock.ToUpper().StartsWith("EPC") && !blockToLock.ToUpper().StartsWith("TID") && !blockToLock.ToUpper().StartsWith("USR") && !blockToLock.ToUpper().StartsWith("ACP") && !blockToLock.ToUpper().StartsWith("KLP")) throw new ArgumentOutOfRangeException("blockToLock", "blockToLock has to be either EPC, TID, USR, ACP or KLP");
            // Lock modes 0 to 3 are accepted; the value is sent as a decimal number.
            if (mode < 0 || mode > 3) throw new ArgumentOutOfRangeException("mode", "The access mode setting has to be between 0 and 3");
            Exception toThrow;
            // Continuous: the parameters go into shared fields, _continue is set and a background
            // thread runs _AsyncLCKMethod. The call returns at once; if the port is busy the
            // worker reports it through AsynchronousExceptionEvent, not as an exception here.
            if (continuously)
            {
                try
                {
                    _BLK = blockToLock;
                    _MOD = mode;
                    _BAR = breakAtLock;
                    _continue = true;
                    _AsyncRead = new Thread(_AsyncLCKMethod);
                    _AsyncRead.IsBackground = true;
                    _AsyncRead.Start();
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Could not start asynchronous worker thread", toThrow);
                }
            }
            else
            {
                if (!_mutex.WaitOne(10))
                {
                    throw new InvalidOperationException("Port is busy!");
                }
                MutexLocked = true;
                try
                {
                    _devicehandle.discardInBuffer();
                    _devicehandle.discardOutBuffer();
                    // E.g. with _CNT 1, block EPC and mode 2 the command is LCK SSL EPC 2 followed
                    // by the CRC of "LCK SSL EPC 2 ".
                    _devicehandle.send("LCK " + (_CNT == 1 ? "SSL " : "") + blockToLock + " " + mode.ToString() + " " + _computeCRC("LCK " + (_CNT == 1 ? "SSL " : "") + blockToLock + " " + mode.ToString() + " "));
                    string toCheck = _devicehandle.read();
                    if (!_checkCRC(toCheck))
                    {
                        throw new InvalidOperationException("Communication error detected!");
                    }
                    // Reply lines are consumed until one begins with IVF. Each OK! line is one
                    // locked tag; any other line is passed to _errorToException, which throws with
                    // a readable message.
                    while (!toCheck.StartsWith("IVF"))
                    {
                        if (toCheck.StartsWith("OK!"))
                        {
                            RfidTag t = new RfidTag();
                            // With EPC reporting on, the next line holds the EPC; its last five
                            // characters (space and CRC) are cut off.
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                                t._EPC = toCheck.Substring(0, toCheck.Length - 5);
                            }
                            // With RSSI on, a further line is read and its first three characters
                            // are parsed as a decimal; without EPC reporting the tag is not
                            // queued, so the value is only checked.
                            if (_RSSI)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                                if (_tagReporting)
                                {
                                    t._RSSI = int.Parse(toCheck.Substring(0, 3));
                                }
                                else
                                {
                                    int.Parse(toCheck.Substring(0, 3));
                                }
                            }
                            if (_tagReporting)
                            {
                                _LockedTagQueue.Enqueue(t);
                            }
                            if (TagBlockLockStateChangedEvent != null)
                            {
                                TagBlockLockStateChangedEvent(this, new EventArgs());
                            }
                        }
                        else
                        {
                            _errorToException(toCheck, true);
                        }
                        // Next line for the loop; every line must pass the CRC check or the whole
                        // call fails.
                        toCheck = _devicehandle.read();
                        if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                    }
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Communication error detected", toThrow);
                }
                finally
                {
                    if (MutexLocked)
                        _mutex.ReleaseMutex();
                    MutexLocked = false;
                    // The completed event runs after the mutex is released and also when the call
                    // throws, on the caller's thread.
                    if (TagBlockLockStateChangeCompletedEvent != null)
                    {
                        TagBlockLockStateChangeCompletedEvent(this, new EventArgs());
                    }
                }

            }
        }
        /// <summary>
        /// Cancels continuous setting of block locking on tag
        /// </summary>
        public void CancelContinuousSetTagBlockLockState()
        {
            // Clears the shared stop flag, which the workers check as they read lines, then waits
            // up to two seconds for the worker to finish and release the mutex, and releases it
            // straight away. All five Cancel methods do exactly this, so any of them stops
            // whichever worker is running.
            _continue = false;
            if (_mutex.WaitOne(2000)) _mutex.ReleaseMutex();
        }
        /// <summary>
        /// Reads the EPC of tags in field.
        /// Note: This event is raised by an asynchronous external thread if continuous is true;
        /// make sure to marshal calls correctly.
        /// </summary>
        /// <param name="continuously">Wether to stay in a read loop until the Cancel method is called</param>
        /// <param name="breakAtRead">If true reader stays on one tag until it has been read, if false iterates over results</param>
        public void EPCRead(bool continuously, bool breakAtRead)
        {
            // Inventories tag EPCs once or continuously; the single-shot path raises EPCReadEvent
            // per tag, EPCReadInventoryCompletedEvent after IVF and EPCReadCompletedEvent in any
            // case.
            bool MutexLocked = false;
            Exception toThrow;
            if (continuously)
            {
                try
                {
                    _BAR = breakAtRead;
                    _continue = true;
                    _AsyncRead = new Thread(_AsyncINVMethod);
                    _AsyncRead.IsBackground = true;
                    _AsyncRead.Start();
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Could not start asynchronous worker thread", toThrow);
                }
            }
            else
            {
                if (!_mutex.WaitOne(10))
                {
                    throw new InvalidOperationException("Port is busy!");
                }
                else MutexLocked = true;
                try
                {
                    _devicehandle.discardInBuffer();
                    _devicehandle.discardOutBuffer();
                    // INV, with SSL when one tag is expected, e.g. "INV SSL " plus its CRC.
                    _devicehandle.send("INV " + (_CNT == 1 ? "SSL " : "") + _computeCRC("INV " + (_CNT == 1 ? "SSL " : "")));
                    string toCheck = _devicehandle.read();
                    if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                    while (!toCheck.StartsWith("IVF"))
                    {
                        // An eight-character line (three-letter code, space, CRC) or a line
                        // starting with HBE is treated as an error reply and thrown.
                        if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE ")) _errorToException(toCheck, true);
                        RfidTag t = new RfidTag();
                        // Otherwise the line itself is the EPC, with the space and CRC removed.
                        t.EPC = toCheck.Substring(0, toCheck.Length - 5);
                        // With EPC reporting on the reader sends one more line; it is checked for
                        // errors but its text is not stored.
                        if (_tagReporting)
                        {
                            toCheck = _devicehandle.read();
                            if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                            if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE ")) _errorToException(toCheck, true);
                        }
                        if (_RSSI)
                        {
                            toCheck = _devicehandle.read();
                            if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                            // The RSSI line must be exactly eight characters: three decimal
                            // digits, a space and the CRC; a line starting 065 gives RSSI 65.
                            if (toCheck.Length != 8) throw new InvalidOperationException("Communication error detected!");
                            t.RSSI = int.Parse(toCheck.Substring(0, 3));
                        }
                        _ReadTagQueue.Enqueue(t);
                        if (EPCReadEvent != null)
                            EPCReadEvent(this, new EventArgs());
                        toCheck = _devicehandle.read();
                        if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                    }
                    // Raised only when the loop reached IVF; an exception skips it, while
                    // EPCReadCompletedEvent in finally still fires.
                    if (EPCReadInventoryCompletedEvent != null) EPCReadInventoryCompletedEvent(this, new EventArgs());
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Communication error detected", toThrow);
                }
                finally
                {
                    if (MutexLocked)
                        _mutex.ReleaseMutex();
                    MutexLocked = false;
                    if (EPCReadCompletedEvent != null)
                    {
                        EPCReadCompletedEvent(this, new EventArgs());
                    }
                }
            }
        }
        /// <summary>
        /// Cancels continuous read of tag EPCs
        /// </summary>
        public void CancelContinuousEPCInventory()
        {
            _continue = false;
            if (_mutex.WaitOne(2000)) _mutex.ReleaseMutex();
        }

        /// <summary>
        /// Reads data from tags
        /// Note: This event is raised by an asynchronous external thread if continuous is true;
        /// make sure to marshal calls correctly.
        /// </summary>
        /// <param name="blockToRead">NSI, PCLENGTH, EPC, TID, USR, RES, ACP, or KLP</param>
        /// <param name="offset">data offset [word] (0 for USR, TID and RES -> all data is read)</param>
        /// <param name="numberBlocks">length of block to be read [word] (0 for USR, TID and RES -> all data is read)</param>
        /// <param name="continuously">continuously or "on the fly" action</param>
        /// <param name="breakAtRead">when using many tags at once, tag with which time data is read</param>
        public void ReadDataFromTag(string blockToRead, int offset, int numberBlocks, bool continuously, bool breakAtRead)
        {
            // Reads a memory block from tags once or continuously; results go to _ReadTagQueue as
            // RfidTag objects with the field matching the block filled in.
            bool MutexLocked = false;
            // Names shorter than three characters are rejected up front, before the prefix check.
            if (blockToRead.Length < 3) throw new ArgumentNullException("blockToRead", "No valid information on which block to read was passed");
            if (!blockToRead.ToUpper().StartsWith("NSI") && !blockToRead.ToUpper().StartsWith("PCLENGTH") && !blockToRead.ToUpper().StartsWith("EPC") && !blockToRead.ToUpper().StartsWith("TID") && !blockToRead.ToUpper().StartsWith("USR") && !blockToRead.ToUpper().StartsWith("RES") && !blockToRead.ToUpper().StartsWith("ACP") && !blockToRead.ToUpper().StartsWith("KLP")) throw new ArgumentOutOfRangeException("blockToRead", "blockToRead has to be either NSI, PCLENGTH, EPC, TID, USR, ACP or KLP");
            if (offset < 0) throw new ArgumentOutOfRangeException("offset", "offset passed was negative - it has to be a positive number");
            if (numberBlocks < 0) throw new ArgumentOutOfRangeException("numberBlocks", "numberBlocks passed was negative - it has to be a positive number or zero (for reading all blocks)");
            string toRead;
            Exception toThrow;
            // Dispatch on the first three upper-case letters: the short names must be exactly
            // three characters, and PCLENGTH must be exactly eight and is mapped to LEN. RES
            // passes the prefix check above but falls to the default case and is rejected.
            string _toRead = blockToRead.ToUpper().Substring(0, 3);
            switch (_toRead)
            {
                case "EPC":
                case "TID":
                case "USR":
                case "ACP":
                case "KLP":
                case "NSI":
                    if (blockToRead.Length != 3) throw new ArgumentOutOfRangeException("blockToRead", "blockToRead has to be either NSI, PCLENGTH, EPC, TID, USR, ACP or KLP");
                    toRead = blockToRead.ToUpper().Substring(0, 3);
                    break;
                case "PCL":
                    if (blockToRead.Length != 8) throw new ArgumentOutOfRangeException("blockToRead", "blockToRead has to be either NSI, PCLENGTH, EPC, TID, USR, ACP or KLP");
                    toRead = "LEN";
                    break;
                default:
                    throw new ArgumentOutOfRangeException("blockToRead", "blockToRead has to be either NSI, PCLENGTH, EPC, TID, USR, RES, ACP or KLP");
            }
            // Continuous mode hands the normalised block, offset, count and break flag to
            // _AsyncRDTMethod through shared fields.
            if (continuously)
            {
                try
                {
                    _MBLK = toRead;
                    _OFS = offset;
                    _NBK = numberBlocks;
                    _BAR = breakAtRead;
                    _continue = true;
                    _AsyncRead = new Thread(_AsyncRDTMethod);
                    _AsyncRead.IsBackground = true;
                    _AsyncRead.Start();
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Could not start asynchronous worker thread", toThrow);
                }
            }
            else
            {
                if (!_mutex.WaitOne(10))
                {
                    throw new InvalidOperationException("Port is busy!");
                }
                MutexLocked = true;
                try
                {
                    _devicehandle.discardInBuffer();
                    _devicehandle.discardOutBuffer();
                    //handle everything NOT part of the GEN-2 standard in a special way
                    switch (toRead)
                    {
                        case "LEN":
                        case "NSI":
                        case "EPC":
                            // LEN, NSI and EPC all read the EPC bank from word 0 up to offset +
                            // numberBlocks words; e.g. offset 2 and numberBlocks 6 send RDT EPC 0
                            // 8. The requested part is cut out of the reply below.
                            _devicehandle.send("RDT " + (_CNT == 1 ? "SSL " : "") + "EPC 0 " + (offset + numberBlocks).ToString() + " " + _computeCRC("RDT " + (_CNT == 1 ? "SSL " : "") + "EPC 0 " + (offset + numberBlocks).ToString() + " "));
                            break;
                        case "ACP":
                            // ACP reads two words at word 2 of RES, KLP two words at word 0;
                            // offset and numberBlocks are ignored for both.
                            _devicehandle.send("RDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 2 " + _computeCRC("RDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 2 "));
                            break;
                        case "KLP":
                            _devicehandle.send("RDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 2 " + _computeCRC("RDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 2 "));
                            break;
                        default:
                            // TID and USR go out as given, e.g. block USR, offset 1, count 4 sends
                            // RDT USR 1 4 plus its CRC.
                            _devicehandle.send("RDT " + (_CNT == 1 ? "SSL " : "") + toRead + " " + offset.ToString() + " " + numberBlocks.ToString() + " " + _computeCRC("RDT " + (_CNT == 1 ? "SSL " : "") + toRead + " " + offset.ToString() + " " + numberBlocks.ToString() + " "));
                            break;
                    }
                    string toCheck = _devicehandle.read();
                    if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                    // The first line is checked for an error reply before the loop; later lines
                    // get the same check at the end of each pass, so an error reply ends the whole
                    // read with an exception.
                    if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE ")) _errorToException(toCheck, true);
                    while (!toCheck.StartsWith("IVF"))
                    {
                        RfidTag t = new RfidTag();
                        switch (toRead)
                        {
                            case "LEN":
                            case "NSI":
                                // Characters 4 and 5 are read as hex and divided by 8, characters
                                // 6 and 7 as hex into _NSI, and the parity of character 5 sets
                                // _isEPC. E.g. "30" at 4 and 5 gives 48 / 8 = 6, and character 5
                                // being 0 is even, so _isEPC is true.
                                t._EPCLength = int.Parse(toCheck.Substring(4, 2), System.Globalization.NumberStyles.HexNumber) / 8;
                                t._NSI = int.Parse(toCheck.Substring(6, 2), System.Globalization.NumberStyles.HexNumber);
                                t._isEPC = ((byte.Parse(toCheck.Substring(5, 1), System.Globalization.NumberStyles.HexNumber) % 2) == 0);
                                // The EPC is the text after the first eight characters, minus the
                                // trailing space and CRC: a 37-character line yields 37 - 13 = 24
                                // characters.
                                t.EPC = toCheck.Substring(8, toCheck.Length - 13);
                                break;
                            case "EPC":
                                t._EPCLength = int.Parse(toCheck.Substring(4, 2), System.Globalization.NumberStyles.HexNumber) / 8;
                                t._NSI = int.Parse(toCheck.Substring(6, 2), System.Globalization.NumberStyles.HexNumber);
                                t._isEPC = ((byte.Parse(toCheck.Substring(5, 1), System.Globalization.NumberStyles.HexNumber) % 2) == 0);
                                // Each word is four hex characters, so offset 2 and numberBlocks 6
                                // take 24 characters starting at index 8.
                                t.EPC = toCheck.Substring(offset * 4, numberBlocks * 4);
                                break;
                            case "ACP":
                                // The first eight characters are the two password words requested
                                // above.
                                t._ACP = toCheck.Substring(0, 8);
                                break;
                            case "KLP":
                                t._KLP = toCheck.Substring(0, 8);
                                break;
                            case "TID":
                                t.TagId = toCheck.Substring(0, toCheck.Length - 5);
                                break;
                            case "USR":
                                t.UserMemory = toCheck.Substring(0, toCheck.Length - 5);
                                break;
                        }
                        if (_tagReporting)
                        {
                            toCheck = _devicehandle.read();
                            if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                            if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE ")) _errorToException(toCheck, true);
                            // With EPC reporting on the next line carries the EPC; it is stored
                            // for every block except EPC, whose value was already cut from the
                            // data line.
                            if (toRead != "EPC") t._EPC = toCheck.Substring(0, toCheck.Length - 5);
                        }
                        if (_RSSI)
                        {
                            toCheck = _devicehandle.read();
                            if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                            try
                            {
                                // The RSSI text is parsed once as a test; if it is not a number
                                // the line is handed to _errorToException, which throws, otherwise
                                // it is parsed again and stored.
                                int.Parse(toCheck.Substring(0, 3));
                            }
                            catch
                            {
                                _errorToException(toCheck, true);
                            }
                            t.RSSI = int.Parse(toCheck.Substring(0, 3));
                        }
                        _ReadTagQueue.Enqueue(t);
                        if (DataReadEvent != null) DataReadEvent(this, new EventArgs());
                        toCheck = _devicehandle.read();
                        if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                        if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE ")) _errorToException(toCheck, true);
                    }
                    if (DataReadInventoryCompletedEvent != null)
                    {
                        DataReadInventoryCompletedEvent(this, new EventArgs());
                    }
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Communication error detected", toThrow);
                }
                finally
                {
                    if (MutexLocked)
                        _mutex.ReleaseMutex();
                    MutexLocked = false;
                    if (ReadDataCompletedEvent != null)
                    {
                        ReadDataCompletedEvent(this, new EventArgs());
                    }
                }
            }
        }
        /// <summary>
        /// Cancels continuous read of data bytes from a tag
        /// </summary>
        public void CancelContinuousReadData()
        {
            _continue = false;
            if (_mutex.WaitOne(2000)) _mutex.ReleaseMutex();
        }
        /// <summary>
        /// Gets the next read RfidTag from the FIFO queue
        /// </summary>
        /// <returns>The next tag in the queue; throws if the queue is empty</returns>
        public RfidTag FetchNextTagRead()
        {
            // Dequeues under a lock on the queue, the same lock the background workers take to
            // enqueue; an empty queue makes Dequeue throw, which is rewrapped as
            // InvalidOperationException. The other three Fetch methods work the same way on their
            // own queues.
            RfidTag ret;
            try
            {
                lock (_ReadTagQueue) ret = _ReadTagQueue.Dequeue();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Tag queue was empty", ex);
            }
            return ret;
        }
        /// <summary>
        /// Empties tag queues of tags read and non-processed tags
        /// </summary>
        public void EmptyReadTagQueue()
        {
            // Clears under the same lock, so it does not interleave with a worker's locked
            // enqueue; the other Empty methods match this.
            lock (_ReadTagQueue) _ReadTagQueue.Clear();
        }
        /// <summary>
        /// Gets the next locked RfidTag from the FIFO queue
        /// </summary>
        /// <returns>The next tag in the queue; throws if the queue is empty</returns>
        public RfidTag FetchNextTagLocked()
        {
            RfidTag ret;
            try
            {
                lock (_LockedTagQueue) ret = _LockedTagQueue.Dequeue();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Tag queue was empty", ex);
            }
            return ret;
        }
        /// <summary>
        /// Empties tag queues of tags locked
        /// </summary>
        public void EmptyLockedTagQueue()
        {
            lock (_LockedTagQueue) _LockedTagQueue.Clear();
        }
        /// <summary>
        /// Gets the next killed RfidTag from the FIFO queue
        /// </summary>
        /// <returns>The next tag in the queue; throws if the queue is empty</returns>
        public RfidTag FetchNextTagKilled()
        {
            RfidTag ret;
            try
            {
                lock (_KilledTagQueue) ret = _KilledTagQueue.Dequeue();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Tag queue was empty", ex);
            }
            return ret;
        }
        /// <summary>
        /// Empties tag queue of tags killed
        /// </summary>
        public void EmptyKilledTagQueue()
        {
            lock (_KilledTagQueue) _KilledTagQueue.Clear();
        }
        /// <summary>
        /// Gets the next written RfidTag from the FIFO queue
        /// </summary>
        /// <returns>The next tag in the queue; throws if the queue is empty</returns>
        public RfidTag FetchNextTagWritten()
        {
            RfidTag ret;
            try
            {
                lock (_WrittenTagQueue) ret = _WrittenTagQueue.Dequeue();
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Tag queue was empty", ex);
            }
            return ret;
        }
        /// <summary>
        /// Empties tag queue of tags written
        /// </summary>
        public void EmptyWrittenTagQueue()
        {
            lock (_WrittenTagQueue) _WrittenTagQueue.Clear();
        }
        /// <summary>
        /// Writes data to certain block on tag
        /// Note: This event is raised by an asynchronous external thread if continuous is true;
        /// make sure to marshal calls correctly.
        /// </summary>
        /// <param name="blockToWrite">"PCLENGTH" or "NSI" or "EPC" or "TID" or "USR" or "ACP" or "KLP"</param>
        /// <param name="dataToWrite">A multiple of four hex characters for EPC, TID and USR, eight hex characters for passwords</param>
        /// <param name="offset">Offset in 16-bit words </param>
        /// <param name="continuously">continuously or "on the fly" action</param>
        /// <param name="breakAtWrite">when using many tags at once, tag with which time data is written</param>
        public void WriteDataOnTag(string blockToWrite, string dataToWrite, int offset, bool continuously, bool breakAtWrite)
        {
            // Writes one block to tags once or continuously. Validation depends on the block: EPC,
            // TID and USR take whole 16-bit words as groups of four hex digits, ACP and KLP one
            // eight-digit password, PCLENGTH a decimal word count and NSI three hex digits.
            bool MutexLocked = false;
            if (blockToWrite.Length < 3) throw new ArgumentNullException("blockToWrite", "No valid information on which block to write was passed");
            if (!blockToWrite.ToUpper().StartsWith("NSI") && !blockToWrite.ToUpper().StartsWith("PCLENGTH") && !blockToWrite.ToUpper().StartsWith("EPC") && !blockToWrite.ToUpper().StartsWith("TID") && !blockToWrite.ToUpper().StartsWith("USR") && !blockToWrite.ToUpper().StartsWith("RES") && !blockToWrite.ToUpper().StartsWith("ACP") && !blockToWrite.ToUpper().StartsWith("KLP")) throw new ArgumentOutOfRangeException("blockToWrite", "blockToWrite has to be either NSI, PCLENGTH, EPC, TID, USR, ACP or KLP");
            if (dataToWrite == null) throw new ArgumentNullException("dataToWrite", "No data to write was passed");
            int i;
            string _blockToWrite = blockToWrite.ToUpper().Substring(0, 3);
            switch (_blockToWrite)
            {
                case "EPC":
                case "TID":
                case "USR":
                    if (dataToWrite.Length % 4 != 0) throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write has to consist of a multiple of 4 hex digits");
                    try
                    {
                        // Each four-character group is parsed as hex only to validate it; e.g.
                        // "12AB34CD" is checked as 12AB, then 34CD.
                        for (i = 0; i < dataToWrite.Length / 4; i++)
                            int.Parse(dataToWrite.Substring(i * 4, 4), System.Globalization.NumberStyles.HexNumber);
                    }
                    catch
                    {
                        throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write has to consist of a multiple of 4 hex digits");
                    }
                    break;
                case "ACP":
                case "KLP":
                    if (blockToWrite.Length != 3) throw new ArgumentOutOfRangeException("blockToWrite", "blockToWrite has to be either NSI, PCLENGTH, EPC, TID, USR, ACP or KLP");
                    if (dataToWrite.Length != 8) throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write as a password has to consist of 8 hex digits");
                    try
                    {
                        for (i = 0; i < dataToWrite.Length / 4; i++)
                            int.Parse(dataToWrite.Substring(i * 4, 4), System.Globalization.NumberStyles.HexNumber);
                    }
                    catch
                    {
                        throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write as a password has to consist of 8 hex digits");
                    }
                    break;
                case "PCL":
                    // PCLENGTH data must be one or two decimal digits between 1 and 32; the range
                    // exception thrown inside the try is caught and replaced by one with the same
                    // message.
                    if (dataToWrite.Length > 2) throw new ArgumentOutOfRangeException("dataToWrite", "The PC length to write has to be a 1 or 2 digit decimal number (default is 6 words which is 96 bit)");
                    try
                    {
                        if (int.Parse(dataToWrite) > 32 || int.Parse(dataToWrite) < 1) throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write has to consist of a decimal number between 1 and 32 as pclength");
                    }
                    catch
                    {
                        throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write has to consist of a decimal number between 1 and 32 as pclength");
                    }
                    break;
                case "NSI":
                    if (blockToWrite.Length != 3) throw new ArgumentOutOfRangeException("blockToWrite", "blockToWrite has to be either NSI, PCLENGTH, EPC, TID, USR, ACP or KLP");
                    // NSI data is three hex digits whose first digit is 0 or 1: "130" passes,
                    // "230" fails.
                    if (dataToWrite.Length != 3 || (!dataToWrite.StartsWith("1") && !dataToWrite.StartsWith("0"))) throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write as NSI has to be three hex digits of which the first one is either 0 or 1");
                    try
                    {
                        int.Parse(dataToWrite, System.Globalization.NumberStyles.HexNumber);
                    }
                    catch
                    {
                        throw new ArgumentOutOfRangeException("dataToWrite", "The data string to write as NSI has to be three hex digits of which the first one is either 0 or 1");
                    }
                    break;
                default:
                    throw new ArgumentOutOfRangeException("blockToWrite", "blockToWrite has to be either NSI, PCLENGTH, EPC, TID, USR, RES, ACP or KLP");
            }
            Exception toThrow;
            if (continuously)
            {
                try
                {
                    // The worker gets the three-letter block, with PCL renamed to LEN to match the
                    // command word sent to the reader.
                    _BLK = blockToWrite.ToUpper().Substring(0, 3);
                    if (_BLK == "PCL") _BLK = "LEN";
                    _OFS = offset;
                    _DTW = dataToWrite;
                    _BAR = breakAtWrite;
                    _continue = true;
                    _AsyncRead = new Thread(_AsyncWDTMethod);
                    _AsyncRead.IsBackground = true;
                    _AsyncRead.Start();
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Could not start asynchronous worker thread", toThrow);
                }
            }
            else
            {
                // ofs tracks the word being written for TID and USR, starting at the caller's
                // offset.
                int ofs = offset;
                if (!_mutex.WaitOne(10))
                {
                    throw new InvalidOperationException("Port is busy!");
                }
                MutexLocked = true;
                try
                {
                    _devicehandle.discardInBuffer();
                    _devicehandle.discardOutBuffer();
                    switch (_blockToWrite)
                    {
                        case "PCL":
                            // PCL and NSI send only the value, and passwords go to RES word 2
                            // (ACP) or word 0 (KLP); offset is not part of these commands.
                            _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "LEN " + dataToWrite + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "LEN " + dataToWrite + " "));
                            break;
                        case "NSI":
                            _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "NSI " + dataToWrite + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "NSI " + dataToWrite + " "));
                            break;
                        case "ACP":
                            _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 " + dataToWrite + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 " + dataToWrite + " "));
                            break;
                        case "KLP":
                            _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 " + dataToWrite + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 " + dataToWrite + " "));
                            break;
                        case "EPC":
                            // EPC goes out in one command with all data words at the given offset.
                            _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "EPC " + offset.ToString() + " " + dataToWrite + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "EPC " + offset.ToString() + " " + dataToWrite + " "));
                            break;
                        default:
                            // TID and USR send only the first word here; the rest follow one per
                            // IVF below.
                            _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + blockToWrite + " " + offset.ToString() + " " + dataToWrite.Substring(0, 4) + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + blockToWrite + " " + offset.ToString() + " " + dataToWrite.Substring(0, 4) + " "));
                            break;
                    }
                    string toCheck;
                    // Unlike the other single-shot methods, errors here are reported through
                    // AsynchronousExceptionEvent and reading goes on; the loop ends only on an IVF
                    // that completes the write, or when read throws.
                    while (true)
                    {
                        toCheck = _devicehandle.read();
                        if (!_checkCRC(toCheck))
                        {
                            if ( AsynchronousExceptionEvent != null)
                                AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                        }
                        else if (toCheck.StartsWith("IVF"))
                        {
                            // Each IVF ends one write round and advances ofs by one word.
                            ofs += 1;
                            if (_blockToWrite == "EPC")
                            {
                                // For EPC, SRI TIM 500 is sent after the round; if its reply is
                                // not OK! the error is reported and the loop keeps reading instead
                                // of finishing.
                                _devicehandle.send("SRI TIM 500 " + _computeCRC("SRI TIM 500 "));
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || !toCheck.StartsWith("OK!"))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            // Single-command blocks finish after their first IVF. TID and USR
                            // finish when ofs reaches offset plus the word count: writing
                            // "AAAABBBBCCCC" at offset 2 sends AAAA at 2, then BBBB at 3 and CCCC
                            // at 4 after successive IVFs, and stops when ofs becomes 5.
                            if (_blockToWrite == "EPC" || _blockToWrite == "PCL" || _blockToWrite == "NSI" || _blockToWrite == "ACP" || _blockToWrite == "KLP" || ofs == offset + dataToWrite.Length / 4) break;
                            if (_blockToWrite == "USR" || _blockToWrite == "TID")
                            {
                                // The next word is picked by its distance from the start: (ofs -
                                // offset) * 4 characters into the data.
                                _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + blockToWrite + " " + ofs.ToString() + " " + dataToWrite.Substring((ofs - offset) * 4, 4) + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + blockToWrite + " " + ofs.ToString() + " " + dataToWrite.Substring((ofs - offset) * 4, 4) + " "));
                            }
                        }
                        else if (!toCheck.StartsWith("OK!"))
                        {
                            if (AsynchronousExceptionEvent != null)
                                AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                            continue;
                        }
                        else
                        {
                            // An OK! line is one written tag; the EPC and RSSI lines that may
                            // follow are read and parsed as in the other operations, and any bad
                            // line is reported and skipped.
                            RfidTag t = new RfidTag();
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                                    continue;
                                }
                                if (toCheck.Length == 8 || toCheck.StartsWith("HBE "))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                t._EPC = toCheck.Substring(0, toCheck.Length - 5);
                            }
                            if (_RSSI)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length != 8)
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                try
                                {
                                    t.RSSI = int.Parse(toCheck.Substring(0, 3));
                                }
                                catch
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            // Queued only with EPC reporting on, but DataWrittenEvent fires for
                            // every OK!.
                            if (_tagReporting) _WrittenTagQueue.Enqueue(t);
                            if (DataWrittenEvent != null)
                            {
                                DataWrittenEvent(this, new EventArgs());
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Communication error detected", toThrow);
                }
                finally
                {
                    if (MutexLocked)
                        _mutex.ReleaseMutex();
                    MutexLocked = false;
                    if (WriteDataCompletedEvent != null)
                    {
                        WriteDataCompletedEvent(this, new EventArgs());
                    }
                }
            }
        }
        /// <summary>
        /// Cancels continuous write of data bytes on a tag
        /// </summary>
        public void CancelContinuousWriteData()
        {
            _continue = false;
            if (_mutex.WaitOne(2000)) _mutex.ReleaseMutex();
        }
        /// <summary>
        /// Kills tag with specific access code
        /// Note: This event is raised by an asynchronous external thread if continuous is true;
        /// make sure to marshal calls correctly.
        /// </summary>
        /// <param name="killPasswd">8 hexadecimal characters (32 bit)</param>
        /// <param name="continuously">continuously or "on the fly" action</param>
        /// <param name="breakAtKill">when using many tags at once, tag with which time data is read</param>
        public void KillTag(string killPasswd, bool continuously, bool breakAtKill)
        {
            // Kills tags with an eight-hex-digit password, once or continuously; each four-digit
            // half is parsed only to validate it.
            bool MutexLocked = false;
            if (killPasswd == null) throw new ArgumentNullException("killPasswd", "No kill password was passed");
            if (killPasswd.Length != 8) throw new ArgumentOutOfRangeException("killPasswd", "The kill password has to consist of 8 hex characters");
            int i;
            try
            {
                for (i = 0; i < killPasswd.Length / 4; i++)
                    int.Parse(killPasswd.Substring(i * 4, 4), System.Globalization.NumberStyles.HexNumber);
            }
            catch
            {
                throw new ArgumentOutOfRangeException("killPasswd", "The kill password has to consist of 8 hex characters");
            }
            Exception toThrow;
            if (continuously)
            {
                try
                {
                    _KPW = killPasswd;
                    _BAR = breakAtKill;
                    _continue = true;
                    _AsyncRead = new Thread(_AsyncKILMethod);
                    _AsyncRead.IsBackground = true;
                    _AsyncRead.Start();
                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Could not start asynchronous worker thread", toThrow);
                }
            }
            else
            {
                if (!_mutex.WaitOne(10))
                {
                    throw new InvalidOperationException("Port is busy!");
                }
                MutexLocked = true;
                try
                {
                    _devicehandle.discardInBuffer();
                    _devicehandle.discardOutBuffer();
                    // E.g. with _CNT 1 the command is KIL SSL, the password, a space and the CRC
                    // of all that text.
                    _devicehandle.send("KIL " + (_CNT == 1 ? "SSL " : "") + killPasswd + " " + _computeCRC("KIL " + (_CNT == 1 ? "SSL " : "") + killPasswd + " "));
                    string toCheck = _devicehandle.read();
                    if (!_checkCRC(toCheck))
                    {
                        throw new InvalidOperationException("Communication error detected!");
                    }
                    while (!toCheck.StartsWith("IVF"))
                    {
                        // Any line other than OK! or IVF is an error reply and throws through
                        // _errorToException.
                        if (!toCheck.StartsWith("OK!"))
                        {
                            _errorToException(toCheck, true);
                        }
                        RfidTag t = new RfidTag();
                        if (_tagReporting)
                        {
                            toCheck = _devicehandle.read();
                            if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                            if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE ")) _errorToException(toCheck, true);
                            t._EPC = toCheck.Substring(0, toCheck.Length - 5);
                        }
                        if (_RSSI)
                        {
                            toCheck = _devicehandle.read();
                            if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                            // f starts at 0; if the RSSI text is not a number _errorToException
                            // throws, so 0 is never stored from a failed parse.
                            int f = 0;
                            try
                            {
                                f = int.Parse(toCheck.Substring(0, 3));
                            }
                            catch
                            {
                                _errorToException(toCheck, true);
                            }
                            t._RSSI = f;
                        }
                        if (_tagReporting)
                        {
                            _KilledTagQueue.Enqueue(t);
                        }
                        if (TagKilledEvent != null)
                        {
                            TagKilledEvent(this, new EventArgs());
                        }
                        toCheck = _devicehandle.read();
                        if (!_checkCRC(toCheck)) throw new InvalidOperationException("Communication error detected!");
                    }

                }
                catch (Exception ex)
                {
                    toThrow = ex;
                    throw new InvalidOperationException("Communication error detected", toThrow);
                }
                finally
                {
                    if (MutexLocked)
                        _mutex.ReleaseMutex();
                    MutexLocked = false;
                    if (KillTagCompletedEvent != null)
                    {
                        KillTagCompletedEvent(this, new EventArgs());
                    }
                }
            }
        }
        /// <summary>
        /// Cancels continuous kill of tags
        /// </summary>
        public void CancelContinuousKillTag()
        {
            _continue = false;
            if (_mutex.WaitOne(2000)) _mutex.ReleaseMutex();
        }
        #endregion
        #endregion
        #region helper_methods

        /// <summary>
        /// Worker for continuous locking: takes the mutex on its own thread, sends one CNR LCK
        /// command and then reads lines until the reader answers BRA. Errors never leave the
        /// thread; they go out through AsynchronousExceptionEvent, and the completed event fires in
        /// finally.
        /// </summary>
        internal void _AsyncLCKMethod()
        {
            bool killthread = false;
            RfidTag r;
            // Parameters are copied at start so the loop uses fixed values even if another call
            // sets the shared fields.
            int _MODi = _MOD;
            string _BLKi = _BLK;
            bool _BARi = _BAR;
            bool MutexLocked = false;
            try
            {
                // If another operation holds the port the worker reports busy and returns; finally
                // still raises TagBlockLockStateChangeCompletedEvent.
                if (!_mutex.WaitOne(10))
                {
                    if (AsynchronousExceptionEvent != null)
                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Port was busy"));
                    return;
                }
                MutexLocked = true;
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                // E.g. breakAtLock true, _CNT 2, block USR and mode 1 send CNR BAR LCK USR 1 plus
                // the CRC of "CNR BAR LCK USR 1 ".
                _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "LCK " + (_CNT == 1 ? "SSL " : "") + _BLKi + " " + _MODi.ToString() + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "LCK " + (_CNT == 1 ? "SSL " : "") + _BLKi + " " + _MODi.ToString() + " "));
                string toCheck;
                while (true)
                {
                    toCheck = _devicehandle.read();
                    // The stop flag is checked after each read, and killthread makes sure BRK is
                    // sent only once. The loop still runs until the reader's BRA line arrives,
                    // processing any lines read in between.
                    if (!_continue && !killthread)
                    {
                        killthread = true;
                        _devicehandle.send("BRK " + _computeCRC("BRK "));
                    }
                    if (!_checkCRC(toCheck))
                    {
                        if (AsynchronousExceptionEvent != null)
                            AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                        continue;
                    }
                    else
                    {
                        // IVF only ends one inventory round in continuous mode and is skipped;
                        // BRA, the answer to BRK, ends the loop.
                        if (toCheck.StartsWith("IVF"))
                        {
                            continue;
                        }
                        else if (toCheck.StartsWith("BRA"))
                        {
                            break;
                        }
                        else if (!toCheck.StartsWith("OK!"))
                        {
                            if (AsynchronousExceptionEvent != null)
                                AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                            continue;
                        }
                        else
                        {
                            r = new RfidTag();
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                // A failed CRC, an eight-character line or an HBE line in place of
                                // the EPC drops this tag; the message text comes from
                                // _errorToException and depends only on the line's first three
                                // letters.
                                if (!_checkCRC(toCheck) || toCheck.Length == 8 || toCheck.StartsWith("HBE "))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                r._EPC = toCheck.Substring(0, toCheck.Length - 5);
                            }
                            if (_RSSI)
                            {
                                int rssi = 0;
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length != 8)
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                try
                                {
                                    rssi = int.Parse(toCheck.Substring(0, 3));
                                }
                                catch
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                r._RSSI = rssi;
                            }
                            // Queued under the queue's lock, which FetchNextTagLocked also takes.
                            if (_tagReporting) lock (_LockedTagQueue) _LockedTagQueue.Enqueue(r);
                            if (TagBlockLockStateChangedEvent != null)
                            {
                                TagBlockLockStateChangedEvent(this, new EventArgs());
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions such as a failed read end the worker; only the message reaches the
                // handler.
                if (AsynchronousExceptionEvent != null)
                    AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected - exception received: " + ex.Message));
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
                if (TagBlockLockStateChangeCompletedEvent != null)
                {
                    TagBlockLockStateChangeCompletedEvent(this, new EventArgs());
                }
            }
        }
        /// <summary>
        /// Worker for continuous inventory: one CNR INV command, then one RfidTag per EPC line
        /// until BRA. EPCReadInventoryCompletedEvent is raised at each IVF, that is after every
        /// round, and EPCReadCompletedEvent once in finally.
        /// </summary>
        internal void _AsyncINVMethod()
        {
            bool killthread = false;
            bool _BARi = _BAR;
            bool MutexLocked = false;
            try
            {
                if (!_mutex.WaitOne(10))
                {
                    if (AsynchronousExceptionEvent != null)
                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Port was busy"));
                    return;
                }
                MutexLocked = true;
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                // E.g. breakAtRead false and _CNT 1 send CNR INV SSL plus the CRC of "CNR INV SSL
                // ".
                _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "INV " + (_CNT == 1 ? "SSL " : "") + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "INV " + (_CNT == 1 ? "SSL " : "")));
                string toCheck;
                while (true)
                {
                    toCheck = _devicehandle.read();
                    if (!_continue && !killthread)
                    {
                        killthread = true;
                        _devicehandle.send("BRK " + _computeCRC("BRK "));
                    }
                    if (!_checkCRC(toCheck))
                    {
                        if (AsynchronousExceptionEvent != null)
                            AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                        continue;
                    }
                    else
                    {
                        // Order matters: BRA is tested first, then error replies, then IVF; any
                        // other line is taken as an EPC.
                        if (toCheck.StartsWith("BRA"))
                        {
                            break;
                        }
                        else if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE "))
                        {
                            if (AsynchronousExceptionEvent != null)
                                AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                            continue;
                        }
                        else if (toCheck.StartsWith("IVF"))
                        {
                            if (EPCReadInventoryCompletedEvent != null) EPCReadInventoryCompletedEvent(this, new EventArgs());
                            continue;
                        }
                        else
                        {
                            RfidTag r = new RfidTag();
                            r.EPC = toCheck.Substring(0, toCheck.Length - 5);
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                // The EPC-reporting line is only checked here; the EPC already
                                // came from the first line.
                                if (!_checkCRC(toCheck) || toCheck.Length == 8 || toCheck.StartsWith("HBE "))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            if (_RSSI)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length != 8)
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                try
                                {
                                    r.RSSI = int.Parse(toCheck.Substring(0, 3));
                                }
                                catch
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            lock (_ReadTagQueue) _ReadTagQueue.Enqueue(r);
                            if (EPCReadEvent != null)
                            {
                                EPCReadEvent(this, new EventArgs());
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (AsynchronousExceptionEvent != null)
                    AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected - exception received: " + ex.Message));
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
                if (EPCReadCompletedEvent != null)
                {
                    EPCReadCompletedEvent(this, new EventArgs());
                }
            }
        }
        /// <summary>
        /// Worker for continuous block reads: sends one CNR RDT command chosen as in
        /// ReadDataFromTag and parses each result line the same way, queuing tags under lock until
        /// BRA.
        /// </summary>
        internal void _AsyncRDTMethod()
        {
            bool killthread = false;
            bool _BARi = _BAR;
            string _MBLKi = _MBLK;
            int _OFSi = _OFS;
            int _NBKi = _NBK;
            bool MutexLocked = false;
            try
            {
                if (!_mutex.WaitOne(10))
                {
                    if (AsynchronousExceptionEvent != null)
                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Port was busy"));
                    return;
                }
                MutexLocked = true;
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                //handle everything NOT part of the GEN-2 standard in a special way
                switch (_MBLKi)
                {
                    case "LEN":
                    case "NSI":
                    case "EPC":
                        // As in the single-shot path, LEN, NSI and EPC read from word 0 up to
                        // offset + count words; e.g. offset 0 and count 6 send CNR RDT EPC 0 6
                        // plus its CRC.
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + "EPC 0 " + (_OFS + _NBK).ToString() + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + "EPC 0 " + (_OFS + _NBK).ToString() + " "));
                        break;
                    case "ACP":
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 2 " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 2 "));
                        break;
                    case "KLP":
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 2 " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 2 "));
                        break;
                    default:
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + _MBLKi + " " + _OFSi.ToString() + " " + _NBKi.ToString() + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "RDT " + (_CNT == 1 ? "SSL " : "") + _MBLKi + " " + _OFSi.ToString() + " " + _NBKi.ToString() + " "));
                        break;
                }
                killthread = false;
                string toCheck;
                while (true)
                {
                    toCheck = _devicehandle.read();
                    if (!_continue && !killthread)
                    {
                        killthread = true;
                        _devicehandle.send("BRK " + _computeCRC("BRK "));
                    }
                    if (!_checkCRC(toCheck))
                    {
                        if (AsynchronousExceptionEvent != null)
                            AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                        continue;
                    }
                    else
                    {
                        // BRA ends the loop, IVF only marks a finished round with
                        // DataReadInventoryCompletedEvent, and error replies are reported and
                        // skipped.
                        if (toCheck.StartsWith("BRA"))
                        {
                            break;
                        }
                        else if (toCheck.StartsWith("IVF"))
                        {
                            if (DataReadInventoryCompletedEvent != null)
                            {
                                DataReadInventoryCompletedEvent(this, new EventArgs());
                            }
                            continue;
                        }
                        else if (toCheck.Length == 8 || toCheck.ToUpper().StartsWith("HBE "))
                        {
                            if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                            continue;
                        }
                        else
                        {
                            RfidTag r = new RfidTag();
                            switch (_MBLKi)
                            {
                                case "LEN":
                                case "NSI":
                                    // Same field layout as the single-shot parser: characters 4 to
                                    // 7 give length and NSI, and the EPC starts after character 8.
                                    r.EPC = toCheck.Substring(8, toCheck.Length - 13);
                                    r._EPCLength = int.Parse(toCheck.Substring(4, 2), System.Globalization.NumberStyles.HexNumber) / 8;
                                    r._NSI = int.Parse(toCheck.Substring(6, 2), System.Globalization.NumberStyles.HexNumber);
                                    r._isEPC = ((byte.Parse(toCheck.Substring(5, 1), System.Globalization.NumberStyles.HexNumber) % 2) == 0);
                                    break;
                                case "EPC":
                                    r.EPC = toCheck.Substring(_OFSi * 4, _NBKi * 4);
                                    r._EPCLength = int.Parse(toCheck.Substring(4, 2), System.Globalization.NumberStyles.HexNumber) / 8;
                                    r._NSI = int.Parse(toCheck.Substring(6, 2), System.Globalization.NumberStyles.HexNumber);
                                    r._isEPC = ((byte.Parse(toCheck.Substring(5, 1), System.Globalization.NumberStyles.HexNumber) % 2) == 0);
                                    break;
                                case "ACP":
                                    r._ACP = toCheck.Substring(0, 8);
                                    break;
                                case "KLP":
                                    r._KLP = toCheck.Substring(0, 8);
                                    break;
                                case "TID":
                                    r.TagId = toCheck.Substring(0, toCheck.Length - 5);
                                    break;
                                case "USR":
                                    r.UserMemory = toCheck.Substring(0, toCheck.Length - 5);
                                    break;
                            }
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length == 8 || toCheck.StartsWith("HBE "))
                                {
                                    if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                // For EPC the value was already cut from the data line, so the
                                // reported EPC line is only checked.
                                if (_MBLKi != "EPC") {
                                    r._EPC = toCheck.Substring(0, toCheck.Length - 5);
                                }
                            }
                            if (_RSSI)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length != 8)
                                {
                                    if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                try
                                {
                                    r.RSSI = int.Parse(toCheck.Substring(0, 3));
                                }
                                catch
                                {
                                    if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            lock (_ReadTagQueue) _ReadTagQueue.Enqueue(r);
                            if (DataReadEvent != null) DataReadEvent(this, new EventArgs());
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (AsynchronousExceptionEvent != null)
                    AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected - exception received: " + ex.Message));
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
                if (ReadDataCompletedEvent != null)
                {
                    ReadDataCompletedEvent(this, new EventArgs());
                }

            }
        }
        /// <summary>
        /// Worker for continuous writes. LEN, NSI, ACP and KLP use the reader's CNR mode and stop
        /// with BRK and BRA; EPC, TID and USR are repeated from here by sending a fresh WDT after
        /// each IVF and stop at the next IVF once _continue is cleared.
        /// </summary>
        internal void _AsyncWDTMethod()
        {
            bool killthread = false;
            string _BLKi = _BLK;
            string _DTWi = _DTW;
            int _OFSi = _OFS;
            bool _BARi = _BAR;
            bool MutexLocked = false;
            bool found = false;
            string toCheck;
            // ofs is the word being written for TID and USR; it cycles through the data.
            int ofs = _OFSi;
            try
            {
                if (!_mutex.WaitOne(10))
                {
                    if (AsynchronousExceptionEvent != null)
                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Port was busy"));
                    return;
                }
                MutexLocked = true;
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                RfidTag r;
                switch (_BLKi)
                {
                    case "LEN":
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "LEN " + _DTWi + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "LEN " + _DTWi + " "));
                        break;
                    case "NSI":
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "NSI " + _DTWi + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "NSI " + _DTWi + " "));
                        break;
                    case "ACP":
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 " + _DTWi + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "RES 2 " + _DTWi + " "));
                        break;
                    case "KLP":
                        _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 " + _DTWi + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "WDT " + (_CNT == 1 ? "SSL " : "") + "RES 0 " + _DTWi + " "));
                        break;
                    case "EPC":
                        // EPC starts as a plain WDT without CNR, like TID and USR below, which
                        // send only their first word.
                        _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "EPC " + _OFSi.ToString() + " " + _DTWi + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "EPC " + _OFSi.ToString() + " " + _DTWi + " "));
                        break;
                    default:
                        _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + _BLKi + " " + _OFSi.ToString() + " " + _DTWi.Substring(0, 4) + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + _BLKi + " " + _OFSi.ToString() + " " + _DTWi.Substring(0, 4) + " "));
                        break;
                }
                while (true)
                {
                    toCheck = _devicehandle.read();
                    // BRK is only sent for the CNR-started blocks; the others stop at IVF below.
                    if (!_continue && !killthread && (_BLKi == "LEN" || _BLKi == "NSI" || _BLKi == "ACP" || _BLKi == "KLP"))
                    {
                        killthread = true;
                        _devicehandle.send("BRK " + _computeCRC("BRK "));
                    }
                    if (!_checkCRC(toCheck))
                    {
                        if (AsynchronousExceptionEvent != null)
                            AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                        continue;
                    }
                    else
                    {
                        if (toCheck.StartsWith("BRA"))
                        {
                            break;
                        }
                        else if (toCheck.StartsWith("IVF"))
                        {
                            // IVF ends one write round: a cleared _continue ends EPC, TID and USR,
                            // and with breakAtWrite any block stops after a round in which at
                            // least one tag was written.
                            if (!_continue && (_BLKi == "EPC" || _BLKi == "USR" || _BLKi == "TID")) break;
                            if (_BARi && found) break;
                            if (_BLKi == "EPC")
                            {
                                // For EPC each round is followed by SRI TIM 500 and, on OK!, a
                                // repeat of the same EPC write; a failed SRI reply is reported and
                                // no new write is sent.
                                _devicehandle.send("SRI TIM 500 " + _computeCRC("SRI TIM 500 "));
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || !toCheck.StartsWith("OK!"))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + "EPC " + _OFSi.ToString() + " " + _DTWi + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + "EPC " + _OFSi.ToString() + " " + _DTWi + " "));

                            }
                            if (_BLKi == "USR" || _BLKi == "TID")
                            {
                                // TID and USR advance one word per round and wrap: three words at
                                // offset 2 cycle through offsets 3, 4, 2, 3 and so on, and the
                                // word is taken at (ofs - offset) * 4 in the data.
                                ofs++;
                                if (ofs >= _OFSi + (_DTWi.Length / 4)) ofs = _OFSi;
                                _devicehandle.send("WDT " + (_CNT == 1 ? "SSL " : "") + _BLKi + " " + ofs.ToString() + " " + _DTWi.Substring((ofs - _OFSi) * 4, 4) + " " + _computeCRC("WDT " + (_CNT == 1 ? "SSL " : "") + _BLKi + " " + ofs.ToString() + " " + _DTWi.Substring((ofs - _OFSi) * 4, 4) + " "));
                            }
                        }
                        else if (!toCheck.StartsWith("OK!"))
                        {
                            if (AsynchronousExceptionEvent != null)
                                AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                            continue;
                        }
                        else
                        {
                            // found records that at least one tag was written, for the
                            // breakAtWrite check at IVF.
                            found = true;
                            r = new RfidTag();
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                                    continue;
                                }
                                if (toCheck.Length == 8 || toCheck.StartsWith("HBE "))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                r._EPC = toCheck.Substring(0, toCheck.Length - 5);
                            }
                            if (_RSSI)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length != 8)
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                try
                                {
                                    r.RSSI = int.Parse(toCheck.Substring(0, 3));
                                }
                                catch
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            if (_tagReporting) lock (_WrittenTagQueue) _WrittenTagQueue.Enqueue(r);
                            if (DataWrittenEvent != null)
                            {
                                DataWrittenEvent(this, new EventArgs());
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (AsynchronousExceptionEvent != null)
                    AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected - exception received: " + ex.Message));
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
                if (WriteDataCompletedEvent != null)
                {
                    WriteDataCompletedEvent(this, new EventArgs());
                }

            }
        }
        /// <summary>
        /// Worker for continuous kills: one CNR KIL command, then one RfidTag per OK! line until
        /// BRA, with errors reported through AsynchronousExceptionEvent.
        /// </summary>
        internal void _AsyncKILMethod()
        {
            bool killthread = false;
            string _KPWi = _KPW;
            bool MutexLocked = false;
            bool _BARi = _BAR;

            try
            {
                if (!_mutex.WaitOne(10))
                {
                    if (AsynchronousExceptionEvent != null)
                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Port was busy"));
                    return;
                }
                MutexLocked = true;
                _devicehandle.discardInBuffer();
                _devicehandle.discardOutBuffer();
                _devicehandle.send("CNR " + (_BARi ? "BAR " : "") + "KIL " + (_CNT == 1 ? "SSL " : "") + _KPWi + " " + _computeCRC("CNR " + (_BARi ? "BAR " : "") + "KIL " + (_CNT == 1 ? "SSL " : "") + _KPWi + " "));
                string toCheck;
                while (true)
                {
                    toCheck = _devicehandle.read();
                    if (!_checkCRC(toCheck))
                    {
                        if (AsynchronousExceptionEvent != null)
                            AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                        continue;
                    }
                    else
                    {
                        // Here the stop flag is checked only after a line passes the CRC check, so
                        // BRK waits for the next valid line.
                        if (!_continue && !killthread)
                        {
                            killthread = true;
                            _devicehandle.send("BRK " + _computeCRC("BRK "));
                        }
                        if (toCheck.StartsWith("BRA"))
                        {
                            break;
                        }
                        else if (toCheck.StartsWith("IVF"))
                        {
                            continue;
                        }
                        else if (!toCheck.StartsWith("OK!"))
                        {
                            if (AsynchronousExceptionEvent != null)
                                AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                            continue;
                        }
                        else
                        {
                            RfidTag r = new RfidTag();
                            if (_tagReporting)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected"));
                                    continue;
                                }
                                if (toCheck.Length == 8 || toCheck.StartsWith("HBE "))
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                r._EPC = toCheck.Substring(0, toCheck.Length - 5);
                            }
                            if (_RSSI)
                            {
                                toCheck = _devicehandle.read();
                                if (!_checkCRC(toCheck) || toCheck.Length != 8)
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                                try
                                {
                                    r.RSSI = int.Parse(toCheck.Substring(0, 3));
                                }
                                catch
                                {
                                    if (AsynchronousExceptionEvent != null)
                                        AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs(_errorToException(toCheck, false)));
                                    continue;
                                }
                            }
                            if (_tagReporting) lock (_KilledTagQueue) _KilledTagQueue.Enqueue(r);
                            if (TagKilledEvent != null)
                            {
                                TagKilledEvent(this, new EventArgs());
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (AsynchronousExceptionEvent != null)
                    AsynchronousExceptionEvent(this, new AsyncExceptionEventArgs("Communication error detected - exception received: " + ex.Message));
            }
            finally
            {
                if (MutexLocked)
                    _mutex.ReleaseMutex();
                MutexLocked = false;
                if (KillTagCompletedEvent != null)
                {
                    KillTagCompletedEvent(this, new EventArgs());
                }

            }
        }
        /// <summary>
        /// Returns the four upper-case hex digits appended to commands. The text is UTF-8 encoded
        /// and run through a reflected 16-bit CRC: start at 0xFFFF, XOR each byte into the low
        /// byte, then eight times shift right and XOR 0x8408 whenever the bit shifted out was 1;
        /// there is no final XOR.
        /// </summary>
        internal static string _computeCRC(string _tocompute)
        {
            if (_tocompute == null) throw new ArgumentNullException("_tocompute", "The string passed to the CRC computation function was null");
            string primestring;
            byte[] input = Encoding.UTF8.GetBytes(_tocompute);
            int i, j;
            // Worked start for the byte 0x41 ('A'): 0xFFFF ^ 0x41 = 0xFFBE; its low bit is 0, so
            // it shifts to 0x7FDF; that low bit is 1, so 0x3FEF ^ 0x8408 = 0xBBE7; six more steps
            // follow.
            ushort crc = 0xFFFF;
            for (i = 0; i < input.Length; i++)
            {
                crc ^= input[i];
                for (j = 0; j < 8; j++)
                {
                    if ((crc & 0x0001) == 0) crc >>= 1;
                    else crc = (ushort)((crc >> 1) ^ 0x8408);
                }
            }
            // X4 pads to four digits, so every CRC takes exactly four characters, which _checkCRC
            // and the Length - 5 cuts rely on.
            primestring = crc.ToString("X4");
            return primestring;
        }
        /// <summary>
        /// A line is valid when its last four characters equal the CRC of everything before them,
        /// including the separating space: "OK! " followed by the CRC of "OK! " passes.
        /// </summary>
        internal bool _checkCRC(string tocheck)
        {
            // Lines shorter than four characters cannot hold a CRC and fail.
            if (tocheck.Length < 4) return false;
            else return (tocheck.Substring(tocheck.Length - 4, 4) == _computeCRC(tocheck.Substring(0, tocheck.Length - 4)));
        }
        /// <summary>
        /// Translates a reply's first three letters into a message: with fatal true it throws
        /// InvalidOperationException, otherwise it returns the text for AsynchronousExceptionEvent.
        /// Codes not listed give "Unknown error".
        /// </summary>
        internal string _errorToException(string answer, bool fatal)
        {
            string _toret;
            // Compared in upper case; the reply must have at least three characters.
            switch (answer.Substring(0, 3).ToUpper())
            {
                case "BOF":
                    _toret = "Serial input / output buffer overflow (wait for response before sending next command)";
                    break;
                case "CCE":
                    _toret = "Communication error between reader and computer detected - please check connection quality";
                    break;
                case "CRT":
                    _toret = "Command was not received completely by reader - communication problems?";
                    break;
                case "DNS":
                    _toret = "Reader was woken but not in sleep mode";
                    break;
                case "EDX":
                    _toret = "Expected decimal parameter not found (missing or not in decimal notation?)";
                    break;
                case "EHX":
                    _toret = "Expected hex string not found";
                    break;
                case "NCM":
                    _toret = "Reader wasn't in CNR mode";
                    break;
                case "NOR":
                    _toret = "Number out of range";
                    break;
                case "NOS":
                    _toret = "Command not supported";
                    break;
                case "NRF":
                    _toret = "No RF field active";
                    break;
                case "NSS":
                    _toret = "No standard selected";
                    break;
                case "PLE":
                    _toret = "PLL error detected";
                    break;
                case "SRT":
                    _toret = "Automatic hardware reset detected";
                    break;
                case "UCO":
                    _toret = "Unknown command detected";
                    break;
                case "UER":
                    _toret = "Unknown error detected";
                    break;
                case "UPA":
                    _toret = "Unknown parameter found";
                    break;
                case "URE":
                    _toret = "Serial communication error detected";
                    break;
                case "WDL":
                    _toret = "Wrong data length (not 4 hex characters)";
                    break;
                case "ACE":
                    _toret = "Access error detected (correct access password set?)";
                    break;
                case "CER":
                    _toret = "CRC error - you are having communication issues between reader and tag";
                    break;
                case "FLE":
                    _toret = "FIFO length error";
                    break;
                case "HBE":
                    _toret = "Headerbit error";
                    break;
                case "PRE":
                    _toret = "Preamble error";
                    break;
                case "RXE":
                    _toret = "Length of string read was incorrect";
                    break;
                case "TCE":
                    _toret = "Tag communication error occurred";
                    break;
                case "TMT":
                    _toret = "Too many tags";
                    break;
                case "TOE":
                    _toret = "Timeout error";
                    break;
                case "TOR":
                    _toret = "Tag out of range";
                    break;
                default:
                    _toret = "Unknown error";
                    break;
            }
            if (fatal) throw new InvalidOperationException(_toret);
            else return _toret;
        }
        #endregion
    }
}
