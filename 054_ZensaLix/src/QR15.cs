/*
 * Drives an RFID reader over a line-based text protocol. Every command is text plus a space, a
 * four-hex-digit checksum from _computeCRC and a carriage return, and reply lines are checked
 * against the same checksum. The constructors open an Ethernet or serial link, do a handshake,
 * read the serial number and set a default tag type. Single-shot methods run one exchange while
 * holding the _isBusy monitor and raise events. The continuous methods start a background thread
 * that takes the same monitor, loops over reply lines until a break is acknowledged, and reports
 * failures through _AsynchronousException. Found tags and read data go into two locked queues that
 * callers drain.
 */
namespace ZensaLix
{
	
	/// <summary>
	/// This class allows interfacing with the alroTor QR15 RFID reader object.
	/// </summary>
	public class QR15 : IRfidReader, System.IDisposable
	{
		// private fields
		internal string _Serialnumber;

		/// <summary>
		/// Set by Dispose(bool) after its first run, so the cancel-and-close sequence runs at most
		/// once per instance.
		/// </summary>
		private bool isDisposed;

        /// <summary>
        /// Stop flags for the background workers. A worker, or the starter in the case of
        /// ReadTagIdsContinuously, sets its flag to true, and the matching Cancel method sets it to
        /// false. The worker checks the flag after each reply line. When it sees false it sends BRK
        /// once and sets the flag back to true, then keeps reading until the BRA line arrives.
        /// </summary>
        private bool _continueRead;
        private bool _continueReadData;
        private bool _continueWriteData;
        private bool _continueWriteAFI;
        private bool _continueLockAFI;
        private bool _continueLockBlock;
        /// <summary>
        /// Parameters passed from a starter method to its worker thread. The starter stores them
        /// while holding _isBusy, and the worker copies them into locals before it sends its
        /// command.
        /// </summary>
        private byte _AsyncAFI;
        private string _writeData;
        private int _writeBlock;
        private int _lockBlock;
        private int _readBlock;

		/// <summary>
		/// _AFIFlag decides whether the inventory command carries an AFI filter, and _AFIvalue is
		/// the filter written as two hex digits. Starters without an afi argument clear both, and
		/// the workers copy _AFIvalue into each queued tag's Afi, so unfiltered reads report 0.
		/// </summary>
		private bool _AFIFlag;
        private byte _AFIvalue;
        /// <summary>
        /// Last failure seen by a background worker, returned by AsyncronousException(). It starts
        /// as a placeholder whose message says nothing went wrong. Each new failure replaces it, so
        /// only the latest one is kept. It is always stored before AsynchronousExceptionEvent is
        /// raised, so handlers can read it.
        /// </summary>
        private System.Exception _AsynchronousException = new System.Exception("No exception has occurred");
        
		/// <summary>
		/// Threads created by the continuous starters. All are marked as background threads, so
		/// they do not keep the process alive. ReadTagIdsContinuously and the three
		/// ReadUniqueTagIds variants share _AsyncRead, and each start overwrites the previous
		/// reference.
		/// </summary>
		private System.Threading.Thread _AsyncRead;
        private System.Threading.Thread _AsyncReadData;
        private System.Threading.Thread _AsyncWriteData;
        private System.Threading.Thread _AsyncWriteAFI;
        private System.Threading.Thread _AsyncLockAFI;
        private System.Threading.Thread _AsyncLockBlock;
		
		/// <summary>
		/// Link to the reader, either Ethernet2Device or SerialDevice. Every command goes out
		/// through its send, and read returns one reply line at a time, which is why each method
		/// reads exactly as many times as it expects lines.
		/// </summary>
		private ICommunicationInterface _devicehandle;
		/// <summary>
		/// Tag type last configured on the reader by _SetTagType. Operations compare against it to
		/// skip reconfiguration, and only a fully acknowledged _SetTagType changes it. Tags queued
		/// by the read workers are created with this type.
		/// </summary>
		private TagType _lastTagType = TagType.ISO15693ASK100;
		
		/// <summary>
		/// Result queues shared by caller threads and workers. Every access locks the queue object
		/// itself, not _isBusy. _TagQueue holds RfidTag objects, and _BlockQueue holds read data
		/// decoded as strings.
		/// </summary>
		private System.Collections.Generic.Queue<RfidTag> _TagQueue = new System.Collections.Generic.Queue<RfidTag>();
		private System.Collections.Generic.Queue<string> _BlockQueue = new System.Collections.Generic.Queue<string>();
		
        /// <summary>
        /// Tag type requested by the last continuous read or write starter. The read workers and
        /// the continuous data writer pass it to _SetTagType. The lock, read-data and AFI workers
        /// use _lastTagType instead.
        /// </summary>
        private TagType _TagType = TagType.ISO15693ASK100;

		/// <summary>
		/// True by default. While true, operations call _SetTagType only when the tag type changes.
		/// While false, every operation calls _SetTagType first and, in its finally block, sends
		/// the fixed WRR command whose failure is reported as being unable to turn off RF power.
		/// </summary>
		private bool _RF_Flag = true;

		internal DeviceInfos DeviceInfo;

		/// <summary>
		/// Backing delegates for the public events. Per-item events such as TagIdRead, BlockLocked,
		/// ReadBlock, WriteBlock, WriteAfi and LockAfi are raised while _isBusy is still held. The
		/// matching Completed events are raised after it is released, so a Completed handler that
		/// starts another operation does not find the port held by the finished one.
		/// </summary>
		private System.EventHandler _InventoryCompletedEvent;
		private System.EventHandler _TagIdReadEvent;
		private System.EventHandler _TagIdReadCompletedEvent;
		private System.EventHandler _BlockLockedEvent;
		private System.EventHandler _BlockLockCompletedEvent;
		private System.EventHandler _ReadBlockEvent;
		private System.EventHandler _ReadBlockCompletedEvent;
		private System.EventHandler _WriteBlockEvent;
		private System.EventHandler _WriteBlockCompletedEvent;
		private System.EventHandler _WriteAfiEvent;
		private System.EventHandler _WriteAfiCompletedEvent;
		private System.EventHandler _LockAfiEvent;
		private System.EventHandler _LockAfiCompletedEvent;
		private System.EventHandler _AsynchronousExceptionEvent;

		/// <summary>
		/// Monitor object guarding the link, held during every command exchange. Public methods
		/// wait at most 100 ms and throw "Port is busy" or "Could not acquire communication port"
		/// when it is taken. Workers wait 50 ms and report "Reader was busy" through the
		/// asynchronous path instead of throwing.
		/// </summary>
		private object _isBusy = new object();
        /// <summary>
        /// Antenna last confirmed by AntennaSelected(int). It starts at 1 without any command being
        /// sent, so it reflects the hardware only after a successful selection.
        /// </summary>
        private int _currentAntenna = 1;

        
		
		// constructors
		/// <summary>
		/// Creates a QR15 object connected to an ethernet port.
		/// </summary>
		/// <param name="ipAddress">
		/// The IP address of the device.
		/// </param>
		/// <param name="tcpPort">
		/// The TCP port of the connection.
		/// </param>
		public QR15(string ipAddress, int tcpPort)
		{
			// The port must lie between 1 and 65535. This check runs before the outer try, so it
			// reaches the caller as a plain ArgumentOutOfRangeException rather than the wrapped
			// construction error.
			if (tcpPort > 65535 || tcpPort < 1)
			{
				throw new System.ArgumentOutOfRangeException("tcpPort", "tcpPort ahs to be between 1 and 65535!");
			}
			// Every failure inside is rethrown wrapped as "Reader object could not be created".
			// The inner failure paths close the link and set _devicehandle to null first, so the
			// outer catch closes the link only when they have not already done so.
			try
			{
				DeviceInfo = new DeviceInfos(ReaderType.QR15, InterfaceType.Ethernet);
				DeviceInfo.IPAddress = ipAddress;
				DeviceInfo.TCPPort = tcpPort;

				_devicehandle = new Ethernet2Device(ipAddress, tcpPort);
				// \x000d is a carriage return. It is written with four hex digits because a C# \x
				// escape takes up to four, so a shorter form could absorb following hex
				// characters. It ends every command and is the line terminator for read.
				_devicehandle.setnewline("\x000d");
				_lastTagType = TagType.ISO15693ASK100;
				
				// The handshake is sent twice. The first reply is read and then overwritten, and
				// only the second reply decides whether the reader accepted the connection.
				_devicehandle.send("CON 819E\x000d");
				string tempconnectresult = _devicehandle.read();
				_devicehandle.send("CON 819E\x000d");
				tempconnectresult = _devicehandle.read();
				// On a mismatch the link is closed and the handle set to null before throwing, so
				// the outer catch skips its own close and wraps this exception again.
				if (tempconnectresult != "OK! 9356")
				{
					_devicehandle.CloseConnection();
					_devicehandle = null;
					throw new System.InvalidOperationException("Could not create valid reader object!");
				}
				//retrieve reader serial number
				_devicehandle.send("RSN " + _computeCRC("RSN ") + "\x000d");
				tempconnectresult = _devicehandle.read();
				
				// A reply starting with UCO leaves the serial number empty. Any other reply loses
				// its last five characters, the space and the four-digit checksum. For example, a
				// twelve-character reply yields a seven-character serial number.
				if (tempconnectresult.StartsWith("UCO"))
				{
					_Serialnumber = "";
				}
				else
				{
					_Serialnumber = tempconnectresult.Substring(0, tempconnectresult.Length - 5);
				}
				
				// Setting Tagtype to ISO15693ASK100 by default
				try
				{
					// Configures ISO15693ASK100 so that _lastTagType matches the device before any
					// operation compares against it. A failure closes the link and is wrapped
					// twice, once here and once by the outer catch.
					_SetTagType(_lastTagType);
				}
				catch (System.InvalidOperationException e)
				{
					_devicehandle.CloseConnection();
					_devicehandle = null;
					throw new System.InvalidOperationException("Could not create valid reader object!", e);
				}
				// Reads input pins 1 to 8 and discards the states. A pin that answers neither HI!
				// nor LOW throws, and the outer catch turns that into a failed construction with
				// the link closed.
				for (int i = 1; i < 9; i++)
				{
					GetInputPinIsHigh(i);
				}
			}
			catch (System.Exception e)
			{
				if (_devicehandle != null)
				{
					_devicehandle.CloseConnection();
				}
				throw new System.InvalidOperationException("Reader object could not be created", e);
			}
		}
		
		/// <summary>
		/// Creates a QR15 object connected to a serial port.
		/// </summary>
		/// <param name="portName">
		/// The serial port to use.
		/// </param>
		public QR15(string portName)
		{
			try
			{
				// Follows the same sequence as the Ethernet constructor, except that the link is a
				// SerialDevice built from DeviceInfo at a fixed 115200 baud. portName is passed on
				// without any check here.
				DeviceInfo = new DeviceInfos(ReaderType.QR15, InterfaceType.RS232);
				DeviceInfo.COMPort = portName;
				DeviceInfo.BaudRate = 115200;
				
				_devicehandle = new SerialDevice(this.DeviceInfo);
				_devicehandle.setnewline("\x000d");
				_lastTagType = TagType.ISO15693ASK100;
				
				// As in the Ethernet constructor, the handshake is sent twice and only the second
				// reply is compared.
				_devicehandle.send("CON 819E\x000d");
				string tempconnectresult = _devicehandle.read();
				_devicehandle.send("CON 819E\x000d");
				tempconnectresult = _devicehandle.read();
				if (tempconnectresult != "OK! 9356")
				{
					_devicehandle.CloseConnection();
					_devicehandle = null;
					throw new System.InvalidOperationException("Could not create valid reader object!");
				}
				//retrieve reader serial number
				_devicehandle.send("RSN " + _computeCRC("RSN ") + "\x000d");
				tempconnectresult = _devicehandle.read();
				// The serial number is parsed the same way: a UCO reply gives an empty string, and
				// otherwise the trailing space and checksum are removed.
				if (tempconnectresult.StartsWith("UCO"))
				{
					_Serialnumber = "";
				}
				else
				{
					_Serialnumber = tempconnectresult.Substring(0, tempconnectresult.Length - 5);
				}
				// Setting Tagtype to ISO15693ASK100 by default
				try
				{
					// The same default tag type is configured. A failure closes the link before
					// the double wrap.
					_SetTagType(_lastTagType);
				}
				catch (System.InvalidOperationException e)
				{
					_devicehandle.CloseConnection();
					_devicehandle = null;
					throw new System.InvalidOperationException("Could not create valid reader object!", e);
				}
				// All eight input pins must answer with a recognised state, or construction fails
				// with the link closed.
				for (int i = 1; i < 9; i++)
				{
					GetInputPinIsHigh(i);
				}
			}
			catch (System.Exception e)
			{
				if (_devicehandle != null)
				{
					_devicehandle.CloseConnection();
				}
				throw new System.InvalidOperationException("Reader object could not be created", e);
			}
		}
		
		// destructor
		/// <summary>
		/// Destructor of the class.
		/// </summary>
		~QR15()
		{
			// The finalizer passes false, which skips the cancel and close steps and only marks
			// the instance disposed. The link is closed only by Dispose() or Close().
			Dispose(false);
		}
		
		// public methods
		/// <summary>
		/// Enables/Disables Debug output.
		/// </summary>
		/// <param name="enabled">
		/// The setting.
		/// </param>
		public void Debug(bool enabled)
		{
			// Forwards the setting to the link object, which handles any debug output.
			_devicehandle.Debug(enabled);
		}
		
