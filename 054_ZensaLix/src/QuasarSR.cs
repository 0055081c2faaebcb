using System;
using System.Collections.Generic;
using System.Threading;
using System.Text;

namespace ZensaLix
{
    /// <summary>
    /// Driver for one reader over one link. All reader I/O goes through _devicehandle under the
    /// _isBusy monitor, and a command that cannot get the monitor within its timeout throws instead
    /// of queuing. Read results are delivered through _TagQueue and _BlockQueue and announced by
    /// events.
    /// </summary>
    public class QuasarSR : IDisposable, IRfidReader
    {

        private bool isDisposed = false;

        /// <summary>
        /// AsyncronousException never returns null. It returns this initial exception until a
        /// background worker stores a failure, and keeps the most recent failure after that.
        /// </summary>
        private Exception _AsynchronousException = new Exception("No exception has occurred");

        private bool _continueRead = false;
        private bool _AFIFlag = false;
        private byte _AFI_Async = 0x00;
        private Queue<RfidTag> _TagQueue = new Queue<RfidTag>();
        private Queue<string> _BlockQueue = new Queue<string>();
        private TagType _TagType = TagType.ISO15693;
        private Thread _AsyncRead = null;
        /// <summary>
        /// Selects the second hex digit of most commands and whether the workers send their closing
        /// command. RFFieldEnabled(bool) changes only this field.
        /// </summary>
        private bool _RF_Flag = true;

        private object _isBusy = new object();
        /// <summary>
        /// The byte last sent with the "420801" command: AntennaSelected stores the antenna code it
        /// sent (antenna - 1), and SetOutputPinHigh sets and clears its bits.
        /// </summary>
        private byte _currentAntenna = 1;

        private ICommunicationInterface _devicehandle = null;
        internal DeviceInfos DeviceInfo;
        internal string _Serialnumber;

        ///<summary>Event signalling that the current inventory is completed</summary>
        public event EventHandler InventoryCompletedEvent;

        ///<summary>Event signalling that a Tag ID has been read</summary>
        public event EventHandler TagIdReadEvent;

        ///<summary>Event signalling that a continuous Tag ID scan is complete</summary>
        public event EventHandler TagIdReadCompletedEvent;

        ///<summary>Event signalling that a block on a Tag has been locked</summary>
        public event EventHandler BlockLockedEvent;

        ///<summary>Event signalling that a lock block process has completed</summary>
        public event EventHandler BlockLockCompletedEvent;

        ///<summary>Event signalling that a Tag block has been read</summary>
        public event EventHandler ReadBlockEvent;

        ///<summary>Event signalling that a data read process is complete</summary>
        public event EventHandler ReadBlockCompletedEvent;

        ///<summary>Event signalling that a Tag block has been written</summary>
        public event EventHandler WriteBlockEvent;

        ///<summary>Event signalling that a data writing process is complete</summary>
        public event EventHandler WriteBlockCompletedEvent;

        ///<summary>Event signalling that an AFI value has been written on a Tag</summary>
        public event EventHandler WriteAfiEvent;

        ///<summary>Event signalling that an AFI writing process is complete</summary>
        public event EventHandler WriteAfiCompletedEvent;

        ///<summary>Event signalling that an AFI value has been locked on a Tag</summary>
        public event EventHandler LockAfiEvent;

        ///<summary>Event signalling that an AFI value locking process is complete</summary>
        public event EventHandler LockAfiCompletedEvent;

        ///<summary>Event signalling that an exception has occurred in a background service</summary>
        public event EventHandler AsynchronousExceptionEvent;

        #region ------------------ Public Methods ------------------

        //--------- Creation and cleanup of Reader instances ---------

        ///<Summary>Constructor, reading the hardware data and setting up necessary variables</Summary>
        public QuasarSR(string ipAddress, int tcpPort)
        {
            // Checked before any connection is made, so an out-of-range port throws without
            // opening anything.
            if (tcpPort > 65535 || tcpPort < 1)
                throw new ArgumentOutOfRangeException("tcpPort", "tcpPort ahs to be between 1 and 65535!");

            DeviceInfo = new DeviceInfos(ReaderType.QuasarSR, InterfaceType.Ethernet);
            DeviceInfo.IPAddress = ipAddress;
            DeviceInfo.TCPPort = tcpPort;

            _devicehandle = new Ethernet2Device(ipAddress, tcpPort);
            // Replies are split on CR LF, while every command sent below starts and ends with a
            // single CR.
            _devicehandle.setnewline("\x0D\x0A");

            bool _readCompleted = false;

            // The same command is sent twice. The reply to the first send is read and discarded;
            // only the reply to the second must start with "42".
            try { _devicehandle.send("\x0D" + "28420701F0" + _computeCRC("28420701F0") + "\x0D"); }
            catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }

            string _returnmess = "";
            // Timeouts are retried without limit, so the constructor blocks until the reader
            // answers. Any other failure closes the connection before the exception leaves the
            // constructor.
            while (!_readCompleted) { try { _returnmess = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); } }

