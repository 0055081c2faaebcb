using System;
using System.IO.Ports;
using System.Threading;
using System.Collections.Generic;
using System.Text;

namespace ZensaLix
{
    /// <summary>
    /// This class encapsulates the functionality of a AlroTor DeskID ISO RFID reader.
    /// </summary>
    /// <example>
    /// This sample shows how to call the <see cref="DeskID_ISO.ReadUniqueTagIdsContinuously(TagType)"/> method. Please note that generic tag types 
    /// like <see cref="TagType.ISO15693"/> are only allowed for inventory type methods, reading and writing operations need an explicit tag type.
    /// <code>
    /// using System;
    /// using System.Collections.Generic;
    /// using System.Linq;
    /// using System.Text;
    /// using ZensaLix;
    /// 
    /// namespace SampleProject
    /// {
    ///     class SampleClass
    ///     {
    ///         //create an instance of DeskID_ISO
    ///         DeskID_ISO _reader = new DeskID_ISO("COM13");
    /// 
    ///         // add event handlers - this one is for the case of an exception being thrown in an asynchronous method
    ///         _reader.AsynchronousExceptionEvent += new System.EventHandler(_AsynchronousException);
    /// 
    ///         // this one gets triggered whenever a new tag ID is detected
    ///         _reader.TagIdReadEvent += new System.EventHandler(_Tagread);
    /// 
    ///         // this one gets triggered when the Tag ID read process is completed
    ///         _reader.TagIdReadCompletedEvent += new System.EventHandler(_TagreadCompleted);
    ///         
    ///         // ... etc. ...
    /// 
    ///         // This will start a continuous scan for tags, with the generic ISO 15693 tag type
    ///         try
    ///         {
    ///             _reader.ReadUniqueTagIdsContinuously(TagType.ISO15693);
    ///         }
    ///         catch (Exception exception)
    ///         {
    ///             // something went wrong with the reader ...
    ///         } 
    ///     }
    /// }
    /// </code>
    /// </example>
    public class DeskID_ISO : IDisposable, IRfidReader
    {
        #region vars

        /// <summary>
        /// For internal use only. Serial number of the reader device. Returned by ReaderSerialNumber().
        /// </summary>
        internal string _Serialnumber;

        private bool isDisposed;
        private bool _continueRead, _continueReadData, _continueWriteData, _continueWriteAFI, _continueLockAFI, _continueLockBlock;
        /// <summary>
        /// This is never null: it starts as a placeholder, and each worker error overwrites it, so
        /// only the most recent error is kept.
        /// </summary>
        private System.Exception _AsynchronousException = new System.Exception("No exception has occurred");
        private byte _AsyncAFI;
        private TagType _lastTagType = TagType.ISO15693ASK100;
        private Queue<RfidTag> _TagQueue = new Queue<RfidTag>();
        private Queue<string> _BlockQueue = new Queue<string>();
        private TagType _TagType = TagType.ISO15693ASK100;
        private bool _RF_Flag = true;
        private string _writeData;
        private int _writeBlock, _lockBlock, _readBlock;
        private bool _AFIFlag;
        private byte _AFIvalue;
        private Thread _AsyncRead, _AsyncReadData, _AsyncWriteData, _AsyncWriteAFI, _AsyncLockAFI, _AsyncLockBlock;
        private object _isBusy = new object();
        private ICommunicationInterface _devicehandle;

        /// <summary>
        /// For internal use only. Container for device infos.
        /// </summary>
        internal DeviceInfos DeviceInfo;

        #endregion vars

        #region public_methods

        #region constructor_destructor

        /// <summary>
        /// Constructor taking the serial port name as argument.
        /// </summary>
        /// <param name="portName">Name of the serial port that the device's USB interface is connected to (for example: "COM5")</param>
        /// <exception cref="ArgumentException">Thrown if the supplied port string could not be parsed.</exception>
        /// <exception cref="System.UnauthorizedAccessException">Thrown when the port cannot be accessed.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown when the port string is not a valid serial port name.</exception>
        /// <exception cref="System.IO.IOException">Thrown when the serial port object cannot be initialized.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when a reader object could not be initialized.</exception>
        /// <remarks>If an IOException is thrown, it may help to wait some time (for example 500 ms) until you try to initialize
        /// the reader object again.</remarks>
        public DeskID_ISO(string portName)
        {
            // Every setup failure is rewrapped by the outer catch. Callers always get
            // InvalidOperationException "Reader object could not be created" with the cause as the
            // inner exception.
            try
            {
                DeviceInfo = new DeviceInfos(ReaderType.DeskID_ISO, InterfaceType.RS232);
                DeviceInfo.COMPort = portName;
                // Fixed serial settings for this reader. The port name is the only thing the
                // caller chooses.
                DeviceInfo.BaudRate = 115200;

                this._devicehandle = new SerialDevice(DeviceInfo);
                // Reads end at CR, matching the "\r" that every frame sent by this class ends
                // with.
                _devicehandle.setnewline("\r");

                this._lastTagType = TagType.ISO15693ASK100;
                this._devicehandle.send("CON 819E\r");
                // This first reply is discarded; only the reply to the second CON is checked.
                string response = this._devicehandle.read();
                // on some systems, the connection did not work properly the first time ... 
                this._devicehandle.send("CON 819E\r");
                response = this._devicehandle.read();
                // The reply must match exactly. Anything else closes the port and fails
                // construction.
                if (response != "OK! 9356")
                {
                    this._devicehandle.CloseConnection();
                    throw new System.InvalidOperationException("Could not create valid reader object!");
                }
                // get reader serial number
                this._devicehandle.send("RSN " + _computeCRC("RSN ") + "\r");
                response = this._devicehandle.read();
                if (response.StartsWith("UCO"))
                    this._Serialnumber = "";
                else
                    this._Serialnumber = response.Substring(0, response.Length - 5);

                try
                {
                    // Programs the default type so that _lastTagType matches the reader before the
                    // first operation. Every later comparison with _lastTagType depends on this.
                    this._SetTagType(_lastTagType);
                }
                catch (System.InvalidOperationException exception)
                {
                    this._devicehandle.CloseConnection();
                    throw new System.InvalidOperationException("Could not create valid reader object!", exception);
                }
            }
            catch (Exception exception)
            {
                // _devicehandle stays null only if DeviceInfos or SerialDevice construction
                // failed. Otherwise the connection is closed before rethrowing, so the port is not
                // left open.
                if (this._devicehandle != null)
                    this._devicehandle.CloseConnection();
                throw new System.InvalidOperationException("Reader object could not be created", exception);
            } 
        }

        /// <summary>
        /// Destructor - closes the port (if it has not been closed already) and releases all resources.
        /// </summary>
        ~DeskID_ISO()
        {
            // false skips all cleanup, so relying on finalization never closes the port; Dispose
            // or Close must be called.
            this.Dispose(false);
        }

        #endregion

        #region debug

        /// <summary>
        /// Enables/Disables debugging mode.
        /// </summary>
        /// <param name="enabled">Whether debugging should take place.</param>
        public void Debug(bool enabled)
        {
            _devicehandle.Debug(enabled);
        }

        #endregion

        #region asynchroneity

        /// <summary>
        /// The exception raised by asynchronous operations.
        /// </summary>
        /// <returns>The exception.</returns>
        public Exception AsyncronousException()
        {
            // This returns the placeholder until a worker fails, and afterwards always the latest
            // worker error.
            return this._AsynchronousException;
        }

        #endregion

        #region general / reader-specific / unsorted

        /// <summary>
        /// Returns the reader device's serial number.
        /// </summary>
        /// <returns>The reader's serial number as a string.</returns>
        /// <remarks>Some devices do not support this mode.</remarks>
        public string ReaderSerialNumber()
        {
            return this._Serialnumber;
        }

        /// <summary>
        /// For advanced users, only. Sends a message that is NOT formatted according to the API guidelines to the reader.
        /// </summary>
        /// <param name="toSend">The string to send to the reader. DO NOT append the CR character as electronic line break (it will be added automatically).
        /// Make sure that your string contains all information that would usually be included in a message, as explained in the API guidelines.</param>
        /// <exception cref="System.ArgumentNullException">Thrown if the sting to send is null.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the data could not be sent to the reader.</exception>
        public void ReaderDirectSend(string toSend)
        {
            if (toSend == null)
                throw new System.ArgumentNullException("toSend", "No string passed to ReaderDirectSend()");

            try
            {
                // A space, the checksum of the text plus that space, and CR are appended. "RSN" is
                // sent as "RSN ", then its checksum, then CR.
                this._devicehandle.send(toSend + " " + DeskID_ISO._computeCRC(toSend + " ") + "\r");
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Sending data to reader failed", exception);
            } 
        }

        /// <summary>
        /// For advanced users, only. Reads a message that is not formatted according to the API guidelines from the reader.
        /// </summary>
        /// <returns>The message received.</returns>
        /// <exception cref="System.TimeoutException">Thrown if no answer is received within the timeout.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if a data error was detected.</exception>
        public string ReaderDirectRead()
        {
            try
            {
                string toRead = this._devicehandle.read();
                // Cuts the space and the four checksum digits without checking them. A reply
                // shorter than five characters makes Substring throw, which is reported as
                // InvalidOperationException.
                return toRead.Substring(0, toRead.Length - 5);
            }
            catch (System.TimeoutException timeout)
            {
                throw new System.TimeoutException("A reading timeout occurred", timeout);
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Reading failed", exception);
            } 
        }

        /// <summary>
		/// Gives back the state of the reader's RF field. 
		/// </summary>
		/// <returns>The state of the RF field (on if true, off if false).</returns>
		public bool RFFieldEnabled()
        {
            // This is local state only; it is never read back from the reader.
            return this._RF_Flag;
        }

        /// <summary>
        /// Set the state of the reader's RF field.
        /// </summary>
        /// <param name="setting">The state of the RF field (on if true, off if false).</param>
        /// <returns>The state of the RF field (on if true, off if false).</returns>
        /// <remarks>Some readers provide a function to turn the RF field energy on or off. 
        /// If the RF field energy is off, the reader can only use the last tag type for which an RF field 
        /// energized command was issued (for example when doing continuous reads). 
        /// Operations on tags in the reader's RF field will be more stable and fast with turned on RF field energy.</remarks>
        public bool RFFieldEnabled(bool setting)
        {
            // Nothing is sent here. With false, each later operation first reprograms the tag type
            // and afterwards sends the WRR off frame. With true, the reader keeps its settings
            // between calls.
            this._RF_Flag = setting;
            return this._RF_Flag;
        }
        
        /// <summary>
        /// Indicates whether a command is currently executed or asynchronous commands are running.
        /// </summary>
        /// <returns>A bool indicating whether the reader is busy (true) or available (false).</returns>
        /// <exception cref="System.ObjectDisposedException">Reader was disposed before.</exception>
        /// <exception cref="System.InvalidOperationException">Reader was not initialized first.</exception>
        public bool IsBusy()
        {
            // Waits up to 100 ms. Because Monitor is reentrant, this returns false on a thread
            // that already holds _isBusy. The answer may be stale as soon as the lock is released.
            if (!Monitor.TryEnter(_isBusy, 100))
                return (true);
            try
            {
                return (false);
            }
            finally
            {
                // The lock is only probed and released at once; it is never held across the
                // return.
                Monitor.Exit(_isBusy);
            }
        }

       /// <summary>
        /// Not supported by this device.
        /// </summary>
        /// <returns>Throws an exception.</returns>
        public int AntennaSelected()
        {
            throw new System.InvalidOperationException("This reader does not support multiple antennas");
        }

