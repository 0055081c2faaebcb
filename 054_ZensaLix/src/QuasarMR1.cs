using System;
using System.Text;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;

namespace ZensaLix
{

//########################################
//Important for interchangeability of the classes for different readers
//#################################

/// <summary>
/// Main class for accessing and using QuasarMR1 reader
/// </summary>
public class QuasarMR1 : IDisposable, IRfidReader
{
    //#############################
    // members
    //###############################

    internal string _Serialnumber;
    private bool isDisposed;
    /// <summary>
    /// Written by CancelContinuousTagIdRead and read by the worker loops. The workers set it to
    /// true when they start.
    /// </summary>
    private bool _continueRead;
    /// <summary>
    /// These fields hand the parameters from a start method to its worker thread. The worker copies
    /// them when it starts.
    /// </summary>
    private bool _AFIFlag;
    private byte _AFI_Async;
    /// <summary>
    /// Starts as a placeholder, so AsyncronousException() never returns null.
    /// </summary>
    private System.Exception _AsynchronousException = new System.Exception("No exception has occurred");
    /// <summary>
    /// Filled by the read methods and by worker threads, and emptied only by FetchNextTag and
    /// EmptyTagQueue. It grows until fetched.
    /// </summary>
    private System.Collections.Generic.Queue<RfidTag> _TagQueue = new Queue<RfidTag>();
    private System.Collections.Generic.Queue<string> _BlockQueue = new Queue<string>();
    private Thread _AsyncRead;
    private TagType _TagType = TagType.ISO15693;
    // Communication interface
    private ICommunicationInterface _devicehandle;

    // Device status
    private bool _RF_Flag = true;
    /// <summary>
    /// Serializes all reader traffic. Command methods take it with a 100 ms TryEnter and throw
    /// instead of waiting longer. Worker threads hold it for their whole run, so other threads'
    /// commands fail while a continuous read runs.
    /// </summary>
    private object _isBusy = new object();
    /// <summary>
    /// Holds the byte last sent with the "420801" command. AntennaSelected stores the code it
    /// sent (antenna - 1) here, and SetOutputPinHigh sets or clears pin bits in this same byte.
    /// </summary>
    private Byte _currentAntenna = 1;
    internal DeviceInfos DeviceInfo;

    /// <summary>
    /// Connect to the Reader over tcp/ip
    /// </summary>
    /// <param name="ipAddress">the IP-address of the beagle board</param>
    /// <param name="tcpPort">the port to connect to on the beagle board</param>
    public QuasarMR1(string ipAddress, int tcpPort)
    {
        // TCP ports range from 1 to 65535.
        if (tcpPort > System.UInt16.MaxValue || tcpPort < 1) throw new System.ArgumentOutOfRangeException("tcpPort", "tcpPort has to be between 1 and 65535!");
        try
        {
            DeviceInfo = new DeviceInfos(ReaderType.QuasarMR1, InterfaceType.Ethernet);
            DeviceInfo.IPAddress = ipAddress;
            DeviceInfo.TCPPort = tcpPort;
            _devicehandle = new Ethernet2Device(ipAddress, tcpPort);
            _devicehandle.setnewline("\r\n");
            // The same initialisation command is sent twice. The first reply is read and
            // discarded, and only the second must start with "42". Timeouts are retried without
            // limit, so a reader that never answers blocks the constructor.
            _devicehandle.send("\r28420701F0" + _computeCRC("28420701F0") + "\r");
            string answer = "";
            bool success = false;
            while (!success) { try { answer = _devicehandle.read(); success = true; } catch (TimeoutException) { /* Ignore */ } };
            _devicehandle.send("\r28420701F0" + _computeCRC("28420701F0") + "\r");
            success = false;
            while (!success) { try { answer = _devicehandle.read(); success = true; } catch (TimeoutException) { /* Ignore */ } };

            if (!answer.StartsWith("42"))
            {
                _devicehandle.CloseConnection();
                throw new System.InvalidOperationException("Could not initialize Reader!");
            }

            try { _devicehandle.send("\r20210001" + _computeCRC("20210001") + "\r"); }
            catch (System.Exception e) { _devicehandle.CloseConnection(); throw new System.InvalidOperationException("Could not create reader object", e); }

            success = false;
            while (!success)
            {
                try { answer = _devicehandle.read(); success = true; }
                catch (TimeoutException) { /* Ignore */ }
                catch (System.Exception e) { _devicehandle.CloseConnection(); throw new System.InvalidOperationException("Could not create reader object", e); }
            }
            // The serial number reply is "21", the serial and a 4-digit CRC, and the checksum is
            // not checked. Any other reply leaves the serial number empty instead of failing.
            if (!answer.StartsWith("21"))
            {
                _Serialnumber = "";
            }
            else
            {
                // Drops "21" and the CRC. A 14-character reply yields an 8-character serial
                // number.
                _Serialnumber = answer.Substring(2, answer.Length - 6);
            }
            for (int io = 0; io < 4; io++)
            {
                // Clearing pin 1 clears bit 0, so after this loop _currentAntenna is 0 and every
                // command sent "00", the code of antenna 1.
                SetOutputPinHigh(io + 1, false);
            }
            _currentAntenna = 0;
        }
        catch (System.Exception e)
        {
            if (_devicehandle != null) _devicehandle.CloseConnection();
            // Every failure above ends here, including the InvalidOperationExceptions thrown
            // earlier. The connection is closed and the exception is wrapped again.
            throw new System.InvalidOperationException("Creating reader object failed", e);
        }
    }

    /// <summary>
    /// Create a handle for a QuasarMR1 reader.
    /// This will attempt to make a Serial Connection to the Reader at the given COM port
    /// </summary>
    /// <param name="portName">the name of the COM port to connect to</param>
    public QuasarMR1(string portName)
    {
        try
        {
            DeviceInfo = new DeviceInfos(ReaderType.QuasarMR1, InterfaceType.RS232);
            // The serial link always uses 9600 baud.
            DeviceInfo.BaudRate = 9600;
            DeviceInfo.COMPort = portName;
            _devicehandle = new SerialDevice(DeviceInfo);
            _devicehandle.setnewline("\r\n");
            // Same handshake as the TCP constructor: the first reply is discarded, and a silent
            // reader blocks here.
            _devicehandle.send("\r28420701F0" + _computeCRC("28420701F0") + "\r");
            string answer = "";
            bool success = false;
            while (!success) { try { answer = _devicehandle.read(); success = true; } catch (TimeoutException) { /* Ignore */ } };
            _devicehandle.send("\r28420701F0" + _computeCRC("28420701F0") + "\r");
            success = false;
            while (!success) { try { answer = _devicehandle.read(); success = true; } catch (TimeoutException) { /* Ignore */ } };

            if (!answer.StartsWith("42"))
            {
                _devicehandle.CloseConnection();
                throw new System.InvalidOperationException("Could not initialize Reader!");
            }

            try { _devicehandle.send("\r20210001" + _computeCRC("20210001") + "\r"); }
            catch (System.Exception e) { _devicehandle.CloseConnection(); throw new System.InvalidOperationException("Could not create reader object", e); }

            success = false;
            while (!success)
            {
                try { answer = _devicehandle.read(); success = true; }
                catch (TimeoutException) { /* Ignore */ }
                catch (System.Exception e) { _devicehandle.CloseConnection(); throw new System.InvalidOperationException("Could not create reader object", e); }
            }
            if (!answer.StartsWith("21"))
            {
                _Serialnumber = "";
            }
            else
            {
                // Drops "21" and the CRC, as in the TCP constructor.
                _Serialnumber = answer.Substring(2, answer.Length - 6);
            }
            for (int io = 0; io < 4; io++)
            {
                SetOutputPinHigh(io + 1, false);
            }
            _currentAntenna = 0;
        }
        catch (System.Exception e)
        {
            if (_devicehandle != null) _devicehandle.CloseConnection();
            throw new System.InvalidOperationException("Could not set up reader object", e);
        }
    }

    ~QuasarMR1()
    {
        this.Dispose(false);
    }


    /// <summary>
    /// Enables or Disables console-output for sent and received data for debugging reasons
    /// </summary>
    /// <param name="enabled">Enables debug console output if <i>TRUE</i>, disables if <i>FALSE</i></param>
    public void Debug(bool enabled)
    {
        _devicehandle.Debug(enabled);
    }

    /// <summary>
    /// Returns the last exception that was encountered by an asynchronous process or any RFID-acces
    /// </summary>
    /// <returns>The <i>AsynchronousException</i></returns>
    public Exception AsyncronousException()
    {
        return this._AsynchronousException;
    }

    /// <summary>
    /// Returns the reader's serial number.
    /// </summary>
    /// <returns>The serial number as string</returns>
    public string ReaderSerialNumber()
    {
        return this._Serialnumber;
    }

    /// <summary>
    /// Direct communication with reader. Sends the string already passed.
    /// </summary>
    /// <param name="toSend">the string to send to reader (data)</param>
    public void ReaderDirectSend(string toSend)
    {
        if (toSend == null) throw new System.ArgumentNullException("toSend", "No string passed to ReaderDirectSend()");
        try
        {
            // toSend must be an even-length hex payload without framing, because the checksum is
            // computed over it. Unlike the other commands, no leading "\r" is added.
            this._devicehandle.send(toSend + _computeCRC(toSend) + "\r");
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Sending data to reader failed", e);
        }
    }