		/// <summary>
		/// Asynchronous exception method.
		/// </summary>
		public System.Exception AsyncronousException()
		{
			// Returns the latest worker failure. It is not cleared after reading, so callers see
			// the same exception until a newer failure replaces it.
			return _AsynchronousException;
		}
		
		/// <summary>
		/// Retrieves the serial number of the reader.
		/// </summary>
		public string ReaderSerialNumber()
		{
			// Set once during construction. It is empty when the reader answered the serial-number
			// request with a UCO reply.
			return _Serialnumber;
		}
		
		/// <summary>
		/// Allows direct writing to the reader!
		/// </summary>
		/// <param name="toSend">
		/// The string to send.
		/// </param>
		public void ReaderDirectSend(string toSend)
		{
			// Does not take _isBusy. The caller must make sure no other operation or worker is
			// exchanging lines on the link at the same time.
			if (toSend == null)
			{
				throw new System.ArgumentNullException("toSend", "No string passed to ReaderDirectSend()");
			}
			try
			{
				// Framing used for every command: the text, a space, the checksum of text plus
				// space, and a carriage return. Passing RSN produces the same bytes the
				// constructor sends for the serial number.
				_devicehandle.send(toSend + " " + _computeCRC(toSend + " ") + "\x000d");
			}
			catch (System.Exception e)
			{
				throw new System.InvalidOperationException("Sending data to reader failed", e);
			}
		}
		
		/// <summary>
		/// Allows direct reading from the reader!
		/// </summary>
		public string ReaderDirectRead()
		{
			try
			{
				// Reads one line without taking _isBusy and removes the last five characters, the
				// space and checksum, without verifying them. A line shorter than five characters
				// makes Substring throw, which surfaces as "Reading failed".
				string temp = _devicehandle.read();
				return temp.Substring(0, temp.Length - 5);
			}
			catch (System.TimeoutException e)
			{
				// Timeouts keep their exception type, so callers can tell a silent reader apart
				// from other read failures.
				throw new System.TimeoutException("A reading timeout occurred", e);
			}
			catch (System.Exception e)
			{
				throw new System.InvalidOperationException("Reading failed", e);
			}
		}
		
		/// <summary>
		/// Gets wether the RF field powers up only when needed.
		/// </summary>
		public bool RFFieldEnabled()
		{
			// See _RF_Flag for what every operation does differently when this is false.
			return _RF_Flag;
		}
		
		/// <summary>
		/// Enables/Disables the RF Field powering up only when needed.
		/// </summary>
		/// <param name="setting">
		/// The setting to set.
		/// </param>
		public bool RFFieldEnabled(bool setting)
		{
			// Only stores the flag and sends nothing, so the change takes effect at the next
			// operation.
			_RF_Flag = setting;
			return _RF_Flag;
		}
		
		/// <summary>
		/// Gets wether the Reader is busy.
		/// </summary>
		public bool IsBusy()
		{
			// Probes the monitor with a 100 ms wait and, if it gets the monitor, releases it at
			// once. Monitor is reentrant, so on a thread that already holds _isBusy, such as
			// inside a per-item event handler, this returns false. The result may already be out
			// of date when the caller acts on it.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					return false;
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			return true;
		}

        /// <summary>
        /// Gets which antenna is currently used.
        /// </summary>
        public int AntennaSelected()
        {
            return _currentAntenna;
        }