        /// <summary>
        /// Not supported by this device.
        /// </summary>
        /// <param name="setting">N/A</param>
        /// <returns>Throws an exception.</returns>
        public int AntennaSelected(int setting)
        {
            throw new System.InvalidOperationException("This reader does not support multiple antennas");
        }

        /// <summary>
        /// Not supported by this device.
        /// </summary>
        /// <param name="pinNo">N/A</param>
        /// <param name="isHigh">N/A</param>
        public void SetOutputPinHigh(int pinNo, bool isHigh)
        {
            throw new System.InvalidOperationException("This reader does not have output pins");
        }

        /// <summary>
        /// Not supported by this device.
        /// </summary>
        /// <param name="pinNo">N/A</param>
        /// <returns>Throws an exception.</returns>
        public bool GetInputPinIsHigh(int pinNo)
        {
            throw new System.InvalidOperationException("This reader does not have input pins");
        }

        /// <summary>
        /// Checks whether a tag type is supported by this device.
        /// </summary>
        /// <param name="tagType">The tag type to check for support by this reader.</param>
        /// <returns>True if the tag type is supported by the reader, false if not.</returns>
        public bool TagTypeSupported(TagType tagType)
        {
            // Only the two ASK variants are accepted. The generic ISO15693 value returns false,
            // and _SetTagType rejects it with ArgumentOutOfRangeException.
            switch (tagType)
            {
                case TagType.ISO15693ASK10:
                case TagType.ISO15693ASK100:
                    return (true);
                default:
                    return (false);
            }
        }
        
        #endregion

        #region closing / disposing

        /// <summary>
        /// Cancels all running asynchronous operations and closes the serial port.
        /// </summary>
        /// <remarks>
        /// Please be sure to call this method after all reader actions are done, because otherwise other processes might not be able to use the serial port.
        /// </remarks>
        public void Close()
        {
            // These calls only clear flags. The workers act on them at their next reply line and
            // still run their finally blocks.
            CancelContinuousTagIdRead();
            CancelContinuousLockAfi();
            CancelContinuousLockTagBlock();
            CancelContinuousReadData();
            CancelContinuousWriteAfi();
            CancelContinuousWriteData();

            // Tries in 50 ms steps until _isBusy is free. The port is therefore closed only after
            // a running operation or worker has left its finally block, and Close waits as long as
            // that takes.
            while (!Monitor.TryEnter(_isBusy, 50))
            {
            }

            // After this, every send or read on the handle is made on a closed connection.
            this._devicehandle.CloseConnection();
        }

        /// <summary>
        /// Cancels all running asynchronous operations, closes the serial port and releases resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // The finalizer is suppressed because the connection has already been closed.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Cancels all running asynchronous operations and closes the serial port if called from Dispose().
        /// </summary>
        /// <param name="disposing">Whether the method was called from Dispose() (true) or from the destructor (false).</param>
        protected virtual void Dispose(bool disposing)
        {
            // The cleanup runs at most once; later Dispose calls do nothing.
            if (!isDisposed)
            {
                // From the finalizer the connection object may already have been finalized, so
                // only an explicit Dispose touches it.
                if (disposing)
                {
                    CancelContinuousTagIdRead();
                    CancelContinuousLockAfi();
                    CancelContinuousLockTagBlock();
                    CancelContinuousReadData();
                    CancelContinuousWriteAfi();
                    CancelContinuousWriteData();

                    while (!Monitor.TryEnter(_isBusy, 50))
                    {
                    }

                    this._devicehandle.CloseConnection();
                }
            }
            //Indicate that the instance has already been disposed.
            isDisposed = true;
        }
        #endregion

        #region lockTagBlock

        /// <summary>
        /// Locks a block on the passed tag.
        /// </summary>
        /// <param name="block">Number of the data block.</param>
        /// <param name="tag">The tag on which the block will be locked.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        /// <remarks>If the tag type of the tag to lock is not the same as the one that the reader's RF field was powered with, 
        /// the reader will set the correct type automatically (which can take some time, though).</remarks>
        public void LockTagBlock(int block, RfidTag tag)
        {
            // Arguments are checked before the lock, so invalid input never touches the port.
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");
            if (block < 0)
                throw new System.ArgumentOutOfRangeException("block", "Block number cannot be negative");
            // All reader traffic is serialized through _isBusy. Callers wait at most 100 ms and
            // then get InvalidOperationException instead of blocking. Monitor is reentrant, so a
            // thread that already holds the lock, such as a handler raised inside an operation,
            // gets in at once.
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                    this._SetTagType(tag._Type);
                // A frame is the command text, its checksum, then CR. The checksum is computed
                // over the exact text before it, including the trailing " CRC ", so both copies of
                // that text must change together.
                this._devicehandle.send("REQ 2222" + tag._TagID + block.ToString("X2") + " CRC " + _computeCRC("REQ 2222" + tag._TagID + block.ToString("X2") + " CRC ") + "\r");
                response = this._devicehandle.read();
                // The reader answers in a fixed order: TDT, then the tag's status line, then COK,
                // then NCL. Each line must match in turn, and a mismatch drains what is still
                // pending before throwing.
                if (response != "TDT " + _computeCRC("TDT "))
                    throw new System.InvalidOperationException("No tag found!");
                
                response = this._devicehandle.read();
                // The lock status must match exactly. On any other line the next two replies are
                // read and dropped, so the following command starts on its own replies.
                if (response != "0078F0 " + _computeCRC("0078F0 "))
                {
                    response = this._devicehandle.read();					//CRC for 0078F0
                    response = this._devicehandle.read();					//NCL 
                    throw new System.InvalidOperationException("Locking operation failed!");
                }
                response = this._devicehandle.read();
                if (response != "COK " + _computeCRC("COK "))
                {
                    response = this._devicehandle.read();
                    throw new System.InvalidOperationException("CRC error detected!");
                }
                response = this._devicehandle.read();
                if (response != "NCL " + _computeCRC("NCL "))
                {
                    throw new System.InvalidOperationException("Tag collision detected!");
                }
                // BlockLockedEvent is raised inside the try while _isBusy is still held. Its
                // handlers run on this thread.
                if (BlockLockedEvent != null) BlockLockedEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error detected", exception);
            }
            finally
            {
                // When the RF flag is off, the field is switched off after every call, successful
                // or not, with this fixed WRR frame. The reply must be exactly "OK! 9356".
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        // An exception thrown in this finally block replaces any exception from
                        // the try block. The caller then sees the RF-off error instead of the
                        // original one.
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                // The lock is released before the completion event, so a handler can start the
                // next operation without getting "Port is busy!".
                Monitor.Exit(_isBusy);
                // This fires on failure too. The pending exception reaches the caller only after
                // the handlers have run.
                if (BlockLockCompletedEvent != null) BlockLockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Locks a block on the next tag that the reader's RF field finds.
        /// </summary>
        /// <param name="block">Number of the data block.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void LockTagBlock(int block)
        {
            if (block < 0)
                throw new System.ArgumentOutOfRangeException("block", "Block number cannot be negative");
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                // With the RF field marked on, the reader stays on whatever type was programmed
                // last.
                if (!this._RF_Flag)
                    this._SetTagType(_lastTagType);
                // Untagged form: no tag ID in the request, so the first tag to answer has its
                // block locked.
                this._devicehandle.send("REQ 0222" + block.ToString("X2") + " CRC " + _computeCRC("REQ 0222" + block.ToString("X2") + " CRC ") + "\r");
                response = this._devicehandle.read();
                if (response != "TDT " + _computeCRC("TDT "))
                    throw new System.InvalidOperationException("No tag found!");
                
                response = this._devicehandle.read();
                if (response != "0078F0 " + _computeCRC("0078F0 "))
                {
                    response = this._devicehandle.read();					// checksum for 0078F0 
                    response = this._devicehandle.read();					// NCL 
                    throw new System.InvalidOperationException("Locking tag block failed!");
                }
                response = this._devicehandle.read();
                if (response != "COK " + _computeCRC("COK "))
                {
                    response = this._devicehandle.read();
                    throw new System.InvalidOperationException("CRC error detected!");
                }
                response = this._devicehandle.read();
                if (response != "NCL " + _computeCRC("NCL "))
                {
                    throw new System.InvalidOperationException("Tag collision detected!");
                }
                if (BlockLockedEvent != null) BlockLockedEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error detected", exception);
            }
            finally 
            { 
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (BlockLockCompletedEvent != null) BlockLockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Locks a block on every next tag that the reader's RF field finds.
        /// </summary>
        /// <param name="block">Number of the data block.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void LockTagBlocksContinuously(int block)
        {
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                // The worker reads _lockBlock after it takes _isBusy. It waits up to 50 ms for the
                // lock; if it does not get it, it reports "Reader was busy" through
                // AsynchronousExceptionEvent instead of throwing here.
                this._lockBlock = block;
                this._AsyncLockBlock = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncLockBlockMethod));
                // A background thread, so a running scan does not keep the process alive when it
                // exits.
                this._AsyncLockBlock.IsBackground = true;
                this._AsyncLockBlock.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                // The lock is held only while the thread is created and started. The worker then
                // takes it for the whole run, so other calls get "Port is busy!" until the run
                // ends.
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Aborts the continuous block locking.
        /// </summary>
        public void CancelContinuousLockTagBlock()
        {
            // This only clears the flag. The worker sends BRK after its next reply line and keeps
            // running until the reader answers BRA; BlockLockCompletedEvent marks the real end.
            this._continueLockBlock = false;
        }

        #endregion

        #region tagID

        /// <summary>
        /// Reads the ID of a tag that is in the reader's RF field.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <param name="afi">Number of application to filter for: only tags containing this number will reply.</param>
        /// <exception cref="System.ArgumentException">The tag type given is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadSingleTagId(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                if ((tagType != this._lastTagType) ||
                    (!this._RF_Flag))
                    this._SetTagType(tagType);
                // This request expects one reply line: either a tag ID or one of the status lines
                // tested below. A CLD answer is turned into an error rather than retried.
                this._devicehandle.send("INV ss SSL AFI " + afi.ToString("X2") + " " + _computeCRC("INV ss SSL AFI " + afi.ToString("X2") + " ") + "\r");
                response = this._devicehandle.read();
                // "IVF 00" and TOR both leave the queue unchanged and raise only
                // InventoryCompletedEvent. The return still runs finally, which releases the lock
                // and raises TagIdReadCompletedEvent.
                if (response == "IVF 00 " + _computeCRC("IVF 00 "))
                {
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                    return;
                }
                else if(response == "CLD " + _computeCRC("CLD "))
                {
                    throw new System.InvalidOperationException("A tag collision was detected (use an anticollision enabled mode)!");
                }
                else if (response == "TOR " + _computeCRC("TOR "))
                {
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                    return;
                }
                else if(response == "CCE " + _computeCRC("CCE "))
                {
                    throw new System.InvalidOperationException("A communication error was detected!");
                }
                // Any other reply is taken as an ID line, with its last five characters, the space
                // and the checksum, cut off.
                RfidTag tag = new RfidTag(tagType);
                tag.TagId = response.Substring(0, response.Length - 5);	//strip off CRC
                // Only this overload records the AFI filter on the queued tag.
                tag.Afi = afi;
                lock (_TagQueue) _TagQueue.Enqueue(tag);
                if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Reads the ID of a tag that is in the reader's RF field.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <exception cref="System.ArgumentException">The tag type given is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems or the data read contained errors.</exception> 
        public void ReadSingleTagId(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                if ((tagType != this._lastTagType) ||
                    (!this._RF_Flag))
                    this._SetTagType(tagType);
                this._devicehandle.send("INV ss SSL " + _computeCRC("INV ss SSL ") + "\r");
                response = this._devicehandle.read();
                if (response == "IVF 00 " + _computeCRC("IVF 00 "))
                {
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                    return;
                }
                else if (response == "CLD " + _computeCRC("CLD "))
                {
                    throw new System.InvalidOperationException("A tag collision was detected (use an anticollision enabled mode)!");
                }
                else if (response == "TOR " + _computeCRC("TOR "))
                {
                    if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
                    return;
                }
                else if (response == "CCE " + _computeCRC("CCE "))
                {
                    throw new System.InvalidOperationException("A communication error was detected!");
                }
                RfidTag tag = new RfidTag(tagType);
                tag.TagId = response.Substring(0, response.Length - 5);
                // No AFI is set on tags read without a filter.
                lock (_TagQueue) this._TagQueue.Enqueue(tag);
                if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
                if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
            }
        }

