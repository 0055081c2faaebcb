using System;
using System.IO.Ports;
using System.Net.Sockets;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Threading;

namespace ZensaLix
{
	/// <summary>
	/// Driver for one reader on one connection. Every command is text ending in a blank, a
	/// four-hex-digit checksum from _computeCRC and a carriage return. The reader answers with one
	/// or more reply lines, read back in order. All reader I/O is serialized by the _isBusy
	/// monitor. Public methods wait at most 100 ms for it and throw rather than queue; the
	/// background workers wait 50 ms. Replies are matched by position, so every path that sends a
	/// command has to read exactly the lines the reader sends back, or later commands pick up stale
	/// answers.
	/// </summary>
	public class QuasarMX : IDisposable, IRfidReader
	{
		internal string _Serialnumber;
		/// <summary>
		/// Returned by AsyncronousException() until a worker records a failure.
		/// </summary>
		private Exception _AsynchronousException = new Exception("No exception has occurred");
		/// <summary>
		/// Tag type the reader is currently configured for. Methods skip _SetTagType when the
		/// requested type matches, so this may only change after a configuration has succeeded.
		/// </summary>
		TagType _lastTagType = TagType.ISO15693ASK100;
		/// <summary>
		/// Filled by the inventory methods and workers, drained by FetchNextTag and EmptyTagQueue.
		/// Entries stay until fetched or cleared.
		/// </summary>
		Queue<ZensaLix.RfidTag> _TagQueue = new Queue<RfidTag>();
		/// <summary>
		/// Each entry is the data of one read call, or of one reply line in the read loop, decoded
		/// as UTF-8.
		/// </summary>
		Queue<string> _BlockQueue = new Queue<string>();
		/// <summary>
		/// Tag type requested by the last inventory starter; the worker applies it through
		/// _SetTagType.
		/// </summary>
		TagType _TagType = TagType.ISO15693ASK100;
		/// <summary>
		/// When false, every operation first reapplies the tag type and, in its finally block,
		/// sends the WRR command whose reply is treated as switching RF power off.
		/// </summary>
		private bool _RF_Flag = true;
		bool isDisposed;
		/// <summary>
		/// Lock object for all reader I/O; holding it means owning the connection. Monitor is
		/// re-entrant, so a thread that already holds it acquires it again.
		/// </summary>
		private object _isBusy = new object();
		/// <summary>
		/// The _continue* flags are cleared by the Cancel methods and set true by each worker when
		/// it starts. A worker only checks its flag after a reply line arrives.
		/// </summary>
		bool _continueRead = false;
		bool _continueReadData = false;
		bool _continueWriteData = false;
		bool _continueWriteAFI = false;
		bool _continueLockAFI = false;
		bool _continueLockBlock = false;
		/// <summary>
		/// AFI for the write-AFI loop, copied by the worker when it starts.
		/// </summary>
		byte _AsyncAFI = 0x00;
		string _writeData;
		int _writeBlock;
		int _lockBlock;
		int _readBlock;
		/// <summary>
		/// _AFIFlag and _AFIvalue are set by the inventory starters and copied by the worker when
		/// it starts. Without a filter the value is 0.
		/// </summary>
		bool _AFIFlag = false;
		byte _AFIvalue = 0x00;
		/// <summary>
		/// One-based antenna number from 1 to 16. The constructors apply the default of 1 to the
		/// hardware.
		/// </summary>
		private int _currentAntenna = 1;
		Thread _AsyncRead;
		Thread _AsyncReadData;
		Thread _AsyncWriteData;
		Thread _AsyncWriteAFI;
		Thread _AsyncLockAFI;
		Thread _AsyncLockBlock;
		/// <summary>
		/// Line-oriented connection. The reply comparisons in this class expect lines without the
		/// carriage return set through setnewline.
		/// </summary>
		ICommunicationInterface _devicehandle;
		internal DeviceInfos DeviceInfo;

		///<summary>Initializes a new instance of the QuasarMX-class and creates a connection to a reader via TCP/IP.</summary>
		//<param name="ipAddress">The IP address of the reader to connect to.</param>
		//<param name="tcpPort">The TCP port of the reader to connect to.</param>
		///<remarks>Creating an instance automatically creates a connection to the device.</remarks>
		///<exception cref="System.ArgumentOutOfRangeException">tcpPort is less than 1 or greater than 65535.</exception>
		///<exception cref="System.InvalidOperationException">An internal error occured, the code is possibly not executing on a Windows platform, or no valid reader reply was received.</exception>
		public QuasarMX(string ipAddress, int tcpPort)
		{
			// The port range is checked before anything is opened, so this error leaves no
			// connection to close.
			if ((tcpPort > 65535) || (tcpPort < 1))
				throw new ArgumentOutOfRangeException("tcpPort", "tcpPort ahs to be between 1 and 65535!");
			try
			{
                DeviceInfo = new DeviceInfos(ReaderType.QuasarMX, InterfaceType.Ethernet);
                DeviceInfo.IPAddress = ipAddress;
                DeviceInfo.TCPPort = tcpPort;
				_devicehandle = new Ethernet2Device(ipAddress, tcpPort);
				_devicehandle.setnewline("\r");
				_lastTagType = TagType.ISO15693ASK100;
				// The connect command is sent twice, and only the second reply decides. The first
				// reply is read and discarded so exactly one line is consumed per command.
				_devicehandle.send("CON 819E\r");
				string _answer = _devicehandle.read();
				_devicehandle.send("CON 819E\r");
				_answer = _devicehandle.read();
				// Anything but the exact OK line, an error reply included, rejects the device.
				if (_answer != "OK! 9356")
				{
					_devicehandle.CloseConnection();
					throw new InvalidOperationException("Could not create valid reader object!");
				}
				// The serial number reply ends in a blank and four checksum characters, which are
				// cut off. A reply starting with UCO is stored as an empty serial number.
				_devicehandle.send("RSN " + _computeCRC("RSN ") + "\r");
				_answer = _devicehandle.read();
				if (_answer.StartsWith("UCO"))
					_Serialnumber = "";
				else
					_Serialnumber = _answer.Substring(0, _answer.Length - 5);
				try
				{
					// The hardware is put into the type that _lastTagType records, because later
					// methods compare against that field instead of asking the reader.
					_SetTagType(_lastTagType);
				}
				catch (InvalidOperationException _e)
				{
					_devicehandle.CloseConnection();
					throw new InvalidOperationException("Could not create valid reader object!", _e);
				}
				// Drives the antenna pins to match _currentAntenna. This call takes _isBusy
				// itself, and its failures surface through the outer catch.
				AntennaSelected(_currentAntenna);
			}
			catch (Exception _e)
			{
				// Every failure is wrapped once more here, so callers see "Reader object could not
				// be created" as the outer exception, with the specific cause inside.
				if (_devicehandle != null)
					_devicehandle.CloseConnection();
				throw new InvalidOperationException("Reader object could not be created", _e);
			}
		}
        ///<summary>Initializes a new instance of the QuasarMX-class and creates a connection to a reader via RS232/USB.</summary>
        //<param name="portName">The serial port the reader is connected to.</param>
        ///<remarks>Creating an instance automatically creates a connection to the device.</remarks>
        ///<exception cref="System.InvalidOperationException">An internal error occured, the code is possibly not executing on a Windows platform, or no valid reader reply was received.</exception>
        public QuasarMX(string portName)
        {
            try
            {
                DeviceInfo = new DeviceInfos(ReaderType.QuasarMX, InterfaceType.RS232);
                DeviceInfo.COMPort = portName;
                // The serial line always runs at 115200 baud. The rest of the handshake matches
                // the TCP constructor.
                DeviceInfo.BaudRate = 115200;
                _devicehandle = new SerialDevice(DeviceInfo);
                _devicehandle.setnewline("\r");
                _lastTagType = TagType.ISO15693ASK100;
                // Same double connect as in the TCP constructor; only the second reply is checked.
                _devicehandle.send("CON 819E\r");
                string _answer = _devicehandle.read();
                _devicehandle.send("CON 819E\r");
                _answer = _devicehandle.read();
                if (_answer != "OK! 9356")
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Could not create valid reader object!");
                }
                _devicehandle.send("RSN " + _computeCRC("RSN ") + "\r");
                _answer = _devicehandle.read();
                if (_answer.StartsWith("UCO"))
                    _Serialnumber = "";
                else
                    _Serialnumber = _answer.Substring(0, _answer.Length - 5);
                try
                {
                    _SetTagType(_lastTagType);
                }
                catch (InvalidOperationException _e)
                {
                    _devicehandle.CloseConnection();
                    throw new InvalidOperationException("Could not create valid reader object!", _e);
                }
                AntennaSelected(_currentAntenna);
            }
            catch (Exception _e)
            {
                if (_devicehandle != null)
                    _devicehandle.CloseConnection();
                throw new InvalidOperationException("Reader object could not be created", _e);
            }
        }
		/// <summary>
		/// The finalizer passes false, so it only marks the object disposed. The connection and any
		/// running worker loops are left as they are.
		/// </summary>
		~QuasarMX()
		{
			Dispose(false);
		}

        ///<summary>Enables or disables debugging on the reader connection side.</summary>
        ///<param name="enabled">Whether or not to enable or disable reader connection debugging: true for enable, false for disable</param>
        public void Debug(bool enabled)
        {
            _devicehandle.Debug(enabled);
        }

		///<summary>Provides the most recently occurred exception on the asynchronous side.</summary>
		///<returns>The most recently occured asynchronous exception.</returns>
		///<remarks>Asynchronous exceptions can ONLY occur in asynchronous methods. Also, AsyncronousException() will not return anything sensible unless an AsyncronousException event was fired first.</remarks>
		public Exception AsyncronousException()
		{
			// Holds only the latest failure. Each worker error overwrites it before raising
			// AsynchronousExceptionEvent, so a handler should read it right away.
			return _AsynchronousException;
		}


		/// <summary>
		/// Provides the serialnumber of the connected device.
		/// </summary>
		/// <returns>The serialnumber of the device, if set. Returns an empty string if the reader's serial number has not been set.</returns>
		public string ReaderSerialNumber()
		{
			return _Serialnumber;
		}


		///<summary>Sends a string directly to the connected reader.</summary>
		///<param name="toSend">The directly to be sent to the reader. Make sure that this is valid with respect to the communication protocol.</param>
		///<remarks>This allows sending directly, while the string passed via toSend is separated from
		///the CRC computation by a blank. The sole exception is a carriage return: using the line

		///    ReaderDirectSend("RSN \r");
		///</remarks>
		///<exception cref="System.InvalidOperationException">An I/O error occured while sending.</exception>
		///<exception cref="System.ArgumentNullException">toSend was null.</exception>
		public void ReaderDirectSend(string toSend)
		{
			if (toSend == null)
				throw new ArgumentNullException("toSend", "No string passed to ReaderDirectSend()");
			try
			{
				// The checksum covers the text plus one blank, so "RSN" is sent as "RSN " +
				// _computeCRC("RSN ") + "\r". This method does not take _isBusy and reads no
				// reply; ReaderDirectRead has to be called once for each expected line.
				_devicehandle.send(toSend + " " + _computeCRC(toSend + " ") + "\r");
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Sending data to reader failed", _e);
			}
		}

		///<summary>Reads a string directly from the connected reader.</summary>
		///<remarks>This allows reading directly, while a blank and four hex characters (=CRC)  are cut off for repeat executions.</remarks>
		///<returns>The string returned from the reader, if necessary, without a trailing blank and the CRC.</returns>
		///<exception cref="System.InvalidOperationException">An I/O error occured while reading.</exception>
		///<exception cref="System.TimeoutException">Reading timed out during the read operation.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">The CRC of a returned string was corrupted.</exception>
		public string ReaderDirectRead()
		{
			try
			{
				string _return = _devicehandle.read();
				// Cuts off the last five characters (blank and checksum) without checking them. A
				// reply shorter than five characters fails in Substring and is reported as
				// InvalidOperationException by the catch below.
				return _return.Substring(0, _return.Length - 5);
			}
			catch (TimeoutException _e)
			{
				// Timeouts keep their type, so callers can treat them apart from other read
				// failures.
				throw new TimeoutException("A reading timeout occurred", _e);
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Reading failed", _e);
			}
		}
		///<summary>
		/// Returns whether reader RF power is enabled.
		///</summary>
		///<returns>Whether the reader RF power is enabled: true for enabled, false for disabled.</returns>
		public bool RFFieldEnabled()
		{
			return _RF_Flag;
		}