		/// <summary>
		/// Select which antenna to use (between 1 and 16).
		/// </summary>
		/// <param name="setting">
		/// The antenna to use.
		/// </param>
		public int AntennaSelected(int setting)
		{
			// Antennas 1 to 16 are encoded as the four-bit binary value setting - 1 on output pins
			// 03, 02, 01 and 00, from high bit to low.
			if (setting > 16 || setting < 1)
			{
				throw new System.ArgumentOutOfRangeException("setting", "Please choose an antenna between 1 and 16!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					//determine output state for pin 4
					int template = setting - 1;
					// Each bit is set from highest to lowest, and its weight is subtracted when
					// the bit is set. Example: setting 11 gives template 10. 10 / 8 = 1 sets pin
					// 03 HI and leaves 2. 2 / 4 = 0 sets 02 LOW. 2 / 2 = 1 sets 01 HI and leaves
					// 0. 0 sets 00 LOW, so the pattern is 1010.
					if((template/8) > 0)
					{
						_devicehandle.send("WOP 03 HI " + _computeCRC("WOP 03 HI ") + "\x000d");
						string answer = _devicehandle.read();
						// Every pin write must be acknowledged. A failure partway leaves the
						// earlier pins already changed while _currentAntenna keeps its old value.
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
						template -= 8;
					}
					else
					{
						_devicehandle.send("WOP 03 LOW " + _computeCRC("WOP 03 LOW ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
					}
					//determine output state for pin 3
					if((template/4) > 0)
					{
						_devicehandle.send("WOP 02 HI " + _computeCRC("WOP 02 HI ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
						template -= 4;
					}
					else
					{
						_devicehandle.send("WOP 02 LOW " + _computeCRC("WOP 02 LOW ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
					}
					//determine output state for pin 2
					if((template/2) > 0)
					{
						_devicehandle.send("WOP 01 HI " + _computeCRC("WOP 01 HI ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
						template -= 2;
					}
					else
					{
						_devicehandle.send("WOP 01 LOW " + _computeCRC("WOP 01 LOW ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
					}
					//determine output state for pin 1
					if(template > 0)
					{
						_devicehandle.send("WOP 00 HI " + _computeCRC("WOP 00 HI ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
					}
					else
					{
						_devicehandle.send("WOP 00 LOW " + _computeCRC("WOP 00 LOW ") + "\x000d");
						string answer = _devicehandle.read();
						if(answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting antenna failed!");
						}
					}									

					// Stored only after all four pins were acknowledged. The byte cast loses
					// nothing because setting is at most 16.
					_currentAntenna = (byte)setting;
					return _currentAntenna;
				}
				catch (System.Exception e)
				{
					// Every failure, including the per-pin checks above, is rewrapped as "Sending
					// command to reader failed" with the original kept as the inner exception.
					throw new System.InvalidOperationException("Sending command to reader failed", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Could not acquire communication port!");
			}
		}
		
		/// <summary>
		/// Sets an Output Pin of the Reader high of low.
		/// </summary>
		/// <param name="pinNo">
		/// The pin number (between 1 and 8).
		/// </param>
		/// <param name="isHigh">
		/// The pin setting.
		/// </param>
		public void SetOutputPinHigh(int pinNo, bool isHigh)
		{
			// Pins 1 to 8 become zero-based two-digit hex in the command, so pin 1 sends 00 and
			// pin 8 sends 07.
			if (pinNo > 8 || pinNo < 1)
			{
				throw new System.ArgumentOutOfRangeException("setting", "Please choose an output pin between 1 and 8!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					if (isHigh)
					{
						// The command text is built twice, once to send and once for its checksum.
						// Both copies must stay identical whenever the format changes, or the
						// reader receives a checksum that does not match. The same rule applies to
						// every command in this class.
						_devicehandle.send("WOP " + ((byte) (pinNo - 1)).ToString("X2") + " HI " + _computeCRC("WOP " + ((byte) (pinNo - 1)).ToString("X2") + " HI ") + "\x000d");
						string tempSend = _devicehandle.read();
						// Only the exact acknowledgement counts. Any other reply throws and is
						// rewrapped by the catch below.
						if (tempSend != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting output pin failed!");
						}
					}
					else
					{
						_devicehandle.send("WOP " + ((byte) (pinNo - 1)).ToString("X2") + " LOW " + _computeCRC("WOP " + ((byte) (pinNo - 1)).ToString("X2") + " LOW ") + "\x000d");
						string tempSend = _devicehandle.read();
						if (tempSend != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting output pin failed!");
						}
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Sending command to reader failed", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Could not acquire communication port!");
			}
		}
		
		/// <summary>
		/// Reads the state of an Input Pin.
		/// </summary>
		/// <param name="pinNo">
		/// The pin number (between 1 and 8).
		/// </param>
		public bool GetInputPinIsHigh(int pinNo)
		{
			if (pinNo > 8 || pinNo < 1)
			{
				throw new System.ArgumentOutOfRangeException("setting", "Please choose an input pin between 1 and 8!");
			}
			// Failing to get the monitor throws before the try, so the finally never releases a
			// monitor this call does not hold.
			if (!System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				throw new System.InvalidOperationException("Could not acquire communication port!");
			}
			try
			{
				// Pin 3 is sent as RIP 02, followed by the checksum of that text with its trailing
				// space.
				_devicehandle.send("RIP " + ((byte) (pinNo - 1)).ToString("X2") + " " + _computeCRC("RIP " + ((byte) (pinNo - 1)).ToString("X2") + " ") + "\x000d");
				string tempSend = _devicehandle.read();
				// Replies are compared together with their checksums. HI! means high, LOW means
				// low, and anything else throws, which the catch rewraps as "Sending command to
				// reader failed".
				if (tempSend == "HI! " + _computeCRC("HI! "))
				{
					return true;
				}
				if (tempSend == "LOW " + _computeCRC("LOW "))
				{
					return false;
				}
				throw new System.InvalidOperationException("Reading input pin state failed!");
			}
			catch (System.Exception e)
			{
				throw new System.InvalidOperationException("Sending command to reader failed", e);
			}
			finally
			{
				System.Threading.Monitor.Exit(_isBusy);
			}
		}
		
		/// <summary>
		/// Tests if the reader supports a given tag type.
		/// </summary>
		/// <param name="tagType">
		/// The tag type.
		/// </param>
		public bool TagTypeSupported(TagType tagType)
		{
			// Lists exactly the two types that _SetTagType can configure. Any other value would
			// make _SetTagType throw ArgumentOutOfRangeException.
			switch (tagType)
			{
				case TagType.ISO15693ASK10:
				case TagType.ISO15693ASK100:
					return true;
				default:
					return false;
			}
		}
		
		/// <summary>
		/// Resets the reader and closes the connection.
		/// </summary>
		public void Close()
		{
			// Signals all six workers to stop, then retries _isBusy every 50 ms until it is free.
			// A worker sees its flag only after its next reply line arrives, so this can wait
			// until the reader sends something. The link is then closed while the monitor is still
			// held.
			CancelContinuousTagIdRead();
			CancelContinuousLockAfi();
			CancelContinuousLockTagBlock();
			CancelContinuousReadData();
			CancelContinuousWriteAfi();
			CancelContinuousWriteData();
			while (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
			}
			_devicehandle.CloseConnection();
		}
		
		/// <summary>
		/// Closes/Dispoes the device.
		/// </summary>
		public void Dispose()
		{
			// Suppressing finalization after the managed cleanup means the finalizer's
			// Dispose(false) will not run later.
			Dispose(true);
			System.GC.SuppressFinalize(this);
		}
		
		/// <summary>
		/// Disposes a Reader instance.
		/// </summary>
		/// <param name="disposing">
		/// True for normal disposal.
		/// </param>
		protected virtual void Dispose(bool disposing)
		{
			// The cleanup mirrors Close(), including the wait for running workers. isDisposed is
			// set afterwards in both branches, so a second Dispose call does nothing.
			if (!this.isDisposed)
			{
				if (disposing)
				{
					CancelContinuousTagIdRead();
					CancelContinuousLockAfi();
					CancelContinuousLockTagBlock();
					CancelContinuousReadData();
					CancelContinuousWriteAfi();
					CancelContinuousWriteData();
					while (!System.Threading.Monitor.TryEnter(_isBusy, 50))
					{
					}
					_devicehandle.CloseConnection();
				}
			}
			this.isDisposed = true;
		}
		
		
		/// <summary>
		/// Locks a block on a specified tag.
		/// </summary>
		/// <param name="block">
		/// The block number to lock.
		/// </param>
		/// <param name="tag">
		/// The tag to write to.
		/// </param>
		public void LockTagBlock(int block, RfidTag tag)
		{
            // Addressed lock of one block. The command carries the tag's _TagID and the block
            // number in hex. The reply is read as four lines, each with its checksum: TDT, a
            // status line that must equal 0078F0, COK and NCL.
            if(tag == null)
			{
                throw new System.ArgumentNullException("tag", "No tag was passed!");
            }
			if (block < 0)
			{
				throw new System.ArgumentOutOfRangeException("block", "Block number cannot be negative");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				try
				{
					// Reconfigures when the field is handled per operation or when this tag's type
					// differs from the one last set. Consecutive operations on tags of the same
					// type therefore skip it.
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						_SetTagType(tag._Type);
					}
					
					// X2 gives at least two hex digits: block 10 is sent as 0A, while block 300
					// becomes 12C, three digits.
					_devicehandle.send("REQ 2222" + tag._TagID + block.ToString("X2") + " CRC " + _computeCRC("REQ 2222" + tag._TagID + block.ToString("X2") + " CRC ") + "\x000d");
					
					answer = _devicehandle.read();
					
					// Without a TDT line no further lines are expected, so it throws without
					// reading more.
					if (answer != ("TDT " + _computeCRC("TDT ")))
					{
						throw new System.InvalidOperationException("No tag found!");
					}
					
					answer = _devicehandle.read();
					
					// On a wrong status line, the two remaining lines (COK and NCL) are read and
					// dropped so they are not taken as replies to the next command.
					if (answer != ("0078F0 " + _computeCRC("0078F0 ")))
					{
						answer = _devicehandle.read();
						answer = _devicehandle.read();
						throw new System.InvalidOperationException("Locking operation failed!");
					}

					answer = _devicehandle.read();
					// A missing COK leaves only the NCL line to drain before throwing.
					if (answer != ("COK " + _computeCRC("COK ")))
					{
						answer = _devicehandle.read();
						throw new System.InvalidOperationException("CRC error detected!");
					}

					answer = _devicehandle.read();
					if (answer != ("NCL " + _computeCRC("NCL ")))
					{
						throw new System.InvalidOperationException("Tag collision detected!");
					}

					// Raised while _isBusy is still held, on the caller's thread.
					if (_BlockLockedEvent != null)
					{
						_BlockLockedEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					// Every failure above, including the specific messages, becomes "Communication
					// error detected" with the original kept inside.
					throw new System.InvalidOperationException("Communication error detected", e);
				}
				finally
				{
					// Runs on both success and failure. When the field is handled per operation,
					// it sends the fixed WRR command. A failed send, or a reply other than OK!
					// 9356, releases the monitor here and throws, which replaces any exception
					// already leaving the try block.
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					// Released before the Completed event so its handlers can start another
					// operation. The event fires whether the lock succeeded or failed, but not
					// when this finally block throws.
					System.Threading.Monitor.Exit(_isBusy);
					
					if (_BlockLockCompletedEvent != null)
					{
						_BlockLockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Locks a block on an isolated tag.
		/// </summary>
		/// <param name="block">
		/// The Block number to lock.
		/// </param>
		public void LockTagBlock(int block)
		{
			// Unaddressed form: the command has no tag ID. The tag type is reapplied only when the
			// field is handled per operation; otherwise _lastTagType is assumed to be configured.
			if (block < 0)
			{
				throw new System.ArgumentOutOfRangeException("block", "Block number cannot be negative");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				try
				{
					if(!_RF_Flag)
					{
						_SetTagType(_lastTagType);
					}
					
					// Uses the same four-line reply and the same drain rules as the addressed
					// form.
					_devicehandle.send("REQ 0222" + block.ToString("X2") + " CRC " + _computeCRC("REQ 0222" + block.ToString("X2") + " CRC ") + "\x000d");
					
					answer = _devicehandle.read();
					
					if (answer != ("TDT " + _computeCRC("TDT ")))
					{
						throw new System.InvalidOperationException("No tag found!");
					}
					
					answer = _devicehandle.read();
					
					if (answer != ("0078F0 " + _computeCRC("0078F0 ")))
					{
						answer = _devicehandle.read();
						answer = _devicehandle.read();
						throw new System.InvalidOperationException("Locking tag block failed!");
					}

					answer = _devicehandle.read();
					if (answer != ("COK " + _computeCRC("COK ")))
					{
						answer = _devicehandle.read();
						throw new System.InvalidOperationException("CRC error detected!");
					}

					answer = _devicehandle.read();
					if (answer != ("NCL " + _computeCRC("NCL ")))
					{
						throw new System.InvalidOperationException("Tag collision detected!");
					}

					if (_BlockLockedEvent != null)
					{
						_BlockLockedEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error detected", e);
				}
				finally
				{
					
					// Same RF-off handling as the addressed form. It must come before the release,
					// because the command still uses the link.
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					
					if (_BlockLockCompletedEvent != null)
					{
						_BlockLockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous locking of a block on every tag that comes into range.
		/// </summary>
		/// <param name="block">
		/// The block number to lock.
		/// </param>
		public void LockTagBlocksContinuously(int block)
		{
			// Holds _isBusy only while creating and starting the worker, and releases it in
			// finally. The worker then has 50 ms to take the monitor. If another caller takes it
			// first, the worker reports "Reader was busy" through the asynchronous path instead of
			// anything being thrown here. block is not range-checked in this method.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					// Stored for _AsyncLockBlockMethod, which copies it before sending its
					// command.
					_lockBlock = block;
					_AsyncLockBlock = new System.Threading.Thread(_AsyncLockBlockMethod);
					_AsyncLockBlock.IsBackground = true;
					_AsyncLockBlock.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
				
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Cancels the continuous locking of a tag block.
		/// </summary>
		public void CancelContinuousLockTagBlock()
		{
			// Only clears the flag. The worker notices it after its next reply line, sends BRK and
			// stops once the BRA line arrives. Calling this while no worker runs has no lasting
			// effect, because the worker sets the flag to true when it starts.
			_continueLockBlock = false;
		}
		
		
		/// <summary>
		/// Reads a single tag that has to be in range and passes its ID to the Interface.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		/// <param name="afi">
		/// The AFI value of the tags to read.
		/// </param>
		public void ReadSingleTagId(TagType tagType, byte afi)
		{
			// Single inventory with an AFI filter. The one reply line is checked in order: IVF 00
			// means nothing was found, CLD is reported as a collision, TOR is treated like an
			// empty result, CCE is reported as a communication error, and anything else is taken
			// as a tag ID.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				RfidTag tempTag;
				try
				{
					if(tagType != _lastTagType || !_RF_Flag)
					{
						_SetTagType(tagType);
					}
					
					// afi is written as two hex digits, so 5 is sent as 05.
					_devicehandle.send("INV ss SSL AFI " + afi.ToString("X2") + " " + _computeCRC("INV ss SSL AFI " + afi.ToString("X2") + " ") + "\x000d");
					
					answer = _devicehandle.read();

					// Nothing found: InventoryCompletedEvent fires, and return leaves through
					// finally, which still releases the monitor and raises
					// TagIdReadCompletedEvent.
					if (answer == ("IVF 00 " + _computeCRC("IVF 00 ")))
					{
						if(_InventoryCompletedEvent != null)
						{
							_InventoryCompletedEvent(this, new System.EventArgs());
						}
						return;
					}
					
					if(answer == "CLD " + _computeCRC("CLD "))
					{
						throw new System.InvalidOperationException("A tag collision was detected (use an anticollision enabled mode)!");
					}
		
					// TOR is handled like an empty inventory rather than as an error, so callers
					// see only the completion events.
					if (answer == "TOR " + _computeCRC("TOR "))
					{
						if (_InventoryCompletedEvent != null)
						{
							_InventoryCompletedEvent(this, new System.EventArgs());
						}
						return;
					}

					if (answer == "CCE " + _computeCRC("CCE "))
					{
						throw new System.InvalidOperationException("A communication error was detected!");
					}

					// Any other line is taken as a tag ID. The last five characters, the space and
					// checksum, are removed without being verified. A 21-character reply gives a
					// 16-character ID.
					tempTag = new RfidTag(tagType);
					tempTag.TagId = answer.Substring(0, answer.Length - 5);
					tempTag.Afi = afi;
					// Queued before TagIdReadEvent fires, so a handler can take it with
					// FetchNextTag.
					lock (_TagQueue) { _TagQueue.Enqueue(tempTag); }
					if (_TagIdReadEvent != null)
					{
						_TagIdReadEvent(this, new System.EventArgs());
					}
					// Fires after the tag event, so both a found tag and an empty inventory end
					// with InventoryCompletedEvent.
					if (_InventoryCompletedEvent != null)
					{
						_InventoryCompletedEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_TagIdReadCompletedEvent != null)
					{
						_TagIdReadCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Reads a single tag that has to be in range and passes its ID to the Interface.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		public void ReadSingleTagId(TagType tagType)
		{
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					if(tagType != _lastTagType || !_RF_Flag)
					{
						_SetTagType(tagType);
					}
					
					// Same sequence without the AFI clause. The queued tag's Afi is not set here.
					_devicehandle.send("INV ss SSL " + _computeCRC("INV ss SSL ") + "\x000d");
					
					string answer = _devicehandle.read();

					if (answer == ("IVF 00 " + _computeCRC("IVF 00 ")))
					{
						if(_InventoryCompletedEvent != null)
						{
							_InventoryCompletedEvent(this, new System.EventArgs());
						}
						return;
					}
					
					if(answer == "CLD " + _computeCRC("CLD "))
					{
						throw new System.InvalidOperationException("A tag collision was detected (use an anticollision enabled mode)!");
					}
		
					if (answer == "TOR " + _computeCRC("TOR "))
					{
						if (_InventoryCompletedEvent != null)
						{
							_InventoryCompletedEvent(this, new System.EventArgs());
						}
						return;
					}

					if (answer == "CCE " + _computeCRC("CCE "))
					{
						throw new System.InvalidOperationException("A communication error was detected!");
					}

					// A tag that is not collision-free or arrives with a CCE line never reaches
					// the queue. Only the fallback branch creates tags.
					RfidTag tempTag = new RfidTag(tagType);
					tempTag.TagId = answer.Substring(0, answer.Length - 5);
					lock (_TagQueue) { _TagQueue.Enqueue(tempTag); }
					if (_TagIdReadEvent != null)
					{
						_TagIdReadEvent(this, new System.EventArgs());
					}
					if (_InventoryCompletedEvent != null)
					{
						_InventoryCompletedEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2 = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_TagIdReadCompletedEvent != null)
					{
						_TagIdReadCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of tags and putting of their IDs into the Queue (doubles possible!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		/// <param name="afi">
		/// The afi of the tags.
		/// </param>
		public void ReadTagIdsContinuously(TagType tagType, byte afi)
		{
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					// Parameters for _AsyncSCReaderMethod. _continueRead is set here rather than
					// in that worker, so a cancel issued between Start and the worker's first
					// reply still takes effect.
					_AFIFlag = true;
					_AFIvalue = afi;
					_TagType = tagType;
					_continueRead = true;
					_AsyncRead = new System.Threading.Thread(_AsyncSCReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of tags and putting of their IDs into the Queue (doubles possible!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		public void ReadTagIdsContinuously(TagType tagType)
		{
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					// The form without afi clears the filter and stores 0, the value every tag
					// queued by this run will carry.
					_AFIFlag = false;
					_AFIvalue = 0;
					_TagType = tagType;
					_continueRead = true;
					_AsyncRead = new System.Threading.Thread(_AsyncSCReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of unique tag IDs into the Queue repeatedly (doubles not possible!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		/// <param name="afi">
		/// The afi of the tags.
		/// </param>
		public void ReadUniqueTagIds(TagType tagType, byte afi)
		{
			// Starts _AsyncUReaderMethod, which sends one inventory and ends on its IVF line. It
			// never reads _continueRead, so CancelContinuousTagIdRead does not shorten it.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AFIFlag = true;
					_AFIvalue = afi;
					_TagType = tagType;
					_AsyncRead = new System.Threading.Thread(_AsyncUReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of unique tag IDs into the Queue repeatedly (doubles not possible!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		public void ReadUniqueTagIds(TagType tagType)
		{
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					// Same start as the AFI form, with the filter cleared before the worker copies
					// it.
					_AFIFlag = false;
					_AFIvalue = 0;
					_TagType = tagType;
					_AsyncRead = new System.Threading.Thread(_AsyncUReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of unique tag IDs into the Queue (doubles possible in each transmission!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		/// <param name="afi">
		/// The afi of the tags.
		/// </param>
		public void ReadUniqueTagIdsRepeatedly(TagType tagType, byte afi)
		{
			// Starts _AsyncURReaderMethod, which asks the reader to repeat the inventory (CNR)
			// until it is cancelled. A tag seen in several rounds is queued once per round.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AFIFlag = true;
					_AFIvalue = afi;
					_TagType = tagType;
					_AsyncRead = new System.Threading.Thread(_AsyncURReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of unique tag IDs into the Queue (doubles possible in each transmission!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		public void ReadUniqueTagIdsRepeatedly(TagType tagType)
		{
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AFIFlag = false;
					_AFIvalue = 0;
					_TagType = tagType;
					_AsyncRead = new System.Threading.Thread(_AsyncURReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		
		/// <summary>
		/// Starts the continuous read of unique tag IDs into the Queue repeatedly (doubles not possible!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		/// <param name="afi">
		/// The afi of the tags.
		/// </param>
		public void ReadUniqueTagIdsContinuously(TagType tagType, byte afi)
		{
			// Starts _AsyncUCReaderMethod, which runs inventory rounds from this side and sends
			// each found tag a per-tag request. The tag must answer TNR before it is queued.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AFIFlag = true;
					_AFIvalue = afi;
					_TagType = tagType;
					_AsyncRead = new System.Threading.Thread(_AsyncUCReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Starts the continuous read of unique tag IDs into the Queue (doubles not possible!). Also fires corresponding event.
		/// </summary>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		public void ReadUniqueTagIdsContinuously(TagType tagType)
		{
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AFIFlag = false;
					_AFIvalue = 0;
					_TagType = tagType;
					_AsyncRead = new System.Threading.Thread(_AsyncUCReaderMethod);
					_AsyncRead.IsBackground = true;
					_AsyncRead.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Cancels the continuous read of tags (EXPERIMENTAL).
		/// </summary>
		public void CancelContinuousTagIdRead()
		{
			// Read by the SC, UR and UC read workers. The UR and UC workers reset it to true when
			// they start, so it only affects a run already in progress.
			_continueRead = false;
		}
		
		
		/// <summary>
		/// Reads data from a tag, that has to be in range and writes it into the blocked queue.
		/// </summary>
		/// <param name="tag">
		/// The tag to read from.
		/// </param>
        /// <param name="startBlock">
		/// The first block to be read.
		/// </param>
		/// <param name="numberBlocks">
		/// The number of the blocks to read.
		/// </param>
		public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks)
		{
			// Addressed read of numberBlocks consecutive blocks. The bytes of all blocks are
			// gathered into one buffer and enqueued as a single string, followed by one
			// ReadBlockEvent.
			if (tag == null)
			{
				throw new System.ArgumentNullException("tag", "No tag was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (numberBlocks < 1)
			{
				throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				byte tempbyte = 0;
				// Fixed capacity: collecting more than 4096 bytes throws IndexOutOfRangeException,
				// which the catch below rewraps.
				byte[] allbytes = new byte[4096];
				int byteindex = 0;
				string answer = "";
				try
				{
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						_SetTagType(tag._Type);
					}						
					// One command per block, using block startBlock + i. startBlock 2 with
					// numberBlocks 3 requests blocks 02, 03 and 04. Each reply is TDT, a data
					// line, COK and NCL.
					for(int i = 0; i < numberBlocks; i++)
					{
						_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
						answer = _devicehandle.read();
						
						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							throw new System.InvalidOperationException("No tag found!");
						}
						
						answer = _devicehandle.read();
						
						// The data line must start with 00, and its last four characters must
						// equal the checksum of everything before them. The check runs before
						// anything is decoded, so a corrupted line adds no bytes.
						if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("Reading data failed!");
						}
						
						// Takes (Length - 11) / 2 hex pairs starting at index 2, so eleven
						// characters, the 00 prefix and nine trailing ones, carry no data. A
						// 19-character line gives 4 bytes. Each pair becomes high digit * 16 + low
						// digit, so 4A gives 4 * 16 + 10 = 74.
						for(int j = 0; j < (answer.Length - 11) / 2; j++)
						{
							tempbyte = (byte)(((byte.Parse(answer.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + (byte.Parse(answer.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber))));
							allbytes[byteindex] = tempbyte;
							byteindex++;
						}

						answer = _devicehandle.read();
						if (answer != ("COK " + _computeCRC("COK ")))
						{
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("CRC error detected!");
						}

						answer = _devicehandle.read();
						if (answer != ("NCL " + _computeCRC("NCL ")))
						{
							throw new System.InvalidOperationException("Tag collision detected!");
						}
					}

					// The whole buffer is decoded as UTF-8 and the first byteindex characters are
					// kept. This equals the byte count only when every byte decodes to one
					// character, as with ASCII data.
					lock (_BlockQueue) { _BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(allbytes).Substring(0, byteindex)); }

					// Raised once per call, after all blocks, while the monitor is held.
					if (_ReadBlockEvent != null)
					{
						_ReadBlockEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					// RF-off handling and monitor release happen as in the lock methods.
					// ReadBlockCompletedEvent follows even when the read failed.
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_ReadBlockCompletedEvent != null)
					{
						_ReadBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Reads data from a tag, that has to be in range and writes it into the buffer.
		/// </summary>
		/// <param name="tag">
		/// The tag to read from.
		/// </param>
        /// <param name="startBlock">
		/// The first block to be read.
		/// </param>
		/// <param name="numberBlocks">
		/// The number of the blocks to read.
		/// </param>
		/// <param name="readBuffer">
		/// The buffer to write to.
		/// </param>
		public void ReadDataFromTag(RfidTag tag, int startBlock, int numberBlocks, byte[] readBuffer)
		{
			// Same exchange as the queue-based addressed read, but the bytes go to the caller's
			// buffer instead of _BlockQueue.
			if (tag == null)
			{
				throw new System.ArgumentNullException("tag", "No tag was passed!");
			}
			if (readBuffer == null)
			{
				throw new System.ArgumentNullException("readBuffer", "No readBuffer was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (numberBlocks < 1)
			{
				throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				byte tempbyte = 0;
				byte[] allbytes = new byte[4096];
				int byteindex = 0;
				string answer = "";
				try
				{
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						_SetTagType(tag._Type);
					}						
					for(int i = 0; i < numberBlocks; i++)
					{
						_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
						answer = _devicehandle.read();
						
						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							throw new System.InvalidOperationException("No tag found!");
						}
						
						answer = _devicehandle.read();
						
						if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("Reading data failed!");
						}
						
						for(int j = 0; j < (answer.Length - 11) / 2; j++)
						{
							tempbyte = (byte)(((byte.Parse(answer.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + (byte.Parse(answer.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber))));
							allbytes[byteindex] = tempbyte;
							byteindex++;
						}
	
						answer = _devicehandle.read();
						if (answer != ("COK " + _computeCRC("COK ")))
						{
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("CRC error detected!");
						}

						answer = _devicehandle.read();
						if (answer != ("NCL " + _computeCRC("NCL ")))
						{
							throw new System.InvalidOperationException("Tag collision detected!");
						}
					}
					// Copies byteindex bytes to the start of readBuffer, which must be at least
					// that long or Array.Copy throws and the call fails. Nothing goes to
					// _BlockQueue and no ReadBlockEvent fires.
					System.Array.Copy(allbytes, readBuffer, byteindex);
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_ReadBlockCompletedEvent != null)
					{
						_ReadBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		
		/// <summary>
		/// Reads data from a tag, that has to be in range and writes it into the blocked queue.
		/// </summary>
		/// <param name="startBlock">
		/// The first block to be read.
		/// </param>
		/// <param name="numberBlocks">
		/// The number of the blocks to read.
		/// </param>
		public void ReadDataFromTag(int startBlock, int numberBlocks)
		{
			// Same per-block exchange as the addressed read, but with REQ 0220 and no tag ID. The
			// tag type is reapplied only when the field is handled per operation.
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (numberBlocks < 1)
			{
				throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				byte tempbyte = 0;
				byte[] allbytes = new byte[4096];
				int byteindex = 0;
				string answer = "";
				try
				{
					if(!_RF_Flag)
					{
						_SetTagType(_lastTagType);
					}						
					for(int i = 0; i < numberBlocks; i++)
					{
						// Only the block number follows the command code, so startBlock 0 sends
						// REQ 022000 before CRC and its checksum.
						_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
						answer = _devicehandle.read();
						
						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							throw new System.InvalidOperationException("No tag found!");
						}
						
						answer = _devicehandle.read();
						
						if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("Reading data failed!");
						}
						
						for(int j = 0; j < (answer.Length - 11) / 2; j++)
						{
							tempbyte = (byte)(((byte.Parse(answer.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + (byte.Parse(answer.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber))));
							allbytes[byteindex] = tempbyte;
							byteindex++;
						}
	
						answer = _devicehandle.read();
						if (answer != ("COK " + _computeCRC("COK ")))
						{
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("CRC error detected!");
						}

						answer = _devicehandle.read();
						if (answer != ("NCL " + _computeCRC("NCL ")))
						{
							throw new System.InvalidOperationException("Tag collision detected!");
						}
					}

					lock (_BlockQueue) { _BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(allbytes).Substring(0, byteindex)); }
					
					if (_ReadBlockEvent != null)
					{
						_ReadBlockEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_ReadBlockCompletedEvent != null)
					{
						_ReadBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Reads data from a tag, that has to be in range and writes it into the buffer.
		/// </summary>
		/// <param name="startBlock">
		/// The first block to be read.
		/// </param>
		/// <param name="numberBlocks">
		/// The number of the blocks to read.
		/// </param>
		/// <param name="readBuffer">
		/// The buffer to write to.
		/// </param>
		public void ReadDataFromTag(int startBlock, int numberBlocks, byte[] readBuffer)
		{
			// Buffer form of the unaddressed read. readBuffer is checked for null before the block
			// arguments.
			if (readBuffer == null)
			{
				throw new System.ArgumentNullException("readBuffer", "No readBuffer was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (numberBlocks < 1)
			{
				throw new System.ArgumentOutOfRangeException("numberBlocks", "Number of Blocks to read must be at least 1!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				byte tempbyte = 0;
				byte[] allbytes = new byte[4096];
				int byteindex = 0;
				string answer = "";
				try
				{
					if(!_RF_Flag)
					{
						_SetTagType(_lastTagType);
					}						
					for(int i = 0; i < numberBlocks; i++)
					{
						_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
						answer = _devicehandle.read();
						
						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							throw new System.InvalidOperationException("No tag found!");
						}
						
						answer = _devicehandle.read();
						
						if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("Reading data failed!");
						}
						
						for(int j = 0; j < (answer.Length - 11) / 2; j++)
						{
							tempbyte = (byte)(((byte.Parse(answer.Substring(2 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + (byte.Parse(answer.Substring(3 + (j * 2), 1), System.Globalization.NumberStyles.HexNumber))));
							allbytes[byteindex] = tempbyte;
							byteindex++;
						}
	
						answer = _devicehandle.read();
						if (answer != ("COK " + _computeCRC("COK ")))
						{
							answer = _devicehandle.read();
							throw new System.InvalidOperationException("CRC error detected!");
						}

						answer = _devicehandle.read();
						if (answer != ("NCL " + _computeCRC("NCL ")))
						{
							throw new System.InvalidOperationException("Tag collision detected!");
						}
					}

					// As in the addressed buffer form, only the first byteindex bytes of
					// readBuffer are overwritten.
					System.Array.Copy(allbytes, readBuffer, byteindex);
				}
				catch (System.Exception e)
				{
					
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_ReadBlockCompletedEvent != null)
					{
						_ReadBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		
		/// <summary>
		/// Begins reading data from every tag coming into range and writing it to the blocked queue (doubles possible!). Also fires respective event.
		/// </summary>
		/// <param name="startBlock">
		/// The first block to read.
		/// </param>
		public void ReadDataFromTagsContinuously(int startBlock)
		{
			// Takes only a start block. _AsyncReadBlockMethod issues one repeated read (CNR) of
			// that block and queues each successful data line as its own string.
			if(startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "The block to read has to be a non-negative number!");
			}

			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_readBlock = startBlock;
					_AsyncReadData = new System.Threading.Thread(_AsyncReadBlockMethod);
					_AsyncReadData.IsBackground = true;
					_AsyncReadData.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start asynchronous worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}

		
		/// <summary>
		/// Cancels the continuous read of tags (EXPERIMENTAL).
		/// </summary>
		public void CancelContinuousReadData()
		{
			// Stops _AsyncReadBlockMethod after its next reply line. It does not affect the
			// single-read methods.
			_continueReadData = false;
		}
		
		
		/// <summary>
		/// Returns the next block and removes it from the Queue.
		/// </summary>
		public string FetchNextBlock()
		{
			try
			{
				// Blocks come out in the order they were added. Queue.Dequeue throws on an empty
				// queue, and any exception here becomes "Tried accessing block from empty queue".
				lock (_BlockQueue) { return _BlockQueue.Dequeue(); }
			}
			catch (System.Exception e)
			{
				throw new System.InvalidOperationException("Tried accessing block from empty queue", e);
			}
		}

		/// <summary>
		/// Empties the block Queue.
		/// </summary>
		public void EmptyBlockQueue()
		{
			// Locks the queue so a worker cannot enqueue in the middle of the clear.
			lock (_BlockQueue) { _BlockQueue.Clear(); }
		}
		
		
		/// <summary>
		/// Writes string data on a tag, that has to be in range of the reader.
		/// </summary>
		/// <param name="tag">
		/// The tag to write to.
		/// </param>
		/// <param name="data">
		/// The string to write.
		/// </param>
		/// <param name="startBlock">
		/// The starting block to write to.
		/// </param>
		public void WriteDataOnTag(RfidTag tag, string data, int startBlock)
		{
			// Splits the UTF-8 bytes of data into blocks of the tag's block size and writes them
			// from startBlock upward, one command per block, raising WriteBlockEvent after each.
			if (tag == null)
			{
				throw new System.ArgumentNullException("tag", "No tag was passed!");
			}
			if (data == null)
			{
				throw new System.ArgumentNullException("data", "No data string was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				int numberBlocks = 0;
				byte[] writeBuffer = new byte[1024];
				System.Text.StringBuilder tempBlock = new System.Text.StringBuilder();
				string answer = "";
				try
				{
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						_SetTagType(tag._Type);
					}						
					try
					{
						// Ceiling division. With 10 bytes and block size 4, 10 % 4 = 2 adds one to
						// 10 / 4 = 2, giving 3 blocks. Empty data gives 0 blocks, so nothing is
						// sent but WriteBlockCompletedEvent still fires.
						numberBlocks = (((System.Text.Encoding.UTF8.GetByteCount(data)) % (_computeBlockSize(tag)) == 0) ? 0 : 1) + ((System.Text.Encoding.UTF8.GetByteCount(data)) / (_computeBlockSize(tag)));
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Computing block size failed!", e);
					}
					writeBuffer = System.Text.Encoding.UTF8.GetBytes(data);
					for(int i = 0; i < numberBlocks; i++)
					{
						tempBlock.Remove(0, tempBlock.Length);
						// Each byte becomes two hex digits, and positions past the end of the data
						// become 00. With 10 bytes in 4-byte blocks, the third block holds bytes 8
						// and 9 followed by 0000.
						for(int j = 0; j < (_computeBlockSize(tag)); j++)
						{
							if(writeBuffer.Length > (i * _computeBlockSize(tag)) + j)
							{
								tempBlock.Append(writeBuffer[(i * (_computeBlockSize(tag))) + j].ToString("X2"));
							}
							else
							{
								tempBlock.Append("00");
							}
						}
						// The fourth character of _TagID selects the command code: 7 selects 6221,
						// anything else 2221. The data hex follows the block number directly.
						_devicehandle.send("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC " + _computeCRC("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC ") + "\x000d");
						answer = _devicehandle.read();
						
						// Without a TDT line the write is not yet treated as failed. The same
						// block is read back and compared with what was sent, and only a missing
						// tag or a mismatch throws.
						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
							answer = _devicehandle.read();
							if(answer != ("TDT " + _computeCRC("TDT ")))
							{
								throw new System.InvalidOperationException("No tag found!");
							}							
							answer = _devicehandle.read();
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							// Compares the hex just sent with the same number of characters from
							// index 2 of the read-back line, so 41424344 is checked against
							// characters 2 to 9.
							if (tempBlock.ToString() != answer.Substring(2, tempBlock.ToString().Length))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}
							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						else
						{
							// With TDT, the reply continues with a status line (00 prefix and
							// checksum checked), COK and NCL, and is drained on failure as in the
							// lock methods.
							answer = _devicehandle.read();
							
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}

							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}
	
							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						// Raised once per block written, with the monitor still held, so a handler
						// sees progress before the call returns.
						if (_WriteBlockEvent != null)
						{
							_WriteBlockEvent(this, new System.EventArgs());
						}
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_WriteBlockCompletedEvent != null)
					{
						_WriteBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Writes the supplied bytes onto the tag.
		/// </summary>
		/// <param name="tag">
		/// The tag to write to.
		/// </param>
		/// <param name="startBlock">
		/// The starting block to write to.
		/// </param>
		/// <param name="writeBuffer">
		/// The bytes to write.
		/// </param>
		public void WriteDataOnTag(RfidTag tag, int startBlock, byte[] writeBuffer)
		{
			if (tag == null)
			{
				throw new System.ArgumentNullException("tag", "No tag was passed!");
			}
			if (writeBuffer == null)
			{
				throw new System.ArgumentNullException("writeBuffer", "No writeBuffer was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				int numberBlocks = 0;
				byte[] writeBuffer2 = new byte[1024];
				System.Text.StringBuilder tempBlock = new System.Text.StringBuilder();
				string answer = "";
				try
				{
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						_SetTagType(tag._Type);
					}						
					try
					{
						// Same block layout as the string form, counted in raw bytes. With 9 bytes
						// and 8-byte blocks, the result is 1 + 1 = 2 blocks, and the second holds
						// one byte and seven 00 pairs.
						numberBlocks = ((writeBuffer.Length % (_computeBlockSize(tag)) == 0) ? 0 : 1) + ((writeBuffer.Length) / (_computeBlockSize(tag)));
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Computing block size failed!", e);
					}
					// writeBuffer2 is only another reference to the caller's array.
					writeBuffer2 = writeBuffer;
					for(int i = 0; i < numberBlocks; i++)
					{
						tempBlock.Remove(0, tempBlock.Length);
						for(int j = 0; j < (_computeBlockSize(tag)); j++)
						{
							if(writeBuffer.Length > (i * _computeBlockSize(tag)) + j)
							{
								tempBlock.Append(writeBuffer2[(i * (_computeBlockSize(tag))) + j].ToString("X2"));
							}
							else
							{
								tempBlock.Append("00");
							}
						}
						_devicehandle.send("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC " + _computeCRC("REQ " + (tag._TagID.Substring(3, 1) == "7" ? "6221" : "2221") + tag._TagID + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC ") + "\x000d");
						
						answer = _devicehandle.read();
	
						// The fallback read-back and its comparison work the same way as in the
						// string form.
						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							_devicehandle.send("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 2220" + tag._TagID + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
							answer = _devicehandle.read();
							if(answer != ("TDT " + _computeCRC("TDT ")))
							{
								throw new System.InvalidOperationException("No tag found!");
							}
							answer = _devicehandle.read();
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							if (tempBlock.ToString() != answer.Substring(2, tempBlock.ToString().Length))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}
							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						else
						{				
							answer = _devicehandle.read();
							
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}

							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}
	
							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						if (_WriteBlockEvent != null)
						{
							_WriteBlockEvent(this, new System.EventArgs());
						}
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_WriteBlockCompletedEvent != null)
					{
						_WriteBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Writes a string onto a tag.
		/// </summary>
		/// <param name="startBlock">
		/// The first block to write to.
		/// </param>
		/// <param name="data">
		/// The string to write.
		/// </param>
		public void WriteDataOnTag(string data, int startBlock)
		{
			// Unaddressed write with a fixed 4-byte block size, because no tag is available to
			// pass to _computeBlockSize.
			if (data == null)
			{
				throw new System.ArgumentNullException("data", "No data string was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				int numberBlocks = 0;
				byte[] writeBuffer = new byte[1024];
				System.Text.StringBuilder tempBlock = new System.Text.StringBuilder();
				string answer = "";
				try
				{
					// A failure here is wrapped once as "Setting tag type failed" and again by the
					// outer catch.
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							throw new System.InvalidOperationException("Setting tag type failed!", e);
						}
					}						

					try
					{
						// Same ceiling division with block size 4: 5 bytes give 1 + 1 = 2 blocks,
						// the second being the fifth byte plus 000000.
						numberBlocks = (((System.Text.Encoding.UTF8.GetByteCount(data)) % (4) == 0) ? 0 : 1) + ((System.Text.Encoding.UTF8.GetByteCount(data)) / (4));
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Computing block size failed!", e);
					}
						
					writeBuffer = System.Text.Encoding.UTF8.GetBytes(data);
					for(int i = 0; i < numberBlocks; i++)
					{
						tempBlock.Remove(0, tempBlock.Length);
						for(int j = 0; j < 4; j++)
						{
							if(writeBuffer.Length > (i * 4) + j)
							{
								tempBlock.Append(writeBuffer[(i * 4) + j].ToString("X2"));
							}
							else
							{
								tempBlock.Append("00");
							}
							
						}

                        // REQ 0221 carries no tag ID. The read-back fallback uses REQ 0220 for the
                        // same block.
                        _devicehandle.send("REQ 0221" + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC " + _computeCRC("REQ 0221" + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC ") + "\x000d");
						
						answer = _devicehandle.read();

						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
							answer = _devicehandle.read();
							if(answer != ("TDT " + _computeCRC("TDT ")))
							{
								throw new System.InvalidOperationException("No tag found!");
							}
							answer = _devicehandle.read();
							
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							
							if (tempBlock.ToString() != answer.Substring(2, tempBlock.ToString().Length))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}

							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}

							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						else
						{
							answer = _devicehandle.read();
		
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}

							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}

							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						if (_WriteBlockEvent != null)
						{
							_WriteBlockEvent(this, new System.EventArgs());
						}
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_WriteBlockCompletedEvent != null)
					{
						_WriteBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Writes a byte array onto a tag.
		/// </summary>
		/// <param name="startBlock">
		/// The first block to write to.
		/// </param>
		/// <param name="writeBuffer">
		/// The byte array to write.
		/// </param>
		public void WriteDataOnTag(int startBlock, byte[] writeBuffer)
		{
			// Byte-array form of the unaddressed write, with the same 4-byte blocks and the same
			// read-back fallback.
			if (writeBuffer == null)
			{
				throw new System.ArgumentNullException("writeBuffer", "No writeBuffer was passed!");
			}
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "Block number cannot be negative");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				int numberBlocks = 0;
				byte[] writeBuffer2 = new byte[1024];
				System.Text.StringBuilder tempBlock = new System.Text.StringBuilder();
				string answer = "";
				try
				{
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							throw new System.InvalidOperationException("Setting tag type failed!", e);
						}
					}						

					try
					{
						// 8 bytes give 0 + 2 = 2 blocks, with no padding needed.
						numberBlocks = ((writeBuffer.Length % (4) == 0) ? 0 : 1) + ((writeBuffer.Length) / (4));
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Computing block size failed!", e);
					}
					
					writeBuffer2 = writeBuffer;
					for(int i = 0; i < numberBlocks; i++)
					{
						tempBlock.Remove(0, tempBlock.Length);
						for(int j = 0; j < 4; j++)
						{
							if(writeBuffer.Length > (i * 4) + j)
							{
								tempBlock.Append(writeBuffer2[(i * 4) + j].ToString("X2"));
							}
							else
							{
								tempBlock.Append("00");
							}
						}

						_devicehandle.send("REQ 0221" + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC " + _computeCRC("REQ 0221" + (startBlock + i).ToString("X2") + tempBlock.ToString() + " CRC ") + "\x000d");
						
						answer = _devicehandle.read();

						if (answer != ("TDT " + _computeCRC("TDT ")))
						{
							_devicehandle.send("REQ 0220" + (startBlock + i).ToString("X2") + " CRC " + _computeCRC("REQ 0220" + (startBlock + i).ToString("X2") + " CRC ") + "\x000d");
							answer = _devicehandle.read();
							if(answer != ("TDT " + _computeCRC("TDT ")))
							{
								throw new System.InvalidOperationException("No tag found!");
							}
							answer = _devicehandle.read();
							
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							
							if (tempBlock.ToString() != answer.Substring(2, tempBlock.ToString().Length))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}
							
							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}
							
							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						else
						{
							answer = _devicehandle.read();
							
							if (!answer.StartsWith("00") || answer.Substring(answer.Length - 4, 4) != (_computeCRC(answer.Substring(0, answer.Length - 4))))
							{
								answer = _devicehandle.read();
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("Writing data failed!");
							}

							answer = _devicehandle.read();
							if (answer != ("COK " + _computeCRC("COK ")))
							{
								answer = _devicehandle.read();
								throw new System.InvalidOperationException("CRC error detected!");
							}

							answer = _devicehandle.read();
							if (answer != ("NCL " + _computeCRC("NCL ")))
							{
								throw new System.InvalidOperationException("Tag collision detected!");
							}
						}
						if (_WriteBlockEvent != null)
						{
							_WriteBlockEvent(this, new System.EventArgs());
						}
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error between reader and PC", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_WriteBlockCompletedEvent != null)
					{
						_WriteBlockCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Begins to continuously write the supplied string data onto any tag that comes into range.
		/// </summary>
		/// <param name="data">
		/// The data to write.
		/// </param>
		/// <param name="startBlock">
		/// The block to write to.
		/// </param>
		/// <param name="tagType">
		/// The type of the tag.
		/// </param>
		public void WriteDataOnTagsContinuously(string data, int startBlock, TagType tagType)
		{
			if (data == null)
			{
				throw new System.ArgumentNullException("data", "No data to write was passed!");
			}

			// Only four characters are kept. Longer data is cut to its first four, and shorter
			// data is padded with spaces on the right, so AB becomes AB followed by two spaces.
			try
			{
				if (data.Length > 4)
				{
					_writeData = data.Substring(0, 4);
				}
				else if (data.Length < 4)
				{
					_writeData = data.PadRight(4);
				}
				else
				{
					_writeData = data;
				}
			}
			catch (System.ArgumentOutOfRangeException e)
			{
				throw new System.ArgumentOutOfRangeException("Tag type supplied is not supported by reader!", e);
			}
				
			// startBlock is validated only after _writeData has been stored.
			if (startBlock < 0)
			{
				throw new System.ArgumentOutOfRangeException("startBlock", "startBlock has to be zero or greater!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					// The worker hex-encodes the stored text and writes it with a repeated
					// unaddressed write at this block. tagType is applied by the worker through
					// _SetTagType.
					_writeBlock = startBlock;
					_TagType = tagType;
					_AsyncWriteData = new System.Threading.Thread(_AsyncWriteBlockMethod);
					_AsyncWriteData.IsBackground = true;
					_AsyncWriteData.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Could not start background worker thread", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Cancels the continuous write of data onto tags (EXPERIMENTAL).
		/// </summary>
		public void CancelContinuousWriteData()
		{
			// Stops _AsyncWriteBlockMethod after its next reply line.
			_continueWriteData = false;
		}
		
		
		/// <summary>
		/// Writes the AFI value on a tag, that has to be in range of the reader.
		/// </summary>
		/// <param name="tag">
		/// The tag to write to.
		/// </param>
		/// <param name="afi">
		/// The AFI value to write.
		/// </param>
		public void WriteAfi(RfidTag tag, byte afi)
		{
			// Addressed AFI write: REQ 2227 with the tag ID and the AFI as two hex digits. Each
			// send and read has its own try, so link failures carry "Communication error with
			// reader", and all of them are then rewrapped as "Communication error detected".
			if (tag == null)
			{
				throw new System.ArgumentNullException("tag", "No tag was passed!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				try
				{
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						_SetTagType(tag._Type);
					}

					try
					{
						_devicehandle.send("REQ 2227" + tag._TagID + afi.ToString("X2") + " CRC " + _computeCRC("REQ 2227" + tag._TagID + afi.ToString("X2") + " CRC ") + "\x000d");
						
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}

					if (answer != ("TDT " + _computeCRC("TDT ")))
					{
						throw new System.InvalidOperationException("No tag found!");
					}
												
					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					// Same four-line reply as the lock commands: TDT, 0078F0, COK and NCL.
					if (answer != ("0078F0 " + _computeCRC("0078F0 ")))
					{
						// The drain reads are inside an empty catch, so a failure while draining
						// cannot replace the "Writing AFI failed" error.
						try
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("Writing AFI failed!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("COK " + _computeCRC("COK ")))
					{
						try
						{
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("CRC error detected!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("NCL " + _computeCRC("NCL ")))
					{
						throw new System.InvalidOperationException("Tag collision detected!");
					}

					if (_WriteAfiEvent != null)
					{
						_WriteAfiEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error detected", e);
				}
				finally
				{
					// In the AFI methods, a failed WRR send here is reported as "Communication
					// error with reader" rather than "Couldn't turn off RF power".
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Communication error with reader!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					
					if (_WriteAfiCompletedEvent != null)
					{
						_WriteAfiCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Writes an AFI value on an isolated tag.
		/// </summary>
		/// <param name="afi">
		/// The afi value to write.
		/// </param>
		public void WriteAfi(byte afi)
		{
			// Unaddressed form using REQ 0227. The reply handling, draining and events are the
			// same as in the addressed form.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				try
				{
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							throw new System.InvalidOperationException("Could not set tag type!", e);
						}
					}						
					

					try
					{
						// The AFI follows the command code directly, so afi 10 sends REQ 02270A
						// before CRC.
						_devicehandle.send("REQ 0227" + afi.ToString("X2") + " CRC " + _computeCRC("REQ 0227" + afi.ToString("X2") + " CRC ") + "\x000d");
						
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("TDT " + _computeCRC("TDT ")))
					{
						throw new System.InvalidOperationException("No tag found!");
					}
					
					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("0078F0 " + _computeCRC("0078F0 ")))
					{
						try
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("Writing AFI failed!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("COK " + _computeCRC("COK ")))
					{
						try
						{
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("CRC error detected!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("NCL " + _computeCRC("NCL ")))
					{
						throw new System.InvalidOperationException("Tag collision detected!");
					}

					if (_WriteAfiEvent != null)
					{
						_WriteAfiEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error detected", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Communication error with reader!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					
					if (_WriteAfiCompletedEvent != null)
					{
						_WriteAfiCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Begins the continous write of AFI values onto any tag that comes into range.
		/// </summary>
		/// <param name="afi">
		/// The afi value to write.
		/// </param>
		public void WriteAfiContinuously(byte afi)
		{
			// Stores afi for _AsyncWriteAFIMethod, which sends one repeated (CNR) unaddressed AFI
			// write and raises WriteAfiEvent for each successful status line until it is
			// cancelled.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AsyncAFI = afi;
					_AsyncWriteAFI = new System.Threading.Thread(_AsyncWriteAFIMethod);
					_AsyncWriteAFI.IsBackground = true;
					_AsyncWriteAFI.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Starting background worker thread failed", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Cancels the continous write of AFI values onto tags (EXPERIMENTAL).
		/// </summary>
		public void CancelContinuousWriteAfi()
		{
			// Stops _AsyncWriteAFIMethod after its next reply line.
			_continueWriteAFI = false;
		}
		
		
		/// <summary>
		/// Locks the AFI value stored on the supplied tag, that has ot be in range.
		/// </summary>
		/// <param name="tag">
		/// The tag to lock on.
		/// </param>
		public void LockAfi(RfidTag tag)
		{
			// REQ 2228 with only the tag ID. The reply and drain rules match WriteAfi, including
			// the "Writing AFI failed" message for a wrong status line.
			if (tag == null)
			{
				throw new System.ArgumentNullException("tag", "No tag was passed!");
			}
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				try
				{
					if(!_RF_Flag || tag._Type != _lastTagType)
					{
						try
						{
							_SetTagType(tag._Type);
						}
						catch (System.Exception e)
						{
							throw new System.InvalidOperationException("Could not set tag type!", e);
						}
					}						
					
					try
					{
						// Unlike the AFI write, no value follows the tag ID; " CRC " and the
						// checksum come right after it.
						_devicehandle.send("REQ 2228" + tag._TagID + " CRC " + _computeCRC("REQ 2228" + tag._TagID + " CRC ") + "\x000d");
						
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					if (answer != ("TDT " + _computeCRC("TDT ")))
					{
						throw new System.InvalidOperationException("No tag found!");
					}
					
					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("0078F0 " + _computeCRC("0078F0 ")))
					{
						try
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("Writing AFI failed!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("COK " + _computeCRC("COK ")))
					{
						try
						{
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("CRC error detected!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("NCL " + _computeCRC("NCL ")))
					{
						throw new System.InvalidOperationException("Tag collision detected!");
					}

					if (_LockAfiEvent != null)
					{
						_LockAfiEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error detected", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Communication error with reader!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_LockAfiCompletedEvent != null)
					{
						_LockAfiCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Locks the AFI value stored on an isolated tag.
		/// </summary>
		public void LockAfi()
		{
			// Unaddressed form using REQ 0228, with no arguments at all in the command.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				string answer = "";
				try
				{
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							throw new System.InvalidOperationException("Could not set tag type!", e);
						}
					}						
					
					try
					{
						_devicehandle.send("REQ 0228 CRC " + _computeCRC("REQ 0228 CRC ") + "\x000d");
						
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					if (answer != ("TDT " + _computeCRC("TDT ")))
					{
						throw new System.InvalidOperationException("No tag found!");
					}
					
					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("0078F0 " + _computeCRC("0078F0 ")))
					{
						try
						{
							answer = _devicehandle.read();
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("Writing AFI failed!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("COK " + _computeCRC("COK ")))
					{
						try
						{
							answer = _devicehandle.read();
						}
						catch
						{
						}
						throw new System.InvalidOperationException("CRC error detected!");
					}

					try
					{
						answer = _devicehandle.read();
					}
					catch (System.Exception e)
					{
						throw new System.InvalidOperationException("Communication error with reader!", e);
					}
					
					if (answer != ("NCL " + _computeCRC("NCL ")))
					{
						throw new System.InvalidOperationException("Tag collision detected!");
					}

					if (_LockAfiEvent != null)
					{
						_LockAfiEvent(this, new System.EventArgs());
					}
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Communication error detected", e);
				}
				finally
				{
					if(!_RF_Flag)
					{
						string answer2;
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							answer2 = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Communication error with reader!", e);
						}
						if (answer2 != "OK! 9356")
						{
							System.Threading.Monitor.Exit(_isBusy);
							throw new System.InvalidOperationException("Couldn't turn off RF power!");
						}
					}
					System.Threading.Monitor.Exit(_isBusy);

					if (_LockAfiCompletedEvent != null)
					{
						_LockAfiCompletedEvent(this, new System.EventArgs());
					}
				}
			}
			else
			{
				// Unlike the other methods, the busy branch raises LockAfiCompletedEvent before
				// throwing, so Completed handlers run even though no command was sent.
				if (_LockAfiCompletedEvent != null)
				{
					_LockAfiCompletedEvent(this, new System.EventArgs());
				}
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Begins the continuous locking of the AFI value of any tag that comes into range.
		/// </summary>
		public void LockAfiContinuously()
		{
			// Starts _AsyncLockAFIMethod, which needs no parameters, under the same brief hold of
			// _isBusy as the other starters.
			if (System.Threading.Monitor.TryEnter(_isBusy, 100))
			{
				try
				{
					_AsyncLockAFI = new System.Threading.Thread(_AsyncLockAFIMethod);
					_AsyncLockAFI.IsBackground = true;
					_AsyncLockAFI.Start();
				}
				catch (System.Exception e)
				{
					throw new System.InvalidOperationException("Starting background worker thread failed", e);
				}
				finally
				{
					System.Threading.Monitor.Exit(_isBusy);
				}
			}
			else
			{
				throw new System.InvalidOperationException("Port is busy!");
			}
		}
		
		/// <summary>
		/// Cancels the continous locking of AFI values of tags (EXPERIMENTAL).
		/// </summary>
		public void CancelContinuousLockAfi()
		{
			// Stops _AsyncLockAFIMethod after its next reply line.
			_continueLockAFI = false;
		}
		
		
		/// <summary>
		/// Returns the next tag object and removes it from the Queue.
		/// </summary>
		public RfidTag FetchNextTag()
		{
			    try
			    {
				    // Tags come out in arrival order. Only the empty-queue
				    // InvalidOperationException from Dequeue is caught and rewrapped.
				    lock (_TagQueue) { return _TagQueue.Dequeue(); }
    }
			    catch (System.InvalidOperationException e)
			    {
				    throw new System.InvalidOperationException("The tag queue is empty!", e);
			    }
		}

		/// <summary>
		/// Empties the tag Queue.
		/// </summary>
		public void EmptyTagQueue()
		{
			// Locks the queue so a worker cannot enqueue in the middle of the clear.
			lock (_TagQueue) { _TagQueue.Clear(); }
		}
		
		// public events
		/// <summary>
		/// This event is fired when a single read is completed.
		/// </summary>
		public event System.EventHandler InventoryCompletedEvent
		{
			// Synchronized makes add and remove lock on this instance, so concurrent subscriptions
			// from several threads do not lose updates to the delegate.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_InventoryCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_InventoryCompletedEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when a single tag is found and added to the tag queue.
		/// </summary>
		public event System.EventHandler TagIdReadEvent
		{
			// Raised once per tag added to _TagQueue. Single reads raise it on the caller's thread
			// and workers on their background thread, in both cases with _isBusy held.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_TagIdReadEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_TagIdReadEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when a Tag ID read has been completed.
		/// </summary>
		public event System.EventHandler TagIdReadCompletedEvent
		{
			// Raised after single reads and read workers finish, and also when a worker could not
			// get the monitor, always outside _isBusy.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_TagIdReadCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_TagIdReadCompletedEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when a Tag is locked.
		/// </summary>
		public event System.EventHandler BlockLockedEvent
		{
			// Single locks raise it after the full four-line reply. The continuous worker raises
			// it for each checksum-valid line starting with 00.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_BlockLockedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_BlockLockedEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when a tag locking is completed.
		/// </summary>
		public event System.EventHandler BlockLockCompletedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_BlockLockCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_BlockLockCompletedEvent -= value;
			}
		}
		
		/// <summary>
		/// This event is fired when a tag is read.
		/// </summary>
		public event System.EventHandler ReadBlockEvent
		{
			// Signals that one string was added to _BlockQueue. The buffer forms of
			// ReadDataFromTag do not raise it.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_ReadBlockEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_ReadBlockEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when the reading of a block is completed.
		/// </summary>
		public event System.EventHandler ReadBlockCompletedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_ReadBlockCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_ReadBlockCompletedEvent -= value;
			}
		}
		
		/// <summary>
		/// This event is fired when data is written.
		/// </summary>
		public event System.EventHandler WriteBlockEvent
		{
			// Single writes raise it per block written. The continuous writer raises it per
			// successful status line.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_WriteBlockEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_WriteBlockEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when the writing of data is completed.
		/// </summary>
		public event System.EventHandler WriteBlockCompletedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_WriteBlockCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_WriteBlockCompletedEvent -= value;
			}
		}
		
		/// <summary>
		/// This event is fired when an AFI value is written.
		/// </summary>
		public event System.EventHandler WriteAfiEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_WriteAfiEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_WriteAfiEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when writing the AFI value is completed.
		/// </summary>
        public event System.EventHandler WriteAfiCompletedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_WriteAfiCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_WriteAfiCompletedEvent -= value;
			}
		}
		
		/// <summary>
		/// This event is fired when the AFI value is locked on a tag.
		/// </summary>
		public event System.EventHandler LockAfiEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_LockAfiEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_LockAfiEvent -= value;
			}
		}

		/// <summary>
		/// This event is fired when the process of locking the AFI value is completed.
		/// </summary>
		public event System.EventHandler LockAfiCompletedEvent
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_LockAfiCompletedEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_LockAfiCompletedEvent -= value;
			}
		}
		
		/// <summary>
		/// This event is fired when an asynchronous method encounters an exception.
		/// </summary>
		public event System.EventHandler AsynchronousExceptionEvent
		{
			// Carries no details. Handlers read AsyncronousException() to get the stored
			// exception.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				_AsynchronousExceptionEvent += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				_AsynchronousExceptionEvent -= value;
			}
		}
		
		
		/// <summary>
		/// One inventory pass on a worker thread. It sends INV ss with an optional AFI clause and
		/// reads lines until a BRA line or a checksum-valid IVF line ends it. Failures are stored
		/// in _AsynchronousException and signalled by event; nothing is thrown out of the thread.
		/// </summary>
		private void _AsyncUReaderMethod()
		{
			// Runs after the starter releases _isBusy. If another operation took it within 50 ms,
			// the busy failure and TagIdReadCompletedEvent are raised without touching the link,
			// and the finally below does not run because this branch lies outside the try.
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
				if (_TagIdReadCompletedEvent != null)
				{
					_TagIdReadCompletedEvent(this, new System.EventArgs());
				}
			}
			else
			{
				try
				{
					// The filter settings are copied once so the command matches the settings at
					// start. Queued tags still read _AFIvalue directly.
					byte tAFIvalue = _AFIvalue;
					bool tAFIFlag = _AFIFlag;
					string tempString;
					RfidTag tempTag;
					if(_TagType != _lastTagType || !_RF_Flag)
					{
						try
						{
							// _SetTagType updates _lastTagType, which is the type given to every
							// queued tag.
							_SetTagType(_TagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							// return inside the try still runs the finally below, so the monitor
							// is released and TagIdReadCompletedEvent fires.
							return;
						}
					}
					
					string answer = "";
					try
					{
						// With a filter the text is INV ss AFI xx followed by the checksum.
						// Without one, the checksum follows INV ss directly, because the AFI
						// clause carries its own trailing space.
						_devicehandle.send("INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "") + _computeCRC("INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "")) + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					
					while (true)
					{
						try
						{
							answer = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
						// BRA is recognised by its prefix and the checksum of "BRA " at the end.
						// IVF is recognised by its prefix and a checksum over the whole line, so
						// the rest of its text may vary.
						if(answer.StartsWith("BRA ") && answer.EndsWith(_computeCRC("BRA ")))
						{
							break;
						}
						else if(answer.StartsWith("IVF ") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
						{	
							if(_InventoryCompletedEvent != null)
							{
								_InventoryCompletedEvent(this, new System.EventArgs());
							}
							break;
						}
						else if(answer.Length > 9)
						{
							if(_computeCRC(answer.Substring(0, answer.Length - 4)) == answer.Substring(answer.Length - 4, 4))
							{
								tempString = answer.Substring(0, answer.Length - 5);
								tempTag = new RfidTag(_lastTagType);
								tempTag.TagId = tempString;
								tempTag.Afi = _AFIvalue;
								lock (_TagQueue) { _TagQueue.Enqueue(tempTag); }
								if (_TagIdReadEvent != null)
								{
									_TagIdReadEvent(this, new System.EventArgs());
								}
							}
						}
					}	
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					// If the WRR send throws, turnoff stays empty, so the mismatch branch also
					// runs and replaces the stored exception with the unexpected-answer one. Both
					// events fire.
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_TagIdReadCompletedEvent != null)
					{
						_TagIdReadCompletedEvent(this, new System.EventArgs());
					}
				}
			}
		}
		
		/// <summary>
		/// Repeated inventory: CNR INV ss keeps the reader inventorying until a BRK is sent. Every
		/// checksum-valid IVF line raises InventoryCompletedEvent without ending the loop; only a
		/// BRA line ends it.
		/// </summary>
		private void _AsyncURReaderMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				if (_TagIdReadCompletedEvent != null)
				{
					_TagIdReadCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				try
				{
					// Reset here, so a cancel issued before this worker started is ignored.
					_continueRead = true;
					byte tAFIvalue = _AFIvalue;
					bool tAFIFlag = _AFIFlag;
					bool sendBreak = true;
					string tempString;
					RfidTag tempTag;
					if(_TagType != _lastTagType || !_RF_Flag)
					{
						try
						{
							_SetTagType(_TagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					
					string answer = "";
					try
					{
						_devicehandle.send("CNR INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "") + _computeCRC("CNR INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "")) + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							// After cancellation, BRK goes out once; sendBreak becoming false
							// blocks a second one, and the flag returns to true. continue skips
							// the line just read, so a tag reported on that line is not queued.
							if(!_continueRead)
							{
								if(sendBreak)
								{
									try
									{
										_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
										sendBreak = false;
										_continueRead = true;
										continue;
									}
									catch (System.Exception e)
									{
										_AsynchronousException = new System.Exception("I/O Exception occurred", e);
										if (_AsynchronousExceptionEvent != null)
										{
											_AsynchronousExceptionEvent(this, new System.EventArgs());
										}
										return;
									}
								}
							}
							// Only the BRA acknowledgement of the break ends the run, so reading
							// continues until the reader confirms it.
							if(answer.StartsWith("BRA ") && answer.EndsWith(_computeCRC("BRA ")))
							{
								break;
							}
							// IVF is tested before the tag branch because an IVF line longer than
							// nine characters with a valid checksum would otherwise be queued as a
							// tag.
							if(answer.StartsWith("IVF ") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
							{	
								if (_InventoryCompletedEvent != null)
								{
									_InventoryCompletedEvent(this, new System.EventArgs());
								}
							}
							else if(answer.Length > 9)
							{
								if(_computeCRC(answer.Substring(0, answer.Length - 4)) == answer.Substring(answer.Length - 4, 4))
								{
									tempString = answer.Substring(0, answer.Length - 5);
									tempTag = new RfidTag(_lastTagType);
									tempTag.TagId = tempString;
									tempTag.Afi = _AFIvalue;
									lock (_TagQueue) { _TagQueue.Enqueue(tempTag); }
									if (_TagIdReadEvent != null)
									{
										_TagIdReadEvent(this, new System.EventArgs());
									}
								}
							}
						}
						// The outer loop runs once. The inner loop exits only through the BRA
						// break, and this break then ends both loops.
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_TagIdReadCompletedEvent != null)
					{
						_TagIdReadCompletedEvent(this, new System.EventArgs());
					}
				}
			}
		}
		
		/// <summary>
		/// Continuous single-slot inventory (CNR INV ss ... SSL). Only an exact IVF 00 line counts
		/// as an empty round. Each valid tag line queues a tag and raises both TagIdReadEvent and
		/// InventoryCompletedEvent.
		/// </summary>
		private void _AsyncSCReaderMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{

				if (_TagIdReadCompletedEvent != null)
				{
					_TagIdReadCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				try
				{
					byte tAFIvalue = _AFIvalue;
					bool tAFIFlag = _AFIFlag;
					bool sendBreak = true;
					string tempString;
					RfidTag tempTag;

					if(_TagType != _lastTagType || !_RF_Flag)
					{
						try
						{
							_SetTagType(_TagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					
					string answer = "";
					try
					{
						// The AFI clause goes before SSL: with filter 05 the text is CNR INV ss
						// AFI 05 SSL followed by the checksum of that text.
						_devicehandle.send("CNR INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "") + "SSL " + _computeCRC("CNR INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "") + "SSL ") + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
	
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							// _continueRead is not reset in this worker, because
							// ReadTagIdsContinuously already set it, so a cancel issued before the
							// first reply is honoured.
							if(!_continueRead)
							{
								if(sendBreak)
								{
									try
									{
										_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
										sendBreak = false;
										_continueRead = true;
										continue;
									}
									catch (System.Exception e)
									{
										_AsynchronousException = new System.Exception("I/O Exception occurred", e);
										if (_AsynchronousExceptionEvent != null)
										{
											_AsynchronousExceptionEvent(this, new System.EventArgs());
										}
										return;
									}
								}
							}
							if(answer.StartsWith("BRA ") && answer.EndsWith(_computeCRC("BRA ")))
							{
								break;
							}
							// Only IVF 00 is matched exactly here. Other IVF lines longer than
							// nine characters with a valid checksum fall through to the tag
							// branch.
							if(answer == "IVF 00 " + _computeCRC("IVF 00 "))
							{	
								if (_InventoryCompletedEvent != null)
								{
									_InventoryCompletedEvent(this, new System.EventArgs());
								}
							}
							else if(answer.Length > 9)
							{
								if(_computeCRC(answer.Substring(0, answer.Length - 4)) == answer.Substring(answer.Length - 4, 4))
								{
									tempString = answer.Substring(0, answer.Length - 5);
									tempTag = new RfidTag(_lastTagType);
									tempTag.TagId = tempString;
									tempTag.Afi = _AFIvalue;
									lock (_TagQueue) { _TagQueue.Enqueue(tempTag); }
									if (_TagIdReadEvent != null)
									{
										_TagIdReadEvent(this, new System.EventArgs());
									}
									if (_InventoryCompletedEvent != null)
									{
										_InventoryCompletedEvent(this, new System.EventArgs());
									}
								}
							}
						}
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}							
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_TagIdReadCompletedEvent != null)
					{
						_TagIdReadCompletedEvent(this, new System.EventArgs());
					}
				}
			}
		}
		
		/// <summary>
		/// Inventory rounds driven from this side. Each round's tags collect in the local dummy
		/// queue. When the round's IVF line arrives, each collected tag is sent REQ 2202 with its
		/// ID, must answer TNR, and is only then moved to _TagQueue. The next round is sent unless
		/// the run was cancelled. No BRK is used; cancellation ends the loop at a round boundary.
		/// </summary>
		private void _AsyncUCReaderMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
				if (_TagIdReadCompletedEvent != null)
				{
					_TagIdReadCompletedEvent(this, new System.EventArgs());
				}
			}
			else
			{
				try
				{
					_continueRead = true;
					byte tAFIvalue = _AFIvalue;
					bool tAFIFlag = _AFIFlag;
					string tempString;
					RfidTag tempTag;
					// Local to this run, so tags of a round that has not reached its IVF line are
					// dropped when the worker exits.
					System.Collections.Generic.Queue<RfidTag> dummy;
					dummy = new System.Collections.Generic.Queue<RfidTag>();
					if(_TagType != _lastTagType || !_RF_Flag)
					{
						try
						{
							_SetTagType(_TagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					
					string answer = "";
					try
					{
						_devicehandle.send("INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "") + _computeCRC("INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "")) + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					while (true)
					{
						try
						{
							answer = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
	
						// The IVF test comes first so an IVF line is never queued as a tag.
						if (answer.StartsWith("IVF ") && _computeCRC(answer.Substring(0, answer.Length - 4)) == answer.Substring(answer.Length - 4, 4))
						{
							while (dummy.Count > 0)
							{
								tempTag = dummy.Dequeue();
								try
								{
									// Sent and answered one tag at a time, so the reply read here
									// belongs to this tag's request.
									_devicehandle.send("REQ 2202" + tempTag._TagID + " CRC " + _computeCRC("REQ 2202" + tempTag._TagID + " CRC ") + "\x000d");
									answer = _devicehandle.read();									
								}
								catch (System.Exception e)
								{
									_AsynchronousException = new System.Exception("I/O Exception occurred", e);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
								// Any answer other than TNR ends the worker with an
								// unexpected-answer exception. Tags still waiting in dummy are not
								// queued.
								if (answer != ("TNR " + _computeCRC("TNR ")))
								{
									_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + answer);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
								lock (_TagQueue) { _TagQueue.Enqueue(tempTag); }
								if (_TagIdReadEvent != null)
								{
									_TagIdReadEvent(this, new System.EventArgs());
								}
							}
							// Cancellation is checked only here, after a round has been fully
							// processed.
							if(!_continueRead)
							{
								break;
							}
							
							try
							{
								_devicehandle.send("INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "") + _computeCRC("INV ss " + (tAFIFlag ? "AFI " + tAFIvalue.ToString("X2") + " " : "")) + "\x000d");
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							// InventoryCompletedEvent fires after the next round has already been
							// sent.
							if (_InventoryCompletedEvent != null)
							{
								_InventoryCompletedEvent(this, new System.EventArgs());
							}
						}
						else if(answer.Length > 9)
						{
							if(_computeCRC(answer.Substring(0, answer.Length - 4)) == answer.Substring(answer.Length - 4, 4))
							{
								tempString = answer.Substring(0, answer.Length - 5);
								tempTag = new RfidTag(_lastTagType);
								tempTag.TagId = tempString;
								tempTag.Afi = _AFIvalue;
								// Tags wait here until the round ends. Duplicates within a round
								// are not filtered out.
								dummy.Enqueue(tempTag);
							}
						}
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_TagIdReadCompletedEvent != null)
					{
						_TagIdReadCompletedEvent(this, new System.EventArgs());
					}
				}
			}
		}
		
		/// <summary>
		/// Repeated unaddressed block lock (CNR REQ 0222 plus the block). Each checksum-valid line
		/// starting with 00 raises BlockLockedEvent, and other lines are ignored. The loop ends on
		/// the BRA line after a BRK.
		/// </summary>
		internal void _AsyncLockBlockMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				if (_BlockLockCompletedEvent != null)
				{
					_BlockLockCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				bool sendBreak = false;
				try
				{
					// Set here, so an earlier cancel is ignored. sendBreak starts false and
					// becomes true once BRK is sent, the reverse of the read workers.
					_continueLockBlock = true;
					int blocking = _lockBlock;
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					try
					{
						_devicehandle.send("CNR REQ 0222" + blocking.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0222" + blocking.ToString("X2") + " CRC ") + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					string answer = "";
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							// BRA is compared as a whole line including its checksum, unlike the
							// prefix-and-suffix test in the read workers.
							if (answer == "BRA " + _computeCRC("BRA "))
							{
								break;
							}
							if (answer.StartsWith("00") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
							{
								if (_BlockLockedEvent != null)
								{
									_BlockLockedEvent(this, new System.EventArgs());
								}
							}
								
							// Checked after the current line was processed, so a lock reported on
							// the same line still raises its event. The flag returns to true so
							// later lines do not reach this branch again.
							if(!_continueLockBlock && !sendBreak)
							{
								try
								{
									_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
									_continueLockBlock = true;
									sendBreak = true;
								}
								catch (System.Exception e)
								{
									_AsynchronousException = new System.Exception("I/O Exception occurred", e);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
							}
						}
						// The outer loop runs once and ends right after the BRA break.
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_BlockLockCompletedEvent != null)
					{
						_BlockLockCompletedEvent(this, new System.EventArgs());
					}
				}

			}
		}
		
		/// <summary>
		/// Repeated unaddressed read of one block (CNR REQ 0220). Each checksum-valid 00 line is
		/// decoded and enqueued as its own string, followed by ReadBlockEvent.
		/// </summary>
		internal void _AsyncReadBlockMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				if (_ReadBlockCompletedEvent != null)
				{
					_ReadBlockCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				bool sendBreak = false;
				try
				{
					_continueReadData = true;
					int resi = _readBlock;
					byte tempbyte = 0;
					// Holds one block. A data line with more than 16 bytes, meaning (Length - 11)
					// / 2 > 16, would not fit and ends the worker through the outer catch.
					byte[] allbytes = new byte[16];
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					try
					{
						_devicehandle.send("CNR REQ 0220" + resi.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0220" + resi.ToString("X2") + " CRC ") + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					string answer = "";
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							if (answer == "BRA " + _computeCRC("BRA "))
							{
								break;
							}
							if (answer.StartsWith("00") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
							{
								for (int i = 0; i < ((answer.Length - 11) / 2); i++)
								{
									tempbyte = (byte)(((byte.Parse(answer.Substring(2 + (i * 2), 1), System.Globalization.NumberStyles.HexNumber) * 16) + (byte.Parse(answer.Substring(3 + (i * 2), 1), System.Globalization.NumberStyles.HexNumber))));
									allbytes[i] = tempbyte;
								}
								// Decodes all 16 bytes and keeps the first (Length - 11) / 2
								// characters, so a 19-character line yields a 4-character string.
								lock (_BlockQueue) { _BlockQueue.Enqueue(System.Text.Encoding.UTF8.GetString(allbytes).Substring(0, (answer.Length - 11) / 2)); }
								if (_ReadBlockEvent != null)
								{
									_ReadBlockEvent(this, new System.EventArgs());
								}
							}
							// As in the lock worker, the current line is handled first, and BRK
							// goes out at most once per run.
							if(!_continueReadData && !sendBreak)
							{
								try
								{
									_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
									sendBreak = true;
									_continueReadData = true;
								}
								catch (System.Exception e)
								{
									_AsynchronousException = new System.Exception("I/O Exception occurred", e);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
							}
						}
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_ReadBlockCompletedEvent != null)
					{
						_ReadBlockCompletedEvent(this, new System.EventArgs());
					}
				}

			}
		}
		
		/// <summary>
		/// Repeated unaddressed write of the four stored characters into one block (CNR REQ 0221,
		/// the block, then the data hex). Each checksum-valid 00 line raises WriteBlockEvent.
		/// </summary>
		internal void _AsyncWriteBlockMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				if (_WriteBlockCompletedEvent != null)
				{
					_WriteBlockCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				bool sendBreak = false;
				try
				{
					_continueWriteData = true;
					int resi = _writeBlock;
					string dazu = _writeData;
					// Hex of the UTF-8 bytes, so ABCD becomes 41424344. A non-ASCII character
					// takes more than one byte, so the data sent can exceed four bytes.
					byte[] dataevenbytes = System.Text.Encoding.UTF8.GetBytes(dazu);
					System.Text.StringBuilder te = new System.Text.StringBuilder();
					for(int i = 0; i < dataevenbytes.Length; i++)
					{
						te.Append(dataevenbytes[i].ToString("X2"));
					}
					// Unlike the other block workers, this one applies _TagType, which
					// WriteDataOnTagsContinuously set.
					if(_TagType != _lastTagType || !_RF_Flag)
					{
						try
						{
							_SetTagType(_TagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					try
					{
						// te is converted to text by the concatenation, so command and checksum
						// use the same hex string.
						_devicehandle.send("CNR REQ 0221" + resi.ToString("X2") + te + " CRC " + _computeCRC("CNR REQ 0221" + resi.ToString("X2") + te + " CRC ") + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					string answer = "";
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							if (answer == "BRA " + _computeCRC("BRA "))
							{
								break;
							}
							if (answer.StartsWith("00") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
							{
								if (_WriteBlockEvent != null)
								{
									_WriteBlockEvent(this, new System.EventArgs());
								}
							}
								
							if(!_continueWriteData && !sendBreak)
							{
								try
								{
									_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
									sendBreak = true;
									_continueWriteData = true;
								}
								catch (System.Exception e)
								{
									_AsynchronousException = new System.Exception("I/O Exception occurred", e);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
							}
						}
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_WriteBlockCompletedEvent != null)
					{
						_WriteBlockCompletedEvent(this, new System.EventArgs());
					}
				}

			}
		}

		/// <summary>
		/// Repeated unaddressed AFI write (CNR REQ 0227 with the stored value). Each checksum-valid
		/// 00 line raises WriteAfiEvent.
		/// </summary>
		internal void _AsyncWriteAFIMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				if (_WriteAfiCompletedEvent != null)
				{
					_WriteAfiCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				bool sendBreak = false;
				try
				{
					_continueWriteAFI = true;
					byte resi = _AsyncAFI;
					if(!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					try
					{
						_devicehandle.send("CNR REQ 0227" + resi.ToString("X2") + " CRC " + _computeCRC("CNR REQ 0227" + resi.ToString("X2") + " CRC ") + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					string answer = "";
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							if (answer == "BRA " + _computeCRC("BRA "))
							{
								break;
							}
							// The length guard keeps Substring(Length - 4) from getting a negative
							// start on short lines.
							if (answer.Length > 4)
							{
								if (answer.StartsWith("00") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
								{
									if (_WriteAfiEvent != null)
									{
										_WriteAfiEvent(this, new System.EventArgs());
									}
								}
							}
							// BRK is sent once after cancellation, then the worker waits for BRA
							// as the other workers do.
							if(!_continueWriteAFI && !sendBreak)
							{
								try
								{
									_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
									_continueWriteAFI = true;
									sendBreak = true;
								}
								catch (System.Exception e)
								{
									_AsynchronousException = new System.Exception("I/O Exception occurred", e);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
							}
						}
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_WriteAfiCompletedEvent != null)
					{
						_WriteAfiCompletedEvent(this, new System.EventArgs());
					}
				}

			}
		}
		
		/// <summary>
		/// Repeated unaddressed AFI lock (CNR REQ 0228). Each checksum-valid 00 line raises
		/// LockAfiEvent until a BRA line follows a BRK.
		/// </summary>
		internal void _AsyncLockAFIMethod()
		{
			if (!System.Threading.Monitor.TryEnter(_isBusy, 50))
			{
				if (_LockAfiCompletedEvent != null)
				{
					_LockAfiCompletedEvent(this, new System.EventArgs());
				}
				_AsynchronousException = new System.Exception("Reader was busy");
				if (_AsynchronousExceptionEvent != null)
				{
					_AsynchronousExceptionEvent(this, new System.EventArgs());
				}
			}
			else
			{
				bool sendBreak = false;
				try
				{
					_continueLockAFI = true;
					if (!_RF_Flag)
					{
						try
						{
							_SetTagType(_lastTagType);
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
							return;
						}
					}
					try
					{
						_devicehandle.send("CNR REQ 0228 CRC " + _computeCRC("CNR REQ 0228 CRC ") + "\x000d");
					}
					catch (System.Exception e)
					{
						_AsynchronousException = new System.Exception("I/O Exception occurred", e);
						if (_AsynchronousExceptionEvent != null)
						{
							_AsynchronousExceptionEvent(this, new System.EventArgs());
						}
						return;
					}
					string answer = "";
					while (true)
					{
						while (true)
						{
							try
							{
								answer = _devicehandle.read();
							}
							catch (System.Exception e)
							{
								_AsynchronousException = new System.Exception("I/O Exception occurred", e);
								if (_AsynchronousExceptionEvent != null)
								{
									_AsynchronousExceptionEvent(this, new System.EventArgs());
								}
								return;
							}
							if (answer == "BRA " + _computeCRC("BRA "))
							{
								break;
							}	
							// The same length guard as the AFI writer protects the checksum slice
							// on short lines.
							if (answer.Length > 4)
							{
								if (answer.StartsWith("00") && answer.Substring(answer.Length - 4, 4) == _computeCRC(answer.Substring(0, answer.Length - 4)))
								{
									if (_LockAfiEvent != null)
									{
										_LockAfiEvent(this, new System.EventArgs());
									}
								}
							}
							if(!_continueLockAFI && !sendBreak)
							{
								try
								{
									_devicehandle.send("BRK " + _computeCRC("BRK ") + "\x000d");
									sendBreak = true;
									_continueLockAFI = true;
								}
								catch (System.Exception e)
								{
									_AsynchronousException = new System.Exception("I/O Exception occurred", e);
									if (_AsynchronousExceptionEvent != null)
									{
										_AsynchronousExceptionEvent(this, new System.EventArgs());
									}
									return;
								}
							}
						}
						break;
					}
				}
				catch (System.Exception e)
				{
					_AsynchronousException = new System.Exception("I/O Exception occurred", e);
					if (_AsynchronousExceptionEvent != null)
					{
						_AsynchronousExceptionEvent(this, new System.EventArgs());
					}
					return;
				}
				finally
				{
					if(!_RF_Flag)
					{
						string turnoff = "";
						try
						{
							_devicehandle.send("WRR 00000000000000000000000000 0490\x000d");
							turnoff = _devicehandle.read();
						}
						catch (System.Exception e)
						{
							_AsynchronousException = new System.Exception("I/O Exception occurred", e);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
						if(turnoff != ("OK! 9356"))
						{
							_AsynchronousException = new System.Exception("Unexpected answer from the reader: " + turnoff);
							if (_AsynchronousExceptionEvent != null)
							{
								_AsynchronousExceptionEvent(this, new System.EventArgs());
							}
						}
					}
					System.Threading.Monitor.Exit(_isBusy);
					if (_LockAfiCompletedEvent != null)
					{
						_LockAfiCompletedEvent(this, new System.EventArgs());
					}
				}

			}
		}
		
		// private methods
		internal void _SetTagType(TagType tagType)
		{
			// Configures the reader for a tag type with five commands, each of which must be
			// answered with OK! 9356. Both types send the same MOD and STT TW commands and differ
			// in the WRR register value and the STT T1 and T2 values.
			try
			{
				string answer;
				switch (tagType)
				{
					case TagType.ISO15693ASK10:
						_devicehandle.send("MOD 156 2394\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}

						// For ASK10 the checksum of the register command is computed. For ASK100
						// the whole command, including its last field, is a literal string.
						_devicehandle.send("WRR 67010009BFEFFBFE7BDF1F7F3F " + _computeCRC("WRR 67010009BFEFFBFE7BDF1F7F3F ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}

						_devicehandle.send("STT T1 3300 " + _computeCRC("STT T1 3300 ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						_devicehandle.send("STT T2 330 " + _computeCRC("STT T2 330 ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						_devicehandle.send("STT TW 10000 " + _computeCRC("STT TW 10000 ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						break;
						
					case TagType.ISO15693ASK100:
						_devicehandle.send("MOD 156 2394\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
				
						_devicehandle.send("WRR 47010009BFEFFBFE7BDF1F7F3F 1036\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						_devicehandle.send("STT T1 400 " + _computeCRC("STT T1 400 ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						_devicehandle.send("STT T2 0 " + _computeCRC("STT T2 0 ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						_devicehandle.send("STT TW 10000 " + _computeCRC("STT TW 10000 ") + "\x000d");
						answer = _devicehandle.read();
						if (answer != "OK! 9356")
						{
							throw new System.InvalidOperationException("Setting tag type failed!");
						}
						
						break;
						
					// Unsupported types throw ArgumentOutOfRangeException, which none of the
					// catches below handle, so it reaches the caller unwrapped and _lastTagType
					// stays unchanged.
					default:
						throw new System.ArgumentOutOfRangeException("tagType", "Unsupported tag type encountered!");
				}
			}
			catch (System.ObjectDisposedException e)
			{
				// A disposed link becomes InvalidOperationException, the reply failures above are
				// wrapped once more, and timeouts keep their type. Any other exception type passes
				// through unchanged.
				throw new System.InvalidOperationException("Reader communication connection seems to have been disposed!", e);
			}
			catch (System.InvalidOperationException e)
			{
				throw new System.InvalidOperationException("Setting tag type failed!", e);
			}
			catch (System.TimeoutException e)
			{
				throw new System.TimeoutException("Setting tag type timed out!", e);
			}
			// Reached only after all five replies were OK, so a failed configuration leaves
			// _lastTagType as it was.
			_lastTagType = tagType;
		}
		
		internal static int _computeBlockSize(RfidTag tag)
		{
			// Tag IDs starting with E00801 or E00803 use 8-byte blocks, and all others use 4. It
			// reads the public TagId, while the commands use _TagID.
			if (tag.TagId.StartsWith("E00801") || tag.TagId.StartsWith("E00803"))
			{
				return 8;
			}
			return 4;
		}
		
		// internal static methods
		internal static string _computeCRC(string _tocompute)
		{
			// Reflected CRC-16: start at 0xFFFF, XOR in each UTF-8 byte, then for eight bits shift
			// right and XOR 0x8408 whenever the bit shifted out was 1. There is no final XOR. For
			// byte 0x01: 0xFFFF ^ 0x01 = 0xFFFE; low bit 0 gives 0x7FFF; low bit 1 then gives
			// 0x3FFF ^ 0x8408 = 0xBBF7.
			if (_tocompute == null)
			{
				throw new System.ArgumentNullException("_tocompute", "The string passed to the CRC computation function was null");
			}
			string temp;
			byte[] data = System.Text.Encoding.UTF8.GetBytes(_tocompute);
			ushort tCRC = 0xFFFF;
			
			for (int i = 0; i < data.Length; i++)
			{
				tCRC ^= data[i];
				for (int c = 0; c < 8; c++)
				{
					if (((tCRC & 1) == 0))
					{
						tCRC >>= 1;
					}
					else
					{
						// The shifted value is at most 0x7FFF and the XOR stays within 16 bits, so
						// the conversion back to ushort never overflows.
						tCRC = System.Convert.ToUInt16((tCRC >> 1) ^ 0x8408);
					}
				}
			}
			// X4 always gives four uppercase hex digits, so 0x00A3 becomes 00A3. This is why every
			// reply is checked by its last four characters and why five characters (space plus
			// checksum) are removed from IDs and data.
			temp = tCRC.ToString("X4");
			return temp;
		}
    }
}