            try { _devicehandle.send("\x0D" + "28420701F0" + _computeCRC("28420701F0") + "\x0D"); }
            catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }

            _readCompleted = false;
            while (!_readCompleted) { try { _returnmess = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); } }
            if (!_returnmess.StartsWith("42")) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not initialize Reader!"); }

            try { _devicehandle.send("\x0D" + "20210001" + _computeCRC("20210001") + "\x0D"); }
            catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }

            _readCompleted = false;
            while (!_readCompleted) { try { _returnmess = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); } }

            // The serial number reply is "21", the serial, then four CRC characters, which
            // Substring(2, Length - 6) removes without checking them. Any other reply leaves the
            // serial number empty instead of failing.
            if (!_returnmess.StartsWith("21"))
                _Serialnumber = "";
            else
                _Serialnumber = _returnmess.Substring(2, _returnmess.Length - 6);

            // Drives output pins 1 to 4 low. SetOutputPinHigh takes the busy lock and reads and
            // updates _currentAntenna, so this must run after _devicehandle is set.
            for (int i = 0; i < 4; i++)
            {
                try { SetOutputPinHigh(i + 1, false); }
                catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not initialize reader object", e); }
            }

            // All pins low is the code "00", antenna 1.
            _currentAntenna = 0x00;
        }

        ///<Summary>Constructor, reading the hardware data and setting up necessary variables</Summary>
        /// <param name="portName">Name of the serial or USB port to connect to</param>
        public QuasarSR(string portName)
        {
            // Same handshake as the Ethernet constructor, over a serial port fixed at 9600 baud.
            DeviceInfo = new DeviceInfos(ReaderType.QuasarSR, InterfaceType.RS232);
            DeviceInfo.BaudRate = 9600;
            DeviceInfo.COMPort = portName;

            _devicehandle = new SerialDevice(DeviceInfo);
            _devicehandle.setnewline("\x0D" + "\x0A");

            bool _readCompleted = false;

            try { _devicehandle.send("\x0D" + "28420701F0" + _computeCRC("28420701F0") + "\x0D"); }
            catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }

            string _returnmess = "";
            while (!_readCompleted) { try { _returnmess = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); } }

            try { _devicehandle.send("\x0D" + "28420701F0" + _computeCRC("28420701F0") + "\x0D"); }
            catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }

            _readCompleted = false;
            while (!_readCompleted) { try { _returnmess = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); } }
            if (!_returnmess.StartsWith("42")) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not initialize Reader!"); }

            try { _devicehandle.send("\x0D" + "20210001" + _computeCRC("20210001") + "\x0D"); }
            catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }

            _readCompleted = false;
            while (!_readCompleted) { try { _returnmess = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); } }

            if (!_returnmess.StartsWith("21"))
                _Serialnumber = "";
            else
                _Serialnumber = _returnmess.Substring(2, _returnmess.Length - 6);

            for (int i = 0; i < 4; i++)
            {
                try { SetOutputPinHigh(i + 1, false); }
                catch (Exception e) { _devicehandle.CloseConnection(); throw new InvalidOperationException("Could not create reader object", e); }
            }

            _currentAntenna = 0x00;
        }

        ///<summary>Destructor</summary>
        ~QuasarSR()
        {
            // disposing is false on the finalizer path, so Dispose(bool) leaves _devicehandle
            // alone, since it may already have been finalized.
            Dispose(false);
        }

        //-------------- IDevice specific methods --------------

        /// <summary>For internal debugging purposes, sets whether or not to print raw data strings to console</summary>
        /// <param name="enabled">True if data strings are to be printed, false otherwise</param>
        public void Debug(bool enabled)
        {
            _devicehandle.Debug(enabled);
        }

        ///<summary>Returns the exception object of the exception that has caused the OnExceptionEvent event to be fired</summary>
        ///<returns>The exception that has caused the OnExceptionEvent event to be fired</returns>
        public Exception AsyncronousException()
        {
            return _AsynchronousException;
        }

        //-------------- IRfidReader specific methods --------------

        ///<summary>Returns the serial number of the reader</summary>
        ///<returns>Serial number of the reader as a string</returns>
        public string ReaderSerialNumber()
        {
            return _Serialnumber;
        }

        /// <summary>
        /// Method for sending own commands to the reader
        /// </summary>
        /// <param name="toSend">String to send to the reader</param>
        /// <remarks>
        /// Sends a command to the reader. This method is intended only for debugging purposes and cannot be used to send commands that violate the communication protocol of the reader!
        /// </remarks>
        public void ReaderDirectSend(string toSend)
        {
            if (toSend == null)
                throw new ArgumentNullException("toSend", "String to send to reader was null");

            // Only the CRC and the trailing carriage return are added, with no leading carriage
            // return. toSend must be hex digits or _computeCRC throws; an odd final digit is left
            // out of the CRC.
            try { _devicehandle.send(toSend + _computeCRC(toSend) + "\x0D"); }
            catch (Exception e) { throw new InvalidOperationException("Sending failed", e); }
        }

        /// <summary>
        /// Method for reading other reader answers than tag scans and data
        /// </summary>
        /// <returns>String containing the reader's answer</returns>
        public string ReaderDirectRead()
        {
            // The last four characters are cut off as the CRC without being checked. A line
            // shorter than four characters throws and is reported as InvalidOperationException;
            // timeouts keep their type.
            try { string _returnvalue = _devicehandle.read(); return _returnvalue.Substring(0, _returnvalue.Length - 4); }
            catch (System.TimeoutException e) { throw new System.TimeoutException("A reading timeout occurred", e); }
            catch (Exception e) { throw new InvalidOperationException("Reading failed", e); }
        }

        /// <summary>
        /// Method returning whether the reader's RF field is enabled
        /// </summary>
        /// <returns>True when RF field is enabled, false otherwise</returns>
        public bool RFFieldEnabled()
        {
            return _RF_Flag;
        }

        /// <summary>
        /// Method permitting the RF field to be enabled or disabled
        /// </summary>
        /// <param name="setting">True to enable RF field, false to disable it</param>
        /// <returns>The new status of the RF field</returns>
        public bool RFFieldEnabled(bool setting)
        {
            // Nothing is sent to the reader. Later commands derive their second hex digit from
            // this flag: "8" or "0", or "C" or "4" for locking.
            _RF_Flag = setting;
            return _RF_Flag;
        }

        /// <summary>
        /// Method used to determine whether the reader is busy
        /// </summary>
        /// <returns>True if reader is busy, false if it is free</returns>
        public bool IsBusy()
        {
            // Waits up to 100 ms. A free lock is released at once, so the answer may be out of
            // date by the time the caller acts on it. Monitor is reentrant, so a thread that
            // already holds the lock sees false.
            if (!Monitor.TryEnter(_isBusy, 100))
                return true;
            try
            {
                return false;
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Method to read the current antenna in use
        /// </summary>
        /// <returns>Number of the antenna in use</returns>
        public int AntennaSelected()
        {
            return _currentAntenna + 1;
        }

        /// <summary>
        /// Method to set a different antenna for use
        /// </summary>
        /// <param name="setting">Number of the antenna to be used</param>
        /// <returns>Number of the currently active antenna</returns>
        public int AntennaSelected(int setting)
        {
            // Antennas 1 to 16 are sent as setting - 1 in two hex digits: 1 as "00", 16 as "0F".
            if (setting > 16 || setting < 1)
                throw new ArgumentOutOfRangeException("setting", "Please choose an antenna between 1 and 16!");

            // Every command takes this lock with a 100 ms limit and throws rather than wait
            // longer. Background workers hold it for the whole scan.
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Could not acquire communication port!");

            try
            {
                try { _devicehandle.send("\x0D" + "2" + (_RF_Flag?"8":"0") + "420801" + ((setting-1).ToString("X2")) + _computeCRC("2" + (_RF_Flag ? "8" : "0") + "420801" + ((setting - 1).ToString("X2"))) + "\x0D"); }
                catch (Exception e) { throw new InvalidOperationException("Sending command to reader failed", e); }

                string _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } catch (Exception e) { throw new InvalidOperationException("Reading answer from reader failed", e); } }
                // Only this exact reply counts as success; anything else, including a different
                // CRC, throws.
                if (_returnvalue != "426116")
                    throw new InvalidOperationException("Setting antenna failed!");

                // Stored as the value that was sent, the base byte of SetOutputPinHigh.
                _currentAntenna = (byte)(setting - 1);
                return _currentAntenna + 1;
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Method to set the output pins on the Quasar4 reader
        /// </summary>
        /// <param name="pinNo">Number of the output pin to set</param>
        /// <param name="isHigh">True if the pin is to be set to high, false if it is to be set to low</param>
        public void SetOutputPinHigh(int pinNo, bool isHigh)
        {
            if (pinNo > 4 || pinNo < 1)
                throw new ArgumentOutOfRangeException("pinNo", "The output pin number should be between 1 and 4");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Could not acquire communication port!");

            try
            {
                // The pin mask is 1 << (pinNo - 1): pin 1 is 0x01, pin 4 is 0x08. The byte sent is
                // _currentAntenna with that bit set or cleared, using the same command as
                // AntennaSelected. Example: _currentAntenna 0x01 with pin 3 high sends "05".
                if (isHigh)
                { _devicehandle.send("\x0D" + "2" + (_RF_Flag ? "8" : "0") + "420801" + (((byte)(1 << (byte)(pinNo - 1)) | _currentAntenna).ToString("X2")) + _computeCRC("2" + (_RF_Flag ? "8" : "0") + "420801" + (((byte)(1 << (byte)(pinNo - 1)) | _currentAntenna).ToString("X2"))) + "\x0D"); }
                else
                { _devicehandle.send("\x0D" + "2" + (_RF_Flag ? "8" : "0") + "420801" + ((byte)(~(byte)(1 << (byte)(pinNo - 1)) & _currentAntenna)).ToString("X2") + _computeCRC("2" + (_RF_Flag ? "8" : "0") + "420801" + ((byte)(~(byte)(1 << (byte)(pinNo - 1)) & _currentAntenna)).ToString("X2")) + "\x0D"); }
                string _returnvalue = "";

                bool _readCompleted = false;
                while (!_readCompleted) { try { _returnvalue = _devicehandle.read(); _readCompleted = true; } catch (System.TimeoutException) { } }
                // This exception, like any other inside the try, reaches the caller wrapped as
                // "Reader communication failed", with the reason in InnerException.
                if (_returnvalue != "426116")
                    throw new InvalidOperationException("Setting output pin failed!");

                // The stored byte changes only after the exact success reply, so a failed command
                // leaves it as it was.
                if (isHigh)
                    _currentAntenna = (byte)((byte)(1 << (byte)(pinNo - 1)) | _currentAntenna);
                else
                    _currentAntenna = (byte)(~(byte)(1 << (byte)(pinNo - 1)) & _currentAntenna);
            }
            catch (Exception e) { throw new InvalidOperationException("Reader communication failed", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        ///<summary>
        ///Returns the state of a specific input pin
        ///</summary>
        ///<param name="pinNo">Number of the input pin to read</param>
        ///<returns>True if pin is high, false otherwise</returns>
        public bool GetInputPinIsHigh(int pinNo)
        {
            if (pinNo > 4 || pinNo < 1)
                throw new ArgumentOutOfRangeException("pinNo", "The input pin number should be between 1 and 4");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Could not acquire communication port!");

            string _returnvalue;

            try
            {
                _devicehandle.send("\x0D" + "2" + (_RF_Flag ? "8" : "0") + "220801" + _computeCRC("2" + (_RF_Flag ? "8" : "0") + "220801") + "\x0D");

                _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                // A reply must start with "22" and carry a valid CRC.
                if (!_returnvalue.StartsWith("22") || _checkCRC(_returnvalue) == false)
                    throw new InvalidOperationException("Reading input pin failed!");
                // Parses the two hex digits that start at index 3 and tests bit pinNo + 3: pin 1
                // is bit 4 (0x10), pin 4 is bit 7 (0x80). Example: digits "30" give 0x30, so pins
                // 1 and 2 are high.
                return ((Convert.ToByte(_returnvalue.Substring(3, 2), 16) & (1 << (pinNo + 3))) > 0 ? true : false);
            }
            catch (Exception e) { throw new InvalidOperationException("Reader communication failed", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Method to check whether a specified tag type is supported by the reader
        /// </summary>
        /// <param name="tagType">Tag type to check for</param>
        /// <returns>True if type is supported, false otherwise</returns>
        public bool TagTypeSupported(TagType tagType)
        {
            switch (tagType)
            {
                case TagType.Auto: return true;
                case TagType.ISO14443A: return true;
                case TagType.ISO15693: return true;
                case TagType.ICodeSL1: return true;
                case TagType.TagItHF: return true;
                case TagType.ISO15693ASK100: return true;
                case TagType.PicoTag: return true;
                default: return false;
            }
        }

        ///<summary>Disconnects the reader and releases the hardware link</summary>
        public void Close()
        {
            // Cancelling first lets a running worker finish and release the lock. The wait below
            // retries in 50 ms steps with no upper limit until no command or scan holds the lock.
            CancelContinuousTagIdRead();

            while (!Monitor.TryEnter(_isBusy, 50)) ;
            _devicehandle.CloseConnection();
        }

        ///<summary>Implements IDispose</summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        ///<summary>Heart of the Dispose pattern.</summary>
        protected virtual void Dispose(bool disposing)
        {
            // isDisposed is set on both paths, so a later call to Dispose or the finalizer does
            // nothing.
            if (!this.isDisposed)
            {
                if (disposing)
                {
                    CancelContinuousTagIdRead();

                    while (!Monitor.TryEnter(_isBusy, 50)) ;
                    _devicehandle.CloseConnection();
                }
            }
            isDisposed = true;
        }


        //-------- Locking of tag blocks methods --------

        /// <summary>
        /// Permanently locks the specified tag block
        /// </summary>
        /// <param name="block">Number of the block to lock</param>
        /// <param name="tag">Tag, on which to lock the block</param>
        /// <remarks>
        /// Fires off a BlockLocked event on success and a BlockLockCompleted event upon completion
        /// </remarks>
        public void LockTagBlock(int block, RfidTag tag)
        {
            if (tag == null)
                throw new ArgumentNullException("tag", "No tag was passed!");

            if (block < 0)
                throw new ArgumentOutOfRangeException("block", "The number of the block to be locked cannot be negative");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // The second digit is "C" or "4" from the RF flag, unlike the "8" or "0" in the
                // other commands. The block number goes out as given, without _computeStartBlock,
                // followed by "01".
                _devicehandle.send("\x0D" + "6" + (_RF_Flag ? "C" : "4") + "44" + _computeTagType(tag.Type) + tag.TagId + block.ToString("X2") + "01" + _computeCRC("6" + (_RF_Flag ? "C" : "4") + "44" + _computeTagType(tag.Type) + tag.TagId + block.ToString("X2") + "01") + "\x0D");
                string _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                if (_returnvalue.StartsWith("44") && _checkCRC(_returnvalue))
                { if (BlockLockedEvent != null) BlockLockedEvent(this, new EventArgs()); }
                else
                    throw new InvalidOperationException("Locking tag block failed");
            }
            catch (Exception e) { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                // Raised after the lock is released and also on failure, so every call ends with
                // this event whether or not BlockLockedEvent fired.
                if (BlockLockCompletedEvent != null) BlockLockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="block">Number of the blocks to lock</param>
        public void LockTagBlock(int block)
        {
            throw new InvalidOperationException("This version of the Quasar does not support locking tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="block">Number of the blocks to lock</param>
        public void LockTagBlocksContinuously(int block)
        {
            throw new InvalidOperationException("This version of the Quasar does not support locking tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException and fires off a LockCompleted event when called.
        /// </summary>
        public void CancelContinuousLockTagBlock()
        {
            // The completion event fires before the exception, so subscribers see it even though
            // nothing ran.
            if (BlockLockCompletedEvent != null) BlockLockCompletedEvent(this, new EventArgs());

            throw new InvalidOperationException("This version of the Quasar does not support locking tag blocks without given tag");
        }

        //-------- Tag ID reading methods --------

        /// <summary>
        /// Reads the ID of a present tag that includes a matching AFI field
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <param name="afi">Value of the AFI field to match the tag's one against</param>
        /// <remarks>
        /// Reads the ID of the first tag of the specified type present on the reader that has a matching AFI value.
        /// If no such tag can be found, the method will return without any error notification. 
        /// Fires of a TagIdReadCompleted event upon completion and beforehand a TagIdRead event if successful
        /// </remarks>
        public void ReadSingleTagId(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // The AFI form starts with digit "3" instead of the "2" used without an AFI.
                _devicehandle.send("\x0D" + "3" + (_RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType) + afi.ToString("X2") + _computeCRC("3" + (_RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType) + afi.ToString("X2")) + "\x0D");
                string _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                // Finding no tag, or any reply other than a valid "14" line, is not an error: only
                // InventoryCompletedEvent fires and nothing is queued.
                if (_returnvalue.StartsWith("14") && _checkCRC(_returnvalue))
                {
                    string _idtoreturn;
                    if (tagType == TagType.Auto)
                    {
                        // Unlike the background workers, an unknown type digit throws here.
                        switch (_returnvalue.Substring(3, 1))
                        {
                            case "1":
                            case "B": tagType = TagType.ISO15693; break;
                            case "2": tagType = TagType.ICodeSL1; break;
                            case "3": tagType = TagType.TagItHF; break;
                            case "4": tagType = TagType.ISO14443A; break;
                            case "6": tagType = TagType.PicoTag; break;
                            default: throw new InvalidOperationException("Unknown tag type encountered");
                        }
                        _idtoreturn = _returnvalue.Substring(4, _returnvalue.Length - 8);
                    }
                    else
                        _idtoreturn = _returnvalue.Substring(2, _returnvalue.Length - 6);
                    RfidTag _tagtoadd = new RfidTag(tagType);
                    _tagtoadd.TagId = _idtoreturn;
                    _tagtoadd.Afi = afi;
                    _TagQueue.Enqueue(_tagtoadd);
                    if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                }
                else
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
            }
            catch (Exception e) { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                // On success the event order is TagIdReadEvent, InventoryCompletedEvent, then this
                // one after the lock is released.
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }

        }

        /// <summary>
        /// Reads the ID of a present tag without regards to an AFI field
        /// </summary>
        ///<param name="tagType">Type of tags to read from (if Auto is chosen, only one type will be read from)</param>
        /// <remarks>
        /// Reads the ID of the first tag of the specified type present on the reader has a matching AFI value.
        /// If no such tag can be found, the method will return without any error notification.
        /// Fires of a TagIdReadCompleted event upon completion and beforehand a TagIdRead event if successful
        /// </remarks>
        public void ReadSingleTagId(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                _devicehandle.send("\x0D" + "2" + (_RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType) + _computeCRC("2" + (_RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType)) + "\x0D");
                string _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                if (_returnvalue.StartsWith("14") && _checkCRC(_returnvalue))
                {
                    string _idtoreturn;
                    if (tagType == TagType.Auto)
                    {
                        switch (_returnvalue.Substring(3, 1))
                        {
                            case "1":
                            case "B": tagType = TagType.ISO15693; break;
                            case "2": tagType = TagType.ICodeSL1; break;
                            case "3": tagType = TagType.TagItHF; break;
                            case "4": tagType = TagType.ISO14443A; break;
                            case "6": tagType = TagType.PicoTag; break;
                            default: throw new InvalidOperationException("Unknown tag type encountered");
                        }
                        _idtoreturn = _returnvalue.Substring(4, _returnvalue.Length - 8);
                    }
                    else
                        _idtoreturn = _returnvalue.Substring(2, _returnvalue.Length - 6);
                    RfidTag _tagtoadd = new RfidTag(tagType);
                    _tagtoadd.TagId = _idtoreturn;
                    _TagQueue.Enqueue(_tagtoadd);
                    if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                }
                else
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
            }
            catch (Exception e) { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Reads the ID of all present tags until cancelled. Reads tags with matching AFI field only
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <param name="afi">Value of the AFI field to match the tag's one against</param>
        /// <remarks>
        /// Continuously scans the reader for tags of the specified type with a matching AFI value. Around the time a tag is detected the TagIdRead event is fired.
        /// The scan is continued until the method CancelContinuousTagIdRead is called and afterwards the TagIdReadCompleted event is fired.
        /// </remarks>
        public void ReadTagIdsContinuously(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // The worker reads _TagType, _AFIFlag and _AFI_Async when it starts, so these are
                // set before Start. This method holds the lock only while starting the thread. The
                // worker then takes the lock itself within 50 ms; if another command gets it
                // first, the worker reports "Reader was busy" through AsynchronousExceptionEvent.
                _TagType = tagType;
                _AFIFlag = true;
                _AFI_Async = afi;
                _continueRead = true;

                _AsyncRead = new Thread(new ThreadStart(_AsyncSCReaderMethod));
                // A background thread does not keep the process alive, so at exit a running scan
                // stops without its closing command.
                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Reads the ID of all present tags until cancelled. Ignores the AFI field
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <remarks>
        /// Continuously scans the reader for tags of the specified type without regards to the AFI value. Around the time a tag is detected the TagIdRead event is fired.
        /// The scan is continued until the method CancelContinuousTagIdRead is called and afterwards the TagIdReadCompleted event is fired.
        /// </remarks>
        public void ReadTagIdsContinuously(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Same start sequence as the AFI overload, with the AFI left out of the command.
                _TagType = tagType;
                _AFIFlag = false;
                _AFI_Async = 0x00;
                _continueRead = true;

                _AsyncRead = new Thread(new ThreadStart(_AsyncSCReaderMethod));
                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Reads the IDs of all present tags with matching AFI value only once
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <param name="afi">Value of the AFI field to match the tag's one against</param>
        /// <remarks>
        /// Performs a complete scan of the reader. All tags of the specified type with a matching AFI value and the detected Tag IDs are fired off in the TagIdRead event.
        /// If the inventory command is cancelled, scans will continue until CancelContinuousTagIdRead is called but the event TagIdReadCompleted will not be fired
        /// </remarks>
        public void ReadUniqueTagIds(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Starts _AsyncUReaderMethod with the same start sequence as
                // ReadTagIdsContinuously.
                _TagType = tagType;
                _AFIFlag = true;
                _AFI_Async = afi;

                _AsyncRead = new Thread(new ThreadStart(_AsyncUReaderMethod));
                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Reads the IDs of all present tags only once
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <remarks>
        /// Performs a complete scan of the reader. All tags of the specified type and the detected Tag IDs are fired off in the TagIdRead event.
        /// If the inventory command is cancelled, scans will continue until CancelContinuousTagIdRead is called but the event TagIdReadCompleted will not be fired
        /// </remarks>
        public void ReadUniqueTagIds(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                _TagType = tagType;
                _AFIFlag = false;
                _AFI_Async = 0x00;

                _AsyncRead = new Thread(new ThreadStart(_AsyncUReaderMethod));
                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Continuously scans for tags of a specific Tag type ID only once at a time, using a timed unique ID mode with matching AFI
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <param name="afi">Value of the AFI field to match the tag's one against</param>
        /// <remarks>
        /// Continuously scans for tags of the specified type at least once and the event TagIdRead will be fired of for all of their IDs.
        /// 
        /// There is a key difference to the ReadUniqueTagIds command: This command does not stop once any tag has responded, instead it executes a unique ID scan
        /// repeatedly. The unique ID scan is a special kind of search initiated by the reader that only returns correctly detected tags and does not repeat itself
        /// until all tags have been found once. After this command is given, the reader will continually repeat the unique ID scan at around a second intervals.
        /// 
        /// You will receive a continuous stream of TagIdRead events during all those scans. They do not necessarily contain only Unique IDs, as the scan might
        /// detect a tag correctly already detected before but that failed to respond during the ID transaction the last time. If you are only interested in having all
        /// detected tags (like for stock taking), this command does not work for you, use ReadTagIdsContinuously() instead.
        /// 
        /// Stop this command using the CancelContinuousTagIdRead method. When the last scan has completed, the TagIdReadCompletedEvent will be fired as well.
        /// </remarks>
        public void ReadUniqueTagIdsRepeatedly(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Starts _AsyncURReaderMethod with the same start sequence as
                // ReadTagIdsContinuously.
                _TagType = tagType;
                _AFIFlag = true;
                _AFI_Async = afi;

                _AsyncRead = new Thread(new ThreadStart(_AsyncURReaderMethod));
                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Continuously scans for tags of a specific Tag type ID only once at a time, using a timed unique ID mode without concern for the AFI
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <remarks>
        /// Continuously scans for tags of the specified type at least once and the event TagIdRead will be fired of for all of their IDs.
        /// 
        /// There is a key difference to the ReadUniqueTagIds command: This command does not stop once any tag has responded, instead it executes a unique ID scan
        /// repeatedly. The unique ID scan is a special kind of search initiated by the reader that only returns properly detected tags and does not repeat itself
        /// until all tags have been found once. After this command is given, the reader will continually repeat the unique ID scan at around a second intervals.
        /// 
        /// You will receive a continuous stream of TagIdRead events during all those scans. They do not necessarily contain only Unique IDs, as the scan can
        /// detect a tag correctly already detected before that failed to respond during the ID transaction the last time. If you are only interested in having all
        /// detected tags (like for stock taking), this command does not work for you, use ReadTagIdsContinuously() instead
        /// 
        /// Stop this command using the CancelContinuousTagIdRead method. When the last scan has completed, the TagIdReadCompletedEvent will be fired as well.
        /// </remarks>
        public void ReadUniqueTagIdsRepeatedly(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                _TagType = tagType;
                _AFIFlag = false;
                _AFI_Async = 0x00;

                _AsyncRead = new Thread(new ThreadStart(_AsyncURReaderMethod));
                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Continually scans for Unique Tag IDs of a specific Tag type and with matching AFI. Will execute multiple scans when trying to cancel
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <param name="afi">Value of the AFI field to match the tag's one against</param>
        /// <remarks>
        /// Continuously scans for all tags of the specified type and ID with a matching AFI value. During one read cycle, all tags that are present until this point and their
        /// IDs are fired off in the TagIdRead event. When the CancelContinuousTagIdRead method is called, the reader will complete its present scan cycle until all known tags have
        /// been read once and cease afterwards with the TagIdReadCompleted event.
        /// 
        /// Unlike ReadUniqueTagIdsRepeatedly, this does NOT repeatedly read the same tags that were found before. Rather all tags that are detected only once will be fired off in the
        /// TagIdRead event. If you are interested in only having the IDs reported that were not previously detected, these two methods are equivalent. To be able to be sure a tag has
        /// been undetected before, this method can only return such tags only once. Use this method if you want to make sure that you read each tag either ONLY once or ONLY the unique
        /// one. Use the ReadUniqueTagIdsRepeatedly if two detections of the same tag (not in row) are not an issue and you, in turn, need to detect each tag at least once.
        /// 
        /// Differences to ReadUniqueTagIds are that CancelContinuousTagIdRead will result into TagIdReadCompleted being fired, and it will not stop after detecting the first
        /// tag but continue scanning until all tags are detected and only unique valid IDs are returned. Differences to Continuous Tag ID read are that no tag will be reported
        /// twice and continuous scanning will in most cases find a tag modulation that the reader can detect.
        /// </remarks>
        public void ReadUniqueTagIdsContinuously(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Starts _AsyncUCReaderMethod with the same start sequence as
                // ReadTagIdsContinuously.
                _TagType = tagType;
                _AFIFlag = true;
                _AFI_Async = afi;

                _AsyncRead = new Thread(new ThreadStart(_AsyncUCReaderMethod));

                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Continually scans for unique Tag IDs without concern for the AFI value. Will execute multiple scans when trying to cancel
        /// </summary>
        /// <param name="tagType">Type of tags to read from (auto recognition is not supported)</param>
        /// <remarks>
        /// Continuously scans for all tags of the specified type and ID without regards to the AFI value. During one read cycle, all tags that are present until this point and their
        /// IDs are fired off in the TagIdRead event. When the CancelContinuousTagIdRead method is called, the reader will complete its present scan cycle until all known tags have been read
        /// once and cease afterwards with the TagIdReadCompleted event.
        /// 
        /// Unlike ReadUniqueTagIdsRepeatedly, this does NOT repeatedly read the same tags that were found before. Rather all tags that are detected only once will be fired off in the
        /// TagIdRead event. If you are interest in only having the IDs reported that were not previously detected, these two methods are equivalent. To be able to be sure a tag has
        /// been undetected before, this method can only return such tags only once. Use this method if you want to make sure that you read each tag either ONLY once or ONLY the unique
        /// one. Use the ReadUniqueTagIdsRepeatedly if two detections of the same tag (not in row) are not an issue and you, in turn, need to detect each tag at least once.
        /// 
        /// Differences to ReadUniqueTagIds are that CancelContinuousTagIdRead will result into TagIdReadCompleted being fired, and it will not stop after detecting the first
        /// tag but continue scanning until all tags are detected and only unique valid IDs are returned. Differences to Continuous Tag ID read are that no tag will be reported
        /// twice and continuous scanning will in most cases find a tag modulation that the reader can detect.
        /// </remarks>
        public void ReadUniqueTagIdsContinuously(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                _TagType = tagType;
                _AFIFlag = false;
                _AFI_Async = 0x00;

                _AsyncRead = new Thread(new ThreadStart(_AsyncUCReaderMethod));

                _AsyncRead.IsBackground = true;
                _AsyncRead.Start();
            }
            catch (Exception e)
            { throw new InvalidOperationException("Could not start asynchronous worker thread", e); }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Cancels a continuous or unique scan of tag IDs started with on of the asynchronous tag ID methods (like ReadUniqueIdsContinuously)
        /// </summary>
        public void CancelContinuousTagIdRead()
        {
            // Only clears the flag and returns at once. The worker notices it at its next check,
            // and TagIdReadCompletedEvent signals the end of the scan.
            _continueRead = false;
        }

        //-------- Reading of tag data methods --------

        /// <summary>
        /// Reads data from a block of a specific tag
        /// </summary>
        /// <remarks>
        /// Reads data beginning from a specified tag block for a specified number of blocks. The method can only read data from tags for which the tag type is known.
        /// The data read is interpreted as UTF8 encoded string data and can be read using the FetchNextBlock method. When all data is processed, use EmptyBlockQueue to
        /// erase the unread data.
        /// Will fire off a ReadBlockCompleted event after waiting for the result. On a successful read will also fire of a ReadBlock event.
        /// Blockcount numbering begins with 0. The amount of data read depends on the Tag type recognized directly before the command is given.
        /// </remarks>
        /// <param name="tag">Tag to read data from</param>
        /// <param name="startBlock">The first block to be read</param>
        /// <param name="numberBlocks">The total number of blocks to be read</param>
        public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks)
        {
            if (tag == null)
                throw new ArgumentNullException("tag", "No tag was passed!");

            if (startBlock < 0)
                throw new ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)");

            if (numberBlocks < 1)
                throw new ArgumentOutOfRangeException("numberBlocks", "The numberBlocks parameter has to be one or greater");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Block numbers go out as given, without _computeStartBlock. startBlock and
                // numberBlocks are formatted with X2, so values above 255 produce three or more
                // digits and lengthen the command.
                _devicehandle.send("\x0D" + "6" + (_RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2") + _computeCRC("6" + (_RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2")) + "\x0D");
                string _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                if (_returnvalue.StartsWith("24") && _checkCRC(_returnvalue))
                {
                    // Reply layout: "24", two hex digits per byte, then the four-digit CRC.
                    // Example: 2 blocks of 4 bytes are 8 bytes, 16 hex digits and 22 characters in
                    // all. A shorter reply makes Substring throw, reported as a communication
                    // error.
                    byte[] _writebuffer = new byte[numberBlocks * _computeBlockSize(tag)];
                    for (int i = 0; i < (numberBlocks * _computeBlockSize(tag)); i++)
                    {
                        // Byte i comes from characters 2 + 2i and 3 + 2i: the high digit times 16
                        // plus the low digit, so "41" gives 65.
                        byte _tmpByte = (byte)(((byte.Parse(_returnvalue.Substring(2 + i * 2, 1), System.Globalization.NumberStyles.HexNumber)) * 16) + ((byte.Parse(_returnvalue.Substring(2 + i * 2 + 1, 1), System.Globalization.NumberStyles.HexNumber))));
                        _writebuffer[i] = (byte)(_tmpByte);

                    }
                    // A last byte above 0x7F is replaced by 0 before decoding, so a trailing byte
                    // that cannot stand alone in UTF-8 becomes a NUL character. Zero padding
                    // inside the blocks also decodes to NUL characters, which stay in the string.
                    if (_writebuffer[_writebuffer.Length - 1] > 127) _writebuffer[_writebuffer.Length - 1] = 0x00;
                    // Each call adds one queue entry holding all requested blocks as a single
                    // string.
                    _BlockQueue.Enqueue((System.Text.Encoding.UTF8.GetString(_writebuffer)));
                    if (ReadBlockEvent != null) ReadBlockEvent(this, new EventArgs());
                }
                else { throw new InvalidOperationException("Block read unsuccessful!"); }
            }
            catch (Exception e)
            { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                // Raised after the lock is released, and also when the read failed.
                if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        ///<summary>
        ///Reads data from a block of a specific tag
        ///</summary>
        /// <remarks>
        /// Reads data beginning from a specified tag block for a specified number of blocks. The method can only read data from tags for which the tag type is known.
        /// The data read will be directly interpretated in the readBuffer actively passed into the method.
        /// Will fire off a ReadBlockCompleted event after waiting for the result.
        /// Blockcount numbering begins with 0. The amount of data read depends on the Tag type recognized directly before the command is given.
        /// </remarks>
        ///<param name="tag">Tag to read data from</param>
        ///<param name="startBlock">The first block to be read</param>
        ///<param name="numberBlocks">The total number of blocks to be read</param>
        ///<param name="readBuffer">Buffer with size of at least number of block times blocksize for data to be read in to</param>
        public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks, byte[] readBuffer)
        {
            if (tag == null)
                throw new ArgumentNullException("tag", "No tag was passed!");

            if (readBuffer == null)
                throw new ArgumentNullException("readBuffer", "No readBuffer was passed!");

            if (startBlock < 0)
                throw new ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)");

            if (numberBlocks < 1)
                throw new ArgumentOutOfRangeException("numberBlocks", "The numberBlocks parameter has to be one or greater");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                _devicehandle.send("\x0D" + "6" + (_RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2") + _computeCRC("6" + (_RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2")) + "\x0D");
                string _returnvalue = "";
                bool _readcompleted = false;
                while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                if (_returnvalue.StartsWith("24") && _checkCRC(_returnvalue))
                {
                    // Copies raw bytes with no UTF-8 handling and no change to the last byte.
                    // readBuffer must hold numberBlocks times the block size; a shorter buffer
                    // throws inside the try and is reported as a communication error. This
                    // overload raises no ReadBlockEvent.
                    for (int i = 0; i < (numberBlocks * _computeBlockSize(tag)); i++)
                    {
                        byte _tmpByte = (byte)(((byte.Parse(_returnvalue.Substring(2 + i * 2, 1), System.Globalization.NumberStyles.HexNumber)) * 16) + ((byte.Parse(_returnvalue.Substring(2 + i * 2 + 1, 1), System.Globalization.NumberStyles.HexNumber))));
                        readBuffer[i] = (byte)(_tmpByte);

                    }
                }
                else { throw new InvalidOperationException("Block read unsuccessful!"); }
            }
            catch (Exception e)
            { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called
        /// </summary>
        /// <param name="startBlock">Start block to begin reading</param>
        /// <param name="numberBlocks">Number of blocks to read</param>
        public void ReadDataFromTag(int startBlock, int numberBlocks)
        {
            throw new InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called
        /// </summary>
        /// <param name="startBlock">Start block to begin reading</param>
        /// <param name="numberBlocks">Number of blocks to read</param>
        /// <param name="readBuffer">Buffer with size of at least number of block times blocksize for data to be read in to</param>
        public void ReadDataFromTag(int startBlock, int numberBlocks, byte[] readBuffer)
        {
            throw new InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called
        /// </summary>
        /// <param name="startBlock">Block to begin reading at</param>
        public void ReadDataFromTagsContinuously(int startBlock)
        {
            throw new InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Fires of a ReadBlockCompleted event and throws an InvalidOperationException when called.
        /// </summary>
        public void CancelContinuousReadData()
        {
            if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());

            throw new InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
        }

        /// <summary>
        /// Read data from the queue of data already read
        /// </summary>
        /// <returns>String containing next data entry in the queue</returns>
        public string FetchNextBlock()
        {
            // Dequeue on an empty queue throws; that exception becomes the InnerException of the
            // one thrown here.
            try { return _BlockQueue.Dequeue(); }
            catch (Exception e) { throw new InvalidOperationException("Blockqueue is empty", e); }
        }

        /// <summary>
        /// Empties the queue of data already read
        /// </summary>
        public void EmptyBlockQueue()
        {
            _BlockQueue.Clear();
        }

        //-------- Writing of tag data methods --------

        /// <summary>
        /// Writes data to the tag's blocks.
        /// </summary>
        /// <param name="tag">Tag to write data to</param>
        /// <param name="data">String containing the data to be written to the tag</param>
        /// <param name="startBlock">Block to begin writing at</param>
        /// <remarks>
        /// Writes data to a specific block of a specific tag. The method can only read data from tags for which the tag type is known.
        /// The data read is interpreted as UTF8 encoded string data and automatically split into blocks of appropriate size. Will fire off a WriteBlockCompleted event after waiting
        /// for the result and a WriteBlock event after successfully writing each block.
        /// Blockcount numbering begins with 0. The amount of data read depends on the Tag type recognized directly before the command is given. Blocks will be filled with zeros
        /// if the written data does not entirely fill them and will be written to the tag in such a state
        /// </remarks>
        public void WriteDataOnTag(RfidTag tag, string data, int startBlock)
        {
            if (data == null)
                throw new ArgumentNullException("data", "No data to be written to tag was passed!");

            if (startBlock < 0)
                throw new ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Rounds the UTF-8 byte count up to whole blocks. The added bytes are zero and are
                // written to the tag as padding. Example: 5 bytes with 4-byte blocks give (1 + 1)
                // * 4 = 8 bytes, the last 3 of them zero. Empty data gives 0 bytes, so no block is
                // sent, yet WriteBlockCompletedEvent still fires.
                byte[] _blockData = new byte[(((System.Text.Encoding.UTF8.GetByteCount(data) % _computeBlockSize(tag) == 0) ? 0 : 1) + (System.Text.Encoding.UTF8.GetByteCount(data) / _computeBlockSize(tag))) * _computeBlockSize(tag)];
                StringBuilder _dataToWrite;
                // Guards the [0] index below, since an empty string leaves _blockData with length
                // 0.
                if (data.Length > 0)
                {
                    int _bytecount = System.Text.Encoding.UTF8.GetBytes(data, 0, data.Length, _blockData, 0);
                    _dataToWrite = new StringBuilder(_blockData[0].ToString("X2"));
                    // Two uppercase hex digits per byte, so block i occupies characters i * size *
                    // 2 up to (i + 1) * size * 2 - 1. With 4-byte blocks, block 1 is characters 8
                    // to 15.
                    for (int i = 1; i < _blockData.Length; i++) _dataToWrite.Append(_blockData[i].ToString("X2"));
                }
                else
                    _dataToWrite = new StringBuilder("");
                // The physical block address includes the tag type's offset from
                // _computeStartBlock.
                int _BlockAddress = startBlock + _computeStartBlock(tag);
                int _blocktowrite = _blockData.Length / _computeBlockSize(tag);

                // One command per block, each with block count "01". A failed block stops the
                // loop. Blocks written before it stay written, and their WriteBlockEvents have
                // already been raised.
                for (int i = 0; i < _blocktowrite; i++)
                {
                    _devicehandle.send("\x0D" + "6" + (_RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (_BlockAddress + i).ToString("X2") + "01" + _dataToWrite.ToString().Substring(i * _computeBlockSize(tag) * 2, _computeBlockSize(tag) * 2) + _computeCRC("6" + (_RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (_BlockAddress + i).ToString("X2") + "01" + _dataToWrite.ToString().Substring(i * _computeBlockSize(tag) * 2, _computeBlockSize(tag) * 2)) + "\x0D");
                    string _returnvalue = "";
                    bool _readcompleted = false;
                    while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                    if (!_returnvalue.StartsWith("44") || _checkCRC(_returnvalue) == false)
                        throw new InvalidOperationException("Data was not successfully written!");
                    if (WriteBlockEvent != null) WriteBlockEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                if (WriteBlockCompletedEvent != null) WriteBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Writes data to the tag's blocks.
        /// </summary>
        /// <param name="tag">Tag to write data to</param>
        /// <param name="startBlock">Block to begin writing at</param>
        /// <param name="writeBuffer">Buffer containing the data to be written to the tag</param>
        /// <remarks>
        /// Writes data to a specific block of a specific tag. The method can only read data from tags for which the tag type is known.
        /// Value read from the writeBuffer is written to the tag without any modifications. Will fire off a WriteBlockCompleted event after waiting
        /// for the result and a WriteBlock event after successfully writing each block.
        /// Blockcount numbering begins with 0. The amount of data read depends on the Tag type recognized directly before the command is given. Blocks will be filled with zeros
        /// if the written data does not entirely fill them and will be written to the tag in such a state
        /// </remarks>
        public void WriteDataOnTag(RfidTag tag, int startBlock, byte[] writeBuffer)
        {
            if (tag == null)
                throw new ArgumentNullException("tag", "No tag was passed!");

            if (writeBuffer == null)
                throw new ArgumentNullException("writeBuffer", "No data to be written to tag was passed!");

            if (startBlock < 0)
                throw new ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new InvalidOperationException("Port is busy!");

            try
            {
                // Rounded up to whole blocks with zero padding. Example: 10 bytes with 8-byte
                // blocks give (1 + 1) * 8 = 16 bytes, the last 6 of them zero. writeBuffer itself
                // is not changed.
                byte[] _blockData = new byte[(((writeBuffer.Length % _computeBlockSize(tag) == 0) ? 0 : 1) + (writeBuffer.Length / _computeBlockSize(tag))) * _computeBlockSize(tag)];
                StringBuilder _dataToWrite;
                // Guards the [0] index; an empty writeBuffer sends no block.
                if (writeBuffer.Length > 0)
                {
                    writeBuffer.CopyTo(_blockData, 0);
                    _dataToWrite = new StringBuilder(_blockData[0].ToString("X2"));
                    for (int i = 1; i < _blockData.Length; i++) _dataToWrite.Append(_blockData[i].ToString("X2"));
                }
                else
                    _dataToWrite = new StringBuilder("");
                int _BlockAddress = startBlock + _computeStartBlock(tag);
                int _blocktowrite = _blockData.Length / _computeBlockSize(tag);
                // Same per-block command, offset and failure rule as the string overload.
                for (int i = 0; i < _blocktowrite; i++)
                {
                    _devicehandle.send("\x0D" + "6" + (_RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (_BlockAddress + i).ToString("X2") + "01" + _dataToWrite.ToString().Substring(i * _computeBlockSize(tag) * 2, _computeBlockSize(tag) * 2) + _computeCRC("6" + (_RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (_BlockAddress + i).ToString("X2") + "01" + _dataToWrite.ToString().Substring(i * _computeBlockSize(tag) * 2, _computeBlockSize(tag) * 2)) + "\x0D");
                    string _returnvalue = "";
                    bool _readcompleted = false;
                    while (!_readcompleted) { try { _returnvalue = _devicehandle.read(); _readcompleted = true; } catch (System.TimeoutException) { } }
                    if (!_returnvalue.StartsWith("44") || _checkCRC(_returnvalue) == false)
                        throw new InvalidOperationException("Data was not successfully written!");
                    if (WriteBlockEvent != null) WriteBlockEvent(this, new EventArgs());
                }
            }
            catch (Exception e)
            { throw new InvalidOperationException("Communication error with reader", e); }
            finally
            {
                Monitor.Exit(_isBusy);
                if (WriteBlockCompletedEvent != null) WriteBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="data">Data to be written to the tag</param>
        /// <param name="startBlock">Start block to begin writing at</param>
        public void WriteDataOnTag(string data, int startBlock)
        {
            throw new InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="writeBuffer">Buffer containing the data to be written to the tag</param>
        /// <param name="startBlock">Start block to begin writing at</param>
        public void WriteDataOnTag(int startBlock, byte[] writeBuffer)
        {
            throw new InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="data">Data to be written to tags</param>
        /// <param name="startBlock">Start block to begin writing at</param>
        /// <param name="tagType">Type of tags to write to (auto recognition is not supported)</param>
        public void WriteDataOnTagsContinuously(string data, int startBlock, TagType tagType)
        {
            throw new InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Fires of a WriteBlockCompleted event and throws an InvalidOperationException when called.
        /// </summary>
        public void CancelContinuousWriteData()
        {
            if (WriteBlockCompletedEvent != null) WriteBlockCompletedEvent(this, new EventArgs());

            throw new InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="tag">Tag to write AFI value to</param>
        /// <param name="afi">Value of the AFI to be written on the tag</param>
        public void WriteAfi(RfidTag tag, byte afi)
        {
            throw new InvalidOperationException("This version of the Quasar does not support writing AFI values");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="afi">Value of the AFI to be written on the tag</param>
        public void WriteAfi(byte afi)
        {
            throw new InvalidOperationException("This version of the Quasar does not support writing AFI values");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="afi">Value of the AFI to be written on tags</param>
        public void WriteAfiContinuously(byte afi)
        {
            throw new InvalidOperationException("This version of the Quasar does not support writing AFI values");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Fires of a WriteAfi and a WriteAfiCompleted event and throws an InvalidOperationException when called.
        /// </summary>
        public void CancelContinuousWriteAfi()
        {
            if (WriteAfiEvent != null) WriteAfiEvent(this, new EventArgs());
            if (WriteAfiCompletedEvent != null) WriteAfiCompletedEvent(this, new EventArgs());

            throw new InvalidOperationException("This version of the Quasar does not support writing AFI values");
        }

        //--------- Locking of AFI fields -----------

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        /// <param name="tag">Tag on which to lock the AFI value</param>
        public void LockAfi(RfidTag tag)
        {
            throw new InvalidOperationException("This version of the Quasar does not support locking AFI values");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        public void LockAfi()
        {
            throw new InvalidOperationException("This version of the Quasar does not support locking AFI values");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Throws an InvalidOperationException when called.
        /// </summary>
        public void LockAfiContinuously()
        {
            throw new InvalidOperationException("This version of the Quasar does not support locking AFI values");
        }

        /// <summary>
        /// This method is only for interface compatibility and does not work with this reader version
        /// Fires of a LockAfi and a LockAfiCompleted event and throws an InvalidOperationException when called.
        /// </summary>
        public void CancelContinuousLockAfi()
        {
            if (LockAfiEvent != null) LockAfiEvent(this, new EventArgs());
            if (LockAfiCompletedEvent != null) LockAfiCompletedEvent(this, new EventArgs());

            throw new InvalidOperationException("This version of the Quasar does not support locking AFI values");
        }

        //--------------- Tag queue methods ---------------
        /// <summary>
        /// Read a Tag from the queue of Tags already read
        /// </summary>
        /// <returns>The Tag at the front of the queue</returns>
        public RfidTag FetchNextTag()
        {
            // Dequeue on an empty queue throws; that exception becomes the InnerException of the
            // one thrown here.
            try { lock (_TagQueue) { return _TagQueue.Dequeue(); } }
            catch (Exception e) { throw new InvalidOperationException("Tag queue was empty", e); }
        }

        ///<summary>Empties the queue of Tags already read</summary>
        public void EmptyTagQueue()
        {
            lock (_TagQueue) { _TagQueue.Clear(); }
        }

        #endregion

        #region ------------------ Private Methods ------------------

        //--------------- Asynchronous reader methods -------------------

        private void _AsyncURReaderMethod()
        {

            // Worker for ReadUniqueTagIdsRepeatedly. It sends the inventory command, collects
            // replies until the round's end marker, and sends the command again while
            // _continueRead stays true. TryEnter sits outside the try so that the finally below,
            // which calls Monitor.Exit, only runs once this thread holds the lock. A 50 ms miss is
            // reported through the events rather than thrown, because an exception leaving a
            // worker thread would not reach the caller of the start method.
            if (!Monitor.TryEnter(_isBusy, 50))
            {
                // TagIdReadCompletedEvent is raised here before _AsynchronousException is
                // replaced, so a completion handler that calls AsyncronousException still sees the
                // previous value.
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
                _AsynchronousException = new Exception("Reader was busy");
                if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            try
            {
                // Set while holding the lock; CancelContinuousTagIdRead clears it from another
                // thread. This worker tests it only in the outer loop, after the reader's
                // end-of-round reply, so a cancel takes effect once the current round finishes.
                _continueRead = true;

                // The AFI settings are copied once, so a later start call that changes _AFIFlag or
                // _AFI_Async does not alter the command of a scan already running.
                bool _afiFlag = _AFIFlag;
                byte _afi = _AFI_Async;

                RfidTag _tmpTag;
                TagType _synthType;
                string _synthData;
                bool _readcompleted;

                // Leading byte of the command: 32, plus 16 when an AFI is sent, plus 2. With an
                // AFI it is 50, sent as "32"; without one it is 34, sent as "22".
                int _cmdlength = 32 + (_afiFlag ? 16 : 0) + 2;
                string _sCmdlength = _cmdlength.ToString("X2");

                // Built once and resent unchanged each round: length byte, "14", the two-digit tag
                // type code, then the AFI as two hex digits only when _afiFlag is set. The CRC
                // covers exactly this string, not the framing carriage returns.
                string _commandToSend = _sCmdlength + "14" + _computeTagType(_TagType) + (_afiFlag ? _afi.ToString("X2") : "");
                string _readString = "";
                while (_continueRead)
                {
                    _devicehandle.send("\x0D" + _commandToSend + _computeCRC(_commandToSend) + "\x0D");
                    while (true)
                    {
                        _readcompleted = true;
                        // Here the flag is true while still waiting. Timeouts are retried without
                        // limit, so the worker waits until the reader sends a line or the link
                        // throws something other than TimeoutException.
                        while (_readcompleted) { try { _readString = _devicehandle.read(); _readcompleted = false; } catch (System.TimeoutException) { } }
                        // The round's end marker is "94" followed by its own CRC. After
                        // InventoryCompletedEvent the break returns to the outer loop, which
                        // resends the command only while _continueRead is still true.
                        if (_readString == "94" + _computeCRC("94")) { if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs()); break; }
                        // Any line that is neither the end marker nor a "14" reply with a valid
                        // CRC ends the worker through the else branch. That return still runs the
                        // finally, so the lock is released and TagIdReadCompletedEvent is raised.
                        if (_readString.StartsWith("14") && _checkCRC(_readString))
                        {
                            _synthData = _readString;
                            _synthType = _TagType;
                            // In Auto mode the reply carries a type digit at index 3, after "14"
                            // and one more character. Unlike ReadSingleTagId, an unknown digit
                            // does not throw here; the tag keeps TagType.Auto.
                            if (_TagType == TagType.Auto)
                            {
                                switch (_readString.Substring(3, 1))
                                {
                                    case "1":
                                    case "B": _synthType = TagType.ISO15693; break;
                                    case "2": _synthType = TagType.ICodeSL1; break;
                                    case "3": _synthType = TagType.TagItHF; break;
                                    case "4": _synthType = TagType.ISO14443A; break;
                                    case "6": _synthType = TagType.PicoTag; break;
                                    default: break;
                                }
                                // Both branches stop just before the four CRC characters. Example
                                // in Auto mode: "1401A1B2C3D4" plus a four-digit CRC is 16
                                // characters, and Substring(4, 8) yields "A1B2C3D4". Without Auto,
                                // "14A1B2C3D4" plus CRC is 14 characters, and Substring(2, 8)
                                // gives the same ID.
                                _synthData = _synthData.Substring(4, _synthData.Length - 8);
                            }
                            else
                                _synthData = _synthData.Substring(2, _synthData.Length - 6);

                            _tmpTag = new RfidTag(_synthType);
                            _tmpTag.TagId = _synthData;
                            // The AFI stored on the tag is the filter value this scan used, 0 when
                            // no AFI was given, not a value read back from the tag.
                            _tmpTag.Afi = _afi;

                            lock (_TagQueue) { _TagQueue.Enqueue(_tmpTag); }

                            if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());

                        }
                        else { _AsynchronousException = new Exception("Unexpected answer from the reader: " + _readString); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
                    }

                }
            }
            catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
            finally
            {
                // This reads the live _RF_Flag, not a copy, so a change through RFFieldEnabled
                // during the scan decides whether the closing command is sent. "081401" is sent as
                // written, with no computed CRC. Its reply is read once and not examined.
                if (_RF_Flag)
                {
                    try
                    {
                        _devicehandle.send("\x0D" + "081401" + "\x0D");
                        _devicehandle.read();
                    }
                    catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); }
                }
                // Released before TagIdReadCompletedEvent, so a handler can start the next command
                // without finding the port busy. A failed closing command above is reported but
                // does not prevent this release.
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }

        private void _AsyncUReaderMethod()
        {

            // Worker for ReadUniqueTagIds. It sends one inventory command and then reads replies.
            // The loop below ends only on the end marker, an unexpected reply or an exception from
            // the link.
            if (!Monitor.TryEnter(_isBusy, 50))
            {
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
                _AsynchronousException = new Exception("Reader was busy");
                if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            try
            {
                bool _afiFlag = _AFIFlag;
                byte _afi = _AFI_Async;

                RfidTag _tmpTag;
                TagType _synthType;
                string _synthData;
                bool _readcompleted;

                int _cmdlength = 32 + (_afiFlag ? 16 : 0) + 2;
                string _sCmdlength = _cmdlength.ToString("X2");

                string _commandToSend = _sCmdlength + "14" + _computeTagType(_TagType) + (_afiFlag ? _afi.ToString("X2") : "");
                _devicehandle.send("\x0D" + _commandToSend + _computeCRC(_commandToSend) + "\x0D");
                string _readString = "";
                _continueRead = true;

                while (true)
                {
                    _readcompleted = true;
                    while (_readcompleted) { try { _readString = _devicehandle.read(); _readcompleted = false; } catch (System.TimeoutException) { } }
                    // Only a line equal to this exact string ends the round.
                    if (_readString == "94D2AD") { if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs()); break; }
                    if (_readString.StartsWith("14") && _checkCRC(_readString))
                    {
                        _synthData = _readString;
                        _synthType = _TagType;
                        if (_TagType == TagType.Auto)
                        {
                            switch (_readString.Substring(3, 1))
                            {
                                case "1":
                                case "B": _synthType = TagType.ISO15693; break;
                                case "2": _synthType = TagType.ICodeSL1; break;
                                case "3": _synthType = TagType.TagItHF; break;
                                case "4": _synthType = TagType.ISO14443A; break;
                                case "6": _synthType = TagType.PicoTag; break;
                                default: break;
                            }
                            _synthData = _synthData.Substring(4, _synthData.Length - 8);
                        }
                        else
                            _synthData = _synthData.Substring(2, _synthData.Length - 6);

                        _tmpTag = new RfidTag(_synthType);
                        _tmpTag.TagId = _synthData;
                        _tmpTag.Afi = _afi;
                        // TagIdReadEvent is raised inside this lock, so handlers run while holding
                        // the monitor of _TagQueue. Any other thread that locks _TagQueue waits
                        // until every handler has returned.
                        lock (_TagQueue)
                        {
                            _TagQueue.Enqueue(_tmpTag);
                            if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                        }

                    }
                    else { _AsynchronousException = new Exception("Unexpected answer from the reader: " + _readString); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }

                }
            }
            catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
            finally
            {
                if (_RF_Flag)
                {
                    try
                    {
                        _devicehandle.send("\x0D" + "081401" + "\x0D");
                        _devicehandle.read();
                    }
                    catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); }
                }
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Worker for ReadUniqueTagIdsContinuously. Cancelling is a two-step exchange: clearing
        /// _continueRead makes the loop send "9C" with its CRC once. Tags are still read after
        /// that, until a line equal to "9C" plus its CRC arrives.
        /// </summary>
        private void _AsyncUCReaderMethod()
        {
            if (!Monitor.TryEnter(_isBusy, 50))
            {
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
                _AsynchronousException = new Exception("Reader was busy");
                if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            try
            {
                _continueRead = true;
                bool _finishCounter = true;

                bool _afiFlag = _AFIFlag;
                byte _afi = _AFI_Async;
                // The RF flag is copied at start because it shapes the command's leading byte. The
                // finally below still reads the live _RF_Flag.
                bool _rfFlag = _RF_Flag;

                bool _readcompleted = true;

                RfidTag _tmpTag;
                TagType _synthType;
                string _synthData;

                // Leading byte: 32, plus 16 with an AFI, plus 8 when the RF flag was set at start,
                // plus 3. With both it is 59, sent as "3B"; with neither it is 35, sent as "23".
                int _cmdlength = 32 + (_afiFlag ? 16 : 0) + (_rfFlag ? 8 : 0) + 3;
                string _sCmdlength = _cmdlength.ToString("X2");

                string _commandToSend = _sCmdlength + "14" + _computeTagType(_TagType) + (_afiFlag ? _afi.ToString("X2") : "");
                _devicehandle.send("\x0D" + _commandToSend + _computeCRC(_commandToSend) + "\x0D");
                string _readString = "";
                _readcompleted = true;
                // Waits for the acknowledgement that comes before any tag replies. This loop also
                // stops when a cancel clears _continueRead; _readString is then still empty, and
                // the check below reports that as an unexpected answer.
                while (_readcompleted && _continueRead)
                {
                    try { _readString = _devicehandle.read(); _readcompleted = false; }
                    catch (System.TimeoutException) { }
                }

                // The scan goes on only after this exact acknowledgement line.
                if (_readString != "1CDAED") { _AsynchronousException = new Exception("Unexpected answer from the reader: " + _readString); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }

                while (true)
                {
                    _readcompleted = true;
                    // Stops either on a received line or when a cancel clears _continueRead. In
                    // the second case _readString still holds the line from the previous pass.
                    while (_readcompleted && _continueRead) { try { _readString = _devicehandle.read(); _readcompleted = false; } catch (System.TimeoutException) { } }
                    // _finishCounter stays true until the stop command has been sent, so it goes
                    // out at most once. _continueRead is set true again so the read loop keeps
                    // waiting for the remaining tags and the final reply. _readString is not
                    // parsed in this pass, so a line read in the same pass as the cancel is
                    // dropped.
                    if (!_continueRead && _finishCounter) { _devicehandle.send("\x0D" + "9C" + _computeCRC("9C") + "\x0D"); _continueRead = true; _finishCounter = false; }
                    else
                    {
                        // Reply to the stop command; the only normal way out of this loop.
                        if (_readString == "9C" + _computeCRC("9C")) { break; }
                        if (_readString.StartsWith("14") && _checkCRC(_readString))
                        {
                            _synthData = _readString;
                            _synthType = _TagType;
                            if (_TagType == TagType.Auto)
                            {
                                switch (_readString.Substring(3, 1))
                                {
                                    case "1":
                                    case "B": _synthType = TagType.ISO15693; break;
                                    case "2": _synthType = TagType.ICodeSL1; break;
                                    case "3": _synthType = TagType.TagItHF; break;
                                    case "4": _synthType = TagType.ISO14443A; break;
                                    case "6": _synthType = TagType.PicoTag; break;
                                    default: break;
                                }
                                _synthData = _synthData.Substring(4, _synthData.Length - 8);
                            }
                            else
                                _synthData = _synthData.Substring(2, _synthData.Length - 6);

                            _tmpTag = new RfidTag(_synthType);
                            _tmpTag.TagId = _synthData;
                            _tmpTag.Afi = _afi;

                            lock (_TagQueue)
                            {
                                _TagQueue.Enqueue(_tmpTag);

                                if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                            }

                            // In this worker InventoryCompletedEvent follows every single tag, not
                            // each round.
                            if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                        }
                        else { _AsynchronousException = new Exception("Unexpected answer from the reader: " + _readString); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
                    }

                }
            }
            catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
            finally
            {
                if (_RF_Flag)
                {
                    try
                    {
                        _devicehandle.send("\x0D" + "081401" + "\x0D");
                        _devicehandle.read();
                    }
                    catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); }
                }
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Worker for ReadTagIdsContinuously. It uses the same cancel exchange as
        /// _AsyncUCReaderMethod, except that the stop command is "081401" as written, with no
        /// computed CRC. The line that ends the loop is still "9C" with its CRC.
        /// </summary>
        private void _AsyncSCReaderMethod()
        {
            if (!Monitor.TryEnter(_isBusy, 50))
            {
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
                _AsynchronousException = new Exception("Reader was busy");
                if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            try
            {
                bool _finishCounter = true;

                bool _afiFlag = _AFIFlag;
                byte _afi = _AFI_Async;
                bool _rfFlag = _RF_Flag;

                bool _readcompleted = true;

                RfidTag _tmpTag;
                TagType _synthType;
                string _synthData;

                // Leading byte: 32, plus 16 with an AFI, plus 8 with the RF flag, plus 1. With
                // both it is 57, sent as "39"; with only the RF flag it is 41, sent as "29".
                int _cmdlength = 32 + (_afiFlag ? 16 : 0) + (_rfFlag ? 8 : 0) + 1;
                string _sCmdlength = _cmdlength.ToString("X2");

                string _commandToSend = _sCmdlength + "14" + _computeTagType(_TagType) + (_afiFlag ? _afi.ToString("X2") : "");
                if (!_continueRead) return;
                _devicehandle.send("\x0D" + _commandToSend + _computeCRC(_commandToSend) + "\x0D");
                string _readString = "";
                _readcompleted = true;
                while (_readcompleted && _continueRead)
                {
                    try { _readString = _devicehandle.read(); _readcompleted = false; }
                    catch (System.TimeoutException) { }
                }

                if (_readString != "1CDAED") { _AsynchronousException = new Exception("Unexpected answer from the reader: " + _readString); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }

                while (true)
                {
                    _readcompleted = true;
                    while (_continueRead && _readcompleted) { try { _readString = _devicehandle.read(); _readcompleted = false; } catch (System.TimeoutException) { } }
                    // Sends the stop command once. When _RF_Flag is set, the finally sends the
                    // same line a second time.
                    if (!_continueRead && _finishCounter) { _devicehandle.send("\x0D" + "081401" + "\x0D"); _continueRead = true; _finishCounter = false; }
                    else
                    {
                        if (_readString == "9C" + _computeCRC("9C")) { break; }
                        if (_readString.StartsWith("14") && _checkCRC(_readString))
                        {
                            _synthData = _readString;
                            _synthType = _TagType;
                            if (_TagType == TagType.Auto)
                            {
                                switch (_readString.Substring(3, 1))
                                {
                                    case "1":
                                    case "B": _synthType = TagType.ISO15693; break;
                                    case "2": _synthType = TagType.ICodeSL1; break;
                                    case "3": _synthType = TagType.TagItHF; break;
                                    case "4": _synthType = TagType.ISO14443A; break;
                                    case "6": _synthType = TagType.PicoTag; break;
                                    default: break;
                                }
                                _synthData = _synthData.Substring(4, _synthData.Length - 8);
                            }
                            else
                                _synthData = _synthData.Substring(2, _synthData.Length - 6);

                            _tmpTag = new RfidTag(_synthType);
                            _tmpTag.TagId = _synthData;
                            _tmpTag.Afi = _afi;

                            lock (_TagQueue)
                            {
                                _TagQueue.Enqueue(_tmpTag);

                                if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                            }

                            if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                        }
                        else { _AsynchronousException = new Exception("Unexpected answer from the reader: " + _readString); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
                    }
                }
            }
            catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); return; }
            finally
            {
                if (_RF_Flag)
                {
                    try
                    {
                        _devicehandle.send("\x0D" + "081401" + "\x0D");
                        _devicehandle.read();
                    }
                    catch (Exception e) { _AsynchronousException = new Exception("I/O Exception occurred", e); if (AsynchronousExceptionEvent != null) AsynchronousExceptionEvent(this, new EventArgs()); }
                }
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }


        //--------------- Data handling methods -------------------

        internal static bool _checkCRC(string tocheck)
        {
            // A reply is valid when its last four characters equal the CRC of everything before
            // them. Strings shorter than four characters make Substring throw, rewrapped as
            // InvalidOperationException.
            try { return (tocheck.Substring(tocheck.Length - 4, 4) == _computeCRC(tocheck.Substring(0, tocheck.Length - 4))); }
            catch (Exception e) { throw new InvalidOperationException("CRC checking function failed (wrong data passed?)", e); }
        }

        /// <summary>
        /// Bytes per block for the tag type. ISO15693 tags whose ID starts with "60" use 8; other
        /// ISO15693 tags use 4. Any type outside the switch gives 0, and the write methods then
        /// throw DivideByZeroException inside their try, reported as a communication error.
        /// </summary>
        internal static int _computeBlockSize(RfidTag tag)
        {
            if (tag == null)
                throw new ArgumentNullException("tag passed to _computeBlockSize was null!");
            switch (tag.Type)
            {
                case TagType.ISO15693:
                    {
                        if (tag.TagId.StartsWith("60")) return 8; else return 4;
                    }
                case TagType.PicoTag: return 8;
                case TagType.TagItHF: return 4;
                case TagType.ISO14443A: return 16;
                case TagType.ICodeSL1: return 4;
                default: return 0x00;
            }
        }

        /// <summary>
        /// Block offset that only the WriteDataOnTag overloads add to startBlock; ReadDataFromTag
        /// and LockTagBlock send their block numbers unchanged. Example: writing an ISO14443A tag
        /// at startBlock 0 addresses block 1. An ISO15693 tag whose ID starts with "60" at
        /// startBlock 2 addresses block 5.
        /// </summary>
        internal static int _computeStartBlock(RfidTag tag)
        {
            if (tag == null)
                throw new ArgumentNullException("tag passed to _computeBlockSize was null!");
            switch (tag.Type)
            {
                case TagType.ISO15693:
                    {
                        if (tag.TagId.StartsWith("60")) return 3; else return 0;
                    }
                case TagType.PicoTag: return 3;
                case TagType.TagItHF: return 0;
                case TagType.ISO14443A: return 1;
                case TagType.ICodeSL1: return 3;
                default: return 0x00;
            }
        }

        /// <summary>
        /// Two-digit type code placed after the command byte; Auto sends "00". The same digits come
        /// back at index 3 of Auto-mode replies, where "B" is also accepted for ISO15693. Types not
        /// listed throw.
        /// </summary>
        internal static string _computeTagType(TagType tagType)
        {
            switch (tagType)
            {
                case TagType.Auto: return "00";
                case TagType.ISO14443A: return "04";
                case TagType.ISO15693: return "01";
                case TagType.ICodeSL1: return "02";
                case TagType.TagItHF: return "03";
                case TagType.PicoTag: return "06";
                default: throw new InvalidOperationException("This type of tag is not supported by this reader");
            }
        }

        ///<summary>Computes the two byte CRC of a string with even lenght representing the hex values of bytes to be sent to the reader</summary>
        ///<param name="_tocompute">A string with even length representing the byte string to be sent to the reader in HEX form</param>
        ///<returns>A string representing the 2-byte CRC that is to be sent with the passed byte string, as part of the transaction to the reader</returns>
        ///<remarks>Use of this method is only intended for internal use</remarks>
        internal static string _computeCRC(string _tocompute)
        {
            // The input is a hex string. Each pair of digits becomes one byte, and the CRC runs
            // over those bytes, not over the characters. An odd final digit is dropped by the
            // integer division. A non-hex character throws, rewrapped as
            // InvalidOperationException.
            if (_tocompute == null)
                throw new ArgumentNullException("string passed to _computeCRC was null!");
            try
            {
                string _returnvalue;
                byte[] _conversion = new byte[_tocompute.Length / 2];
                for (int i = 0; i < (_tocompute.Length / 2); i++)
                {
                    // High digit times 16 plus low digit: "1A" gives 1 * 16 + 10 = 26. Masking a
                    // single hex digit with 255 leaves it unchanged.
                    _conversion[i] = (byte)(((ushort.Parse(_tocompute.Substring(i * 2, 1), System.Globalization.NumberStyles.HexNumber)) & 255) * 16 + ((ushort.Parse(_tocompute.Substring(i * 2 + 1, 1), System.Globalization.NumberStyles.HexNumber)) & 255));
                }

                // Bitwise CRC-16, least significant bit first. It starts at 0 and XORs each byte
                // into the low bits. For each of the 8 bits it shifts right, and XORs 33800 when
                // the bit shifted out was 1. There is no final XOR, so an empty string yields
                // "0000".
                ushort _CRC16 = (ushort)0x0;
                for (int i = 0; i < _conversion.Length; i++)
                {
                    _CRC16 = (ushort)(_CRC16 ^ _conversion[i]);
                    for (int j = 0; j < 8; j++)
                    {
                        if ((_CRC16 & 0x01) > 0)
                        {
                            _CRC16 = (ushort)((_CRC16 >> 1) ^ 33800);
                        }
                        else { _CRC16 = (ushort)(_CRC16 >> 1); }

                    }
                }
                // Always four uppercase hex digits. _checkCRC compares strings, so a reply is
                // accepted only if its CRC is also uppercase.
                _returnvalue = (_CRC16.ToString("X4"));

                return _returnvalue;
            }
            catch (Exception e) { throw new InvalidOperationException("_computeCRC failed", e); }
        }

        #endregion
    }
}