		///<summary>
		/// En- or disables the reader's RF output power.
		///</summary>
		///<param name="setting">Whether the RF power is to be enabled or disabled. Pass true for enable and false for disable.</param>
		///<remarks>
		 /// Disabling the RF power should only be used one needs to save power usage, since enabling and especially disabling the RF power
		 /// during each command means many seconds of extra time.
		 ///</remarks>
		///<returns>Whether the reader RF power is enabled,after execution: true for enabled, false for disabled.</returns>
		public bool RFFieldEnabled(bool setting)
		{
			// Only the flag changes here; nothing is sent. The new setting takes effect at the
			// start and end of the next operation.
			_RF_Flag = setting;
			return _RF_Flag;
		}

		///<summary>Indicates whether the reader object is performing a hardware-side operation.</summary>
		///<returns>
		 ///<para>True, if the reader socket connection is busy with some operation. After the operation finishes,
		 ///the busy-state is cancelled and further operations may be started.</para>
		 ///<para>False, if the reader is not occupied. Note that this assumes that no other application is using the
		 ///device at the same moment, otherwise "False" may only mean that the instance of the object is not busy at until this instance
		 ///settles an operation that starts a new operation.</para>
		///</returns>
		public bool IsBusy()
		{
			// Waits up to 100 ms for the lock and releases it at once. A thread that already holds
			// _isBusy always gets false, because the monitor is re-entrant.
			if (!Monitor.TryEnter(_isBusy, 100))
				return true;
			try
			{
				return false;
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Returns the current antenna selected for hardware operations.</summary>
		///<returns>The current antenna for the hardware RF operations.</returns>
		public int AntennaSelected()
		{
			return _currentAntenna;
		}

		///<summary>Sets the antenna for all further reader hardware RF operations.</summary>
		///<param name="setting">The antenna to be selected. Must be between 1 and 16.</param>
		///<returns>The selected antenna.</returns>
		///<remarks>Sets the antenna for all further RF operations with the reader hardware, including asynchronous operations. The antenna may 
		///only be set, if no operation is currently in progress on the reader hardware, not even asynchronous operations.</remarks>
		///<exception cref="System.InvalidOperationException">An unexpected answer from the reader is returned (recoverable).
		///An I/O error occured while sending the antenna selection to the reader or while reading the answer. The connection
		///to the reader is in an undefined state.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">An antenna value outside the specified range has been passed.</exception>
		public int AntennaSelected(int setting)
		{
			if ((setting > 16) || (setting < 1))
				throw new ArgumentOutOfRangeException("setting", "Please choose an antenna between 1 and 16!");
			// Fails after 100 ms instead of waiting. That includes the whole run of a background
			// loop, which holds the lock throughout.
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Could not acquire communication port!");
			try
			{
				// Antenna n is driven as the four-bit value n - 1 on output pins 03 (highest bit)
				// down to 00. Each pin is set HI or LOW in turn and must be acknowledged with the
				// fixed OK line. For setting 11 the value is 10, binary 1010, so pin 03 goes HI,
				// 02 LOW, 01 HI and 00 LOW. The range check above keeps the value between 0 and
				// 15, which four bits cover.
				int _antenna = setting - 1;
				if (((int)_antenna / 8) > 0)
				{
					_devicehandle.send("WOP 03 HI " + _computeCRC("WOP 03 HI ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
					_antenna = _antenna - 8;
				}
				else
				{
					_devicehandle.send("WOP 03 LOW " + _computeCRC("WOP 03 LOW ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
				}
				if (((int)_antenna / 4) > 0)
				{
					_devicehandle.send("WOP 02 HI " + _computeCRC("WOP 02 HI ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
					_antenna = _antenna - 4;
				}
				else
				{
					_devicehandle.send("WOP 02 LOW " + _computeCRC("WOP 02 LOW ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
				}
				if (((int)_antenna / 2) > 0)
				{
					_devicehandle.send("WOP 01 HI " + _computeCRC("WOP 01 HI ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
					_antenna = _antenna - 2;
				}
				else
				{
					_devicehandle.send("WOP 01 LOW " + _computeCRC("WOP 01 LOW ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
				}
				if (_antenna > 0)
				{
					_devicehandle.send("WOP 00 HI " + _computeCRC("WOP 00 HI ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
				}
				else
				{
					_devicehandle.send("WOP 00 LOW " + _computeCRC("WOP 00 LOW ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting antenna failed!");
				}
				// Stored only after all four pins are acknowledged. If a pin command fails
				// partway, the pins already switched stay switched, while AntennaSelected() still
				// returns the previous antenna.
				_currentAntenna = (byte)setting;
				return _currentAntenna;
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Sending command to reader failed", _e);
			}
			finally
			{
				Monitor.Exit(_isBusy);
			}
		}

		///<summary>Sets an output pin to either high or low.</summary>
		///<param name="pinNo">The pin to be set. Can be between 1 and 4.</param>
		///<param name="isHigh">Whether the pin is to be set to high (=digital 1). Pass true for high and false for low (=digital 0).</param>
		///<remarks>Not all readers have pins assigned to outside contacts.</remarks>
		///<exception cref="System.InvalidOperationException">An unexpected answer from the reader is returned (recoverable) or an I/O error occured while sending the command to the reader or
		///while reading the answer. The connection to the reader is in an undefined state.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">pinNo is larger than 4 or smaller than 1.</exception>
		public void SetOutputPinHigh(int pinNo, bool isHigh)
		{
			if ((pinNo > 4) || (pinNo < 1))
				throw new ArgumentOutOfRangeException("setting", "Please choose an output pin between 1 and 4!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Could not acquire communication port!");
			try
			{
				// Pin n is sent as index n - 1 in two hex digits, so pin 4 sends "WOP 03 HI ".
				// These are the same four outputs that AntennaSelected writes. Setting a pin here
				// therefore changes the antenna lines without updating _currentAntenna.
				if (isHigh)
				{
					_devicehandle.send("WOP " + ((byte)(pinNo - 1)).ToString("X2") + " HI " + _computeCRC("WOP " + ((byte)(pinNo - 1)).ToString("X2") + " HI ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting output pin failed!");
				}
				else
				{
					_devicehandle.send("WOP " + ((byte)(pinNo - 1)).ToString("X2") + " LOW " + _computeCRC("WOP " + ((byte)(pinNo - 1)).ToString("X2") + " LOW ") + "\r");
					string _answer = _devicehandle.read();
					if (_answer != "OK! 9356")
						throw new InvalidOperationException("Setting output pin failed!");
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Sending command to reader failed", _e);
			}
			finally
			{
				Monitor.Exit(_isBusy);
			}
		}

		///<summary>Indicates whether an input pin is high or low.</summary>
		///<param name="pinNo">The pin to be checked. Can be between 1 and 2 (inclusively).</param>
		///<returns>True, if the pin is high (=digital 1), otherwise false.</returns>
		///<remarks>Not all readers have pins assigned to outside contacts.</remarks>
		///<exception cref="System.InvalidOperationException">An unexpected answer from the reader is returned (recoverable) or an I/O error occured while sending the command to the reader or
		///while reading the answer. The connection to the reader is in an undefined state.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">pinNo is larger than 2 or smaller than 1.</exception>
		public bool GetInputPinIsHigh(int pinNo)
		{
			if ((pinNo > 2) || (pinNo < 1))
				throw new ArgumentOutOfRangeException("setting", "Please choose an input pin between 1 and 2!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Could not acquire communication port!");
			try
			{
				// Input pin n is queried as index n - 1, so pin 2 sends "RIP 01 ". The reply must
				// be "HI! " or "LOW " with its checksum; anything else is an error.
				_devicehandle.send("RIP " + ((byte)(pinNo - 1)).ToString("X2") + " " + _computeCRC("RIP " + ((byte)(pinNo - 1)).ToString("X2") + " ") + "\r");
				string _answer = _devicehandle.read();
				if (_answer == ("HI! " + _computeCRC("HI! ")))
					return true;
				else if (_answer == ("LOW " + _computeCRC("LOW ")))
					return false;
				else
					throw new InvalidOperationException("Reading input pin state failed!");
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Sending command to reader failed", _e);
			}
			finally
			{
				Monitor.Exit(_isBusy);
			}
		}

		///<summary>Indicates whether the connected reader generally supports a certain tag type.</summary>
		///<param name="tagType">The tag type to be verified.</param>
		///<returns>True, if the tag type is supported, otherwise false.</returns>
		public bool TagTypeSupported(TagType tagType)
		{
			// Must list the same types that _SetTagType can configure; any other type makes
			// _SetTagType throw.
			switch (tagType)
			{
				case TagType.ISO15693ASK10:
				case TagType.ISO15693ASK100:
					return true;
				default:
					return false;
			}
		}

		///<summary>Closes the connection to the reader and tries ending each execution. Should be called at the end of using the device.</summary>
		///<remarks>
		 ///<para>This waits for synchronous operations to be finished. Any attempt at calling a non-BeginXY-method or Close will in that time block that way,
		 ///until the synchronous method has finished.</para>
		 ///<para> Also, this signals asynchronous methods to stop, but does not wait for said stop to come.
		 ///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</para>
		///</remarks>
		public void Close()
		{
			// The Cancel methods only clear flags. A running loop stops after its next reply line
			// and the break sequence, and only then releases _isBusy.
			CancelContinuousTagIdRead();
			CancelContinuousLockAfi();
			CancelContinuousLockTagBlock();
			CancelContinuousReadData();
			CancelContinuousWriteAfi();
			CancelContinuousWriteData();
			// Spins until the lock is free, which waits for any synchronous operation and for
			// loops that have wound down. The lock is not released afterwards, so operations from
			// other threads report the port as busy after Close.
			while (!Monitor.TryEnter(_isBusy, 50))
				;
			_devicehandle.CloseConnection();
		}

		///<summary>Closes the connection to the reader and tries ending each execution. Should be called at the end of using the device.</summary>
		///<remarks>
		 ///<para>This waits for synchronous operations to be finished. Any attempt at calling a non-BeginXY-method or Close will in that time block that way,
		 ///until the synchronous method has finished.</para>
		 ///<para> Also, this signals asynchronous methods to stop, but does not wait for said stop to come.
		 ///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</para>
		///</remarks>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		///<summary>Closes the connection to the reader and tries ending each execution. Should be called at the end of using the device.</summary>
		///<param name="disposing">Whether the connection is to be closed; false when called from the finalizer. Use preferrably Dispose() or Close() instead.</param>
		///<remarks>
		 ///<para>This waits for synchronous operations to be finished. Any attempt at calling a non-BeginXY-method or Close will in that time block that way,
		 ///until the synchronous method has finished.</para>
		 ///<para> Also, this signals asynchronous methods to stop, but does not wait for said stop to come.
		 ///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</para>
		///</remarks>
		protected virtual void Dispose(bool disposing)
		{
			// Only the first call does any work. With disposing false (the finalizer) nothing is
			// closed, but the object is still marked disposed.
			if (!isDisposed)
			{
				if (disposing)
				{
					CancelContinuousTagIdRead();
					CancelContinuousLockAfi();
					CancelContinuousLockTagBlock();
					CancelContinuousReadData();
					CancelContinuousWriteAfi();
					CancelContinuousWriteData();
					while (!Monitor.TryEnter(_isBusy, 50))
						;
					_devicehandle.CloseConnection();
				}
			}
			isDisposed = true;
		}

		///<summary>Locks a tag block synchronously.</summary>
		///<param name="block">The block to be locked.</param>
		///<param name="tag">The tag which the block should be locked on.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was found to lock. A communication error occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">block is a negative number.</exception>
		///<exception cref="System.ArgumentNullException">tag is null.</exception>
		public void LockTagBlock(int block, RfidTag tag)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (block < 0)
				throw new ArgumentOutOfRangeException("block", "Block number cannot be negative");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			string _answer;
			try
			{
				// The type is reapplied when RF is off or when the tag needs a different type than
				// the reader holds.
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
					_SetTagType(tag._Type);
				// Addressed request made of "2222", the tag ID and the block number as two hex
				// digits. The reader answers with four lines in this order: TDT, the tag's own
				// response, COK and NCL. Every branch below that throws first reads the lines
				// still outstanding, so the next command starts on a fresh reply.
				_devicehandle.send("REQ 2222" + tag._TagID + block.ToString("X2") + " CRC " + _computeCRC("REQ 2222" + tag._TagID + block.ToString("X2") + " CRC ") + "\r");
				_answer = _devicehandle.read();
				if (_answer != "TDT " + _computeCRC("TDT "))
					throw new InvalidOperationException("No tag found!");
				_answer = _devicehandle.read();
				// The tag response has to match this line exactly. Before throwing, the two lines
				// still pending (COK and NCL) are read off.
				if (_answer != "0078F0 " + _computeCRC("0078F0 "))
				{
					_answer = _devicehandle.read();
					_answer = _devicehandle.read();
					throw new InvalidOperationException("Locking operation failed!");
				}
				_answer = _devicehandle.read();
				// One line (NCL) is still pending and is read before throwing.
				if (_answer != "COK " + _computeCRC("COK "))
				{
					_answer = _devicehandle.read();
					throw new InvalidOperationException("CRC error detected!");
				}
				_answer = _devicehandle.read();
				if (_answer != "NCL " + _computeCRC("NCL "))
					throw new InvalidOperationException("Tag collision detected!");
				// Raised on the calling thread while _isBusy is still held.
				if (BlockLockedEvent != null)
					BlockLockedEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				// Every failure reaches the caller wrapped in this InvalidOperationException, the
				// checks above included.
				throw new InvalidOperationException("Communication error detected", _e);
			}
			finally
			{
				// With RF disabled, each operation ends with the WRR command, also after a
				// failure. An exception thrown in this finally block replaces any exception
				// already on its way out.
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				// The completion event is raised after the lock is released, also when the request
				// failed.
				if (BlockLockCompletedEvent != null)
					BlockLockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Locks a tag block synchronously.</summary>
		///<param name="block">The block to be locked.</param>>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was found to lock. A communication error occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">block is a negative number.</exception>
		///<remarks>Searches a single tag in the inductive field of the reader. If it finds one, it locks the tag at block block.</remarks>
		public void LockTagBlock(int block)
		{
			if (block < 0)
				throw new ArgumentOutOfRangeException("block", "Block number cannot be negative");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			string _answer;
			try
			{
				// Non-addressed request: acts on whichever tag answers, using the type already
				// configured. The type is reapplied only when RF is off.
				if (!_RF_Flag)
					_SetTagType(_lastTagType);
				// Same four-line reply sequence as the addressed form, with "0222" and no tag ID.
				_devicehandle.send("REQ 0222" + block.ToString("X2") + " CRC " + _computeCRC("REQ 0222" + block.ToString("X2") + " CRC ") + "\r");
				_answer = _devicehandle.read();
				if (_answer != "TDT " + _computeCRC("TDT "))
					throw new InvalidOperationException("No tag found!");
				_answer = _devicehandle.read();
				if (_answer != "0078F0 " + _computeCRC("0078F0 "))
				{
					_answer = _devicehandle.read();
					_answer = _devicehandle.read();
					throw new InvalidOperationException("Locking tag block failed!");
				}
				_answer = _devicehandle.read();
				if (_answer != "COK " + _computeCRC("COK "))
				{
					_answer = _devicehandle.read();
					throw new InvalidOperationException("CRC error detected!");
				}
				_answer = _devicehandle.read();
				if (_answer != "NCL " + _computeCRC("NCL "))
					throw new InvalidOperationException("Tag collision detected!");
				if (BlockLockedEvent != null)
					BlockLockedEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error detected", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (BlockLockCompletedEvent != null)
					BlockLockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Locks a tag block asynchronously.</summary>
		///<param name="block">The block to be locked.</param>
		///<remarks>The method starts a loop in which an attempt is made to lock the block as soon as a tag arrives in the inductive field.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void LockTagBlocksContinuously(int block)
		{
			// The starter holds _isBusy only while creating the thread. The worker takes the lock
			// itself with a 50 ms wait; if another operation takes it in between, the worker
			// reports "Reader was busy" through AsynchronousExceptionEvent instead of this method
			// throwing.
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				// Read once by the worker when it starts; later changes do not affect a loop
				// already running.
				_lockBlock = block;
				_AsyncLockBlock = new Thread(this._AsyncLockBlockMethod);
				// Background threads do not keep the process alive.
				_AsyncLockBlock.IsBackground = true;
				_AsyncLockBlock.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Cancels any running continuous lock operation that is running.</summary>
		///<remarks>This signals asynchronous methods to stop, but does not wait for said stop to arrive.
		///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</remarks>
		public void CancelContinuousLockTagBlock()
		{
			// Only clears the flag. The loop sends BRK after its next reply line and ends when the
			// reader answers with BRA.
			_continueLockBlock = false;
		}

		///<summary>Carries out a search for a tag in the inductive field of the reader.</summary>
		///<param name="tagType">The tag type for the search</param>
		///<param name="afi">The AFI to be searched for</param>
		///<remarks>This method does not itself lock the selected tag, if found.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or an I/O error or collision occured during the search,
		///  during an operation that turns off and on the RF field (see constructor) or an unexpected answer from the reader was returned.</exception>
		public void ReadSingleTagId(TagType tagType, byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			string _answer; RfidTag _readTag;
			try
			{
				// The type is reapplied when it differs from the reader's or when RF is off.
				if ((tagType != _lastTagType) || !_RF_Flag)
					_SetTagType(tagType);
				// Inventory with the SSL option and an AFI filter sent as two hex digits, so 0x07
				// goes out as "07".
				_devicehandle.send("INV ss SSL AFI " + afi.ToString("X2") + " " + _computeCRC("INV ss SSL AFI " + afi.ToString("X2") + " ") + "\r");
				_answer = _devicehandle.read();
				// A finished inventory with nothing found, like TOR below, is not an error. It
				// ends the call after InventoryCompletedEvent and leaves the queue unchanged.
				if (_answer == "IVF 00 " + _computeCRC("IVF 00 "))
				{
					if (InventoryCompletedEvent != null)
						InventoryCompletedEvent(this, new EventArgs());
					return;
				}
				else if (_answer == "CLD " + _computeCRC("CLD "))
				{
					// CLD and CCE replies are turned into exceptions and end up wrapped by the
					// catch below.
					throw new InvalidOperationException("A tag collision was detected (use an anticollision enabled mode)!");
				}
				else if (_answer == "TOR " + _computeCRC("TOR "))
				{
					if (InventoryCompletedEvent != null)
						InventoryCompletedEvent(this, new EventArgs());
					return;
				}
				else if (_answer == "CCE " + _computeCRC("CCE "))
				{
					throw new InvalidOperationException("A communication error was detected!");
				}
				else
				{
					// Any other line is taken as a tag ID after cutting off the blank and
					// checksum.
					_readTag = new RfidTag(tagType);
					_readTag.TagId = _answer.Substring(0, _answer.Length - 5);
					// The AFI used for the search is recorded on the queued tag.
					_readTag.Afi = afi;
					lock (_TagQueue)
						_TagQueue.Enqueue(_readTag);
					if (TagIdReadEvent != null)
						TagIdReadEvent(this, new EventArgs());
					if (InventoryCompletedEvent != null)
						InventoryCompletedEvent(this, new EventArgs());
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				// TagIdReadCompletedEvent follows InventoryCompletedEvent after the lock is
				// released, also when no tag was found.
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Carries out a search for a tag in the inductive field of the reader.</summary>
		///<param name="tagType">The tag type for the search</param>
		///<remarks>This method does not itself lock the selected tag, if found. Also this method searches for ALL AFI.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or an I/O error or collision occured during the search,
		///  during an operation that turns off and on the RF field (see constructor) or an unexpected answer from the reader was returned.</exception>
		public void ReadSingleTagId(TagType tagType)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				if ((tagType != _lastTagType) || !_RF_Flag)
					_SetTagType(tagType);
				// Same as the AFI overload but without a filter. The queued tag's Afi is left as
				// RfidTag sets it.
				_devicehandle.send("INV ss SSL " + _computeCRC("INV ss SSL ") + "\r");
				string _answer = _devicehandle.read();
				if (_answer == "IVF 00 " + _computeCRC("IVF 00 "))
				{
					if (InventoryCompletedEvent != null)
						InventoryCompletedEvent(this, new EventArgs());
					return;
				}
				else if (_answer == "CLD " + _computeCRC("CLD "))
				{
					throw new InvalidOperationException("A tag collision was detected (use an anticollision enabled mode)!");
				}
				else if (_answer == "TOR " + _computeCRC("TOR "))
				{
					if (InventoryCompletedEvent != null)
						InventoryCompletedEvent(this, new EventArgs());
					return;
				}
				else if (_answer == "CCE " + _computeCRC("CCE "))
				{
					throw new InvalidOperationException("A communication error was detected!");
				}
				else
				{
					RfidTag _readTag = new RfidTag(tagType);
					_readTag.TagId = _answer.Substring(0, _answer.Length - 5);
					lock (_TagQueue)
						_TagQueue.Enqueue(_readTag);
					if (TagIdReadEvent != null)
						TagIdReadEvent(this, new EventArgs());
					if (InventoryCompletedEvent != null)
						InventoryCompletedEvent(this, new EventArgs());
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Starts a continuous search for tag IDs, verifying the AFI.</summary>
		///<param name="tagType">The tag type for whom to search</param>
		///<param name="afi">The AFI to be searched for</param>
		///<remarks>The method does not itself lock any of the tags found. It starts a loop in which the tags are found and put into a queue.
		 ///The queue can be cleared by calling the EmptyTagQueue-method.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadTagIdsContinuously(TagType tagType, byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				// _AFIFlag, _AFIvalue and _TagType are shared with the worker, which copies the
				// AFI settings when it starts.
				_AFIFlag = true;
				_AFIvalue = afi;
				_TagType = tagType;
				_continueRead = true;
				_AsyncRead = new Thread(this._AsyncSCReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a continuous search for tag IDs, not verifying the AFI.</summary>
		///<param name="tagType">The tag type for whom to search</param>
		///<remarks>The method does not itself lock any of the tags found. It starts a loop in which the tags are found and put into a queue.
		 ///The queue can be cleared by calling the EmptyTagQueue-method.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadTagIdsContinuously(TagType tagType)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				// Without a filter the AFI is reset to 0, and the worker records that value on
				// every queued tag.
				_AFIFlag = false;
				_AFIvalue = 0x00;
				_TagType = tagType;
				_continueRead = true;
				_AsyncRead = new Thread(this._AsyncSCReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a search for all types of tags with a given AFI and ignores tags that are already in the queue.</summary>
		///<param name="tagType">The tag type of the tags to find.</param>
		///<param name="afi">The AFI to be searched for.</param>
		///<remarks>Only stops the search when all tags in the inductive field of the reader have been found. Ignores
		 ///tags in inductive field that are already in the queue, but adds new ones. The entire queue can be emptied by
		 ///calling EmptyTagQueue().</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadUniqueTagIds(TagType tagType, byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				// Runs _AsyncUReaderMethod: one inventory round, no repetition.
				_AFIFlag = true;
				_AFIvalue = afi;
				_TagType = tagType;
				_AsyncRead = new Thread(this._AsyncUReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a search for all types of tags and ignores tags that are already in the queue.</summary>
		///<param name="tagType">The tag type of the tags to find.</param>
		///<remarks>Only stops the search when all tags in the inductive field of the reader have been found. Ignores
		 ///tags in inductive field that are already in the queue, but adds new ones. The entire queue can be emptied by
		 ///calling EmptyTagQueue().</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadUniqueTagIds(TagType tagType)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_AFIFlag = false;
				_AFIvalue = 0x00;
				_TagType = tagType;
				_AsyncRead = new Thread(this._AsyncUReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a search with a given AFI for all types of tags until none are found anymore and ignores tags that are already in the queue.</summary>
		///<param name="tagType">The tag type of the tags to find.</param>
		///<param name="afi">The AFI to be searched for.</param>
		///<remarks>Stops the search when no further tags are found for a pause in the inductive field of the reader. 
		 ///Sends a further inventory when new tags are found. Ignores tags in inductive field that are already in the queue,
		 ///but adds new ones. The entire queue can be emptied by calling EmptyTagQueue().</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadUniqueTagIdsRepeatedly(TagType tagType, byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				// Runs _AsyncURReaderMethod, which repeats the inventory until cancelled.
				_AFIFlag = true;
				_AFIvalue = afi;
				_TagType = tagType;
				_AsyncRead = new Thread(this._AsyncURReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a search for all types of tags until none are found anymore and ignores tags that are already in the queue.</summary>
		///<param name="tagType">The tag type of the tags to find.</param>
		///<remarks>Stops the search when no further tags are found for a pause in the inductive field of the reader. 
		 ///Sends a further inventory when new tags are found. Ignores tags in inductive field that are already in the queue,
		 ///but adds new ones. The entire queue can be emptied by calling EmptyTagQueue().</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadUniqueTagIdsRepeatedly(TagType tagType)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_AFIFlag = false;
				_AFIvalue = 0x00;
				_TagType = tagType;
				_AsyncRead = new Thread(this._AsyncURReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a permanent search for any tag with a given AFI, checking for unique tags.</summary>
		///<param name="tagType">The tag type of the tags to find.</param>
		///<param name="afi">The AFI to be searched for.</param>
		///<remarks>Starts a loop in which the inductive field of the reader will be checked repeatedly for valid tags.
		 ///The tags will be put into a queue. Their type will equal tagType, and the queued tags inductive field can be cleared
		 ///by calling EmptyTagQueue(). Creates unique tags, meaning each tag is put into the queue at most once, and never if it's
		 ///not in the inductive field anymore. Contrary to continuous readings,
		 ///after 1 second without tags in the field, the entire inductive field is reset, and therefore the same tag can be
		 ///put into the queue several times.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadUniqueTagIdsContinuously(TagType tagType, byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				// Runs _AsyncUCReaderMethod, which checks each found tag before queueing it.
				_AFIFlag = true;
				_AFIvalue = afi;
				_TagType = tagType;
				_AsyncRead = new Thread(this._AsyncUCReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Starts a permanent search for any tag, checking for unique tags.</summary>
		///<param name="tagType">The tag type of the tags to find.</param>
		///<remarks>Starts a loop in which the inductive field of the reader will be checked repeatedly for valid tags.
		 ///The tags will be put into a queue. Their type will equal tagType, and the queued tags inductive field can be cleared
		 ///by calling EmptyTagQueue(). Creates unique tags, meaning each tag is put into the queue at most once, and never if it's
		 ///not in the inductive field anymore. Contrary to continuous readings,
		 ///after 1 second without tags in the field, the entire inductive field is reset, and therefore the same tag can be
		 ///put into the queue several times.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void ReadUniqueTagIdsContinuously(TagType tagType)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_AFIFlag = false;
				_AFIvalue = 0x00;
				_TagType = tagType;
				_AsyncRead = new Thread(this._AsyncUCReaderMethod);
				_AsyncRead.IsBackground = true;
				_AsyncRead.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Cancels any running search for continuous tag reading.</summary>
		///<remarks>This signals asynchronous methods to stop, but does not wait for said stop to arrive.
		///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</remarks>
		public void CancelContinuousTagIdRead()
		{
			// Read by the SC, UR and UC workers. The U worker ends on its own.
			_continueRead = false;
		}

		///<summary>Reads a set of blocks from a tag and saves the read data to be retrieved per FetchNextBlock().</summary>
		///<param name="tag">The tag the data will be read from.</param>
		///<param name="startBlock">The starting point to read from on the tag.</param>
		///<param name="numberBlocks">The number of blocks to read.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was was read.
		///A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number, or numberBlocks is smaller than 1.</exception>
		///<exception cref="System.ArgumentNullException">tag is null.</exception>
		public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (numberBlocks < 1)
				throw new ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			byte _tbyte;
			byte[] _bytearray;
			int bytearrayCount;
			string _stringInput;
			int i, j;
			try
			{
				// The type is reapplied when RF is off or when the tag needs a different type.
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
					_SetTagType(tag._Type);
				// Room for all data of one call. 4096 bytes is, for instance, 1024 blocks of 4
				// bytes.
				_bytearray = new byte[4096];
				bytearrayCount = 0;
				_stringInput = "";
				// One addressed read ("2220", tag ID, block in hex) per block. startBlock 3 with
				// numberBlocks 2 reads blocks 03 and 04.
				for (i = 0; i < numberBlocks; i++)
				{
					_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
						throw new InvalidOperationException("No tag found!");
					_stringInput = _devicehandle.read();
					// The tag's reply line must start with "00" and carry a valid checksum over
					// everything before its last four characters, the blank included. On failure
					// the pending COK and NCL lines are read first, keeping the stream aligned.
					if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
					{
						_stringInput = _devicehandle.read();
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("Reading data failed!");
					}
					// Eleven characters of each data line are not data: the leading "00", the
					// blank and checksum at the end, and four more characters before the blank.
					// (Length - 11) / 2 is therefore the byte count. A 19-character line gives (19
					// - 11) / 2 = 4 bytes, taken from positions 2 to 9. Each pair is parsed as two
					// hex digits, so "4A" becomes 4 * 16 + 10 = 74.
					for (j = 0; j < ((_stringInput.Length - 11) / 2); j++)
					{
						_tbyte = (byte)((byte.Parse(_stringInput.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16)
							+ byte.Parse(_stringInput.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
						_bytearray[bytearrayCount] = _tbyte;
						bytearrayCount++;
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "COK " + _computeCRC("COK "))
					{
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("CRC error detected!");
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "NCL " + _computeCRC("NCL "))
						throw new InvalidOperationException("Tag collision detected!");
				}
				// All blocks are joined before decoding, and nothing is queued if any block fails.
				// Substring cuts bytearrayCount characters, which equals the data length only when
				// every byte decodes to one character, as with ASCII.
				lock (_BlockQueue)
					_BlockQueue.Enqueue(Encoding.UTF8.GetString(_bytearray).Substring(0, bytearrayCount));
				// ReadBlockEvent fires once per call, after all blocks have been read.
				if (ReadBlockEvent != null)
					ReadBlockEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (ReadBlockCompletedEvent != null)
					ReadBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Reads a set of blocks from a tag and saves the read data into the specified buffer.</summary>
		///<param name="tag">The tag the data will be read from.</param>
		///<param name="startBlock">The starting point to read from on the tag.</param>
		///<param name="numberBlocks">The number of blocks to read.</param>
		///<param name="readBuffer">The byte array to receive the data read from the tag. Buffer size must be large enough!</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was was read.
		///A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number, or numberBlocks is smaller than 1.</exception>
		///<exception cref="System.ArgumentNullException">tag or readBuffer is null.</exception>
		public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks, byte[] readBuffer)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (readBuffer == null)
				throw new ArgumentNullException("readBuffer", "No readBuffer was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (numberBlocks < 1)
				throw new ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			byte _tbyte;
			byte[] _bytearray;
			int bytearrayCount;
			string _stringInput;
			int i, j;
			try
			{
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
					_SetTagType(tag._Type);
				_bytearray = new byte[4096];
				bytearrayCount = 0;
				_stringInput = "";
				for (i = 0; i < numberBlocks; i++)
				{
					_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
						throw new InvalidOperationException("No tag found!");
					_stringInput = _devicehandle.read();
					if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
					{
						_stringInput = _devicehandle.read();
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("Reading data failed!");
					}
					for (j = 0; j < ((_stringInput.Length - 11) / 2); j++)
					{
						_tbyte = (byte)((byte.Parse(_stringInput.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16)
							+ byte.Parse(_stringInput.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
						_bytearray[bytearrayCount] = _tbyte;
						bytearrayCount++;
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "COK " + _computeCRC("COK "))
					{
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("CRC error detected!");
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "NCL " + _computeCRC("NCL "))
						throw new InvalidOperationException("Tag collision detected!");
				}
				// Copies the bytes of all blocks read, so 3 blocks of 4 bytes need a 12-byte
				// buffer. A buffer that is too short makes Array.Copy throw, which is reported as
				// InvalidOperationException. This overload raises no ReadBlockEvent and leaves the
				// block queue untouched.
				Array.Copy(_bytearray, 0, readBuffer, 0, bytearrayCount);
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (ReadBlockCompletedEvent != null)
					ReadBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Reads a set of blocks from a tag of any tag type and saves the read data into a queue to be fetched with FetchNextBlock().</summary>
		///<param name="startBlock">The starting point to read from on the tag.</param>
		///<param name="numberBlocks">The number of blocks to read.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was was read.
		///A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number, or numberBlocks is smaller than 1.</exception>
		public void ReadDataFromTag(int startBlock, int numberBlocks)
		{
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (numberBlocks < 1)
				throw new ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			byte _tbyte;
			byte[] _bytearray;
			int bytearrayCount;
			string _stringInput;
			int i, j;
			try
			{
				// Non-addressed read: uses whichever type is configured and reapplies it only when
				// RF is off.
				if (!_RF_Flag)
					_SetTagType(_lastTagType);
				_bytearray = new byte[4096];
				bytearrayCount = 0;
				_stringInput = "";
				for (i = 0; i < numberBlocks; i++)
				{
					// Same four-line reply per block as the addressed form, with "0220" and no tag
					// ID.
					_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
						throw new InvalidOperationException("No tag found!");
					_stringInput = _devicehandle.read();
					if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
					{
						_stringInput = _devicehandle.read();
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("Reading data failed!");
					}
					for (j = 0; j < ((_stringInput.Length - 11) / 2); j++)
					{
						_tbyte = (byte)((byte.Parse(_stringInput.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16)
							+ byte.Parse(_stringInput.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
						_bytearray[bytearrayCount] = _tbyte;
						bytearrayCount++;
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "COK " + _computeCRC("COK "))
					{
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("CRC error detected!");
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "NCL " + _computeCRC("NCL "))
						throw new InvalidOperationException("Tag collision detected!");
				}
				lock (_BlockQueue)
					_BlockQueue.Enqueue(Encoding.UTF8.GetString(_bytearray).Substring(0, bytearrayCount));
				if (ReadBlockEvent != null)
					ReadBlockEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (ReadBlockCompletedEvent != null)
					ReadBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Reads a set of blocks from a tag of any tag type and saves the read data into the specified buffer.</summary>
		///<param name="startBlock">The starting point to read from on the tag.</param>
		///<param name="numberBlocks">The number of blocks to read.</param>
		///<param name="readBuffer">The byte array to receive the data read from the tag. Buffer size must be large enough!</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was was read.
		///A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number, or numberBlocks is smaller than 1.</exception>
		///<exception cref="System.ArgumentNullException">readBuffer is null.</exception>
		public void ReadDataFromTag(int startBlock, int numberBlocks, byte[] readBuffer)
		{
			if (readBuffer == null)
				throw new ArgumentNullException("readBuffer", "No readBuffer was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (numberBlocks < 1)
				throw new ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			byte _tbyte;
			byte[] _bytearray;
			int bytearrayCount;
			string _stringInput;
			int i, j;
			try
			{
				if (!_RF_Flag)
					_SetTagType(_lastTagType);
				_bytearray = new byte[4096];
				bytearrayCount = 0;
				_stringInput = "";
				for (i = 0; i < numberBlocks; i++)
				{
					_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
						throw new InvalidOperationException("No tag found!");
					_stringInput = _devicehandle.read();
					if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
					{
						_stringInput = _devicehandle.read();
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("Reading data failed!");
					}
					for (j = 0; j < ((_stringInput.Length - 11) / 2); j++)
					{
						_tbyte = (byte)((byte.Parse(_stringInput.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16)
							+ byte.Parse(_stringInput.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
						_bytearray[bytearrayCount] = _tbyte;
						bytearrayCount++;
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "COK " + _computeCRC("COK "))
					{
						_stringInput = _devicehandle.read();
						throw new InvalidOperationException("CRC error detected!");
					}
					_stringInput = _devicehandle.read();
					if (_stringInput != "NCL " + _computeCRC("NCL "))
						throw new InvalidOperationException("Tag collision detected!");
				}
				// Same copy rule as the addressed buffer overload: the buffer must hold every byte
				// read.
				Array.Copy(_bytearray, 0, readBuffer, 0, bytearrayCount);
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (ReadBlockCompletedEvent != null)
					ReadBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Continuously reads a block from tags. The data is put into a queue that can be accessed per FetchNextBlock().</summary>
		///<param name="startBlock">The block to read from.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or a background thread could not be started.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number.</exception>
		///<remarks>The method starts an asynchronous loop in which the block is read from tags in the inductive field and put into a queue.
		 ///The queue can be cleared with EmptyBlockQueue.</remarks>
		public void ReadDataFromTagsContinuously(int startBlock)
		{
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "The block to read has to be a non-negative number!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_readBlock = startBlock;
				_AsyncReadData = new Thread(this._AsyncReadBlockMethod);
				_AsyncReadData.IsBackground = true;
				_AsyncReadData.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start asynchronous worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Cancels any running job related to repeatedly reading data from a tag.</summary>
		///<remarks>This signals asynchronous methods to stop, but does not wait for said stop to arrive. It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</remarks>
		public void CancelContinuousReadData()
		{
			_continueReadData = false;
		}

		///<summary>Fetches the data of the next block in line.</summary>
		///<exception cref="System.InvalidOperationException">The data queue is empty.</exception>
		///<remarks>The block is removed from the queue.</remarks>
		///<returns>The next block's data.</returns>
		public string FetchNextBlock()
		{
			try
			{
				// Any failure here, an empty queue included, is rewrapped so callers only need to
				// catch InvalidOperationException.
				lock (_BlockQueue)
					return _BlockQueue.Dequeue();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Tried accessing block from empty queue", _e);
			}
		}

		///<summary>Empties the data queue.</summary>
		public void EmptyBlockQueue()
		{
			lock (_BlockQueue)
				_BlockQueue.Clear();
		}

		///<summary>Writes a string onto a tag to a specified block.</summary>
		///<param name="tag">The tag to write the data onto.</param>
		///<param name="data">The data to be written on the tag.</param>
		///<param name="startBlock">The block to start writing.</param>
		///<remarks>This method depends on whether the tag is a 64- or 80-bit tag, according to the differing storage capacities per block on the tags.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was was written, no data was passed, the communication failed, a collision occured, or not enough space is available on the tag to write the data.
		///A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number.</exception>
		///<exception cref="System.ArgumentNullException">tag or data is null.</exception>
		public void WriteDataOnTag(RfidTag tag, string data, int startBlock)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (data == null)
				throw new ArgumentNullException("data", "No data string was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (!(Monitor.TryEnter(_isBusy, 100)))
				throw new InvalidOperationException("Port is busy!");
			int _blockcount;
			byte[] _byte;
			StringBuilder _bytestr;
			int i, j;
			string _stringInput;
			try
			{
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
					_SetTagType(tag._Type);
				try
				{
					// Blocks needed, rounded up. 10 bytes with 4-byte blocks give 10 / 4 = 2, plus
					// 1 for the remainder, so 3 blocks. Zero bytes of data send nothing.
					_blockcount = ((Encoding.UTF8.GetByteCount(data) % _computeBlockSize(tag)) == 0 ? 0 : 1) + Encoding.UTF8.GetByteCount(data) / _computeBlockSize(tag);
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Computing block size failed!", _e);
				}
				_byte = Encoding.UTF8.GetBytes(data);
				_bytestr = new StringBuilder();
				for (i = 0; i < _blockcount; i++)
				{
					// The hex string is rebuilt for each block, and missing bytes in the last
					// block are sent as "00". With 10 bytes and 4-byte blocks, the third block
					// carries two data bytes followed by "0000".
					_bytestr.Remove(0, _bytestr.Length);
					for (j = 0; j < (_computeBlockSize(tag)); j++)
					{
						if (_byte.Length > (i * _computeBlockSize(tag) + j))
							_bytestr.Append(_byte[i * _computeBlockSize(tag) + j].ToString("X2"));
						else
							_bytestr.Append("00");
					}
					// The request code depends on the fourth character of the tag ID: "7" there
					// selects "6221", anything else selects "2221". The data field is always one
					// full block of hex pairs.
					_devicehandle.send("REQ " + ((tag._TagID.Substring(3, 1) == "7") ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC " + _computeCRC("REQ " + ((tag._TagID.Substring(3, 1) == "7") ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					// If the write request is not answered with TDT, the same block is read back
					// with an addressed read. The call counts as written only when the tag already
					// holds exactly these hex bytes; otherwise the failure of that read is
					// reported.
					if (_stringInput != "TDT " + _computeCRC("TDT "))
					{
						_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
						_stringInput = _devicehandle.read();
						if (_stringInput != "TDT " + _computeCRC("TDT "))
							throw new InvalidOperationException("No tag found!");
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						if (_bytestr.ToString() != _stringInput.Substring(2, _bytestr.ToString().Length))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					else
					{
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					// Raised once per written block, while the lock is held.
					if (WriteBlockEvent != null)
						WriteBlockEvent(this, new EventArgs());
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (WriteBlockCompletedEvent != null)
					WriteBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Writes a byte array onto a tag to a specified block.</summary>
		///<param name="tag">The tag to write the data onto.</param>
		///<param name="startBlock">The block to start writing.</param>
		///<param name="writeBuffer">The data to be saved on the tag.</param>
		///<remarks>
		 ///<para>This method depends on whether the tag is a 64- or 80-bit tag, according to the differing storage capacities per block on the tags.</para>
		 ///<para>Indicative is whether the buffer size is a multiple of 4 or 8, depending on the tag type (cf. constructor)</para>
		///</remarks>
		///<exception cref="System.InvalidOperationException">The write operation could not be started due to often similar exceptions as for reading operations.</exception>
		///<exception cref="System.Exception">Unexpexted exceptions due to undocumented reasons are possible.</exception>
		public void WriteDataOnTag(RfidTag tag, int startBlock, byte[] writeBuffer)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (writeBuffer == null)
				throw new ArgumentNullException("writeBuffer", "No writeBuffer was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (!(Monitor.TryEnter(_isBusy, 100)))
				throw new InvalidOperationException("Port is busy!");
			int _blockcount;
			byte[] _byte;
			StringBuilder _bytestr;
			int i, j;
			string _stringInput;
			try
			{
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
					_SetTagType(tag._Type);
				try
				{
					// Same rounding as the string overload, applied to the raw buffer length. An
					// empty buffer sends nothing but still raises WriteBlockCompletedEvent.
					_blockcount = ((writeBuffer.Length % _computeBlockSize(tag)) == 0 ? 0 : 1) + writeBuffer.Length / _computeBlockSize(tag);
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Computing block size failed!", _e);
				}
				_byte = writeBuffer;
				_bytestr = new StringBuilder();
				for (i = 0; i < _blockcount; i++)
				{
					_bytestr.Remove(0, _bytestr.Length);
					for (j = 0; j < (_computeBlockSize(tag)); j++)
					{
						if (_byte.Length > (i * _computeBlockSize(tag) + j))
							_bytestr.Append(_byte[i * _computeBlockSize(tag) + j].ToString("X2"));
						else
							_bytestr.Append("00");
					}
					// Same request code choice and read-back check as the string overload.
					_devicehandle.send("REQ " + ((tag._TagID.Substring(3, 1) == "7") ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC " + _computeCRC("REQ " + ((tag._TagID.Substring(3, 1) == "7") ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
					{
						_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\r");
						_stringInput = _devicehandle.read();
						if (_stringInput != "TDT " + _computeCRC("TDT "))
							throw new InvalidOperationException("No tag found!");
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						if (_bytestr.ToString() != _stringInput.Substring(2, _bytestr.ToString().Length))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					else
					{
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					if (WriteBlockEvent != null)
						WriteBlockEvent(this, new EventArgs());
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (WriteBlockCompletedEvent != null)
					WriteBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Writes a string onto any tag to a specified block.</summary>
		///<param name="data">The data to be written on the tag.</param>
		///<param name="startBlock">The block to start writing.</param>
		///<remarks>Data is written in blocks of 4 bytes.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. No tag was was written, no data was passed, the communication failed, a collision occured, or not enough space is available on the tag to write the data.
		///A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number.</exception>
		///<exception cref="System.ArgumentNullException">data is null.</exception>
		public void WriteDataOnTag(string data, int startBlock)
		{
			if (data == null)
				throw new ArgumentNullException("data", "No data string was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (!(Monitor.TryEnter(_isBusy, 100)))
				throw new InvalidOperationException("Port is busy!");
			int _blockcount;
			byte[] _byte;
			StringBuilder _bytestr;
			int i, j;
			string _stringInput;
			try
			{
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Setting tag type failed!", _e);
					}
				}
				try
				{
					// This overload always uses 4-byte blocks, whatever tag answers, so 5 bytes
					// become 2 blocks.
					_blockcount = ((Encoding.UTF8.GetByteCount(data) % 4) == 0 ? 0 : 1) + Encoding.UTF8.GetByteCount(data) / 4;
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Computing block size failed!", _e);
				}
				_byte = Encoding.UTF8.GetBytes(data);
				_bytestr = new StringBuilder();
				for (i = 0; i < _blockcount; i++)
				{
					_bytestr.Remove(0, _bytestr.Length);
					for (j = 0; j < 4; j++)
					{
						if (_byte.Length > (i * 4 + j))
							_bytestr.Append(_byte[i * 4 + j].ToString("X2"));
						else
							_bytestr.Append("00");
					}
					// Non-addressed write: "0221", the block number in hex, then the four bytes as
					// eight hex digits.
					_devicehandle.send("REQ 0221" + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC " + _computeCRC("REQ 0221" + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
					{
						// Without TDT, the block is read back from whichever tag answers and
						// compared with the data just sent.
						_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
						_stringInput = _devicehandle.read();
						if (_stringInput != "TDT " + _computeCRC("TDT "))
							throw new InvalidOperationException("No tag found!");
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						if (_bytestr.ToString() != _stringInput.Substring(2, _bytestr.ToString().Length))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					else
					{
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					if (WriteBlockEvent != null)
						WriteBlockEvent(this, new EventArgs());
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (WriteBlockCompletedEvent != null)
					WriteBlockCompletedEvent(this, new EventArgs());
			}
		}
		///<summary>Writes a byte array onto any tag to a specified block.</summary>
		///<param name="startBlock">The block to start writing.</param>
		///<param name="writeBuffer">The data to be saved on the tag.</param>
		///<remarks>Indicative is whether the buffer size is a multiple of 4.</remarks>
		///<exception cref="System.InvalidOperationException">The write operation could not be started due to often similar exceptions as for reading operations.</exception>
		///<exception cref="System.Exception">Unexpexted exceptions due to undocumented reasons are possible.</exception>
		public void WriteDataOnTag(int startBlock, byte[] writeBuffer)
		{
			if (writeBuffer == null)
				throw new ArgumentNullException("writeBuffer", "No writeBuffer was passed!");
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			if (!(Monitor.TryEnter(_isBusy, 100)))
				throw new InvalidOperationException("Port is busy!");
			int _blockcount;
			byte[] _byte;
			StringBuilder _bytestr;
			int i, j;
			string _stringInput;
			try
			{
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Setting tag type failed!", _e);
					}
				}
				try
				{
					_blockcount = ((writeBuffer.Length % 4) == 0 ? 0 : 1) + writeBuffer.Length / 4;
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Computing block size failed!", _e);
				}
				_byte = writeBuffer;
				_bytestr = new StringBuilder();
				for (i = 0; i < _blockcount; i++)
				{
					_bytestr.Remove(0, _bytestr.Length);
					for (j = 0; j < 4; j++)
					{
						if (_byte.Length > (i * 4 + j))
							_bytestr.Append(_byte[i * 4 + j].ToString("X2"));
						else
							_bytestr.Append("00");
					}
					_devicehandle.send("REQ 0221" + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC " + _computeCRC("REQ 0221" + (startBlock + i).ToString("X2") + _bytestr.ToString() + " CRC ") + "\r");
					_stringInput = _devicehandle.read();
					if (_stringInput != "TDT " + _computeCRC("TDT "))
					{
						_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\r");
						_stringInput = _devicehandle.read();
						if (_stringInput != "TDT " + _computeCRC("TDT "))
							throw new InvalidOperationException("No tag found!");
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						if (_bytestr.ToString() != _stringInput.Substring(2, _bytestr.ToString().Length))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					else
					{
						_stringInput = _devicehandle.read();
						if ((!_stringInput.StartsWith("00")) || (_stringInput.Substring(_stringInput.Length - 4, 4) != _computeCRC(_stringInput.Substring(0, _stringInput.Length - 4))))
						{
							_stringInput = _devicehandle.read();
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("Writing data failed!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "COK " + _computeCRC("COK "))
						{
							_stringInput = _devicehandle.read();
							throw new InvalidOperationException("CRC error detected!");
						}
						_stringInput = _devicehandle.read();
						if (_stringInput != "NCL " + _computeCRC("NCL "))
							throw new InvalidOperationException("Tag collision detected!");
					}
					if (WriteBlockEvent != null)
						WriteBlockEvent(this, new EventArgs());
				}
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error between reader and PC", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Couldn't turn off RF power!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (WriteBlockCompletedEvent != null)
					WriteBlockCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Starts an asynchronous loop in which a string is being written on tags of a given type.</summary>
		///<param name="data">The data to be written.</param>
		///<param name="startBlock">The block to start writing</param>
		///<param name="tagType">The tag type of those tags to write.</param>
		///<remarks>The loop keeps running, until the CancelContinuousWriteData method is called.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		///<exception cref="System.ArgumentOutOfRangeException">startBlock is a negative number. Also, tagType is not supported by the reader.</exception>
		///<exception cref="System.ArgumentNullException">The data string passed was null.</exception>
		public void WriteDataOnTagsContinuously(string data, int startBlock, TagType tagType)
		{
			if (data == null)
				throw new ArgumentNullException("data", "No data to write was passed!");
			try
			{
				// The loop writes exactly one 4-character chunk. Longer data is cut and shorter
				// data padded with blanks, so "AB" becomes "AB  ". The count is in characters, so
				// text outside ASCII encodes to more than four bytes.
				if (data.Length > 4)
					_writeData = data.Substring(0, 4); //Do not deal with parts of UTF-8 chacters!
				else if (data.Length < 4)
					_writeData = data.PadRight(4);
				else
					_writeData = data;
			}
			catch (ArgumentOutOfRangeException _e)
			{
				throw new ArgumentOutOfRangeException("Tag type supplied is not supported by reader!", _e);
			}
			if (startBlock < 0)
				throw new ArgumentOutOfRangeException("startBlock", "startBlock has to be zero or greater!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_writeBlock = startBlock;
				_TagType = tagType;
				_AsyncWriteData = new Thread(this._AsyncWriteBlockMethod);
				_AsyncWriteData.IsBackground = true;
				_AsyncWriteData.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Could not start background worker thread", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Cancels an asynchronous loop for writing data on tags invoked with WriteDataOnTagsContinuously.</summary>
		///<remarks>
		 ///<para>This signals asynchronous methods to stop, but does not wait for said stop to arrive.
		 ///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</para>
		 ///<para>This also means that tracing the end of a write on tags via WriteBlockEvent is not possible using CancelContinuousWriteData.</para>
		///</remarks>
		public void CancelContinuousWriteData()
		{
			_continueWriteData = false;
		}

		///<summary>Writes a new AFI on a tag.</summary>
		///<param name="tag">The tag to write the AFI on.</param>
		///<param name="afi">The AFI to be used for the outlock.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentNullException">tag is null.</exception>
		public void WriteAfi(RfidTag tag, byte afi)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			string _answer;
			try
			{
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
					_SetTagType(tag._Type);
				_answer = "";
				try
				{
					// Addressed AFI write: "2227", the tag ID and the AFI as two hex digits. The
					// reply follows the usual TDT, tag response, COK, NCL order.
					_devicehandle.send("REQ 2227" + tag._TagID + afi.ToString("X2") + " CRC " + _computeCRC("REQ 2227" + tag._TagID + afi.ToString("X2") + " CRC ") + "\r");
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "TDT " + _computeCRC("TDT "))
					throw new InvalidOperationException("No tag found!");
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "0078F0 " + _computeCRC("0078F0 "))
				{
					// Reading off the pending lines is best effort. A read failure here is ignored
					// so the original reason is what gets reported.
					try
					{
						_answer = _devicehandle.read();
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("Writing AFI failed!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "COK " + _computeCRC("COK "))
				{
					try
					{
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("CRC error detected!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "NCL " + _computeCRC("NCL "))
					throw new InvalidOperationException("Tag collision detected!");
				if (WriteAfiEvent != null)
					WriteAfiEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error detected", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Communication error with reader!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (WriteAfiCompletedEvent != null)
					WriteAfiCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Writes a new AFI on the next tag that is being read.</summary>
		///<remarks>Searches for a tag in the inductive field of the reader. If it finds
		 ///  one, it writes the AFI value on the tag.</remarks>
		///<param name="afi">The AFI to be written.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		public void WriteAfi(byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			string _answer;
			try
			{
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Could not set tag type!", _e);
					}
				}
				_answer = "";
				try
				{
					// Non-addressed form: "0227" and the AFI, acting on whichever tag answers.
					_devicehandle.send("REQ 0227" + afi.ToString("X2") + " CRC " + _computeCRC("REQ 0227" + afi.ToString("X2") + " CRC ") + "\r");
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "TDT " + _computeCRC("TDT "))
					throw new InvalidOperationException("No tag found!");
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "0078F0 " + _computeCRC("0078F0 "))
				{
					try
					{
						_answer = _devicehandle.read();
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("Writing AFI failed!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "COK " + _computeCRC("COK "))
				{
					try
					{
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("CRC error detected!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "NCL " + _computeCRC("NCL "))
					throw new InvalidOperationException("Tag collision detected!");
				if (WriteAfiEvent != null)
					WriteAfiEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error detected", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Communication error with reader!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (WriteAfiCompletedEvent != null)
					WriteAfiCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Starts a loop asynchronously to write the AFI on any tags that arrive in the inductive field of the reader afterwards.</summary>
		///<param name="afi">The AFI to be written on a tag in the inductive field.</param>
		///<remarks>This method does not itself lock the tag, if found.
		 ///The loop keeps running, until the CancelContinuousWriteAfi method is called.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void WriteAfiContinuously(byte afi)
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_AsyncAFI = afi;
				_AsyncWriteAFI = new Thread(this._AsyncWriteAFIMethod);
				_AsyncWriteAFI.IsBackground = true;
				_AsyncWriteAFI.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Starting background worker thread failed", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Cancels an asynchronous loop for writing an AFI invoked with WriteAfiContinuously.</summary>
		///<remarks>This signals asynchronous methods to stop, but does not wait for said stop to arrive.
		///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</remarks>
		public void CancelContinuousWriteAfi()
		{
			_continueWriteAFI = false;
		}

		///<summary>Locks an AFI on a tag.</summary>
		///<param name="tag">The tag to have its AFI locked.</param>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		///<exception cref="System.ArgumentNullException">tag is null.</exception>
		public void LockAfi(RfidTag tag)
		{
			if (tag == null)
				throw new ArgumentNullException("tag", "No tag was passed!");
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			string _answer;
			try
			{
				if ((!_RF_Flag) || (tag._Type != _lastTagType))
				{
					try
					{
						_SetTagType(tag._Type);
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Could not set tag type!", _e);
					}
				}
				_answer = "";
				try
				{
					// Addressed AFI lock: "2228" and the tag ID, nothing more, with the same
					// four-line reply.
					_devicehandle.send("REQ 2228" + tag._TagID + " CRC " + _computeCRC("REQ 2228" + tag._TagID + " CRC ") + "\r");
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "TDT " + _computeCRC("TDT "))
					throw new InvalidOperationException("No tag found!");
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "0078F0 " + _computeCRC("0078F0 "))
				{
					try
					{
						_answer = _devicehandle.read();
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("Writing AFI failed!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "COK " + _computeCRC("COK "))
				{
					try
					{
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("CRC error detected!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "NCL " + _computeCRC("NCL "))
					throw new InvalidOperationException("Tag collision detected!");
				if (LockAfiEvent != null)
					LockAfiEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error detected", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Communication error with reader!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (LockAfiCompletedEvent != null)
					LockAfiCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Locks an AFI on the next tags that is being read.</summary>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress. A communication error or collision occured.
		/// During an operation that turns off and on the RF field (see constructor), an I/O error occured or an unexpected answer from the reader was returned.</exception>
		public void LockAfi()
		{
			// Unlike the other synchronous methods, a busy port here still raises
			// LockAfiCompletedEvent before throwing.
			if (!Monitor.TryEnter(_isBusy, 100))
			{
				if (LockAfiCompletedEvent != null)
					LockAfiCompletedEvent(this, new EventArgs());
				throw new InvalidOperationException("Port is busy!");
			}
			try
			{
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Could not set tag type!", _e);
					}
				}
				string _answer = "";
				try
				{
					// Non-addressed AFI lock on whichever tag answers.
					_devicehandle.send("REQ 0228" + " CRC " + _computeCRC("REQ 0228" + " CRC ") + "\r");
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "TDT " + _computeCRC("TDT "))
					throw new InvalidOperationException("No tag found!");
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "0078F0 " + _computeCRC("0078F0 "))
				{
					try
					{
						_answer = _devicehandle.read();
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("Writing AFI failed!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "COK " + _computeCRC("COK "))
				{
					try
					{
						_answer = _devicehandle.read();
					}
					catch { }
					throw new InvalidOperationException("CRC error detected!");
				}
				try
				{
					_answer = _devicehandle.read();
				}
				catch (Exception _e)
				{
					throw new InvalidOperationException("Communication error with reader!", _e);
				}
				if (_answer != "NCL " + _computeCRC("NCL "))
					throw new InvalidOperationException("Tag collision detected!");
				if (LockAfiEvent != null)
					LockAfiEvent(this, new EventArgs());
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Communication error detected", _e);
			}
			finally
			{
				try
				{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						throw new InvalidOperationException("Communication error with reader!", _e);
					}
					if (_answerRF != "OK! 9356")
						throw new InvalidOperationException("Couldn't turn off RF power!");
				}
				}
				finally
				{
					Monitor.Exit(_isBusy);
				}
				if (LockAfiCompletedEvent != null)
					LockAfiCompletedEvent(this, new EventArgs());
			}
		}

		///<summary>Starts an asynchonous loop in which the AFI on any tag in the inductive field is locked.</summary>
		///<remarks>The loop keeps running, until the CancelContinuousLockAfi method is called.</remarks>
		///<exception cref="System.InvalidOperationException">Another hardware operation was in progress or the background thread could not be started.</exception>
		public void LockAfiContinuously()
		{
			if (!Monitor.TryEnter(_isBusy, 100))
				throw new InvalidOperationException("Port is busy!");
			try
			{
				_AsyncLockAFI = new Thread(this._AsyncLockAFIMethod);
				_AsyncLockAFI.IsBackground = true;
				_AsyncLockAFI.Start();
			}
			catch (Exception _e)
			{
				throw new InvalidOperationException("Starting background worker thread failed", _e);
			}
			finally { Monitor.Exit(_isBusy); }
		}

		///<summary>Cancels an asynchronous loop for locking an AFI initiated with LockAfiContinuously.</summary>
		///<remarks>This signals asynchronous methods to stop, but does not wait for said stop to arrive.
		///It is known, in particular for use of dynamic libraries, that not all asynchronous method code is run.</remarks>
		public void CancelContinuousLockAfi()
		{
			_continueLockAFI = false;
		}

		///<summary>Fetches the next tag from the tag queue.</summary>
		///<exception cref="System.InvalidOperationException">The queue is empty.</exception>
		///<returns>The next tag in the queue.</returns>
		///<remarks>Removes the tag from the queue. The queue is filled by inventory methods.</remarks>
		public RfidTag FetchNextTag()
		{
			try
			{
				// Queue.Dequeue throws InvalidOperationException on an empty queue; it is
				// rewrapped with a clearer message.
				lock (_TagQueue)
					return _TagQueue.Dequeue();
			}
			catch (InvalidOperationException _e)
			{
				throw new InvalidOperationException("The tag queue is empty!", _e);
			}
		}

		///<summary>Empties the tag queue.</summary>
		public void EmptyTagQueue()
		{
			lock (_TagQueue)
				_TagQueue.Clear();
		}

		///<summary>An inventory has been completed, succesfully or not.</summary>
		public event EventHandler InventoryCompletedEvent;

		///<summary>A tag was read and added to the tag queue.</summary>
		public event EventHandler TagIdReadEvent;

		///<summary>An inventory has been completed and no further tags are to be added to the queue.</summary>
		public event EventHandler TagIdReadCompletedEvent;

		///<summary>A block was locked (but tags might still slip through in the loop).</summary>
		public event EventHandler BlockLockedEvent;

		///<summary>A block locking operation was completed.</summary>
		public event EventHandler BlockLockCompletedEvent;

		///<summary>A block was read (but tags might still slip through in the loop).</summary>
		public event EventHandler ReadBlockEvent;

		///<summary>A block read operation was completed.</summary>
		public event EventHandler ReadBlockCompletedEvent;

		///<summary>A block was written.</summary>
		public event EventHandler WriteBlockEvent;

		///<summary>A block writing operation was completed.</summary>
		public event EventHandler WriteBlockCompletedEvent;

		///<summary>A write AFI did complete.</summary>
		public event EventHandler WriteAfiEvent;

		///<summary>A write AFI operation was completed.</summary>
		public event EventHandler WriteAfiCompletedEvent;

		///<summary>A lock of an AFI did complete.</summary>
		public event EventHandler LockAfiEvent;

		///<summary>A lock AFI operation was completed.</summary>
		public event EventHandler LockAfiCompletedEvent;

		///<summary>An unplanned exception was encountered during asynchronous execution.</summary>
		public event EventHandler AsynchronousExceptionEvent;

		/// <summary>
		/// Worker for ReadUniqueTagIds. It sends one inventory (no SSL, optional AFI filter) and
		/// queues every tag line until the reader ends the round with IVF or BRA. Failures are
		/// stored in _AsynchronousException and signalled through AsynchronousExceptionEvent
		/// instead of being thrown, because no caller on this thread could catch them.
		/// </summary>
		void _AsyncUReaderMethod()
		{
			// A busy port ends the worker before it starts. The starter has already returned, so
			// this is reported only through events.
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
				return;
			}
			try
			{
				// Local copies, so a later starter call cannot change the filter during the run.
				byte _AFIvalue = this._AFIvalue;
				bool _AFIFlag = this._AFIFlag;
				// A return from the catch below still runs the finally block, which releases the
				// lock and raises the completion event.
				if ((_TagType != _lastTagType) || !_RF_Flag)
				{
					try
					{
						_SetTagType(_TagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string _answer;
				string _answer2 = "";
				try
				{
					// With AFI 0x07 this sends "INV ss AFI 07 " plus its checksum; without a
					// filter it sends "INV ss " plus its checksum.
					_devicehandle.send("INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "") + _computeCRC("INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "")) + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				do
				{
					try
					{
						_answer2 = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					// A BRA line also ends the loop, although this worker never sends BRK.
					if (_answer2.StartsWith("BRA ") && _answer2.EndsWith(_computeCRC("BRA ")))
					{
						break;
					}
					else if (_answer2.StartsWith("IVF ") && (_answer2.Substring(_answer2.Length - 4, 4) == _computeCRC(_answer2.Substring(0, _answer2.Length - 4))))
					{
						// Any IVF line with a valid checksum marks the end of the round.
						if (InventoryCompletedEvent != null)
							InventoryCompletedEvent(this, new EventArgs());
						break;
					}
					else if (_answer2.Length > 9)
					{
						// Other lines longer than nine characters with a valid checksum are tag
						// IDs, with the blank and checksum cut off. Shorter or corrupt lines are
						// skipped.
						if (_computeCRC(_answer2.Substring(0, _answer2.Length - 4)) == _answer2.Substring(_answer2.Length - 4, 4))
						{
							_answer = _answer2.Substring(0, _answer2.Length - 5);
							// The tag type comes from _lastTagType, which equals _TagType once
							// _SetTagType has succeeded.
							RfidTag _readTag = new RfidTag(_lastTagType);
							_readTag.TagId = _answer;
							// Without an AFI filter the starter set this field to 0, so queued
							// tags then report AFI 0.
							_readTag.Afi = this._AFIvalue;
							lock (_TagQueue)
								_TagQueue.Enqueue(_readTag);
							if (TagIdReadEvent != null)
								TagIdReadEvent(this, new EventArgs());
						}
					}
				}
				while ((!_answer2.StartsWith("BRA ")) || (!_answer2.EndsWith(_computeCRC("BRA "))));
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				// Same RF switch-off as in the synchronous methods, but failures only raise
				// AsynchronousExceptionEvent, so Monitor.Exit below is still reached.
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				// The completion event follows the lock release on every exit from the try block,
				// including the early returns.
				Monitor.Exit(_isBusy);
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
			}
		}
		/// <summary>
		/// Worker for ReadUniqueTagIdsRepeatedly. It sends one inventory in CNR mode, which keeps
		/// the reader repeating it, and queues tags until cancelled.
		/// </summary>
		void _AsyncURReaderMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			try
			{
				// Set here rather than by the starter, so a cancel issued before the thread
				// reaches this line is undone.
				this._continueRead = true;
				byte _AFIvalue = this._AFIvalue;
				bool _AFIFlag = this._AFIFlag;
				// In this worker, _again means that no BRK has been sent yet. It is cleared once
				// the break has gone out.
				bool _again = true;
				if ((_TagType != _lastTagType) || !_RF_Flag)
				{
					try
					{
						_SetTagType(_TagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string _answer;
				string _answer2 = "";
				try
				{
					// Same command as the single inventory with "CNR " in front; the checksum
					// covers the prefix too.
					_devicehandle.send("CNR INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "") + _computeCRC("CNR INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "")) + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				do
				{
					try
					{
						_answer2 = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					// After a cancel, the next line read triggers a single BRK, and that line
					// itself is dropped. The loop then keeps reading until the reader confirms
					// with BRA, so replies already in flight are consumed.
					if ((!_continueRead) && _again)
					{
						try
						{
							_devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
							_again = false;
							_continueRead = true;
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						continue;
					}
					else if (_answer2.StartsWith("BRA ") && _answer2.EndsWith(_computeCRC("BRA ")))
					{
						break;
					}
					else if (_answer2.StartsWith("IVF ") && (_answer2.Substring(_answer2.Length - 4, 4) == _computeCRC(_answer2.Substring(0, _answer2.Length - 4))))
					{
						// In CNR mode an IVF line marks the end of one repetition, not of the
						// loop.
						if (InventoryCompletedEvent != null)
							InventoryCompletedEvent(this, new EventArgs());
					}
					else if (_answer2.Length > 9)
					{
						if (_computeCRC(_answer2.Substring(0, _answer2.Length - 4)) == _answer2.Substring(_answer2.Length - 4, 4))
						{
							_answer = _answer2.Substring(0, _answer2.Length - 5);
							RfidTag _readTag = new RfidTag(_lastTagType);
							_readTag.TagId = _answer;
							_readTag.Afi = this._AFIvalue;
							lock (_TagQueue)
								_TagQueue.Enqueue(_readTag);
							if (TagIdReadEvent != null)
								TagIdReadEvent(this, new EventArgs());
						}
					}
				}
				while ((!_answer2.StartsWith("BRA ")) || (!_answer2.EndsWith(_computeCRC("BRA "))));
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
			}
		}
		/// <summary>
		/// Worker for ReadTagIdsContinuously: a CNR inventory with SSL. Tags are queued on every
		/// repetition, so the same tag can be queued many times.
		/// </summary>
		void _AsyncSCReaderMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			try
			{
				byte _AFIvalue = this._AFIvalue;
				bool _AFIFlag = this._AFIFlag;
				bool _again = true;
				if ((_TagType != _lastTagType) || !_RF_Flag)
				{
					try
					{
						_SetTagType(_TagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string _answer;
				string _answer2 = "";
				try
				{
					// With AFI 0x07 this sends "CNR INV ss AFI 07 SSL " plus its checksum; the AFI
					// part comes before SSL.
					_devicehandle.send("CNR INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "") + "SSL " + _computeCRC("CNR INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "") + "SSL ") + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				do
				{
					try
					{
						_answer2 = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					if ((!_continueRead) && _again)
					{
						try
						{
							_devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
							_again = false;
							_continueRead = true;
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						continue;
					}
					else if (_answer2.StartsWith("BRA ") && _answer2.EndsWith(_computeCRC("BRA ")))
					{
						break;
					}
					else if (_answer2 == ("IVF 00 " + _computeCRC("IVF 00 ")))
					{
						// Only the exact "IVF 00" line counts as the end of a repetition here.
						if (InventoryCompletedEvent != null)
							InventoryCompletedEvent(this, new EventArgs());
					}
					else if (_answer2.Length > 9)
					{
						if (_computeCRC(_answer2.Substring(0, _answer2.Length - 4)) == _answer2.Substring(_answer2.Length - 4, 4))
						{
							_answer = _answer2.Substring(0, _answer2.Length - 5);
							RfidTag _readTag = new RfidTag(_lastTagType);
							_readTag.TagId = _answer;
							_readTag.Afi = this._AFIvalue;
							lock (_TagQueue)
								_TagQueue.Enqueue(_readTag);
							if (TagIdReadEvent != null)
								TagIdReadEvent(this, new EventArgs());
							// With SSL, each tag line also counts as a completed inventory.
							if (InventoryCompletedEvent != null)
								InventoryCompletedEvent(this, new EventArgs());
						}
					}
				}
				while ((!_answer2.StartsWith("BRA ")) || (!_answer2.EndsWith(_computeCRC("BRA "))));
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
			}
		}
		/// <summary>
		/// Worker for ReadUniqueTagIdsContinuously. It repeats single inventory rounds and holds
		/// the IDs from one round in _TempTags. After the round's IVF line, each candidate is sent
		/// an addressed "2202" request and is queued only if the reply is exactly TNR with its
		/// checksum.
		/// </summary>
		void _AsyncUCReaderMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
				return;
			}
			try
			{
				this._continueRead = true;
				byte _AFIvalue = this._AFIvalue;
				bool _AFIFlag = this._AFIFlag;
				// Per-round list of candidates, emptied by the check that follows each IVF line.
				Queue<RfidTag> _TempTags = new Queue<RfidTag>();
				if ((_TagType != _lastTagType) || !_RF_Flag)
				{
					try
					{
						_SetTagType(_TagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				string _answer;
				string _answer2 = "";
				try
				{
					// The first round uses the same command as _AsyncUReaderMethod.
					_devicehandle.send("INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "") + _computeCRC("INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "")) + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				while (true)
				{
					try
					{
						_answer2 = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
					if (_answer2.StartsWith("IVF ") && (_computeCRC(_answer2.Substring(0, _answer2.Length - 4)) == _answer2.Substring(_answer2.Length - 4, 4)))
					{
						while (_TempTags.Count > 0)
						{
							RfidTag tag = _TempTags.Dequeue();
							try
							{
								// Addressed request made of "2202" and the tag ID; it expects one
								// reply line.
								_devicehandle.send("REQ 2202" + tag._TagID + " CRC " + _computeCRC("REQ 2202" + tag._TagID + " CRC ") + "\r");
								_answer2 = _devicehandle.read();
							}
							catch (Exception _e)
							{
								_AsynchronousException = new Exception("I/O Exception occurred", _e);
								if (AsynchronousExceptionEvent != null)
									AsynchronousExceptionEvent(this, new EventArgs());
								return;
							}
							// Any reply other than TNR ends the whole worker, and candidates still
							// in _TempTags are dropped.
							if (_answer2 != ("TNR " + _computeCRC("TNR ")))
							{
								_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answer2);
								if (AsynchronousExceptionEvent != null)
									AsynchronousExceptionEvent(this, new EventArgs());
								return;
							}
							lock (_TagQueue)
								_TagQueue.Enqueue(tag);
							if (TagIdReadEvent != null)
								TagIdReadEvent(this, new EventArgs());
						}
						// Cancellation is checked only here, after a full round and its checks.
						// The worker therefore stops between rounds and needs no BRK.
						if (!_continueRead)
							break;
						try
						{
							// Each round is a new single inventory; CNR mode is not used in this
							// worker.
							_devicehandle.send("INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "") + _computeCRC("INV ss " + (_AFIFlag ? ("AFI " + _AFIvalue.ToString("X2") + " ") : "")) + "\r");
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						if (InventoryCompletedEvent != null)
							InventoryCompletedEvent(this, new EventArgs());
					}
					else if (_answer2.Length > 9)
					{
						// Tag lines go to _TempTags rather than the queue until the round is
						// complete. Lines of nine characters or fewer, or with a bad checksum, are
						// skipped.
						if (_computeCRC(_answer2.Substring(0, _answer2.Length - 4)) == _answer2.Substring(_answer2.Length - 4, 4))
						{
							_answer = _answer2.Substring(0, _answer2.Length - 5);
							RfidTag _readTag = new RfidTag(_lastTagType);
							_readTag.TagId = _answer;
							_readTag.Afi = this._AFIvalue;
							_TempTags.Enqueue(_readTag);
						}
					}
				}
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (TagIdReadCompletedEvent != null)
					TagIdReadCompletedEvent(this, new EventArgs());
			}
		}

		/// <summary>
		/// Worker for LockTagBlocksContinuously. It sends one CNR lock request for the block, then
		/// raises BlockLockedEvent for every successful tag response until cancelled.
		/// </summary>
		internal void _AsyncLockBlockMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (BlockLockCompletedEvent != null)
					BlockLockCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			// _again stays false until BRK has been sent. After that it keeps the inner loop
			// reading until BRA arrives.
			bool _again = false;
			try
			{
				_continueLockBlock = true;
				int _block = this._lockBlock;
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				try
				{
					// For block 5 this sends "CNR REQ 022205 CRC " plus its checksum. The reader
					// keeps repeating the request until BRK.
					_devicehandle.send("CNR REQ 0222" + _block.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0222" + _block.ToString("X2") + " CRC ") + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				string _answer = "";
				while (true)
				{
					do
					{
						try
						{
							_answer = _devicehandle.read();
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						// BRA confirms the break. Returning runs the finally block, which releases
						// the lock and raises BlockLockCompletedEvent.
						if (_answer == ("BRA " + _computeCRC("BRA ")))
						{
							return;
						}
						else if (_answer.StartsWith("00") && (_answer.Substring(_answer.Length - 4, 4) == _computeCRC(_answer.Substring(0, _answer.Length - 4))))
						{
							// Lines starting with "00" and carrying a valid checksum are tag
							// responses. TDT, COK, NCL and any other lines are skipped without
							// action.
							if (BlockLockedEvent != null)
								BlockLockedEvent(this, new EventArgs());
						}
					}
					while (_continueLockBlock || _again);
					// Reached once the flag has been cleared. BRK is sent only once: _again keeps
					// the inner loop reading regardless of the flag, and only a BRA line ends it.
					try
					{
						_devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
						_continueLockBlock = true;
						_again = true;
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (BlockLockCompletedEvent != null)
					BlockLockCompletedEvent(this, new EventArgs());
			}
		}

		/// <summary>
		/// Worker for ReadDataFromTagsContinuously. It sends one CNR read request for the block,
		/// then decodes each valid tag response and queues it as one entry.
		/// </summary>
		internal void _AsyncReadBlockMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (ReadBlockCompletedEvent != null)
					ReadBlockCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			bool _again = false;
			try
			{
				_continueReadData = true;
				int _block = this._readBlock;
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				try
				{
					_devicehandle.send("CNR REQ 0220" + _block.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0220" + _block.ToString("X2") + " CRC ") + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				byte _tbyte;
				// Holds up to 16 data bytes of one line and is reused for every line.
				byte[] _bytearray = new byte[16];
				string _answer = "";
				while (true)
				{
					do
					{
						try
						{
							_answer = _devicehandle.read();
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						if (_answer == ("BRA " + _computeCRC("BRA ")))
						{
							return;
						}
						else if (_answer.StartsWith("00") && (_answer.Substring(_answer.Length - 4, 4) == _computeCRC(_answer.Substring(0, _answer.Length - 4))))
						{
							// Same layout as in ReadDataFromTag: (Length - 11) / 2 bytes starting
							// at position 2.
							for (int j = 0; j < ((_answer.Length - 11) / 2); j++)
							{
								_tbyte = (byte)((byte.Parse(_answer.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16)
									+ byte.Parse(_answer.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber));
								_bytearray[j] = _tbyte;
							}
							// Decodes the whole 16-byte buffer and keeps as many characters as the
							// line had bytes. With ASCII data that is exactly this line's bytes,
							// for example 4 for a 19-character line.
							lock (_BlockQueue)
								_BlockQueue.Enqueue(Encoding.UTF8.GetString(_bytearray).Substring(0, ((_answer.Length - 11) / 2)));
							if (ReadBlockEvent != null)
								ReadBlockEvent(this, new EventArgs());
						}
					}
					while (_continueReadData || _again);
					try
					{
						_devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
						_again = true;
						_continueReadData = true;
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (ReadBlockCompletedEvent != null)
					ReadBlockCompletedEvent(this, new EventArgs());
			}
		}

		/// <summary>
		/// Worker for WriteDataOnTagsContinuously. The 4-character data prepared by the starter
		/// goes out in one CNR write request, and each valid tag response raises WriteBlockEvent.
		/// </summary>
		internal void _AsyncWriteBlockMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (WriteBlockCompletedEvent != null)
					WriteBlockCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			bool _again = false;
			try
			{
				_continueWriteData = true;
				int _block = this._writeBlock;
				string _data = this._writeData;
				byte[] _byte = Encoding.UTF8.GetBytes(_data);
				StringBuilder _bytestr = new StringBuilder();
				int i;
				// Hex-encodes the UTF-8 bytes, so "AB  " becomes "41422020".
				for (i = 0; i < _byte.Length; i++)
				{
					_bytestr.Append(_byte[i].ToString("X2"));
				}
				if ((_TagType != _lastTagType) || !_RF_Flag)
				{
					try
					{
						_SetTagType(_TagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				try
				{
					// Block 2 with "AB  " sends "CNR REQ 02210241422020 CRC " followed by its
					// checksum.
					_devicehandle.send("CNR REQ 0221" + _block.ToString("X2") + _bytestr + " CRC " + _computeCRC("CNR REQ 0221" + _block.ToString("X2") + _bytestr + " CRC ") + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				string _answer = "";
				while (true)
				{
					do
					{
						try
						{
							_answer = _devicehandle.read();
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						if (_answer == ("BRA " + _computeCRC("BRA ")))
						{
							return;
						}
						else if (_answer.StartsWith("00") && (_answer.Substring(_answer.Length - 4, 4) == _computeCRC(_answer.Substring(0, _answer.Length - 4))))
						{
							if (WriteBlockEvent != null)
								WriteBlockEvent(this, new EventArgs());
						}
					}
					while (_continueWriteData || _again);
					try
					{
						_devicehandle.send("BRK " + _computeCRC("BRK ") + 
						                   "\r");
						_again = true;
						_continueWriteData = true;
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (WriteBlockCompletedEvent != null)
					WriteBlockCompletedEvent(this, new EventArgs());
			}
		}

		/// <summary>
		/// Worker for WriteAfiContinuously. It sends one CNR AFI write and raises WriteAfiEvent for
		/// each valid tag response.
		/// </summary>
		internal void _AsyncWriteAFIMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (WriteAfiCompletedEvent != null)
					WriteAfiCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			bool _again = false;
			try
			{
				_continueWriteAFI = true;
				byte _afi = this._AsyncAFI;
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				try
				{
					// AFI 0x07 sends "CNR REQ 022707 CRC " followed by its checksum.
					_devicehandle.send("CNR REQ 0227" + _afi.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0227" + _afi.ToString("X2") + " CRC ") + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				string _answer = "";
				while (true)
				{
					do
					{
						try
						{
							_answer = _devicehandle.read();
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						if (_answer == ("BRA " + _computeCRC("BRA ")))
						{
							return;
						}
						else if ((_answer.Length > 4) && _answer.StartsWith("00") && (_answer.Substring(_answer.Length - 4, 4) == _computeCRC(_answer.Substring(0, _answer.Length - 4))))
						{
							// The length test keeps lines of four characters or fewer away from
							// the checksum Substring.
							if (WriteAfiEvent != null)
								WriteAfiEvent(this, new EventArgs());
						}
					}
					while (_continueWriteAFI || _again);
					try
					{
						_devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
						_continueWriteAFI = true;
						_again = true;
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (WriteAfiCompletedEvent != null)
					WriteAfiCompletedEvent(this, new EventArgs());
			}
		}

		/// <summary>
		/// Worker for LockAfiContinuously. It has the same structure as _AsyncWriteAFIMethod, using
		/// the "0228" request.
		/// </summary>
		internal void _AsyncLockAFIMethod()
		{
			if (!Monitor.TryEnter(_isBusy, 50))
			{
				if (LockAfiCompletedEvent != null)
					LockAfiCompletedEvent(this, new EventArgs());
				_AsynchronousException = new Exception("Reader was busy");
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			try
			{
				bool _again = false;
				_continueLockAFI = true;
				if (!_RF_Flag)
				{
					try
					{
						_SetTagType(_lastTagType);
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
				try
				{
					// The request code carries no further parameters.
					_devicehandle.send("CNR REQ 0228" + " CRC " + _computeCRC("CNR REQ 0228" + " CRC ") + "\r");
				}
				catch (Exception _e)
				{
					_AsynchronousException = new Exception("I/O Exception occurred", _e);
					if (AsynchronousExceptionEvent != null)
						AsynchronousExceptionEvent(this, new EventArgs());
					return;
				}
				string _answer = "";
				while (true)
				{
					do
					{
						try
						{
							_answer = _devicehandle.read();
						}
						catch (Exception _e)
						{
							_AsynchronousException = new Exception("I/O Exception occurred", _e);
							if (AsynchronousExceptionEvent != null)
								AsynchronousExceptionEvent(this, new EventArgs());
							return;
						}
						if (_answer == ("BRA " + _computeCRC("BRA ")))
						{
							return;
						}
						else if ((_answer.Length > 4) && _answer.StartsWith("00") && (_answer.Substring(_answer.Length - 4, 4) == _computeCRC(_answer.Substring(0, _answer.Length - 4))))
						{
							if (LockAfiEvent != null)
								LockAfiEvent(this, new EventArgs());
						}
					}
					while (_continueLockAFI || _again);
					try
					{
						_devicehandle.send("BRK " + _computeCRC("BRK ") + "\r");
						_again = true;
						_continueLockAFI = true;
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
						return;
					}
				}
			}
			catch (Exception _e)
			{
				_AsynchronousException = new Exception("I/O Exception occurred", _e);
				if (AsynchronousExceptionEvent != null)
					AsynchronousExceptionEvent(this, new EventArgs());
				return;
			}
			finally
			{
				if (!_RF_Flag)
				{
					string _answerRF = "";
					try
					{
						_devicehandle.send("WRR 00000000000000000000000000 0490\r");
						_answerRF = _devicehandle.read();
					}
					catch (Exception _e)
					{
						_AsynchronousException = new Exception("I/O Exception occurred", _e);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
					if (_answerRF != "OK! 9356")
					{
						_AsynchronousException = new Exception("Unexpected answer from the reader: " + _answerRF);
						if (AsynchronousExceptionEvent != null)
							AsynchronousExceptionEvent(this, new EventArgs());
					}
				}
				Monitor.Exit(_isBusy);
				if (LockAfiCompletedEvent != null)
					LockAfiCompletedEvent(this, new EventArgs());
			}
		}

		/// <summary>
		/// Configures the reader for one of the two supported ISO 15693 variants with five
		/// commands, each of which must be answered with the fixed OK line. A failure leaves the
		/// reader partly configured while _lastTagType keeps its old value, so the next operation
		/// that compares against it sends the whole sequence again. InvalidOperationException and
		/// TimeoutException come back wrapped in the same type. ArgumentOutOfRangeException for an
		/// unsupported type, and any other exception, pass through unchanged.
		/// </summary>
		internal void _SetTagType(TagType tagType)
		{
			try
			{
				switch (tagType)
				{
					case TagType.ISO15693ASK10:
						// Both types send the same five steps. Only the register contents and the
						// T1 and T2 values differ between them.
						_devicehandle.send("MOD 156 2394\r");
						string _answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("WRR 67010009BFEFFBFE7BDF1F7F3F " + _computeCRC("WRR 67010009BFEFFBFE7BDF1F7F3F ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("STT T1 3300 " + _computeCRC("STT T1 3300 ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("STT T2 330 " + _computeCRC("STT T2 330 ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("STT TW 10000 " + _computeCRC("STT TW 10000 ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						break;
					case TagType.ISO15693ASK100:
						_devicehandle.send("MOD 156 2394\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						// Unlike the ASK10 branch, the last four characters of this line are a
						// literal rather than computed by _computeCRC. They have to be kept
						// consistent by hand if the register text changes.
						_devicehandle.send("WRR 47010009BFEFFBFE7BDF1F7F3F 1036\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("STT T1 400 " + _computeCRC("STT T1 400 ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("STT T2 0 " + _computeCRC("STT T2 0 ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						_devicehandle.send("STT TW 10000 " + _computeCRC("STT TW 10000 ") + "\r");
						_answer = _devicehandle.read();
						if (_answer != "OK! 9356")
							throw new InvalidOperationException("Setting tag type failed!");
						break;
					// Keep these cases in step with TagTypeSupported.
					default:
						throw new ArgumentOutOfRangeException("tagType", "Unsupported tag type encountered!");
				}
			}
			catch (ObjectDisposedException _e)
			{
				throw new InvalidOperationException("Reader communication connection seems to have been disposed!", _e);
			}
			catch (InvalidOperationException _e)
			{
				throw new InvalidOperationException("Setting tag type failed!", _e);
			}
			catch (TimeoutException _e)
			{
				throw new TimeoutException("Setting tag type timed out!", _e);
			}
			// Reached only after all five steps succeeded. This keeps _lastTagType equal to what
			// the hardware holds.
			_lastTagType = tagType;
		}

		static internal int _computeBlockSize(RfidTag tag)
		{
			// Bytes per block for the addressed write overloads: 8 for tag IDs starting with
			// E00801 or E00803, 4 for all others. A 10-byte write thus needs 2 blocks on an 8-byte
			// tag and 3 on a 4-byte tag.
			if (tag.TagId.StartsWith("E00801") || tag.TagId.StartsWith("E00803"))
				return 8;
			else
				return 4;
		}

		/// <summary>
		/// Checksum appended to every command and checked on reply lines. It is a CRC-16 over the
		/// UTF-8 bytes of the text, with start value 0xFFFF, the reflected polynomial 0x8408
		/// processed low bit first, and no final inversion. Callers include the blank before the
		/// checksum in the text, so "RSN " is hashed together with its blank. For "123456789" the
		/// result is "6F91". A null argument throws ArgumentNullException.
		/// </summary>
		static internal string _computeCRC(string _tocompute)
		{
			if (_tocompute == null)
				throw new ArgumentNullException("_tocompute", "The string passed to the CRC computation function was null");
			string _return;
			byte[] _byteArray = Encoding.UTF8.GetBytes(_tocompute);
			int i;
			int j;
			ushort crc_reg = 0xFFFF;
			for (i = 0; i < _byteArray.Length; i++)
			{
				crc_reg = (ushort)(crc_reg ^ _byteArray[i]);
				for (j = 0; j < 8; j++)
				{
					if ((crc_reg & 1) == 0)
						crc_reg = (ushort)(crc_reg >> 1);
					else
						crc_reg = (ushort)((crc_reg >> 1) ^ 0x8408);
				}
			}
			// X4 keeps leading zeros, so the checksum always has exactly four characters. The
			// reply parsing relies on that whenever it cuts off the last four or five characters
			// of a line.
			_return = crc_reg.ToString("X4");
			return _return;
		}
	}
}