    /// <summary>
    /// Waits (synchronous) for the reader to send data.
    /// </summary>
    /// <returns>The string containing the answer</returns>
    public string ReaderDirectRead()
    {
        try
        {
            string toReturn = this._devicehandle.read();
            // The last four characters are dropped without being checked. A reply shorter than
            // four characters throws and is wrapped again. Timeouts are not retried here and reach
            // the caller as TimeoutException.
            return toReturn.Substring(0, toReturn.Length - 4); //Cleave off the CRC
        }
        catch (TimeoutException e)
        {
            throw new TimeoutException("A reading timeout occurred", e);
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Reading failed", e);
        }
    }

    /// <summary>
    /// Returns the state of the RF-field
    /// </summary>
    /// <returns>The state of the RF-field, <i>TRUE</i> if field is generated; <i>FALSE</i> otherwise</returns>
    public bool RFFieldEnabled()
    {
        return this._RF_Flag;
    }

    /// <summary>
    /// Turns the RF-field generation on or off.
    /// </summary>
    /// <param name="setting">True, if RF-field is to be generated; False, if RF-field is to be turned off</param>
    /// <returns>New state of the RF-field after setting</returns>
    public bool RFFieldEnabled(bool setting)
    {
        // Only stores the flag, and nothing is sent to the reader. It takes effect in later
        // commands and in the closing step of the worker threads.
        this._RF_Flag = setting;
        return this._RF_Flag;
    }

    /// <summary>
    /// Returns the busy state of the reader device.
    /// </summary>
    /// <returns>The state of busyness, <i>TRUE</i> if device is busy, <i>FALSE</i> otherwise</returns>
    public bool IsBusy()
    {
        // Blocks for up to 100 ms. Monitor is reentrant, so on a thread that already holds the
        // lock this returns false.
        if (Monitor.TryEnter(this._isBusy, 100))
        {
            try { return false; }
            finally { Monitor.Exit(this._isBusy); }
        }
        else { return true; }
    }

    /// <summary>
    /// Gets the last selected antenna
    /// </summary>
    /// <returns>Returns the number of the selected antenna</returns>
    public int AntennaSelected()
    {
        return this._currentAntenna + 1;
    }