		/// <summary>
		/// Repeatedly detects all tags in the reader's RF field, regardless of its IDs.
		/// </summary>
		/// <param name="tagType">The tag type used to communicate with the tag(s).</param>
		/// <param name="afi">Number of application to filter for: Only tags containing this number will reply.</param>
		/// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
		/// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadTagIdsContinuously(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
               // The worker copies these fields after it takes _isBusy. The filter it sends is
               // fixed from then on.
               this._AFIFlag = true;
               this._AFIvalue = afi;
               this._TagType = tagType;
               this._continueRead = true;
               // Runs a CNR INV with SSL, repeated by the reader until cancelled. Each tag line
               // raises TagIdReadEvent and InventoryCompletedEvent.
               this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncSCReaderMethod));
               this._AsyncRead.IsBackground = true;
               this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

		/// <summary>
		/// Repeatedly detects all tags in the reader's RF field, regardless of its IDs.
		/// </summary>
		/// <param name="tagType">The tag type used to communicate with the tag(s).</param>
		/// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
		/// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadTagIdsContinuously(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                // With the flag false, the worker sends no AFI part at all, so the 0 stored here
                // is never sent as a filter.
                this._AFIFlag = false;
                this._AFIvalue = 0;
                this._TagType = tagType;
                this._continueRead = true;
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncSCReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Repeatedly reads the IDs of all tags in the reader's RF field.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <param name="afi">Number of application to filter for: Only tags containing this number will reply.</param>
        /// <exception cref="System.ArgumentException">A tag type was supplied that is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadUniqueTagIds(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AFIFlag = true;
                this._AFIvalue = afi;
                this._TagType = tagType;
                // Runs a single INV: it stops at the first IVF or BRA and ignores
                // CancelContinuousTagIdRead.
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncUReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Repeatedly reads the IDs of all tags in the reader's RF field.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <exception cref="System.ArgumentException">A tag type was supplied that is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadUniqueTagIds(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AFIFlag = false;
                this._AFIvalue = 0;
                this._TagType = tagType;
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncUReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Repeatedly reads the IDs of all tags in the reader's RF field until they have all been read at least twice.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <param name="afi">Number of application to filter for: Only tags containing this number will reply.</param>
        /// <exception cref="System.ArgumentException">A tag type was supplied that is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadUniqueTagIdsRepeatedly(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AFIFlag = true;
                this._AFIvalue = afi;
                this._TagType = tagType;
                // Runs CNR INV, repeated by the reader. IVF lines mark rounds, and the run ends
                // only after a cancel, BRK and the reader's BRA.
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncURReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Repeatedly reads the IDs of all tags in the reader's RF field until they have all been read at least twice.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <exception cref="System.ArgumentException">A tag type was supplied that is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception>
        public void ReadUniqueTagIdsRepeatedly(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AFIFlag = false;
                this._AFIvalue = 0;
                this._TagType = tagType;
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncURReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Repeatedly reads the IDs of all tags in the reader's RF field.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <param name="afi">Number of application to filter for: Only tags containing the this number will reply.</param>
        /// <exception cref="System.ArgumentException">A tag type was supplied that is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadUniqueTagIdsContinuously(TagType tagType, byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AFIFlag = true;
                this._AFIvalue = afi;
                this._TagType = tagType;
                // Repeats INV in rounds from this side and confirms each tag with REQ 2202 before
                // queuing it. A cancel takes effect at the end of a round.
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncUCReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Repeatedly reads the IDs of all tags in the reader's RF field.
        /// </summary>
        /// <param name="tagType">The tag type used to communicate with the tag(s).</param>
        /// <exception cref="System.ArgumentException">A tag type was supplied that is not supported by this reader.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadUniqueTagIdsContinuously(TagType tagType)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AFIFlag = false;
                this._AFIvalue = 0;
                this._TagType = tagType;
                this._AsyncRead = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncUCReaderMethod));
                this._AsyncRead.IsBackground = true;
                this._AsyncRead.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Cancels the continuous tag ID read.
        /// </summary>
        public void CancelContinuousTagIdRead()
        {
            // Affects only the workers that read _continueRead. The single inventory started by
            // ReadUniqueTagIds ignores it. Cancelling takes effect at the next reply line, or at
            // the end of a round in the confirmed scan.
            this._continueRead = false;
        }

        #endregion

        #region readData

        /// <summary>
        /// Reads a number of data blocks (equal length) as strings from a tag.
        /// </summary>
        /// <param name="tag">The tag to read the data from.</param>
        /// <param name="startBlock">Number of the block to start reading at.</param>
        /// <param name="numberBlocks">Number of blocks to read.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems or the data read contained errors.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        /// <remarks>Please note that some tag types might allow a maximum amount of blocks that can be processed with one command.</remarks>
        public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks)
        {
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (numberBlocks < 1)
                throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            byte bufferByte; 
            byte[] buffer;
            int byteCount;
            string response;
            try
            {
                // _SetTagType runs when the RF field is marked off or the tag's type differs from
                // the last type programmed. Otherwise the reader keeps its current settings.
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                    this._SetTagType(tag._Type);
                buffer = new byte[4096];
                byteCount = 0;
                response = "";
                // One request per block. If block i fails, the call aborts, and the blocks read
                // before it are neither queued nor copied.
                for (int i = 0; i < numberBlocks; i++)
                {
                    // Each block is a separate addressed request: the tag ID, then the block
                    // number. X2 is a minimum width, so block 10 gives "0A" but block 256 gives
                    // "100".
                    this._devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                        throw new System.InvalidOperationException("No tag found!");
                    response = this._devicehandle.read();
                    // A reply is accepted only if it starts with "00" and its last four characters
                    // equal the checksum of everything before them, trailing space included.
                    if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                    {
                        // On a bad reply the two lines that would follow it are read and dropped.
                        // The next command then does not pick up stale replies from this one.
                        response = this._devicehandle.read();				//CRC for 00
                        response = this._devicehandle.read();				//NCL 
                        throw new System.InvalidOperationException("Reading data failed!");
                    }
                    // This computes the number of data bytes in the reply. The first two
                    // characters are the status, the last nine are not decoded, and each pair in
                    // between is one byte. A 19-character reply gives (19 - 11) / 2 = 4 bytes.
                    for (int j = 0; j < ((response.Length - 11) / 2); j++)
                    {
                        // Two hex characters make one byte, so "4A" gives 4 * 16 + 10 = 74. A
                        // character that is not hex makes Byte.Parse throw, and the outer catch
                        // turns that into InvalidOperationException.
                        bufferByte = (byte)(Byte.Parse(response.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16 + Byte.Parse(response.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
                        // byteCount runs across all blocks, so the blocks lie back to back in the
                        // shared buffer.
                        buffer[byteCount++] = bufferByte;
                    }
                    response = this._devicehandle.read();
                    if (response != "COK " + _computeCRC("COK "))
                    {
                        response = this._devicehandle.read();
                        throw new System.InvalidOperationException("CRC error detected!");
                    }
                    response = this._devicehandle.read();
                    if (response != "NCL " + _computeCRC("NCL "))
                    {
                        throw new System.InvalidOperationException("Tag collision detected!");
                    }
                }
                // The whole range goes into _BlockQueue as one UTF-8 string. ReadBlockEvent fires
                // once for the call, after the last block, not once per block.
                lock (_BlockQueue) _BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(buffer).Substring(0, byteCount));
                if (ReadBlockEvent != null) ReadBlockEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Reads a number of data blocks (equal length) from a tag.
        /// </summary>
        /// <param name="tag">The tag to read the data from.</param>
        /// <param name="startBlock">Number of the block to start reading at.</param>
        /// <param name="numberBlocks">Number of blocks to read.</param>
        /// <param name="readBuffer">Buffer for the data read from the tag. Must be big enough to contain all bytes read.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems or the data read contained errors.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        /// <remarks>Please note that some tag types might allow a maximum amount of blocks that can be processed with one command.</remarks>
        public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks, byte[] readBuffer)
        {
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");
            if (readBuffer == null)
                throw new System.ArgumentNullException("readBuffer", "No readBuffer was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (numberBlocks < 1)
                throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            byte bufferByte;
            byte[] buffer;
            int byteCount;
            string response;
            try
            {
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                    this._SetTagType(tag._Type);
                buffer = new byte[4096];
                byteCount = 0;
                response = "";
                for (int i = 0; i < numberBlocks; i++)
                {
                    this._devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                        throw new System.InvalidOperationException("No tag found!");
                    response = this._devicehandle.read();
                    if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                    {
                        response = this._devicehandle.read();				//CRC for 00
                        response = this._devicehandle.read();				//NCL 
                        throw new System.InvalidOperationException("Reading data failed!");
                    }
                    for (int j = 0; j < ((response.Length - 11) / 2); j++)
                    {
                        bufferByte = (byte)(Byte.Parse(response.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16 + Byte.Parse(response.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
                        buffer[byteCount++] = bufferByte;
                    }
                    response = this._devicehandle.read();
                    if (response != "COK " + _computeCRC("COK "))
                    {
                        response = this._devicehandle.read();
                        throw new System.InvalidOperationException("CRC error detected!");
                    }
                    response = this._devicehandle.read();
                    if (response != "NCL " + _computeCRC("NCL "))
                    {
                        throw new System.InvalidOperationException("Tag collision detected!");
                    }
                }
                // Array.Copy throws if readBuffer is shorter than byteCount, and the catch below
                // reports that as a communication error. This overload neither queues the data nor
                // raises ReadBlockEvent.
                Array.Copy(buffer, readBuffer, byteCount);
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Reads a number of data blocks (equal length) as strings from the next tag that the RF field can reach.
        /// </summary>
        /// <param name="startBlock">Number of the block to start reading at.</param>
        /// <param name="numberBlocks">Number of blocks to read.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems or the data read contained errors.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        /// <remarks>Please note that some tag types might allow a maximum amount of blocks that can be processed with one command.</remarks>
        public void ReadDataFromTag(int startBlock, int numberBlocks)
        {
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (numberBlocks < 1)
                throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            byte bufferByte; 
            byte[] buffer;
            int byteCount;
            string response;
            try
            {
                // Without a tag, the reader stays on _lastTagType and is reprogrammed only when
                // the RF flag is off.
                if (!this._RF_Flag)
                    this._SetTagType(_lastTagType);
                buffer = new byte[4096];
                byteCount = 0;
                response = "";
                for (int i = 0; i < numberBlocks; i++)
                {
                    // No tag ID is sent, so whichever tag answers supplies the block.
                    this._devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                        throw new System.InvalidOperationException("No tag found!");
                    response = this._devicehandle.read();
                    if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                    {
                        response = this._devicehandle.read();			//CRC for 00
                        response = this._devicehandle.read();			//NCL 
                        throw new System.InvalidOperationException("Reading data failed!");
                    }
                    for (int j = 0; j < ((response.Length - 11) / 2); j++)
                    {
                        bufferByte = (byte)(Byte.Parse(response.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16 + Byte.Parse(response.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
                        buffer[byteCount++] = bufferByte;
                    }
                    response = this._devicehandle.read();
                    if (response != "COK " + _computeCRC("COK "))
                    {
                        response = this._devicehandle.read();
                        throw new System.InvalidOperationException("CRC error detected!");
                    }
                    response = this._devicehandle.read();
                    if (response != "NCL " + _computeCRC("NCL "))
                    {
                        throw new System.InvalidOperationException("Tag collision detected!");
                    }
                }
                // As in the tagged overload, the whole range becomes one queue entry and one
                // ReadBlockEvent.
                lock (_BlockQueue) _BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(buffer).Substring(0, byteCount));
                if (ReadBlockEvent != null) ReadBlockEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Reads a number of data blocks (equal length) from the next tag that the RF field can reach.
        /// </summary>
        /// <param name="startBlock">Number of the block to start reading at.</param>
        /// <param name="numberBlocks">Number of blocks to read.</param>
        /// <param name="readBuffer">Buffer for the data read from the tag. Must be big enough to contain all bytes read.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems or the data read contained errors.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        /// <remarks>Please note that some tag types might allow a maximum amount of blocks that can be processed with one command.</remarks>
        public void ReadDataFromTag(int startBlock, int numberBlocks, byte[] readBuffer)
        {
            if (readBuffer == null)
                throw new System.ArgumentNullException("readBuffer", "No readBuffer was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (numberBlocks < 1)
                throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            byte bufferByte; 
            byte[] buffer;
            int byteCount;
            string response;
            try
            {
                if (!this._RF_Flag)
                    this._SetTagType(_lastTagType);
                buffer = new byte[4096];
                byteCount = 0;
                response = "";
                for (int i = 0; i < numberBlocks; i++)
                {
                    this._devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                        throw new System.InvalidOperationException("No tag found!");
                    response = this._devicehandle.read();
                    if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                    {
                        response = this._devicehandle.read();			//CRC for 00
                        response = this._devicehandle.read();			//NCL 
                        throw new System.InvalidOperationException("Reading data failed!");
                    }
                    for (int j = 0; j < ((response.Length - 11) / 2); j++)
                    {
                        bufferByte = (byte)(Byte.Parse(response.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16 + Byte.Parse(response.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
                        buffer[byteCount++] = bufferByte;
                    }
                    response = this._devicehandle.read();
                    if (response != "COK " + _computeCRC("COK "))
                    {
                        response = this._devicehandle.read();
                        throw new System.InvalidOperationException("CRC error detected!");
                    }
                    response = this._devicehandle.read();
                    if (response != "NCL " + _computeCRC("NCL "))
                    {
                        throw new System.InvalidOperationException("Tag collision detected!");
                    }
                }
                // This overload only copies into readBuffer. Nothing goes to _BlockQueue.
                Array.Copy(buffer, readBuffer, byteCount);
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (ReadBlockCompletedEvent != null) ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Continuously reads a string from tags within the RF field of the reader.
        /// </summary>
        /// <param name="startBlock">The block to read.</param>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void ReadDataFromTagsContinuously(int startBlock)
        {
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "The block to read has to be a non-negative number!");
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._readBlock = startBlock;
                this._AsyncReadData = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncReadBlockMethod));
                this._AsyncReadData.IsBackground = true;
                this._AsyncReadData.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start asynchronous worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Cancels the continous block reading.
        /// </summary>
        public void CancelContinuousReadData()
        {
            // The worker sends BRK after its next reply line and ends when BRA arrives;
            // ReadBlockCompletedEvent marks the end.
            this._continueReadData = false;
        }

        #endregion

        #region readBlockQueue

        /// <summary>
        /// Fetches the next item of the data block queue (FIFO).
        /// </summary>
        /// <returns>The string on top of the stack.</returns>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public string FetchNextBlock()
        {
            try
            {
                // Entries come out in the order they were queued. Dequeue on an empty queue
                // throws, and the exception is rewrapped here.
                lock (_BlockQueue) return this._BlockQueue.Dequeue();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Tried accessing block from empty queue", exception);
            }
        }

        /// <summary>
        /// Empties the data block queue.
        /// </summary>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void EmptyBlockQueue()
        {
            lock (_BlockQueue) this._BlockQueue.Clear();
        }

        #endregion readBlockQueue

        #region writeTag

        /// <summary>
        /// Writes a string on a tag.
        /// </summary>
        /// <param name="tag">The tag to write the data to.</param>
        /// <param name="data">The data to write.</param>
        /// <param name="startBlock">Number of the block to start writing at.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void WriteDataOnTag(RfidTag tag, string data, int startBlock)
        {
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");
            if (data == null)
                throw new System.ArgumentNullException("data", "No data string was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            int blockNum;
            byte[] bData;
            StringBuilder blockdata;
            string response;
            try
            {
                // The block size depends on the tag ID, so both the tag's type and its ID decide
                // how the data is cut.
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                    this._SetTagType(tag._Type);
                try
                {
                    // Ceiling division of the UTF-8 byte count by the tag's block size. For 10
                    // bytes with 4-byte blocks, 10 % 4 = 2, so 1 + 10 / 4 = 3 blocks. An empty
                    // string gives 0 blocks: nothing is sent, and only WriteBlockCompletedEvent
                    // fires.
                    blockNum = System.Text.Encoding.UTF8.GetByteCount(data) % _computeBlockSize(tag) == 0 ? (0 + System.Text.Encoding.UTF8.GetByteCount(data) / _computeBlockSize(tag)) : (1 + System.Text.Encoding.UTF8.GetByteCount(data) / _computeBlockSize(tag));
                }
                catch (System.Exception exception)
                {
                    throw new System.InvalidOperationException("Computing block size failed!", exception);
                }
                // Block data is the UTF-8 encoding of the string. A character outside ASCII
                // therefore takes more than one byte and can be split across two blocks.
                bData = System.Text.Encoding.UTF8.GetBytes(data);
                blockdata = new StringBuilder();
                for (int i = 0; i < blockNum; i++)
                {
                    // The builder is emptied rather than recreated, so each block's hex text
                    // starts fresh.
                    blockdata.Remove(0, blockdata.Length);
                    // The last block is padded with "00" up to the block size. With 10 bytes and
                    // 4-byte blocks, the third block holds two data bytes followed by "0000".
                    for (int j = 0; j < _computeBlockSize(tag); j++)
                    {
                        if (bData.Length > (i * _computeBlockSize(tag)) + j)
                            blockdata.Append(bData[i * _computeBlockSize(tag) + j].ToString("X2"));
                        else
                            blockdata.Append("00");
                    }
                    // The request code depends on the fourth character of the tag ID: "7" selects
                    // 6221, anything else 2221. An ID shorter than four characters makes Substring
                    // throw, which is reported as a communication error.
                    this._devicehandle.send("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC " + _computeCRC(("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC ")) + "\r");
                    response = this._devicehandle.read();
                    // If the write is not acknowledged with TDT, the block is read back instead.
                    // The write then counts as done when the read-back data equals the hex just
                    // sent.
                    if (response != "TDT " + _computeCRC("TDT "))
                    {
                        this._devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "TDT " + _computeCRC("TDT "))
                            throw new System.InvalidOperationException("No tag found!");
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        // This compares the hex just sent with the same number of characters after
                        // the two status characters of the read-back reply.
                        if (blockdata.ToString() != response.Substring(2, blockdata.ToString().Length))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    else
                    {
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    // WriteBlockEvent fires once per block, whether the block was acknowledged
                    // directly or confirmed by read-back.
                    if (this.WriteBlockEvent != null) this.WriteBlockEvent(this, new System.EventArgs());
                }
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (this.WriteBlockCompletedEvent != null) this.WriteBlockCompletedEvent(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Writes a byte buffer on a tag.
        /// </summary>
        /// <param name="tag">The tag to write the data to.</param>
        /// <param name="startBlock">Number of the block to start writing at.</param>
        /// <param name="writeBuffer">The buffer to write onto the tag.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void WriteDataOnTag(RfidTag tag, int startBlock, byte[] writeBuffer)
        {
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");
            if (writeBuffer == null)
                throw new System.ArgumentNullException("writeBuffer", "No writeBuffer was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            int blockNum;
            byte[] bData;
            StringBuilder blockdata;
            string response;
            try
            {
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                    this._SetTagType(tag._Type);
                try
                {
                    // The same ceiling division on writeBuffer.Length. 8 bytes with 8-byte blocks
                    // gives exactly 1 block, and an empty buffer gives 0, so nothing is sent.
                    blockNum = (writeBuffer.Length % _computeBlockSize(tag)) == 0 ? (0 + writeBuffer.Length / _computeBlockSize(tag)) : (1 + writeBuffer.Length / _computeBlockSize(tag));
                }
                catch (System.Exception exception)
                {
                    throw new System.InvalidOperationException("Computing block size failed!", exception);
                }
                // bData refers to the caller's array itself; the bytes are read from it block by
                // block.
                bData = writeBuffer;
                blockdata = new StringBuilder();
                for (int i = 0; i < blockNum; i++)
                {
                    blockdata.Remove(0, blockdata.Length);
                    for (int j = 0; j < _computeBlockSize(tag); j++)
                    {
                        if (bData.Length > (i * _computeBlockSize(tag)) + j)
                            blockdata.Append(bData[i * _computeBlockSize(tag) + j].ToString("X2"));
                        else
                            blockdata.Append("00");
                    }
                    // As in the string overload, the fourth ID character selects 6221 or 2221.
                    this._devicehandle.send("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC " + _computeCRC(("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC ")) + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                    {
                        // Read-back of the same block, used only when the write reply was not TDT.
                        this._devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "TDT " + _computeCRC("TDT "))
                            throw new System.InvalidOperationException("No tag found!");
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        // The write counts as done only if the read-back holds the same hex as the
                        // block just built.
                        if (blockdata.ToString() != response.Substring(2, blockdata.ToString().Length))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    else
                    {
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    if (this.WriteBlockEvent != null) this.WriteBlockEvent(this, new System.EventArgs());
                }
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (this.WriteBlockCompletedEvent != null) this.WriteBlockCompletedEvent(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Writes a string on the next tag that the RF field can reach.
        /// </summary>
        /// <param name="data">The tag to write the data to.</param>
        /// <param name="startBlock">Number of the block to start writing at.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void WriteDataOnTag(string data, int startBlock)
        {
            if (data == null)
                throw new System.ArgumentNullException("data", "No data string was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            int blockNum;
            byte[] bData;
            StringBuilder blockdata;
            string response;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (Exception exception)
                    {
                        // Wrapped here and again by the outer catch, so the cause sits two levels
                        // down.
                        throw new System.InvalidOperationException("Setting tag type failed!", exception);
                    }
                }
                try
                {
                    // Untagged writes always use 4-byte blocks, since there is no tag ID to pass
                    // to _computeBlockSize. 9 bytes gives 9 % 4 = 1, so 3 blocks, the last one
                    // padded with three "00".
                    blockNum = (System.Text.Encoding.UTF8.GetByteCount(data) % 4) == 0 ? (0 + System.Text.Encoding.UTF8.GetByteCount(data) / 4) : (1 + System.Text.Encoding.UTF8.GetByteCount(data) / 4);
                }
                catch (System.Exception exception)
                {
                    throw new System.InvalidOperationException("Computing block size failed!", exception);
                }
                bData = System.Text.Encoding.UTF8.GetBytes(data);
                blockdata = new StringBuilder();
                for (int i = 0; i < blockNum; i++)
                {
                    blockdata.Remove(0, blockdata.Length);
                    for (int j = 0; j < 4; j++)
                    {
                        if (bData.Length > (i * 4) + j)
                            blockdata.Append(bData[i * 4 + j].ToString("X2"));
                        else
                            blockdata.Append("00");
                    }
                    // No tag ID and always the 0221 code; the 6221 choice exists only in the
                    // tagged overloads.
                    this._devicehandle.send("REQ 0221" + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC " + _computeCRC(("REQ 0221" + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC ")) + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                    {
                        // The untagged read-back is checked the same way as the tagged one: the
                        // data must equal the hex just sent.
                        this._devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "TDT " + _computeCRC("TDT "))
                            throw new System.InvalidOperationException("No tag found!");
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        if (blockdata.ToString() != response.Substring(2, blockdata.ToString().Length))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    else
                    {
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    if (this.WriteBlockEvent != null) this.WriteBlockEvent(this, new System.EventArgs());
                }
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (this.WriteBlockCompletedEvent != null) this.WriteBlockCompletedEvent(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Writes a byte buffer onto the next tag that the RF field can reach.
        /// </summary>
        /// <param name="startBlock">Number of the block to start writing at.</param>
        /// <param name="writeBuffer">The buffer to write onto the tag.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void WriteDataOnTag(int startBlock, byte[] writeBuffer)
        {
            if (writeBuffer == null)
                throw new System.ArgumentNullException("writeBuffer", "No writeBuffer was passed!");
            if (startBlock < 0)
                throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
            if (!Monitor.TryEnter(this._isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            int blockNum;
            byte[] bData;
            StringBuilder blockdata;
            string response;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (Exception exception)
                    {
                        throw new System.InvalidOperationException("Setting tag type failed!", exception);
                    }
                }
                try
                {
                    // Same 4-byte ceiling division for a byte buffer: 5 bytes gives 2 blocks, the
                    // second holding one data byte and "000000".
                    blockNum = (writeBuffer.Length % 4) == 0 ? (0 + writeBuffer.Length / 4) : (1 + writeBuffer.Length / 4);
                }
                catch (System.Exception exception)
                {
                    throw new System.InvalidOperationException("Computing block size failed!", exception);
                }
                bData = writeBuffer;
                blockdata = new StringBuilder();
                for (int i = 0; i < blockNum; i++)
                {
                    blockdata.Remove(0, blockdata.Length);
                    for (int j = 0; j < 4; j++)
                    {
                        if (bData.Length > (i * 4) + j)
                            blockdata.Append(bData[i * 4 + j].ToString("X2"));
                        else
                            blockdata.Append("00");
                    }
                    this._devicehandle.send("REQ 0221" + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC " + _computeCRC(("REQ 0221" + (startBlock + i).ToString("X2") + blockdata.ToString() + " CRC ")) + "\r");
                    response = this._devicehandle.read();
                    if (response != "TDT " + _computeCRC("TDT "))
                    {
                        this._devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "TDT " + _computeCRC("TDT "))
                            throw new System.InvalidOperationException("No tag found!");
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        if (blockdata.ToString() != response.Substring(2, blockdata.ToString().Length))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    else
                    {
                        response = this._devicehandle.read();
                        if (!response.StartsWith("00") || response.Substring(response.Length - 4, 4) != _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            response = this._devicehandle.read();		//CRC for 00
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("Writing data failed!");
                        }
                        response = this._devicehandle.read();			//CO 
                        if (response != "COK " + _computeCRC("COK "))
                        {
                            response = this._devicehandle.read();		//NCL 
                            throw new System.InvalidOperationException("CRC error detected!");
                        }
                        response = this._devicehandle.read();			//NCL 
                        if (response != "NCL " + _computeCRC("NCL "))
                        {
                            throw new System.InvalidOperationException("Tag collision detected!");
                        }
                    }
                    if (this.WriteBlockEvent != null) this.WriteBlockEvent(this, new System.EventArgs());
                }
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error between reader and PC", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (this.WriteBlockCompletedEvent != null) this.WriteBlockCompletedEvent(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Writes a string on tags within the RF field of the reader.
        /// </summary>
        /// <param name="data">The data to write.</param>
        /// <param name="startBlock">The block to write.</param>
		/// <param name="tagType">Type of tags that will be present in the reader's RF field.</param>
		/// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ArgumentOutOfRangeException">Thrown if a negative block number was passed into the method.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void WriteDataOnTagsContinuously(string data, int startBlock, TagType tagType)
        {
            if (data == null)
            {
                throw new System.ArgumentNullException("data", "No data to write was passed!");
            }
            try
            {
                // The data is cut or padded to exactly four characters, because the worker sends
                // it as a single block. "Hello" becomes "Hell", and "AB" becomes "AB" plus two
                // spaces. The length counts characters, so non-ASCII text yields more than four
                // bytes.
                if (data.Length > 4)
                {
                    this._writeData = data.Substring(0, 4);
                }
                else if (data.Length < 4)
                {
                    this._writeData = data.PadRight(4);
                }
                else
                {
                    this._writeData = data;
                }
            }
            catch(System.ArgumentOutOfRangeException exception)
            {
                throw new System.ArgumentOutOfRangeException("Tag type supplied is not supported by reader!", exception);
            }
            // This is checked after _writeData is stored, so a call rejected for a negative block
            // still replaces _writeData.
            if (startBlock < 0)
            {
                throw new System.ArgumentOutOfRangeException("startBlock", "startBlock has to be zero or greater!");
            }
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._writeBlock = startBlock;
                this._TagType = tagType;
                this._AsyncWriteData = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncWriteBlockMethod));
                this._AsyncWriteData.IsBackground = true;
                this._AsyncWriteData.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Could not start background worker thread", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Cancels the continous block writing.
        /// </summary>
        public void CancelContinuousWriteData()
        {
            // The write worker stops only after BRK and the reader's BRA; WriteBlockCompletedEvent
            // marks the end.
            this._continueWriteData = false;
        }

        #endregion

        #region writeAfi

        /// <summary>
        /// Writes the AFI value on the passed tag.
        /// </summary>
        /// <param name="tag">The tag to write the AFI on.</param>
        /// <param name="afi">The new value of the AFI.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void WriteAfi(RfidTag tag, byte afi)
        {
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                // The addressed AFI write switches to the tag's own type first if it differs from
                // the last one programmed.
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                    this._SetTagType(tag._Type);

                response = "";
                try
                {
                    // Addressed AFI write: the tag ID, then the new AFI as two hex digits, so afi
                    // 7 gives "07".
                    this._devicehandle.send("REQ 2227" + tag._TagID + afi.ToString("X2") + " CRC " + _computeCRC("REQ 2227" + tag._TagID + afi.ToString("X2") + " CRC ") + "\r");
                    response = this._devicehandle.read();
                }
                catch (System.Exception exception)
                {
                    // Failures here are wrapped once and then again by the outer catch. Callers
                    // see "Communication error detected" with this message as the inner exception.
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "TDT " + _computeCRC("TDT "))
                    throw new System.InvalidOperationException("No tag found!");
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                // Lock and AFI requests expect this exact status line instead of a data line. On
                // any other line the two following replies are drained before throwing.
                if (response != "0078F0 " + _computeCRC("0078F0 "))
                {
                    try
                    {
                        // The drain reads sit in an empty catch, so a timeout there does not
                        // replace the "Writing AFI failed!" error.
                        response = this._devicehandle.read();						//NCL 
                        response = this._devicehandle.read();						//NCL 
                    }
                    catch { }
                    throw new System.InvalidOperationException("Writing AFI failed!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "COK " + _computeCRC("COK "))
                {
                    try
                    {
                        response = this._devicehandle.read();
                    }
                    catch { }
                    throw new System.InvalidOperationException("CRC error detected!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "NCL " + _computeCRC("NCL "))
                {
                    throw new System.InvalidOperationException("Tag collision detected!");
                }
                if (WriteAfiEvent != null) WriteAfiEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error detected", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        // Unlike the data methods, a send or read failure in this RF-off step is
                        // reported as "Communication error with reader!".
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Communication error with reader!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (WriteAfiCompletedEvent != null) WriteAfiCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Writes the AFI value on the next tag which the RF field can reach.
        /// </summary>
        /// <param name="afi">The new value of the AFI.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void WriteAfi(byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (System.Exception exception)
                    {
                        // Wrapped here and again by the outer catch, so the cause sits two levels
                        // down.
                        throw new System.InvalidOperationException("Could not set tag type!", exception);
                    }
                }
                response = "";
                try
                {
                    // Untagged request: no tag ID is sent, so whichever tag answers gets the new
                    // AFI.
                    this._devicehandle.send("REQ 0227" + afi.ToString("X2") + " CRC " + _computeCRC("REQ 0227" + afi.ToString("X2") + " CRC ") + "\r");
                    response = this._devicehandle.read();
                }
                catch (System.Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "TDT " + _computeCRC("TDT "))
                    throw new System.InvalidOperationException("No tag found!");
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "0078F0 " + _computeCRC("0078F0 "))
                {
                    try
                    {
                        response = this._devicehandle.read();						//NCL 
                        response = this._devicehandle.read();						//NCL 
                    }
                    catch { }
                    throw new System.InvalidOperationException("Writing AFI failed!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "COK " + _computeCRC("COK "))
                {
                    try
                    {
                        response = this._devicehandle.read();
                    }
                    catch { }
                    throw new System.InvalidOperationException("CRC error detected!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "NCL " + _computeCRC("NCL "))
                {
                    throw new System.InvalidOperationException("Tag collision detected!");
                }
                if (WriteAfiEvent != null) WriteAfiEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error detected", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Communication error with reader!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (WriteAfiCompletedEvent != null) WriteAfiCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Writes the same AFI value on all tags within the RF field of the reader.
        /// </summary>
        /// <param name="afi">The new value of the AFI.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void WriteAfiContinuously(byte afi)
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            try
            {
                this._AsyncAFI = afi;
                this._AsyncWriteAFI = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncWriteAFIMethod));
                this._AsyncWriteAFI.IsBackground = true;
                this._AsyncWriteAFI.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Starting background worker thread failed", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Cancels the continous writing of the AFI.
        /// </summary>
        public void CancelContinuousWriteAfi()
        {
            // The AFI worker sends BRK after its next reply and ends on BRA;
            // WriteAfiCompletedEvent marks the end.
            this._continueWriteAFI = false;
        }

        #endregion

        #region lockAfi

        /// <summary>
        /// Locks the AFI value on the passed tag.
        /// </summary>
        /// <param name="tag">The tag on which the new AFI value is to be locked.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when attempting to pass a null reference.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        /// <remarks>If the tag type of the tag to lock is not the same as the one that the reader's RF field was powered with, 
        /// the reader will set the correct type automatically (which can take some time).</remarks>
        public void LockAfi(RfidTag tag)
        {
            if (tag == null)
                throw new System.ArgumentNullException("tag", "No tag was passed!");

            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");
            string response;
            try
            {
                if ((!this._RF_Flag) || (tag._Type != _lastTagType))
                {
                    try
                    {
                        // A tagged lock always switches to the tag's own type first if it differs
                        // from the last one programmed.
                        this._SetTagType(tag._Type);
                    }
                    catch (System.Exception exception)
                    {
                        throw new System.InvalidOperationException("Could not set tag type!", exception);
                    }
                }

                response = "";
                try
                {
                    // The lock request carries only the tag ID; no AFI value is sent.
                    this._devicehandle.send("REQ 2228" + tag._TagID + " CRC " + _computeCRC("REQ 2228" + tag._TagID + " CRC ") + "\r");
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "TDT " + _computeCRC("TDT "))
                    throw new System.InvalidOperationException("No tag found!");
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "0078F0 " + _computeCRC("0078F0 "))
                {
                    try
                    {
                        response = this._devicehandle.read();						//NCL 
                        response = this._devicehandle.read();						//NCL 
                    }
                    catch { }
                    throw new System.InvalidOperationException("Writing AFI failed!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "COK " + _computeCRC("COK "))
                {
                    try
                    {
                        response = this._devicehandle.read();
                    }
                    catch { }
                    throw new System.InvalidOperationException("CRC error detected!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "NCL " + _computeCRC("NCL "))
                {
                    throw new System.InvalidOperationException("Tag collision detected!");
                }
                if (LockAfiEvent != null) LockAfiEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error detected", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Communication error with reader!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (LockAfiCompletedEvent != null) LockAfiCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Locks the AFI value on the next tag which the RF field can reach.
        /// </summary>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown when the reader is busy or a tag  or the tag type was invalid.</exception> 
        /// <exception cref="System.IOException">Thrown if the connection to the reader encountered problems.</exception>
        public void LockAfi()
        {
            if (!Monitor.TryEnter(_isBusy, 100))
            {
                // Unlike the other single-shot methods, this one raises LockAfiCompletedEvent even
                // when the port is busy, before the exception is thrown.
                if (LockAfiCompletedEvent != null) LockAfiCompletedEvent(this, new EventArgs());
                throw new System.InvalidOperationException("Port is busy!");
            }
            string response;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (System.Exception exception)
                    {
                        throw new System.InvalidOperationException("Could not set tag type!", exception);
                    }
                }
                response = "";
                try
                {
                    // Untagged lock: the request holds only the command code, so whichever tag
                    // answers has its AFI locked.
                    this._devicehandle.send("REQ 0228" + " CRC " + _computeCRC("REQ 0228" + " CRC ") + "\r");
                    response = this._devicehandle.read();
                }
                catch (System.Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "TDT " + _computeCRC("TDT "))
                    throw new System.InvalidOperationException("No tag found!");
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "0078F0 " + _computeCRC("0078F0 "))
                {
                    try
                    {
                        response = this._devicehandle.read();						//NCL 
                        response = this._devicehandle.read();						//NCL 
                    }
                    catch { }
                    throw new System.InvalidOperationException("Writing AFI failed!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "COK " + _computeCRC("COK "))
                {
                    try
                    {
                        response = this._devicehandle.read();
                    }
                    catch { }
                    throw new System.InvalidOperationException("CRC error detected!");
                }
                try
                {
                    response = this._devicehandle.read();
                }
                catch (Exception exception)
                {
                    throw new System.InvalidOperationException("Communication error with reader!", exception);
                }
                if (response != "NCL " + _computeCRC("NCL "))
                {
                    throw new System.InvalidOperationException("Tag collision detected!");
                }
                if (LockAfiEvent != null) LockAfiEvent(this, new EventArgs());
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Communication error detected", exception);
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Communication error with reader!", exception);
                    }
                    if (result != "OK! 9356")
                    {
                        Monitor.Exit(_isBusy);
                        throw new System.InvalidOperationException("Couldn't turn off RF power!");
                    }
                }
                Monitor.Exit(_isBusy);
                if (LockAfiCompletedEvent != null) LockAfiCompletedEvent(this, new EventArgs());
            }
        }

        /// <summary>
        /// Locks the AFI value on all tags within the RF field of the reader.
        /// </summary>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void LockAfiContinuously()
        {
            if (!Monitor.TryEnter(_isBusy, 100))
                throw new System.InvalidOperationException("Port is busy!");

            try
            {
                this._AsyncLockAFI = new System.Threading.Thread(new System.Threading.ThreadStart(this._AsyncLockAFIMethod));
                this._AsyncLockAFI.IsBackground = true;
                this._AsyncLockAFI.Start();
            }
            catch (System.Exception exception)
            {
                throw new System.InvalidOperationException("Starting background worker thread failed", exception);
            }
            finally
            {
                Monitor.Exit(_isBusy);
            }
        }

        /// <summary>
        /// Cancels the continous locking of the AFI.
        /// </summary>
        public void CancelContinuousLockAfi()
        {
            // The lock worker sends BRK after its next reply and ends on BRA;
            // LockAfiCompletedEvent marks the end.
            this._continueLockAFI = false;
        }

        #endregion lockAfi

        #region tagQueue

        /// <summary>
        /// Fetches the next item in the tag queue (FIFO).
        /// </summary>
        /// <returns>The tag on top of the stack.</returns>
        /// <exception cref="System.InvalidOperationException">Thrown when the queue was empty.</exception>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public RfidTag FetchNextTag()
        {
            try
            {
                // Tags come out in the order they were found. Only InvalidOperationException from
                // an empty queue is caught and rewrapped.
                lock (_TagQueue) return (_TagQueue.Dequeue());
            }
            catch (System.InvalidOperationException exception)
            {
                throw new System.InvalidOperationException("The tag queue is empty!", exception);
            }
        }

        /// <summary>
        /// Empties the tag queue.
        /// </summary>
        /// <exception cref="System.ObjectDisposedException">Thrown if the reader object was disposed (Dispose() method) before.</exception>
        /// <exception cref="System.InvalidOperationException">Thrown if the reader is busy.</exception> 
        public void EmptyTagQueue()
        {
            lock (_TagQueue) this._TagQueue.Clear();
        }

        #endregion tagQueue

        #endregion

        #region events

        /// <summary>
        /// Occurs when the continuous tag ID read method has completed an unique tag identification
        /// </summary>
        public event EventHandler InventoryCompletedEvent;

        /// <summary>
        /// Occurs when a new tag ID was read.
        /// </summary>
        public event EventHandler TagIdReadEvent;

        /// <summary>
        /// Occurs when no more tags are found to answer to a read command.
        /// </summary>
        public event EventHandler TagIdReadCompletedEvent;

        /// <summary>
        /// Occurs when a block was successfully locked.
        /// </summary>
        public event EventHandler BlockLockedEvent;

        /// <summary>
        /// Occurs when all blocks have been locked, or a lock operation failed.
        /// </summary>
        public event EventHandler BlockLockCompletedEvent;

        /// <summary>
        /// Occurs after each block of data is successfully read.
        /// </summary>
        public event EventHandler ReadBlockEvent;

        /// <summary>
        /// Occurs when all blocks have been read, or a read operation failed.
        /// </summary>
        public event EventHandler ReadBlockCompletedEvent;

        /// <summary>
        /// Occurs after each block of data is successfully written.
        /// </summary>
        public event EventHandler WriteBlockEvent;

        /// <summary>
        /// Occurs when all data has been written, or a write operation failed.
        /// </summary>
        public event EventHandler WriteBlockCompletedEvent;

        /// <summary>
        /// Occurs when an AFI has been written.
        /// </summary>
        public event EventHandler WriteAfiEvent;

        /// <summary>
        /// Occurs when the AFI has been written, or a write operation failed.
        /// </summary>
        public event EventHandler WriteAfiCompletedEvent;

        /// <summary>
        /// Occurs when the AFI has been locked.
        /// </summary>
        public event EventHandler LockAfiEvent;

        /// <summary>
        /// Occurs when the AFI has been locked, or a locking operation failed.
        /// </summary>
        public event EventHandler LockAfiCompletedEvent;

		/// <summary>
		/// Occurs when an exception was thrown by an asynchronous method.
		/// </summary>
		public event EventHandler AsynchronousExceptionEvent;

        #endregion

        #region private_methods

		private void _AsyncUReaderMethod()
		{
			// If the worker cannot get _isBusy within 50 ms, it reports "Reader was busy" and
			// raises TagIdReadCompletedEvent without starting a scan.
			if (!Monitor.TryEnter(this._isBusy, 50))
			{
				this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
				return;
			}

			// Copied once the lock is held, and every INV in this run is built from these copies.
			// For example, with the flag set and AFI 0x1F the text before the checksum is "INV ss
			// AFI 1F ".
			byte localAfi = this._AFIvalue;
			bool localUseAfi = this._AFIFlag;

			try
			{
				if ((this._TagType != this._lastTagType) ||
					(!this._RF_Flag))
				{
					try
					{
						// A failed type switch ends the run. The return passes through finally,
						// which releases the lock and raises TagIdReadCompletedEvent.
						this._SetTagType(_TagType);
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string response;
				response = "";
				try
				{
					this._devicehandle.send("INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "") + _computeCRC("INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "")) + "\r");
				}
				catch (System.Exception exception)
				{
					this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				while (true)
				{
					try
					{
						response = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					// BRA is matched by prefix and checksum suffix rather than by exact text.
					if (response.StartsWith("BRA ") && response.EndsWith(_computeCRC("BRA ")))
					{
						break;
					}
					else if (response.StartsWith("IVF ") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
					{
						if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
						// This single inventory ends at the first IVF line or at BRA. It never
						// sends BRK and never reads _continueRead, so CancelContinuousTagIdRead
						// has no effect on it.
						break;
					}
					else if (response.Length > 9)
					{
						// Lines longer than 9 characters with a valid trailing checksum are taken
						// as tag IDs. A status word plus space and checksum, such as "TDT " with
						// its four digits, is 8 characters and stays below the length test.
						if (_computeCRC(response.Substring(0, response.Length - 4)) == response.Substring(response.Length - 4, 4))
						{
							// Length - 5 removes the space and the four checksum digits. For
							// example, "E004010012345678 1A2B" gives "E004010012345678".
							string tagId = response.Substring(0, response.Length - 5);
							// The tag gets the type now programmed into the reader, which is
							// _TagType after a successful switch.
							RfidTag tag = new RfidTag(_lastTagType);
							tag.TagId = tagId;
							tag.Afi = this._AFIvalue;
							lock (_TagQueue) _TagQueue.Enqueue(tag);
							if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
						}
					}
				}
			}
			catch (System.Exception exception)
			{
				this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				// Errors in this block are reported through the event instead of being thrown,
				// because an unhandled exception on a worker thread ends the process in .NET.
				if (!this._RF_Flag)
				{
					string result = "";
					try
					{
						this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
						result = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
					// If the send or read above failed, result is still empty. This second report
					// then overwrites the first in _AsynchronousException.
					if (result != "OK! 9356")
					{
						this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(this._isBusy);
				// This fires on every exit: success, error or BRA.
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

		private void _AsyncURReaderMethod()
		{
			if (!Monitor.TryEnter(this._isBusy, 50))
			{
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
				this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}

			byte localAfi = this._AFIvalue;
			bool localUseAfi = this._AFIFlag;
			try
			{
				// Set after the lock is taken, so a CancelContinuousTagIdRead call made before
				// this point is overwritten.
				this._continueRead = true;
				// localFirstBreakSent starts true and turns false once BRK has been sent. This is
				// the reverse of firstBreakSent in the block and AFI workers.
				bool localFirstBreakSent = true;

				if ((this._TagType != this._lastTagType) ||
					(!this._RF_Flag))
				{
					try
					{
						this._SetTagType(_TagType);
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string response, tagId;
				response = "";
				try
				{
					this._devicehandle.send("CNR INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "") + _computeCRC("CNR INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "")) + "\r");
				}
				catch (System.Exception exception)
				{
					this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				while (true)
				{
					try
					{
						response = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					// The cancel flag is checked only after a read returns. A cancel therefore
					// takes effect at the next reply line from the reader, or ends with the read's
					// exception.
					if (!this._continueRead)
					{
						if (localFirstBreakSent)
						{
							try
							{
								this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
								localFirstBreakSent = false;
								// The flag goes back to true and continue drops the line just
								// read, so a tag ID that arrived with it is not queued. After
								// this, _continueRead no longer matters, and the loop ends only on
								// BRA or an error.
								this._continueRead = true;
								continue;
							}
							catch (System.Exception exception)
							{
								this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
								if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
								return;
							}
						}
					}
					if (response.StartsWith("BRA ") && response.EndsWith(_computeCRC("BRA ")))
					{
						break;
					}
					else if (response.StartsWith("IVF ") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
					{
						// In the continuous scan an IVF line ends one round, not the run, so the
						// loop keeps reading after it.
						if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
					}
					else if (response.Length > 9)
					{
						if (_computeCRC(response.Substring(0, response.Length - 4)) == response.Substring(response.Length - 4, 4))
						{
							tagId = response.Substring(0, response.Length - 5);
							RfidTag tag = new RfidTag(_lastTagType);
							tag.TagId = tagId;
							tag.Afi = this._AFIvalue;
							lock (_TagQueue) this._TagQueue.Enqueue(tag);
							if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
						}
					}
				}
			}
			catch (System.Exception exception)
			{
				this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!this._RF_Flag)
				{
					string result = "";
					try
					{
						this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
						result = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (result != "OK! 9356")
					{
						this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(this._isBusy);
				// As in the other workers, this fires after the lock is released, so a handler can
				// start a new scan.
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

		private void _AsyncSCReaderMethod()
		{
			if (!Monitor.TryEnter(this._isBusy, 50))
			{
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
				this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}

			byte localAfi = this._AFIvalue;
			bool localUseAfi = this._AFIFlag;
			try
			{
				bool localFirstBreakSent = true;

				if ((this._TagType != this._lastTagType) ||
					(!this._RF_Flag))
				{
					try
					{
						this._SetTagType(_TagType);
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string response, tagId;
				response = "";
				try
				{
					// SSL follows the optional AFI part, and the checksum is taken over the same
					// text. The two string expressions must change together or the frame fails its
					// check.
					this._devicehandle.send("CNR INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "") + "SSL " + _computeCRC("CNR INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "") + "SSL ") + "\r");
				}
				catch (System.Exception exception)
				{
					this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				while (true)
				{
					try
					{
						response = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					if (!this._continueRead)
					{
						if (localFirstBreakSent)
						{
							try
							{
								this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
								localFirstBreakSent = false;
								this._continueRead = true;
								continue;
							}
							catch (System.Exception exception)
							{
								this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
								if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
								return;
							}
						}
					}
					if (response.StartsWith("BRA ") && response.EndsWith(_computeCRC("BRA ")))
					{
						break;
					}
					else if (response == "IVF 00 " + _computeCRC("IVF 00 "))
					{
						// Only the exact "IVF 00" line raises InventoryCompletedEvent here.
						if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
					}
					else if (response.Length > 9)
					{
						if (_computeCRC(response.Substring(0, response.Length - 4)) == response.Substring(response.Length - 4, 4))
						{
							tagId = response.Substring(0, response.Length - 5);
							RfidTag tag = new RfidTag(_lastTagType);
							tag.TagId = tagId;
							tag.Afi = this._AFIvalue;
							lock (_TagQueue) this._TagQueue.Enqueue(tag);
							if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
							// In this mode every accepted tag line is followed by
							// InventoryCompletedEvent as well as TagIdReadEvent.
							if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
						}
					}
				}
			}
			catch (System.Exception exception)
			{
				this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!this._RF_Flag)
				{
					string result = "";
					try
					{
						this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
						result = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (result != "OK! 9356")
					{
						this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(this._isBusy);
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

		private void _AsyncUCReaderMethod()
		{
			if (!Monitor.TryEnter(this._isBusy, 50))
			{
				this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
				return;
			}

			byte localAfi = this._AFIvalue;
			bool localUseAfi = this._AFIFlag;
			try
			{
				this._continueRead = true;

				// Holds the IDs found in the current inventory round. They reach _TagQueue only
				// after the round's IVF line, and only if each one passes the REQ 2202 step.
				Queue<RfidTag> tagQueue = new Queue<RfidTag>();		//For internal use only. Holds IDs of scanned tags
				string response, tagId, result;
				response = "";
                result = "";

				if ((_TagType != this._lastTagType) ||
					(!this._RF_Flag))
				{
					try
					{
						this._SetTagType(_TagType);
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}

				try
				{
					this._devicehandle.send("INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "") + _computeCRC("INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "")) + "\r");
				}
				catch (System.Exception exception)
				{
					this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				while (true)
				{
					try
					{
						response = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					// An IVF line with a valid checksum closes a round. The cancel flag is looked
					// at only in this branch, so a cancel waits until the running round finishes.
					if (response.StartsWith("IVF ") && _computeCRC(response.Substring(0, response.Length - 4)) == response.Substring(response.Length - 4, 4))
					{
						while (tagQueue.Count > 0)
						{
							RfidTag tag = tagQueue.Dequeue();
							try
							{
								// Each tag found in the round gets an addressed REQ 2202 with its
								// ID. The reader must answer with exactly TNR plus checksum before
								// the tag is published.
								this._devicehandle.send("REQ 2202" + tag._TagID + " CRC " + _computeCRC("REQ 2202" + tag._TagID +" CRC ") + "\r");
								result = this._devicehandle.read();
							}
							catch(System.Exception exception)
							{
								this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
								return;
							}
							// Any other answer ends the whole run through
							// AsynchronousExceptionEvent. Tags still in the local queue are then
							// dropped, and none of them reach _TagQueue.
							if (result != "TNR " + _computeCRC("TNR "))
							{
								this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
                                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
								return;
							}
							// Only tags that passed the REQ 2202 step reach _TagQueue.
							// TagIdReadEvent fires once per tag, in the order they were found.
							lock (_TagQueue) this._TagQueue.Enqueue(tag);
							if (TagIdReadEvent != null) TagIdReadEvent(this, new EventArgs());
						}
						// Cancel is honoured here, after the round's tags have been published, so
						// no confirmed tag is lost by cancelling.
						if (!_continueRead)
						{
							break;
						}
						try
						{
							// The next round uses the same AFI copy as the first.
							// InventoryCompletedEvent fires after the new INV has been sent, not
							// before it.
							this._devicehandle.send("INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "") + _computeCRC("INV ss " + (localUseAfi ? ("AFI " + localAfi.ToString("X2") + " ") : "")) + "\r");
						}
						catch (System.Exception exception)
						{
							this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                            if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						if (InventoryCompletedEvent != null) InventoryCompletedEvent(this, new EventArgs());
					}
					else if (response.Length > 9)
					{
						if (_computeCRC(response.Substring(0, response.Length - 4)) == response.Substring(response.Length - 4, 4))
						{
							tagId = response.Substring(0, response.Length - 5);
							RfidTag tag = new RfidTag(_lastTagType);
							tag.TagId = tagId;
							tag.Afi = this._AFIvalue;
							// Not published yet. If a read fails before the round's IVF line
							// arrives, the IDs gathered in this round are lost.
							tagQueue.Enqueue(tag);
						}
					}
				}
			}
			catch (System.Exception exception)
			{
				this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!this._RF_Flag)
				{
					string result = "";
					try
					{
						this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
						result = this._devicehandle.read();
					}
					catch (System.Exception exception)
					{
						this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (result != "OK! 9356")
					{
						this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
						if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(this._isBusy);
				if (TagIdReadCompletedEvent != null) TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

        internal void _AsyncLockBlockMethod()
        {
            if (!Monitor.TryEnter(this._isBusy, 50))
            {
                if (this.BlockLockCompletedEvent != null) this.BlockLockCompletedEvent(this, new EventArgs());
                this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            // firstBreakSent stays false until BRK has gone out once. Together with
            // _continueLockBlock it decides whether the inner loop keeps reading.
            bool firstBreakSent = false;
            // The flag is set after the lock is taken. A CancelContinuousLockTagBlock call made
            // between the start call and this line is overwritten, and the run proceeds.
            this._continueLockBlock = true;
            int block = this._lockBlock;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
                try
                {
                    // With the CNR prefix the reader keeps sending reply lines until it gets BRK.
                    // The loop below relies on that: it never sends the request again, it only
                    // reads.
                    this._devicehandle.send("CNR REQ 0222" + block.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0222" + block.ToString("X2") + " CRC ") + "\r");
                }
                catch (System.Exception exception)
                {
                    this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    return;
                }
                string response = "";
                for (; ; )
                {
                    // The inner loop keeps reading while the run is not cancelled, and also once
                    // BRK has been sent. A cancel therefore ends it only once: BRK goes out, and
                    // from then on the loop reads until the reader answers BRA, its only normal
                    // exit.
                    do
                    {
                        try
                        {
                            response = this._devicehandle.read();
                        }
                        catch (System.Exception exception)
                        {
                            this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                            if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                            return;
                        }
                        // BRA ends the whole run. Returning here still runs the finally block, so
                        // the RF-off step, the lock release and BlockLockCompletedEvent all
                        // happen.
                        if (response == "BRA " + _computeCRC("BRA "))
                            return;
                        else if (response.StartsWith("00") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            // Each line that starts with "00" and carries a valid checksum counts
                            // as one locked block. Any other line is skipped without an error.
                            if (BlockLockedEvent != null) BlockLockedEvent(this, new EventArgs());
                        }
                    } while (this._continueLockBlock || firstBreakSent);
                    // Reached only when a cancel was seen before any BRK was sent.
                    try
                    {
                        this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
                        this._continueLockBlock = true;
                        // From here on the do-while condition is true regardless of
                        // _continueLockBlock. A second cancel therefore cannot send another BRK,
                        // and the loop reads until BRA or a read error.
                        firstBreakSent = true;
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
            }
            catch (System.Exception exception)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                    if (result != "OK! 9356")
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.BlockLockCompletedEvent != null) this.BlockLockCompletedEvent(this, new EventArgs());
            }
        }

        internal void _AsyncReadBlockMethod()
        {
            if (!Monitor.TryEnter(this._isBusy, 50))
            {
                if (this.ReadBlockCompletedEvent != null) this.ReadBlockCompletedEvent(this, new EventArgs());
                this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            // firstBreakSent stays false until BRK has been sent once, as in the lock worker.
            bool firstBreakSent = false;
            this._continueReadData = true;
            int block = this._readBlock;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
                try
                {
                    // Continuous read of the single block copied into block. The worker never
                    // moves on to another block number.
                    this._devicehandle.send("CNR REQ 0220" + block.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0220" + block.ToString("X2") + " CRC ") + "\r");
                }
                catch (System.Exception exception)
                {
                    this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    return;
                }
                byte bufferByte;
                // Each reply is decoded into this buffer from index 0, so each queued entry holds
                // one reply's data.
                byte[] buffer = new byte[16];
                string response = "";
                for (; ; )
                {
                    do
                    {
                        try
                        {
                            response = this._devicehandle.read();
                        }
                        catch (System.Exception exception)
                        {
                            this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                            if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                            return;
                        }
                        if (response == "BRA " + _computeCRC("BRA "))
                            return;
                        else if (response.StartsWith("00") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            for (int i = 0; i < ((response.Length - 11) / 2); i++)
                            {
                                bufferByte = (byte)(Byte.Parse(response.Substring(2 + (i * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16 + Byte.Parse(response.Substring(3 + (i * 2), 1), System.Globalization.NumberStyles.HexNumber));
                                buffer[i] = bufferByte;
                            }
                            // One _BlockQueue entry and one ReadBlockEvent per accepted reply
                            // line; the entry's length is the decoded byte count.
                            lock (_BlockQueue) this._BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(buffer).Substring(0, (response.Length - 11) / 2));
                            if (ReadBlockEvent != null) ReadBlockEvent(this, new EventArgs());
                        }
                    } while (this._continueReadData || firstBreakSent);
                    try
                    {
                        this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
                        firstBreakSent = true;
                        this._continueReadData = true;
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
            }
            catch (System.Exception exception)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                    if (result != "OK! 9356")
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.ReadBlockCompletedEvent != null) this.ReadBlockCompletedEvent(this, new EventArgs());
            }
        }

        internal void _AsyncWriteBlockMethod()
        {
            if (!Monitor.TryEnter(this._isBusy, 50))
            {
                if (this.WriteBlockCompletedEvent != null) this.WriteBlockCompletedEvent(this, new EventArgs());
                this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            // firstBreakSent stays false until BRK has been sent once, as in the lock worker.
            bool firstBreakSent = false;
            this._continueWriteData = true;
            int block = this._writeBlock;
            // Block and data are copied once the lock is held, and this run sends only these
            // copies.
            string _localWriteData = this._writeData;
            // Each UTF-8 byte becomes two hex digits, so "AB  " is sent as "41422020".
            byte[] localBWriteData = System.Text.Encoding.UTF8.GetBytes(_localWriteData);
            StringBuilder localSbWriteData = new StringBuilder();
            for (int i = 0; i < localBWriteData.Length; i++)
            {
                localSbWriteData.Append(localBWriteData[i].ToString("X2"));
            }
            try
            {
                if ((this._TagType != this._lastTagType) || (!this._RF_Flag))
                {
                    try
                    {
                        this._SetTagType(_TagType);
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
                try
                {
                    // The data hex follows the block number directly, with no separator, inside
                    // the checksummed text.
                    this._devicehandle.send("CNR REQ 0221" + block.ToString("X2") + localSbWriteData + " CRC " + _computeCRC("CNR REQ 0221" + block.ToString("X2") + localSbWriteData + " CRC ") + "\r");
                }
                catch (System.Exception exception)
                {
                    this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    return;
                }
                string response = "";
                for (; ; )
                {
                    do
                    {
                        try
                        {
                            response = this._devicehandle.read();
                        }
                        catch (System.Exception exception)
                        {
                            this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                            if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                            return;
                        }
                        if (response == "BRA " + _computeCRC("BRA "))
                            return;
                        else if (response.StartsWith("00") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            // Each accepted "00" line counts as one written block. Lines that fail
                            // the checksum are skipped silently.
                            if (WriteBlockEvent != null) WriteBlockEvent(this, new EventArgs());
                        }
                    } while (_continueWriteData || firstBreakSent);
                    try
                    {
                        this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
                        firstBreakSent = true;
                        this._continueWriteData = true;
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
            }
            catch (System.Exception exception)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                    if (result != "OK! 9356")
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.WriteBlockCompletedEvent != null) this.WriteBlockCompletedEvent(this, new EventArgs());
            }
        }

        internal void _AsyncWriteAFIMethod()
        {
            if (!Monitor.TryEnter(this._isBusy, 50))
            {
                if (this.WriteAfiCompletedEvent != null) this.WriteAfiCompletedEvent(this, new EventArgs());
                this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            bool firstBreakSent = false;
            this._continueWriteAFI = true;
            // Copied once the lock is held. A later WriteAfiContinuously call cannot change a
            // running write.
            byte afi = this._AsyncAFI;
            try
            {
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
                try
                {
                    // The AFI is sent as two hex digits, so afi 7 gives "07", inside the
                    // checksummed text.
                    this._devicehandle.send("CNR REQ 0227" + afi.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0227" + afi.ToString("X2") + " CRC ") + "\r");
                }
                catch (System.Exception exception)
                {
                    this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    return;
                }
                string response = "";
                for (; ; )
                {
                    do
                    {
                        try
                        {
                            response = this._devicehandle.read();
                        }
                        catch (System.Exception exception)
                        {
                            this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                            if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                            return;
                        }
                        if (response == "BRA " + _computeCRC("BRA "))
                            return;
                        else if (response.Length > 4 && response.StartsWith("00") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            if (WriteAfiEvent != null) WriteAfiEvent(this, new EventArgs());
                        }
                    } while (this._continueWriteAFI || firstBreakSent);
                    try
                    {
                        this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
                        this._continueWriteAFI = true;
                        firstBreakSent = true;
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
            }
            catch (System.Exception exception)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                    if (result != "OK! 9356")
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.WriteAfiCompletedEvent != null) this.WriteAfiCompletedEvent(this, new EventArgs());
            }
        }

        internal void _AsyncLockAFIMethod()
        {
            if (!Monitor.TryEnter(this._isBusy, 50))
            {
                if (this.LockAfiCompletedEvent != null) this.LockAfiCompletedEvent(this, new EventArgs());
                this._AsynchronousException = new System.Exception("Reader was busy");
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            try
            {
                bool firstBreakSent = false;
                this._continueLockAFI = true;
                if (!this._RF_Flag)
                {
                    try
                    {
                        this._SetTagType(_lastTagType);
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
                try
                {
                    // Untagged continuous lock. No tag ID or AFI is sent, only the command code.
                    this._devicehandle.send("CNR REQ 0228" + " CRC " + _computeCRC("CNR REQ 0228" + " CRC ") + "\r");
                }
                catch (System.Exception exception)
                {
                    this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                    if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    return;
                }
                string response = "";
                for (; ; )
                {
                    do
                    {
                        try
                        {
                            response = this._devicehandle.read();
                        }
                        catch (System.Exception exception)
                        {
                            this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                            if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                            return;
                        }
                        if (response == "BRA " + _computeCRC("BRA "))
                            return;
                        else if (response.Length > 4 && response.StartsWith("00") && response.Substring(response.Length - 4, 4) == _computeCRC(response.Substring(0, response.Length - 4)))
                        {
                            // Each accepted "00" line counts as one locked AFI.
                            if (LockAfiEvent != null) LockAfiEvent(this, new EventArgs());
                        }
                    } while (this._continueLockAFI || firstBreakSent);
                    try
                    {
                        this._devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
                        firstBreakSent = true;
                        this._continueLockAFI = true;
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                        return;
                    }
                }
            }
            catch (System.Exception exception)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                return;
            }
            finally
            {
                if (!this._RF_Flag)
                {
                    string result = "";
                    try
                    {
                        this._devicehandle.send("WRR 00000000000000000000000000 0490\r");
                        result = this._devicehandle.read();
                    }
                    catch (System.Exception exception)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", exception);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                    if (result != "OK! 9356")
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + result);
                        if (this.AsynchronousExceptionEvent != null) this.AsynchronousExceptionEvent(this, new EventArgs());
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.LockAfiCompletedEvent != null) this.LockAfiCompletedEvent(this, new EventArgs());
            }
        }

        internal void _SetTagType(TagType tagType)
        {
            // Programs the reader with a fixed sequence of MOD, WRR and three STT commands. Each
            // step must answer "OK! 9356", or the sequence stops at that step with the reader
            // partly reprogrammed.
            try
            {
                string response;
                switch (tagType)
                {
                    case TagType.ISO15693ASK10:
                        this._devicehandle.send("MOD 156 2394\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("WRR 67010009BFEFFBFE7BDF1F7F3F " + _computeCRC("WRR 67010009BFEFFBFE7BDF1F7F3F ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("STT T1 3300 " + _computeCRC("STT T1 3300 ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("STT T2 330 " + _computeCRC("STT T2 330 ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("STT TW 10000 " + _computeCRC("STT TW 10000 ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        break;
                    case TagType.ISO15693ASK100:
                        this._devicehandle.send("MOD 156 2394\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("WRR 47010009BFEFFBFE7BDF1F7F3F 1036\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("STT T1 400 " + _computeCRC("STT T1 400 ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("STT T2 0 " + _computeCRC("STT T2 0 ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        this._devicehandle.send("STT TW 10000 " + _computeCRC("STT TW 10000 ") + "\r");
                        response = this._devicehandle.read();
                        if (response != "OK! 9356")
                            throw new System.InvalidOperationException("Setting tag type failed!");
                        break;
                    default:
                        // Any other type, generic ISO15693 included, throws
                        // ArgumentOutOfRangeException. That exception is not caught below and
                        // leaves _lastTagType unchanged.
                        throw new System.ArgumentOutOfRangeException("tagType","Unsupported tag type encountered!");
                }
            }
            catch (ObjectDisposedException exception)
            {
                // A disposed connection is reported as InvalidOperationException, the same type
                // callers already catch for failed steps.
                throw new System.InvalidOperationException("Reader communication connection seems to have been disposed!", exception);
            }
            catch (System.InvalidOperationException exception)
            {
                // Step failures arrive here and are wrapped once more, so the message appears
                // twice in the chain.
                throw new System.InvalidOperationException("Setting tag type failed!", exception);
            }
            catch (System.TimeoutException exception)
            {
                throw new System.TimeoutException("Setting tag type timed out!", exception);
            }
            // Updated only after every step succeeded. After a failure _lastTagType keeps its old
            // value, and the next operation reprograms again.
            this._lastTagType = tagType;
        }

        internal static int _computeBlockSize(RfidTag tag)
        {
            // Tag IDs starting with E00801 or E00803 use 8-byte blocks; every other ID uses 4.
            if (tag.TagId.StartsWith("E00801") || tag.TagId.StartsWith("E00803"))
                return (8);
            else
                return (4);
        }

        /// <summary>
        /// CRC algorithm for 0x8408 as needed by DeskID
        /// </summary>
        internal static string _computeCRC(string _tocompute)
        {
            if (_tocompute == null)
                throw new System.ArgumentNullException("_tocompute", "The string passed to the CRC computation function was null");
            string checksum;
            // The sum runs over UTF-8 bytes, so a non-ASCII character adds two or more bytes to
            // it. Sender and reader must agree on this encoding for the check to match.
            byte[] _tocomputebytes = System.Text.Encoding.UTF8.GetBytes(_tocompute);

            // Reflected CRC-16 over the UTF-8 bytes. It starts at 0xFFFF and XORs each byte into
            // the low end. Then, for eight rounds, it shifts right and XORs 0x8408 whenever the
            // bit shifted out was 1. 0x8408 is the bit-reversed form of the 0x1021 polynomial, and
            // there is no final inversion.
            ushort w = 0xFFFF;
            for (int i = 0; i < _tocomputebytes.Length; i++)
            {
                w ^= _tocomputebytes[i];
                for (int j = 0; j < 8; j++)
                {
                    if ((w & 1) == 0)
                        w >>= 1;
                    else
                        w = (ushort)((w >> 1) ^ 0x8408);
                }
            }

            // X4 always yields exactly four uppercase hex digits, padded with zeros, so 0x0A3F
            // becomes "0A3F". Every frame in this class ends in a space plus these four
            // characters. That fixed width is why replies are trimmed with Length - 5 and checked
            // with Length - 4.
            checksum = w.ToString("X4");

            return (checksum);
        }
        
        #endregion
    }
}