    /// <summary>
    /// Selects a specific antenna
    /// </summary>
    /// <param name="setting">The number of the antenna to select. Should be between 1 and 16</param>
    /// <returns>The state after the selection</returns>
    public int AntennaSelected(int setting)
    {
        if (setting > 0x10 || setting < 0x1) { throw new System.ArgumentOutOfRangeException("setting", "Please choose an antenna between 1 and 16!"); }
        // Waits at most 100 ms for the port. While a worker thread holds the lock, this throws.
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Could not acquire communication port!"); }
        try
        {
            try
            {
                // The reader numbers antennas from 0, so antenna 1 is sent as "00" and antenna 16
                // as "0F". _currentAntenna keeps the byte sent.
                this._devicehandle.send("\r2" + (this._RF_Flag ? "8" : "0") + "420801" + (setting - 1).ToString("X2") + _computeCRC("2" + (this._RF_Flag ? "8" : "0") + "420801" + (setting - 1).ToString("X2")) + "\r");
            }
            catch (System.Exception e)
            {
                throw new System.InvalidOperationException("Sending command to reader failed", e);
            }
            string answer = "";
            bool success = false;
            while (!success)
            {
                try
                {
                    answer = this._devicehandle.read();
                    success = true;
                }
                catch (TimeoutException) { /* Ignore */ }
                catch (System.Exception e)
                {
                    throw new System.InvalidOperationException("Reading answer from reader failed", e);
                }
            }
            // Success is this exact reply string, checksum included. Any other reply throws, and
            // _currentAntenna keeps its old value.
            if (answer != "426116")
            {
                throw new System.InvalidOperationException("Setting antenna failed!");
            }
            this._currentAntenna = (byte)(setting - 1);
            return (int)this._currentAntenna + 1;
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }


    /// <summary>
    /// Sets the output pin on the reader of a specific antenna high or low.
    /// </summary>
    /// <param name="pinNo">The number of the antenna connected to the pin. This should be between 1 and 4</param>
    /// <param name="isHigh">Whether or not to set the pin to high.</param>
    public void SetOutputPinHigh(int pinNo, bool isHigh)
    {
        if (pinNo > 4 || pinNo < 1) { throw new System.ArgumentOutOfRangeException("pinNo", "The output pin number should be between 1 and 4"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Could not acquire communication port!"); }
        try
        {
            if (isHigh)
            {
                // C# binds "-" before "<<" and "<<" before "|", so this is (1 << (pinNo - 1)) |
                // _currentAntenna. Pin 3 with _currentAntenna 1 gives 0x04 | 0x01 = 0x05, sent as
                // "05" with the same command that AntennaSelected uses.
                this._devicehandle.send("\r2" + (this._RF_Flag ? "8" : "0") + "420801" + (1 << pinNo - 1 | this._currentAntenna).ToString("X2") + _computeCRC("2" + (this._RF_Flag ? "8" : "0") + "420801" + (1 << pinNo - 1 | this._currentAntenna).ToString("X2")) + "\r");
            }
            else
            {
                // Clears the pin bit. Pin 3 with a stored 0x05 gives ~0x04 & 0x05 = 0x01.
                this._devicehandle.send("\r2" + (this._RF_Flag ? "8" : "0") + "420801" + (~(1 << pinNo - 1) & this._currentAntenna).ToString("X2") + _computeCRC("2" + (this._RF_Flag ? "8" : "0") + "420801" + (~(1 << pinNo - 1) & this._currentAntenna).ToString("X2")) + "\r");
            }
            string answer = "";
            bool success = false;
            // Timeouts are retried with no limit. Any other read error leaves through the catch
            // below.
            while (!success)
            {
                try { answer = this._devicehandle.read(); success = true; }
                catch (TimeoutException) { /* Ignore */ }
            }
            if (answer != "426116")
            {
                throw new System.InvalidOperationException("Setting output pin failed!");
            }
            // The stored byte changes only after the reader answered "426116". A failed command
            // leaves it as it was.
            if (isHigh)
            {
                this._currentAntenna = (byte)(1 << (byte)(pinNo - 1) | this._currentAntenna);
            }
            else
            {
                this._currentAntenna = (byte)(~(1 << (byte)(pinNo - 1)) & this._currentAntenna);
            }
        }
        catch (System.Exception e)
        {
            // Every failure, including "Setting output pin failed!" above, is wrapped again here.
            // The specific message ends up in InnerException.
            throw new System.InvalidOperationException("Reader communication failed", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Reads the logic level of an input pin of the reader.
    /// </summary>
    /// <param name="pinNo">
    /// The pin number that is to be read. This should be between 1 and 4.
    /// </param>
    /// <returns><i>TRUE</i> if the pin is <i>HIGH<i>, <i>FALSE</i> if it's low</returns>
    public bool GetInputPinIsHigh(int pinNo)
    {
        if (pinNo > 4 || pinNo < 1) { throw new System.ArgumentOutOfRangeException("pinNo", "The input pin number should be between 1 and 4"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Could not acquire communication port!"); }
        try
        {
            this._devicehandle.send("\r2" + (this._RF_Flag ? "8" : "0") + "220801" + _computeCRC("2" + (this._RF_Flag ? "8" : "0") + "220801") + "\r");
            string answer = "";
            bool success = false;
            while (!success)
            {
                try
                {
                    answer = this._devicehandle.read();
                    success = true;
                }
                catch (TimeoutException) { /* Ignore */ };
            }
            // The reply must start with "22" and carry a matching checksum. Otherwise the
            // exception thrown here is wrapped again by the catch below.
            if (!answer.StartsWith("22") || !_checkCRC(answer))
            {
                throw new System.InvalidOperationException("Reading input pin failed!");
            }
            // The pin states are in the two hex digits at index 3 and 4, and pin n is bit n + 3.
            // Pin 1 tests 0x10 and pin 4 tests 0x80, so "A0" means pins 2 and 4 are high.
            return (System.Convert.ToByte(answer.Substring(3, 2), 16) & (1 << (pinNo + 3))) > 0 ? true : false;
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Reader communication failed", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Checks, wether or not an RFID-Tag type is supported by the attached reader.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> value to check.</param>
    /// <returns><i>TRUE</i> if the type is supported by the reader, otherwise <i>FALSE</i></returns>
    public bool TagTypeSupported(TagType tagType)
    {
        switch (tagType)
        {
            case TagType.Auto:
            case TagType.ISO14443A:
            case TagType.ISO15693:
            case TagType.ISO15693ASK100:
            case TagType.TagItHF: 
            case TagType.ICodeSL1:
            case TagType.PicoTag:
                {
                    return true;
                }
            default:
                {
                    return false;
                }
        }
    }

    /// <summary>
    /// Obsolote, use <code>Dispose()</code!
    /// </summary>
    public void Close()
    {
        // Same shutdown steps as Dispose(true), but isDisposed is not set.
        this.CancelContinuousTagIdRead();
        while (!Monitor.TryEnter(this._isBusy, 50)) { };
        this._devicehandle.CloseConnection();
    }

    /// <summary>
    /// Frees the communication port used by this reader. Will stop all continuous tag handling prior to closing the port.
    /// </summary>
    public void Dispose()
    {
        this.Dispose(true);
        GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool disposing)
    {
        if (!this.isDisposed)
        {
            if (disposing)
            {
                // Cancels first, then spins until the lock is free, so a running worker can send
                // its closing command before the connection closes. A worker started by
                // ReadUniqueTagIds does not test _continueRead, so this waits until its inventory
                // ends.
                this.CancelContinuousTagIdRead();
                while (!Monitor.TryEnter(this._isBusy, 50)) { };
                // The lock taken by the spin is kept. Other threads can no longer start commands.
                this._devicehandle.CloseConnection();
            }
        }
        // Set on the finalizer path as well, which closes nothing.
        this.isDisposed = true;
    }

    /// <summary>
    /// Locks a specific block on a tag, making it inumutable.
    /// </summary>
    /// <param name="block">The number of block to be locked.</param>
    /// <param name="tag">The tag on which the block shall be locked.</param>
    public void LockTagBlock(int block, RfidTag tag)
    {
        if (tag == null) { throw new System.ArgumentNullException("tag", "No tag was passed!"); }
        if (block < 0) { throw new System.ArgumentOutOfRangeException("block", "The number of the block to be locked cannot be negative"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            // The payload is the tag type code, the tag ID, the block number as two hex digits and
            // "01". The block number is not offset by _computeStartBlock.
            this._devicehandle.send("\r6" + (this._RF_Flag ? "C" : "4") + "44" + _computeTagType(tag.Type) + tag.TagId + (block.ToString("X2")) + "01" + _computeCRC("6" + (this._RF_Flag ? "C" : "4") + "44" + _computeTagType(tag.Type) + tag.TagId + (block.ToString("X2")) + "01") + "\r");
            string answer = "";
            bool success = false;
            while (!success)
            {
                try
                {
                    answer = this._devicehandle.read();
                    success = true;
                }
                catch (TimeoutException) { /* Ignore */ }
            }
            if (!answer.StartsWith("44") || !_checkCRC(answer))
            {
                throw new System.InvalidOperationException("Locking tag block failed");
            }
            else
            {
                // BlockLockedEvent fires only on success. BlockLockCompletedEvent below also fires
                // on failure, after the lock is released.
                if (BlockLockedEvent != null) { BlockLockedEvent(this, new EventArgs()); }
            }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Communication error with reader", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
            if (this.BlockLockCompletedEvent != null) { this.BlockLockCompletedEvent(this, new EventArgs()); }
        }
    }

    /// <summary>
    /// Not supported by this reader
    /// </summary>
    /// <param name="block">Not supported by this reader</param>
    public void LockTagBlock(int block)
    {
       throw new System.InvalidOperationException("This version of the Quasar does not support locking tag blocks without given tag");
    }

    /// <summary>
    /// Not supported by this reader
    /// </summary>
    /// <param name="block">Not supported by this reader</param>
    public void LockTagBlocksContinuously(int block)
    {
       throw new System.InvalidOperationException("This version of the Quasar does not support locking tag blocks without given tag");
    }

    /// <summary>
    /// Not supported by this reader
    /// </summary>
    public void CancelContinuousLockTagBlock()
    {
       // The completion event is raised before the exception is thrown.
       if (this.BlockLockCompletedEvent != null) { this.BlockLockCompletedEvent(this, new EventArgs()); }
       throw new System.InvalidOperationException("This version of the Quasar does not support locking tag blocks without given tag");
    }

    /// <summary>
    /// Waits for a single tag with either given type or autodiscovery and stores the received Tag ID in a queue to be fetched.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled. Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadSingleTagId(TagType tagType, byte afi)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
            try
            {
                // "3" is the first digit when an AFI byte is appended. The overload without an AFI
                // sends "2".
                this._devicehandle.send("\r3" + (this._RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType) + afi.ToString("X2") + _computeCRC("3" + (this._RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType) + afi.ToString("X2")) + "\r");
                string answer = "";
                bool success = false;
                while (!success)
                {
                    try
                    {
                        answer = this._devicehandle.read();
                        success = true;
                    }
                    catch (TimeoutException) { /* Ignore */ }
                }
                // A reply that is not a tag ID, or that fails the checksum, is not an error. Only
                // InventoryCompletedEvent fires and nothing is queued.
                if (answer.StartsWith("14") && _checkCRC(answer))
                {
                    string actualID;
                    if (tagType == TagType.Auto)
                    {
                        // The digit at index 3 uses the codes that _computeTagType sends (1, 2, 3,
                        // 4, 6), and "B" is also taken as ISO15693. An unknown digit throws here,
                        // while the worker threads keep the requested type instead.
                        switch (answer.Substring(3, 1))
                        {
                            case "1":
                            case "B":
                                {
                                    tagType = TagType.ISO15693;
                                    break;
                                }
                            case "2":
                                {
                                    tagType = TagType.ICodeSL1;
                                    break;
                                }
                            case "3":
                                {
                                    tagType = TagType.TagItHF;
                                    break;
                                }
                            case "4":
                                {
                                    tagType = TagType.ISO14443A;
                                    break;
                                }
                            case "6":
                                {
                                    tagType = TagType.PicoTag;
                                    break;
                                }
                            default:
                                {
                                    throw new System.InvalidOperationException("Unknown tag type encountered");
                                }
                        }
                        // Drops the "14", the two type digits and the 4-digit CRC. A 24-character
                        // reply yields a 16-character ID.
                        actualID = answer.Substring(4, answer.Length - 8);
                    }
                    else
                    {
                        // Drops "14" and the CRC. A 22-character reply yields a 16-character ID.
                        actualID = answer.Substring(2, answer.Length - 6);
                    }

                    RfidTag t = new RfidTag(tagType);
                    t.TagId = actualID;
                    t.Afi = afi;
                    // The tag is queued before the events fire, so a TagIdReadEvent handler can
                    // take it with FetchNextTag.
                    lock (this._TagQueue) { _TagQueue.Enqueue(t); }
                    if (this.TagIdReadEvent != null) { this.TagIdReadEvent(this, new EventArgs()); }
                    if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); }
                }
                else
                {
                    if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); };
                }
            }
            catch (System.Exception e)
            {
                throw new System.InvalidOperationException("Communication error with reader", e);
            }
            finally
            {
                Monitor.Exit(this._isBusy);
                // Fires after the lock is released, and also while an exception is on its way out.
                if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }
            }
    }

    /// <summary>
    /// Waits for a single tag with either given type or autodiscovery and stores the received Tag ID in a queue to be fetched. 
    /// This will ignore the Application Family Identifier (AFI) of the tag.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled. Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadSingleTagId(TagType tagType)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            bool success = false;
            string answer = "";
            this._devicehandle.send("\r2" + (this._RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType) + _computeCRC("2" + (this._RF_Flag ? "8" : "0") + "14" + _computeTagType(tagType)) + "\r");
            while (!success)
            {
                try
                {
                    answer = this._devicehandle.read();
                    success = true;
                }
                catch (TimeoutException) { /* Ignore */ }
            }
            if (answer.StartsWith("14") && _checkCRC(answer))
            {
                string actualID;
                if (tagType == TagType.Auto)
                {
                    // Same type-digit decoding as the AFI overload, and an unknown digit throws
                    // here too.
                    switch (answer.Substring(3, 1))
                    {
                        case "1":
                        case "B":
                            {
                                tagType = TagType.ISO15693;
                                break;
                            }
                        case "2":
                            {
                                tagType = TagType.ICodeSL1;
                                break;
                            }
                        case "3":
                            {
                                tagType = TagType.TagItHF;
                                break;
                            }
                         case "4":
                            {
                                tagType = TagType.ISO14443A;
                                break;
                            }
                       case "6":
                            {
                                tagType = TagType.PicoTag;
                                break;
                            }
                        default:
                            {
                                throw new System.InvalidOperationException("Unknown tag type encountered");
                            }
                    }
                    actualID = answer.Substring(4, answer.Length - 8);
                }
                else
                {
                    actualID = answer.Substring(2, answer.Length - 6);
                }

                RfidTag t = new RfidTag(tagType);
                t.TagId = actualID;
                lock (this._TagQueue) { _TagQueue.Enqueue(t); }
                if (this.TagIdReadEvent != null) { this.TagIdReadEvent(this, new EventArgs()); }
                if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); }
            }
            else
            {
                if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); };
            }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Communication error with reader", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
            if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }
        }
    }

    /// <summary>
    /// Waits for a multiple tags with given type and stores the received Tag IDs in a queue to be fetched. 
    /// The function will take quite a while to return, so blocking the current program thread is not advised. 
    /// It might return tags multiple times and also might miss a tag altogether. Please refer to the manufacturers
    /// guide for an understanding of the resulting behaviour. You can cancel the asynchronous worker thread that scans
    /// for the tag's I/O by calling the <i>CancelContinuousTagIdRead()</i> method on the reader object.<br/> 
    /// With this function, only tags with a certain AFI stored on them will be detected.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadTagIdsContinuously(TagType tagType, byte afi)
    {
        // Returns as soon as the worker thread has started. Tags arrive through _TagQueue and
        // TagIdReadEvent, and errors through AsynchronousExceptionEvent. The lock is held only
        // while the parameters are stored, and the worker must take it again.
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._continueRead = true;
            this._AFIFlag = true;
            this._AFI_Async = afi;
            // _AsyncRead is replaced on every call. A second start while a worker still holds the
            // lock gives a worker that reports "Reader was busy".
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncSCReaderMethod));
            // This is a background thread, so a running worker does not keep the process alive.
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits for a multiple tags with given type and stores the received Tag IDs in a queue to be fetched. 
    /// The function will take quite a while to return, so blocking the current program thread is not advised. 
    /// It might return tags multiple times and also might miss a tag altogether. Please refer to the manufacturers
    /// guide for an understanding of the resulting behaviour. You can cancel the asynchronous worker thread that scans
    /// for the tag's I/O by calling the <i>CancelContinuousTagIdRead()</i> method on the reader object.<br/> 
    /// With this function, the Application Family Identifier (AFI) of the tags to be detected will be ignored.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadTagIdsContinuously(TagType tagType)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._continueRead = true;
            this._AFIFlag = false;
            this._AFI_Async = 0x00;
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncSCReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits for a single tag with either given type or autodiscovery and stores the received Tag ID in a queue to be fetched. 
    /// The function will return only to have the same tag detected multiple times.<br/> 
    /// With this function, only tags with a certain AFI stored on them will be detected.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadUniqueTagIds(TagType tagType, byte afi)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._AFIFlag = true;
            this._AFI_Async = afi;
            // Same start pattern, but this worker runs a single inventory that a cancel does not
            // end.
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncUReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits for a single tag with either given type or autodiscovery and stores the received Tag ID in a queue to be fetched.
    /// The function will return only to have the same tag detected multiple times.<br/> 
    /// With this function, the Application Family Identifier (AFI) of the tags to be detected will be ignored.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadUniqueTagIds(TagType tagType)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._AFIFlag = false;
            this._AFI_Async = 0x00;
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncUReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits for a multiple tags with given type and stores the received Tag IDs in a queue to be fetched. 
    /// The function will take quite a while to return, so blocking the current program thread is not advised. 
    /// It might return tags multiple times and also might miss a tag altogether. Please refer to the manufacturers
    /// guide for an understanding of the resulting behaviour. Additionally, each tag gets returned only once. To achieve this, the function
    /// polls the tag again after it has been detected once. To keep interference at a minimum, the tag is polled only after not receiving a tag with the same Tag ID.
    /// You can cancel the asynchronous worker thread that scans for the tag's I/O by calling the <i>CancelContinuousTagIdRead()</i> method on the reader object.<br/> 
    /// With this function, only tags with a certain AFI stored on them will be detected.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadUniqueTagIdsRepeatedly(TagType tagType, byte afi)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._AFIFlag = true;
            this._AFI_Async = afi;
            // Same start pattern. This worker polls again after each inventory until it is
            // cancelled.
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncURReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits for a multiple tags with given type and stores the received Tag IDs in a queue to be fetched. 
    /// The function will take quite a while to return, so blocking the current program thread is not advised. 
    /// It might return tags multiple times and also might miss a tag altogether. Please refer to the manufacturers
    /// guide for an understanding of the resulting behaviour. Additionally, each tag gets returned only once. To achieve this, the function
    /// polls the tag again after it has been detected once. To keep interference at a minimum, the tag is polled only after not receiving a tag with the same Tag ID.
    /// You can cancel the asynchronous worker thread that scans for the tag's I/O by calling the <i>CancelContinuousTagIdRead()</i> method on the reader object.<br/> 
    /// With this function, the Application Family Identifier (AFI) of the tags to be detected will be ignored.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadUniqueTagIdsRepeatedly(TagType tagType)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._AFIFlag = false;
            this._AFI_Async = 0x00;
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncURReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits continuously for multiple tags with given type and stores the received Tag IDs in a queue to be fetched. 
    /// The function will return only to have the same tag detected multiple times. It will continue polling the tags as long as the
    /// Reader is close to at least one tag. Calling the <i>CancelContinuousTagIdRead()</i> will not stop the asynchronous worker thread immediately but rather
    /// after it has another tag's ID to return. Consequently it may take quite a long time before it terminates.
    /// It is advisable to ensure that the reader continues to look for tags. For ensuring this, use a loop similar to
    /// that presented in the wiki.<br/> 
    /// With this function, only tags with a certain AFI stored on them will be detected.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadUniqueTagIdsContinuously(TagType tagType, byte afi)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._AFIFlag = true;
            this._AFI_Async = afi;
            // Same start pattern, with the unique continuous mode bits.
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncUCReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Waits continuously for a multiple tags with given type and stores the received Tag IDs in a queue to be fetched. 
    /// The function will return only to have the same tag detected multiple times. It will continue polling the tags as long as the
    /// Reader is close to at least one tag. Calling the <i>CancelContinuousTagIdRead()</i> will not stop the asynchronous worker thread immediately but rather
    /// after it has another tag's ID to return. Consequently it may take quite a long time before it terminates.
    /// It is advisable to ensure that the reader continues to look for tags. For ensuring this, use a loop similar to
    /// that presented in the wiki.<br/> 
    /// With this function, the Application Family Identifier (AFI) of the tags to be detected will be ignored.
    /// </summary>
    /// <param name="tagType">The <i>TagType</i> of the tag to be polled.  Use <i>TagType.Auto</i> for automatic discovery of the tag's type.</param>
    public void ReadUniqueTagIdsContinuously(TagType tagType)
    {
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._TagType = tagType;
            this._AFIFlag = false;
            this._AFI_Async = 0x00;
            this._AsyncRead = new Thread(new ThreadStart(this._AsyncUCReaderMethod));
            this._AsyncRead.IsBackground = true;
            this._AsyncRead.Start();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Couldn't start asynchronous worker thread", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
        }
    }

    /// <summary>
    /// Cancels a continuous search for tags initiated by an asynchronous call to a <i>ReadTagIdContinuously()</i> method
    /// </summary>
    public void CancelContinuousTagIdRead()
    {
        this._continueRead = false;
    }

    /// <summary>
    /// Calls the tag to fetch the data blocks. The polled tag will always be polled with Application Family Identifier 
    /// set to zero.
    /// </summary>
    /// <param name="tag">The tag object for which to read the tagdata</param>
    /// <param name="startBlock">The block from which to start reading</param>
    /// <param name="numberBlocks">The number of blocks to read</param>
    public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks)
    {
        if (tag == null) { throw new System.ArgumentNullException("tag", "No tag was passed!"); }
        if (startBlock < 0) { throw new System.ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)"); }
        if (numberBlocks < 1) { throw new System.ArgumentOutOfRangeException("numberBlocks", "The numberBlocks parameter has to be one or greater"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            // startBlock is sent as given, without the _computeStartBlock offset. "X2" pads to at
            // least two digits, and numbers above 255 give three digits, which changes the frame
            // length.
            this._devicehandle.send("\r6" + (this._RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2") + _computeCRC("6" + (this._RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2")) + "\r");
            string answer = "";
            bool success = false;
            while (!success)
            {
                try
                {
                    answer = this._devicehandle.read();
                    success = true;
                }
                catch (TimeoutException) { /* Ignore */ };
            }
            if (answer.StartsWith("24") && _checkCRC(answer))
            {
                byte[] toAdd = new byte[numberBlocks * _computeBlockSize(tag)];
                for (int i = 0; i < numberBlocks * _computeBlockSize(tag); i++)
                {
                    // Byte i comes from the characters at 2 + 2i and 3 + 2i, after the "24"
                    // prefix. Two 4-byte blocks use the 16 digits at index 2 to 17. The count
                    // follows the tag's block size, not the reply length.
                    byte toConvert = (byte)(((byte.Parse(answer.Substring(2 + (i * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + byte.Parse(answer.Substring(2 + (i * 2) + 1, 1), System.Globalization.NumberStyles.HexNumber)));
                    toAdd[i] = toConvert;
                }
                // Only the last byte is checked, and a value above 127 becomes 0 before decoding.
                // For a type that _computeBlockSize does not list, toAdd is empty and this index
                // throws, which is reported as a communication error.
                if (toAdd[toAdd.Length - 1] > 127) { toAdd[toAdd.Length - 1] = 0x00; };
                // Invalid UTF-8 sequences decode to U+FFFD. All requested blocks together give one
                // queue entry.
                this._BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(toAdd));
                if (this.ReadBlockEvent != null) { this.ReadBlockEvent(this, new EventArgs()); }
            }
            else
            {
                throw new System.InvalidOperationException("Block read unsuccessful!");
            }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Communication error with reader", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
            if (this.ReadBlockCompletedEvent != null) { this.ReadBlockCompletedEvent(this, new EventArgs()); }
        }
    }

    /// <summary>
    /// Calls the tag to fetch the data blocks. The polled tag will always be polled with Application Family Identifier 
    /// set to zero.
    /// </summary>
    /// <param name="tag">The tag object for which to read the tagdata</param>
    /// <param name="startBlock">The block from which to start reading</param>
    /// <param name="numberBlocks">The number of blocks to read</param>
    /// <param name="readBuffer">Buffer in which to store the raw data of the blocks. Must be big enough to hold numberBlocks of raw data.</param>
    public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks, byte[] readBuffer)
    {
        if (tag == null) { throw new System.ArgumentNullException("tag", "No tag was passed!"); }
        if (readBuffer == null) { throw new System.ArgumentNullException("readBuffer", "No readBuffer was passed!"); }
        if (startBlock < 0) { throw new System.ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)"); }
        if (numberBlocks < 1) { throw new System.ArgumentOutOfRangeException("numberBlocks", "The numberBlocks parameter has to be one or greater"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            this._devicehandle.send("\r6" + (this._RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2") + _computeCRC("6" + (this._RF_Flag ? "8" : "0") + "24" + _computeTagType(tag.Type) + tag.TagId + startBlock.ToString("X2") + numberBlocks.ToString("X2")) + "\r");
            string answer = "";
            bool success = false;
            while (!success)
            {
                try
                {
                    answer = this._devicehandle.read();
                    success = true;
                }
                catch (TimeoutException) { /* Ignore */ };
            }
            if (answer.StartsWith("24") && _checkCRC(answer))
            {
                // readBuffer is not size-checked. It must hold numberBlocks times the block size
                // in bytes, or the index throws and is reported as a communication error. This
                // overload queues nothing and does not raise ReadBlockEvent.
                for (int i = 0; i < numberBlocks * _computeBlockSize(tag); i++)
                {
                    byte toConvert = (byte)(((byte.Parse(answer.Substring(2 + (i * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + byte.Parse(answer.Substring(2 + (i * 2) + 1, 1), System.Globalization.NumberStyles.HexNumber)));
                    readBuffer[i] = toConvert;
                }
            }
            else
            {
                throw new System.InvalidOperationException("Block read unsuccessful!");
            }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Communication error with reader", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
            if (this.ReadBlockCompletedEvent != null) { this.ReadBlockCompletedEvent(this, new EventArgs()); }
        }
    }


    /// <summary>
    /// Not supported by this reader
    /// </summary>
    /// <param name="startBlock">Not supported by this reader</param>
    /// <param name="numberBlocks">Not supported by this reader</param>
    public void ReadDataFromTag(int startBlock, int numberBlocks)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
    }

    /// <summary>
    /// Not supported by this reader
    /// </summary>
    /// <param name="startBlock">Not supported by this reader</param>
    /// <param name="numberBlocks">Not supported by this reader</param>
    /// <param name="readBuffer">Not supported by this reader</param>
    public void ReadDataFromTag(int startBlock, int numberBlocks, byte[] readBuffer)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
    }

    /// <summary>
    /// Not supported by this reader
    /// </summary>
    /// <param name="startBlock">Not supported by this reader</param>
    public void ReadDataFromTagsContinuously(int startBlock)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
    }

    /// <summary>
    /// Not supported by this reader
    /// </summary>
    public void CancelContinuousReadData()
    {
        if (this.ReadBlockCompletedEvent != null) { this.ReadBlockCompletedEvent(this, new EventArgs()); }
        throw new System.InvalidOperationException("This version of the Quasar does not support reading tag blocks without given tag");
    }

    /// <summary>
    /// Fetches the first unhandled BlockString from the BlockQueue and removes it from the queue
    /// </summary>
    /// <returns>The first unhandled part of the data</returns>
    public string FetchNextBlock()
    {
        try
        {
            // On an empty queue, Dequeue throws and the exception is wrapped again. The lock is
            // not taken.
            return this._BlockQueue.Dequeue();
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Tried accessing block from empty queue", e);
        }
    }

    /// <summary>
    /// Empties the block storage queue. Any unhandled data read from the tags is discarded.
    /// </summary>
    public void EmptyBlockQueue()
    {
        this._BlockQueue.Clear();
    }

    /// <summary>
    /// Writes a certain amount of string data, converted to raw data as by <i>c#</i>'s UTF-8 encoding definition,
    /// onto multiple chunks of an rfid tag, starting at <i>startBlock</i> of the tag.
    /// </summary>
    /// <param name="data">The string to write onto the tag</param>
    /// <param name="startBlock">The tag's byteaddress to start writing</param>
    public void WriteDataOnTag(RfidTag tag, string data, int startBlock)
    {
        if (tag == null) { throw new System.ArgumentNullException("tag", "tag passed was empty"); }
        if (data == null) { throw new System.ArgumentNullException("data", "No data to be written to tag was passed!"); }
        if (startBlock < 0) { throw new System.ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            // The byte count is rounded up to whole blocks. For 10 bytes at block size 4 the
            // remainder is 2, so 1 + 2 = 3 blocks, or 12 bytes with the last 2 left at zero. A
            // block size of 0 makes this divide by zero, which is reported as a communication
            // error.
            byte[] encoded = new byte[((((System.Text.Encoding.UTF8.GetByteCount(data) % _computeBlockSize(tag)) == 0) ? 0 : 1) + (System.Text.Encoding.UTF8.GetByteCount(data) / _computeBlockSize(tag))) * _computeBlockSize(tag)];
            StringBuilder converted;
            int i;
            int bytes;
            if (data.Length > 0)
            {
                // data.Length counts characters. encoded was sized from the UTF-8 byte count, so
                // multi-byte characters fit.
                bytes = System.Text.Encoding.UTF8.GetBytes(data, 0, data.Length, encoded, 0);
                converted = new StringBuilder(encoded[0].ToString("X2"));
                for (i = 1; i < encoded.Length; i++)
                {
                    converted.Append(encoded[i].ToString("X2"));
                }
            }
            else
            {
                converted = new StringBuilder("");
            }

            // Adds the tag type's offset. An ICodeSL1 tag written with startBlock 0 starts at
            // block 3.
            i = startBlock + _computeStartBlock(tag);
            bytes = encoded.Length / _computeBlockSize(tag);
            // Sends one command per block, each with count "01". A failure stops the loop, and the
            // blocks sent before it stay written. Empty data gives zero blocks, so nothing is
            // sent, but WriteBlockCompletedEvent still fires.
            for (int loopCounter = 0; loopCounter < bytes; loopCounter++)
            {
                // Block n takes the hex slice that starts at n * blockSize * 2. With 4-byte
                // blocks, block 2 takes characters 16 to 23.
                this._devicehandle.send("\r6" + (this._RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (i + loopCounter).ToString("X2") + "01" + converted.ToString().Substring(loopCounter * (_computeBlockSize(tag) * 2), _computeBlockSize(tag) * 2) + _computeCRC("6" + (this._RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (i + loopCounter).ToString("X2") + "01" + converted.ToString().Substring(loopCounter * (_computeBlockSize(tag) * 2), _computeBlockSize(tag) * 2)) + "\r");
                string answer = "";
                bool success = false;
                while (!success)
                {
                    try
                    {
                        answer = this._devicehandle.read();
                        success = true;
                    }
                    catch (TimeoutException) { /* Ignore */ };
                }
                if (!answer.StartsWith("44") || !_checkCRC(answer))
                {
                    throw new System.InvalidOperationException("Data was not successfully written!");
                }
                else
                {
                    if (this.WriteBlockEvent != null) { this.WriteBlockEvent(this, new EventArgs()); }
                }
            }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Communication error with reader", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
            if (this.WriteBlockCompletedEvent != null) { this.WriteBlockCompletedEvent(this, new EventArgs()); }
        }
    }

    /// <summary>
    /// Writes a certain amount of string data, converted to raw data as by <i>c#</i>'s UTF-8 encoding definition,
    /// onto the first available tag on multiple chunks of the rfid tag, starting at <i>startBlock</i> of the tag.
    /// </summary>
    /// <param name="tag">The tag to write to</param>
    /// <param name="startBlock">The tag's byteaddress to start writing</param>
    /// <param name="writeBuffer">The buffer holding the raw data to write.</param>
    public void WriteDataOnTag(RfidTag tag, int startBlock, byte[] writeBuffer)
    {
        if (tag == null) { throw new System.ArgumentNullException("tag", "No tag was passed!"); }
        if (writeBuffer == null) { throw new System.ArgumentNullException("writeBuffer", "No data to be written to tag was passed!"); }
        if (startBlock < 0) { throw new System.ArgumentOutOfRangeException("startBlock", "The startBlock parameter has to be zero or greater (depends on tag type)"); }
        if (!Monitor.TryEnter(this._isBusy, 100)) { throw new System.InvalidOperationException("Port is busy!"); }
        try
        {
            // Same rounding as the string overload. The data is copied into encoded, so the
            // caller's array is not padded.
            byte[] encoded = new byte[((((writeBuffer.Length % _computeBlockSize(tag)) == 0) ? 0 : 1) + (writeBuffer.Length / _computeBlockSize(tag))) * _computeBlockSize(tag)];
            StringBuilder converted;
            int i;
            int bytes;
            if (writeBuffer.Length > 0)
            {
                writeBuffer.CopyTo(encoded, 0);
                converted = new StringBuilder(encoded[0].ToString("X2"));
                for (i = 1; i < encoded.Length; i++)
                {
                    converted.Append(encoded[i].ToString("X2"));
                }
            }
            else
            {
                converted = new StringBuilder("");
            }
            // The same offset as in the string overload is added to the caller's block number.
            i = startBlock + _computeStartBlock(tag);
            bytes = encoded.Length / _computeBlockSize(tag);
            for (int loopCounter = 0; loopCounter < bytes; loopCounter++)
            {
                this._devicehandle.send("\r6" + (this._RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (i + loopCounter).ToString("X2") + "01" + converted.ToString().Substring(loopCounter * (_computeBlockSize(tag) * 2), _computeBlockSize(tag) * 2) + _computeCRC("6" + (this._RF_Flag ? "8" : "0") + "44" + _computeTagType(tag.Type) + tag.TagId + (i + loopCounter).ToString("X2") + "01" + converted.ToString().Substring(loopCounter * (_computeBlockSize(tag) * 2), _computeBlockSize(tag) * 2)) + "\r");
                string answer = "";
                bool success = false;
                while (!success)
                {
                    try
                    {
                        answer = this._devicehandle.read();
                        success = true;
                    }
                    catch (TimeoutException) { /* Ignore */ };
                }
                if (!answer.StartsWith("44") || !_checkCRC(answer))
                {
                    throw new System.InvalidOperationException("Data was not successfully written!");
                }
                else
                {
                    if (this.WriteBlockEvent != null) { this.WriteBlockEvent(this, new EventArgs()); }
                }
            }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("Communication error with reader", e);
        }
        finally
        {
            Monitor.Exit(this._isBusy);
            if (this.WriteBlockCompletedEvent != null) { this.WriteBlockCompletedEvent(this, new EventArgs()); }
        }
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="data">Not supported.</param>
    /// <param name="startBlock">Not supported.</param>
    public void WriteDataOnTag(string data, int startBlock)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="startBlock">Not supported.</param>
    /// <param name="writeBuffer">Not supported.</param>
    public void WriteDataOnTag(int startBlock, byte[] writeBuffer)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="data">Not supported.</param>
    /// <param name="startBlock">Not supported.</param>
    /// <param name="tagType">Not supported.</param>
    public void WriteDataOnTagsContinuously(string data, int startBlock, TagType tagType)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    public void CancelContinuousWriteData()
    {
        if (this.WriteBlockCompletedEvent != null) { this.WriteBlockCompletedEvent(this, new EventArgs()); }
        throw new System.InvalidOperationException("This version of the Quasar does not support writing tag blocks without given tag");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="tag">Not supported.</param>
    /// <param name="afi">Not supported.</param>
    public void WriteAfi(RfidTag tag, byte afi)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support writing AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="afi">Not supported.</param>
    public void WriteAfi(byte afi)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support writing AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="afi">Not supported.</param>
    public void WriteAfiContinuously(byte afi)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support writing AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    public void CancelContinuousWriteAfi()
    {
        if (this.WriteAfiEvent != null) { this.WriteAfiEvent(this, new EventArgs()); }
        if (this.WriteAfiCompletedEvent != null) { this.WriteAfiCompletedEvent(this, new EventArgs()); }
        throw new System.InvalidOperationException("This version of the Quasar does not support writing AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    /// <param name="tag">Not supported.</param>
    public void LockAfi(RfidTag tag)
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support locking AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    public void LockAfi()
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support locking AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    public void LockAfiContinuously()
    {
        throw new System.InvalidOperationException("This version of the Quasar does not support locking AFI values");
    }

    /// <summary>
    /// This version of the Quasar does not support this function. This method will always throw an exception when called.
    /// </summary>
    public void CancelContinuousLockAfi()
    {
        if (this.LockAfiEvent != null) { this.LockAfiEvent(this, new EventArgs()); }
        if (this.LockAfiCompletedEvent != null) { this.LockAfiCompletedEvent(this, new EventArgs()); }
        throw new System.InvalidOperationException("This version of the Quasar does not support locking AFI values");
    }

    /// <summary>
    /// Returns the first unhandled Tag object from the TagQueue and removes it from the queue
    /// </summary>
    /// <returns>The first unhandled Tag</returns>
    public RfidTag FetchNextTag()
    {
        try
        {
            // Does not take _isBusy, so it can run while a worker thread is enqueuing. On an empty
            // queue, Dequeue throws InvalidOperationException, which is wrapped again.
            lock (this._TagQueue) { return this._TagQueue.Dequeue(); }
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("tag was tried to be fetched from empty queue", e);
        }
    }

    /// <summary>
    /// Empties the Tag queue. Any unhandled Tag is discarded.
    /// </summary>
    public void EmptyTagQueue()
    {
        lock (this._TagQueue) { this._TagQueue.Clear(); }
    }


    //#################################
    // events
    //###################################

    /// <summary>
    /// Occurs when inventory is completed.
    /// </summary>
    public event EventHandler InventoryCompletedEvent;

    /// <summary>
    /// Occurs when a tag is read.
    /// </summary>
    public event EventHandler TagIdReadEvent;

    /// <summary>
    /// Occurs when the reading of a tag ID has been completed.
    /// </summary>
    public event EventHandler TagIdReadCompletedEvent;

    /// <summary>
    /// Occurs when a block is locked.
    /// </summary>
    public event EventHandler BlockLockedEvent;

    /// <summary>
    /// Occurs when the locking of a block has been completed.
    /// </summary>
    public event EventHandler BlockLockCompletedEvent;

    /// <summary>
    /// Occurs when a block is read
    /// </summary>
    public event EventHandler ReadBlockEvent;

    /// <summary>
    /// Occurs when the reading of a block is completed.
    /// </summary>
    public event EventHandler ReadBlockCompletedEvent;

    /// <summary>
    /// Occurs when a block is written.
    /// </summary>
    public event EventHandler WriteBlockEvent;

    /// <summary>
    /// Occurs when the writing of a block is completed.
    /// </summary>
    public event EventHandler WriteBlockCompletedEvent;

    /// <summary>
    /// Occurs when the AFI is written.
    /// </summary>
    public event EventHandler WriteAfiEvent;

    /// <summary>
    /// Occurs when the writing AFI is completed.
    /// </summary>
    public event EventHandler WriteAfiCompletedEvent;

    /// <summary>
    /// Occurs when the AFI is locked.
    /// </summary>
    public event EventHandler LockAfiEvent;

    /// <summary>
    /// Occurs when locking the AFI is completed.
    /// </summary>
    public event EventHandler LockAfiCompletedEvent;

    /// <summary>
    /// Occurs whenever an asynchronous exception is thrown.
    /// </summary>
    public event EventHandler AsynchronousExceptionEvent;

    //##################################################
    //private methods
    //###############################################

    //This method does the actual asynchronous unique tag read
    private void _AsyncURReaderMethod()
    {
        // The worker gets 50 ms to take the lock that the starting method has just released. If
        // another command holds it, the worker raises TagIdReadCompletedEvent first, then records
        // "Reader was busy" and raises AsynchronousExceptionEvent. Nothing is thrown to any
        // caller.
        if (Monitor.TryEnter(this._isBusy, 50))
        {
            try
            {
                // A cancel only counts once the worker has reached this line, because the flag is
                // set to true here.
                this._continueRead = true;
                // The AFI settings are copied once. Start calls made later that change the fields
                // do not affect this run.
                bool afiFlag = this._AFIFlag;
                byte afi = this._AFI_Async;
                // Mode byte: 0x20, plus 0x10 when an AFI byte follows, plus 0x02. With an AFI the
                // command starts "32", without one "22".
                byte asynch = 0x20;
                if (afiFlag)
                {
                    asynch += 0x10;
                }
                asynch += 0x02;
                string asynchB = asynch.ToString("X2");
                string value = asynchB + "14" + _computeTagType(this._TagType) + (afiFlag ? afi.ToString("X2") : "");
                string answer = "";
                // Each pass sends the inventory command again and reads replies until the
                // end-of-inventory reply. _continueRead is checked only between passes, so a
                // cancel takes effect once the current inventory has finished.
                while (this._continueRead)
                {
                    this._devicehandle.send("\r" + value + _computeCRC(value) + "\r");
                    while (true)
                    {
                        bool success = true;
                        while (success)
                        {
                            try
                            {
                                answer = this._devicehandle.read();
                                success = false;
                            }
                            catch (TimeoutException) { /* Ignore */ };
                        }
                        // This reply ends the current pass, not the thread. The outer loop decides
                        // whether to poll again.
                        if (answer == "94" + _computeCRC("94"))
                        {
                            if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); };
                            break;
                        }
                        if (!answer.StartsWith("14") || !_checkCRC(answer))
                        {
                            this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
                            if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }
                            // Returning still runs the finally block, so the closing command, the
                            // lock release and TagIdReadCompletedEvent all happen.
                            return;
                        }
                        string actualID = answer;
                        TagType recognized = this._TagType;
                        if (_TagType == TagType.Auto)
                        {
                            // Type digits that are not listed go to default and leave recognized
                            // as the requested type, so the reply is still queued.
                            switch (answer.Substring(3, 1))
                            {
                                case "1":
                                case "B":
                                    {
                                        recognized = TagType.ISO15693;
                                        break;
                                    }
                                case "2":
                                    {
                                        recognized = TagType.ICodeSL1;
                                        break;
                                    }
                                case "3":
                                    {
                                        recognized = TagType.TagItHF;
                                        break;
                                    }
                                case "4":
                                    {
                                        recognized = TagType.ISO14443A;
                                        break;
                                    }
                                case "6":
                                    {
                                        recognized = TagType.PicoTag;
                                        break;
                                    }
                                default:
                                    {
                                        break;
                                    }
                            }
                            // In Auto mode the reply is "14", one more digit, the type digit at
                            // index 3, the ID and a 4-digit CRC. Substring(4, Length - 8) drops
                            // four leading and four trailing characters, so a 24-character reply
                            // yields a 16-character ID.
                            actualID = actualID.Substring(4, actualID.Length - 8);
                        }
                        else
                        {
                            // With a fixed type only "14" comes before the ID. Substring(2, Length
                            // - 6) drops two leading and four trailing characters, so a
                            // 22-character reply yields 16 characters.
                            actualID = actualID.Substring(2, actualID.Length - 6);
                        }

                        RfidTag t = new RfidTag(recognized);
                        t.TagId = actualID;
                        t.Afi = afi;
                        // Holds the requested AFI, or 0 when the start method was called without
                        // one.
                        lock (this._TagQueue) { this._TagQueue.Enqueue(t); }
                        if (this.TagIdReadEvent != null) { this.TagIdReadEvent(this, new EventArgs()); }
                    }
                }
            }
            catch (System.Exception e)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
            }
            finally
            {
                // With the RF flag set, one more command is sent without a checksum. A single
                // reply is read with no timeout retry. A failure here is reported through
                // AsynchronousExceptionEvent, and the lock is still released after it.
                if (this._RF_Flag)
                {
                    try { this._devicehandle.send("\r081401" + "\r"); this._devicehandle.read(); }
                    catch (System.Exception e)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
                    }
                }
                // The lock is released before TagIdReadCompletedEvent, so a handler can start a
                // new command straight away.
                Monitor.Exit(this._isBusy);
                if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }
            }
        }
        else { if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }; this._AsynchronousException = new System.Exception("Reader was busy"); if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }; };
    }

    //This method does the actual unique tag read
    private void _AsyncUReaderMethod()
    {
        if (Monitor.TryEnter(this._isBusy, 50))
        {
            try
            {
                bool afiFlag = this._AFIFlag;
                byte afi = this._AFI_Async;
                byte asynch = 0x20;
                if (afiFlag)
                {
                    asynch += 0x10;
                }
                asynch += 0x02;
                string asynchB = asynch.ToString("X2");
                string value = asynchB + "14" + _computeTagType(this._TagType) + (afiFlag ? afi.ToString("X2") : "");
                this._devicehandle.send("\r" + value + _computeCRC(value) + "\r");
                string answer = "";
                // Runs one inventory. The loop ends only on the end reply, an unexpected reply or
                // an exception. _continueRead is not tested here, so CancelContinuousTagIdRead
                // does not end it.
                while (true)
                {
                    bool success = true;
                    this._continueRead = true;
                    while (success)
                    {
                        try
                        {
                            answer = this._devicehandle.read();
                            success = false;
                        }
                        catch (TimeoutException) { /* Ignore */ };
                    }
                    if (answer == "94D2AD")
                    {
                        if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); };
                        break;
                    }
                    if (!answer.StartsWith("14") || !_checkCRC(answer))
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }
                        break;
                    }
                    string actualID = answer;
                    TagType recognized = this._TagType;
                    if (_TagType == TagType.Auto)
                    {
                        switch (answer.Substring(3, 1))
                        {
                            case "1":
                            case "B":
                                {
                                    recognized = TagType.ISO15693;
                                    break;
                                }
                            case "2":
                                {
                                    recognized = TagType.ICodeSL1;
                                    break;
                                }
                            case "3":
                                {
                                    recognized = TagType.TagItHF;
                                    break;
                                }
                            case "4":
                                {
                                    recognized = TagType.ISO14443A;
                                    break;
                                }
                            case "6":
                                {
                                    recognized = TagType.PicoTag;
                                    break;
                                }
                            default:
                                {
                                    break;
                                }
                        }
                        actualID = actualID.Substring(4, actualID.Length - 8);
                    }
                    else
                    {
                        actualID = actualID.Substring(2, actualID.Length - 6);
                    }

                    RfidTag t = new RfidTag(recognized);
                    t.TagId = actualID;
                    t.Afi = afi;
                    lock (this._TagQueue) { this._TagQueue.Enqueue(t); }
                    if (this.TagIdReadEvent != null) { this.TagIdReadEvent(this, new EventArgs()); }
                }
            }
            catch (System.Exception e)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
            }
            finally
            {
                if (this._RF_Flag)
                {
                    try { this._devicehandle.send("\r081401" + "\r"); this._devicehandle.read(); }
                    catch (System.Exception e)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }
            }
        }
        else { if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }; this._AsynchronousException = new System.Exception("Reader was busy"); if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }; }
    }

    //This method does the actual continuous unique tag read
    private void _AsyncUCReaderMethod()
    {
        if (Monitor.TryEnter(this._isBusy, 50))
        {
            try
            {
                this._continueRead = true;
                bool _wasCancelled = true;
                bool afiFlag = this._AFIFlag;
                byte afi = this._AFI_Async;
                bool rfFlag = this._RF_Flag;
                // Mode byte: 0x20, plus 0x10 when an AFI byte follows, plus 0x08 when the RF flag
                // is set, plus 0x03 for this mode. With both flags set this is 0x20 + 0x10 + 0x08
                // + 0x03 = 0x3B, sent as "3B". The synchronous commands build their first two
                // digits the same way: with an AFI and RF on they start "38", without an AFI "28".
                byte asynch = 0x20;
                if (afiFlag)
                {
                    asynch += 0x10;
                }
                if (rfFlag)
                {
                    asynch += 0x08;
                }
                asynch += 0x03;
                string asynchB = asynch.ToString("X2");
                string value = asynchB + "14" + _computeTagType(this._TagType) + (afiFlag ? afi.ToString("X2") : "");
                this._devicehandle.send("\r" + value + _computeCRC(value) + "\r");
                string answer = "";
                bool success = true;
                while (success && this._continueRead)
                {
                    try
                    {
                        answer = this._devicehandle.read();
                        success = false;
                    }
                    catch (TimeoutException) { /* Ignore */ };
                }
                // The first reply must be exactly this acknowledgement string. Anything else is
                // reported through AsynchronousExceptionEvent, including the empty answer left
                // when a cancel came before any reply. The worker then returns through the finally
                // block.
                if (answer != "1CDAED")
                {
                    this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
                    if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }
                    return;
                }
                while (true)
                {
                    success = true;
                    // A cancel is noticed only after the current read returns or times out.
                    while (success && this._continueRead)
                    {
                        try
                        {
                            answer = this._devicehandle.read();
                            success = false;
                        }
                        catch (TimeoutException) { /* Ignore */ };
                    }
                    // The first time a cancel is seen, a stop command is sent once and
                    // _continueRead is set back to true. The loop then keeps reading until the
                    // reader's closing reply "9C5EE5" breaks it. _wasCancelled keeps the stop
                    // command from being sent a second time.
                    if (!this._continueRead && _wasCancelled)
                    {
                        this._devicehandle.send("\r9C5EE5\r");
                        this._continueRead = true;
                        _wasCancelled = false;
                        continue;
                    }
                    // This reply is the only normal end of the loop. In this mode
                    // InventoryCompletedEvent is raised after every queued tag, not once at the
                    // end.
                    if (answer == "9C5EE5") { break; }
                    if (!answer.StartsWith("14") || !_checkCRC(answer))
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }
                        break;
                    }
                    string actualID = answer;
                    TagType recognized = this._TagType;
                    if (_TagType == TagType.Auto)
                    {
                        switch (answer.Substring(3, 1))
                        {
                            case "1":
                            case "B":
                                {
                                    recognized = TagType.ISO15693;
                                    break;
                                }
                            case "2":
                                {
                                    recognized = TagType.ICodeSL1;
                                    break;
                                }
                            case "3":
                                {
                                    recognized = TagType.TagItHF;
                                    break;
                                }
                            case "4":
                                {
                                    recognized = TagType.ISO14443A;
                                    break;
                                }
                            case "6":
                                {
                                    recognized = TagType.PicoTag;
                                    break;
                                }
                            default:
                                {
                                    break;
                                }
                        }
                        actualID = actualID.Substring(4, actualID.Length - 8);
                    }
                    else
                    {
                        actualID = actualID.Substring(2, actualID.Length - 6);
                    }

                    RfidTag t = new RfidTag(recognized);
                    t.TagId = actualID;
                    t.Afi = afi;
                    lock (this._TagQueue) { this._TagQueue.Enqueue(t); }
                    if (this.TagIdReadEvent != null) { this.TagIdReadEvent(this, new EventArgs()); }
                    // Raised after each tag, so in this mode it does not mark the end of an
                    // inventory.
                    if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); };
                }
            }
            catch (System.Exception e)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
            }
            finally
            {
                if (this._RF_Flag)
                {
                    try { this._devicehandle.send("\r081401" + "\r"); this._devicehandle.read(); }
                    catch (System.Exception e)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }
            }
        }
        else { if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }; this._AsynchronousException = new System.Exception("Reader was busy"); if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }; }
    }

    //This method does the actual simple continuous tag read
    private void _AsyncSCReaderMethod()
    {
        if (Monitor.TryEnter(this._isBusy, 50))
        {
            try
            {
                bool _wasCancelled = true;
                bool afiFlag = this._AFIFlag;
                byte afi = this._AFI_Async;
                bool rfFlag = this._RF_Flag;
                // Same layout with 0x01 as the mode bits. With an AFI and RF on this gives 0x39,
                // with neither it gives 0x21.
                byte asynch = 0x20;
                if (afiFlag)
                {
                    asynch += 0x10;
                }
                if (rfFlag)
                {
                    asynch += 0x08;
                }
                asynch += 0x01;
                string asynchB = asynch.ToString("X2");
                string value = asynchB + "14" + _computeTagType(this._TagType) + (afiFlag ? afi.ToString("X2") : "");
                if (!this._continueRead) { return; }
                this._devicehandle.send("\r" + value + _computeCRC(value) + "\r");
                string answer = "";
                bool success = true;
                while (success && this._continueRead)
                {
                    try
                    {
                        answer = this._devicehandle.read();
                        success = false;
                    }
                    catch (TimeoutException) { /* Ignore */ };
                }
                if (answer != "1CDAED")
                {
                    this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
                    if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }
                    return;
                }
                while (true)
                {
                    success = true;
                    while (success && this._continueRead)
                    {
                        try
                        {
                            answer = this._devicehandle.read();
                            success = false;
                        }
                        catch (TimeoutException) { /* Ignore */ };
                    }
                    // Same cancel handling as the unique continuous reader, but with this stop
                    // command. The loop still ends only on the "9C5EE5" reply.
                    if (!this._continueRead && _wasCancelled)
                    {
                        this._devicehandle.send("\r081401" + "\r");
                        this._continueRead = true;
                        _wasCancelled = false;
                        continue;
                    }
                    if (answer == "9C5EE5") { break; }
                    if (!answer.StartsWith("14") || !_checkCRC(answer))
                    {
                        this._AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }
                        break;
                    }
                    string actualID = answer;
                    TagType recognized = this._TagType;
                    if (_TagType == TagType.Auto)
                    {
                        switch (answer.Substring(3, 1))
                        {
                            case "1":
                            case "B":
                                {
                                    recognized = TagType.ISO15693;
                                    break;
                                }
                            case "2":
                                {
                                    recognized = TagType.ICodeSL1;
                                    break;
                                }
                            case "3":
                                {
                                    recognized = TagType.TagItHF;
                                    break;
                                }
                            case "4":
                                {
                                    recognized = TagType.ISO14443A;
                                    break;
                                }
                            case "6":
                                {
                                    recognized = TagType.PicoTag;
                                    break;
                                }
                            default:
                                {
                                    break;
                                }
                        }
                        actualID = actualID.Substring(4, actualID.Length - 8);
                    }
                    else
                    {
                        actualID = actualID.Substring(2, actualID.Length - 6);
                    }

                    RfidTag t = new RfidTag(recognized);
                    t.TagId = actualID;
                    t.Afi = afi;
                    lock (this._TagQueue) { this._TagQueue.Enqueue(t); }
                    if (this.TagIdReadEvent != null) { this.TagIdReadEvent(this, new EventArgs()); }
                    if (this.InventoryCompletedEvent != null) { this.InventoryCompletedEvent(this, new EventArgs()); };
                }
            }
            catch (System.Exception e)
            {
                this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
            }
            finally
            {
                if (this._RF_Flag)
                {
                    try { this._devicehandle.send("\r081401" + "\r"); this._devicehandle.read(); }
                    catch (System.Exception e)
                    {
                        this._AsynchronousException = new System.Exception("I/O Exception occurred", e);
                        if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); };
                    }
                }
                Monitor.Exit(this._isBusy);
                if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }
            }
        }
        else { if (this.TagIdReadCompletedEvent != null) { this.TagIdReadCompletedEvent(this, new EventArgs()); }; this._AsynchronousException = new System.Exception("Reader was busy"); if (this.AsynchronousExceptionEvent != null) { this.AsynchronousExceptionEvent(this, new EventArgs()); }; }
    }

    // Checks if the determined and the sent crc are the same. 
    // Used for safety only. Returns True if they are the same, False if not.
    internal static bool _checkCRC(string tocheck)
    {
        try
        {
            // The last four characters of a reply are its checksum over everything before them. A
            // reply shorter than four characters makes Substring throw, and this surfaces as
            // InvalidOperationException rather than false.
            return tocheck.Substring(tocheck.Length - 4, 4) == _computeCRC(tocheck.Substring(0, tocheck.Length - 4));
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("_checkCRC produced exception", e);
        }
    }

    //Computes the size of a block on the tag. Consult the manufacturers documentation for more details
    internal static int _computeBlockSize(RfidTag tag)
    {
        switch (tag.Type)
        {
            case TagType.ISO15693:
                {
                    // ISO15693 tags whose ID starts with "60" use 8-byte blocks and a start offset
                    // of 3, and other ISO15693 tags use 4 and 0. _computeStartBlock makes the same
                    // split, so the two must change together.
                    if (tag.TagId.StartsWith("60"))
                    {
                        return 8;
                    }
                    else
                    {
                        return 4;
                    }
                }
            case TagType.PicoTag:
                {
                    return 8;
                }
            case TagType.TagItHF:
                {
                    return 4;
                }
            case TagType.ISO14443A:
                {
                    return 16;
                }
            case TagType.ICodeSL1:
                {
                    return 4;
                }
            default:
                {
                    // Types that are not listed return 0. The write methods then divide by zero,
                    // and the string read fails on an empty array.
                    return 0;
                }
        }
    }

    //Computes the starting block. consult the manufacturers documentation for more details
    internal static int _computeStartBlock(RfidTag tag)
    {
        // In the code shown, only the write methods add this offset. Reads and locks use the
        // caller's block number as it is.
        if (tag == null) { throw new System.ArgumentNullException("tag", "The tag passed to _computeStartBlock() was null"); }
        switch (tag.Type)
        {
            case TagType.ISO15693:
                {
                    if (tag.TagId.StartsWith("60"))
                    {
                        return 3;
                    }
                    else
                    {
                        return 0;
                    }
                }
            case TagType.PicoTag:
                {
                    return 3;
                }
            case TagType.TagItHF:
                {
                    return 0;
                }
            case TagType.ISO14443A:
                {
                    return 1;
                }
            case TagType.ICodeSL1:
                {
                    return 3;
                }
            default:
                {
                    return 0;
                }
        }
    }

    //Computes the tag type constant to be sent with the telegram. please refer to manufacturers documentation
    internal static string _computeTagType(TagType tagType)
    {
        switch (tagType)
        {
            // These codes match the type digit decoded from replies in Auto mode. Auto itself is
            // sent as "00".
            case TagType.Auto:
                {
                    return "00";
                }
            case TagType.ISO14443A:
                {
                    return "04";
                }
            case TagType.ISO15693:
                {
                    return "01";
                }
            case TagType.ICodeSL1:
                {
                    return "02";
                }
            case TagType.TagItHF:
                {
                    return "03";
                }
            case TagType.PicoTag:
                {
                    return "06";
                }
            default:
                {
                    // Callers wrap this exception again as a communication error.
                    throw new System.InvalidOperationException("This type of tag is not supported by this reader");
                }
        }
    }

    //Computes the CRC for the given string
    internal static string _computeCRC(string _tocompute)
    {
        if (_tocompute == null) { throw new System.ArgumentNullException("_tocompute", "The string passed to _computeCRC() was null"); }
        try
        {
            // Two hex digits make one byte, for example "A7" gives 10 * 16 + 7 = 167. Only whole
            // pairs are read, so with an odd length the last digit is not part of the checksum. A
            // non-hex character makes Parse throw, and the catch below rethrows it as
            // InvalidOperationException.
            byte[] Pck = new byte[_tocompute.Length / 2];
            for (int i = 0; i < _tocompute.Length / 2; i++)
            {
                Pck[i] = (byte)(((16 * (UInt16.Parse(_tocompute.Substring(i * 2, 1), System.Globalization.NumberStyles.HexNumber)) & 0xFF) + (UInt16.Parse(_tocompute.Substring(i * 2 + 1, 1), System.Globalization.NumberStyles.HexNumber) & 0xFF)));
            }

            // Bitwise CRC-16, least significant bit first. The start value is 0, 0x8408 is the
            // bit-reversed form of the polynomial 0x1021, and no final XOR is applied. Example:
            // for "01" the register starts at 0x0001. Eight shifts with two XORs bring it to
            // 0x1189, so the method returns "1189".
            UInt16 crc_16 = 0; //Obtained from manufacturer
            for (int i = 0; i < Pck.Length; i++)
            {
                crc_16 ^= Pck[i];
                for (ushort bit_counter = 0; bit_counter < 8; bit_counter++)
                {
                    if ((crc_16 & 1) == 0)
                    {
                        crc_16 >>= 1;
                    }
                    else
                    {
                        crc_16 >>= 1;
                        crc_16 ^= 0x8408; //Obtained from manufacturer

                    }
                }
            }
            string answer;
            // "X4" always gives four uppercase digits. _checkCRC compares strings, so a reply that
            // carries lowercase hex does not match.
            answer = crc_16.ToString("X4");
            return answer;
        }
        catch (System.Exception e)
        {
            throw new System.InvalidOperationException("_computeCRC() produced exception (strange string passed?)", e);
        }
    }
}

}
