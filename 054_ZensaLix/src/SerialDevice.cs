namespace ZensaLix
{
    using System;
    using System.IO.Ports;
    using System.Text;

    /// <summary>
    /// Defines the <see cref="SerialDevice" />.
    /// </summary>
    internal class SerialDevice : ICommunicationInterface
    {
        #region Fields

        /// <summary>
        /// Held per SerialDevice instance, so each port keeps its own leftover partial reply; a
        /// timed-out read leaves its bytes here and the next read() on the same port continues
        /// from them.
        /// </summary>
        private string _remainsstring = "";

        /// <summary>
        /// Static: turning debug on or off for one serial device changes console logging
        /// for all of them.
        /// </summary>
        internal static bool _debug = false;

        private SerialPort _SerialSocket;

        #endregion

        #region Public Methods

        /// <summary>
        /// The Debug.
        /// </summary>
        /// <param name="value">The value<see cref="bool" />.</param>
        public void Debug(bool value)
        {
            _debug = value;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SerialDevice"/> class.
        /// </summary>
        /// <param name="_device">The _device<see cref="DeviceInfos"/>.</param>
        public SerialDevice(DeviceInfos _device)
        {
            if (_device == null)
            {
                ArgumentNullException e = new ArgumentNullException("_device", "No DeviceInfos object was passed");
                throw e;
            }
            _SerialSocket = new SerialPort();

            //port settings
            _SerialSocket.BaudRate = _device.BaudRate;
            _SerialSocket.DataBits = _device.DataBits;
            _SerialSocket.DtrEnable = _device.DTR;
            _SerialSocket.Handshake = _device.Handshake;
            _SerialSocket.Parity = _device.Parity;
            _SerialSocket.PortName = _device.COMPort;
            // Reads and writes give up after 400 ms; read() turns a read timeout into a
            // TimeoutException and keeps what it has so far.
            _SerialSocket.ReadTimeout = 400;
            _SerialSocket.RtsEnable = _device.RTS;
            _SerialSocket.StopBits = _device.StopBits;
            _SerialSocket.WriteTimeout = 400;
            _SerialSocket.ReadBufferSize = 1024;
            // Replies end with a carriage return unless setnewline changes it; read() waits for
            // exactly this terminator.
            _SerialSocket.NewLine = "\r";

            //opens the port
            try
            {
                _SerialSocket.Open();
                // Discards anything queued before the port was opened, so the first read starts
                // with a fresh reply.
                _SerialSocket.DiscardOutBuffer();
                _SerialSocket.DiscardInBuffer();
            }
            catch (Exception e)
            {
                // Any failure while opening, such as a busy or missing port, surfaces only as
                // InvalidOperationException with the cause as inner exception.
                throw new InvalidOperationException("Serial port could not be set up", e);
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The setnewline.
        /// </summary>
        /// <param name="newlinestring">The newlinestring<see cref="string"/>.</param>
        public void setnewline(string newlinestring)
        {
            if (newlinestring == null)
            {
                throw new ArgumentNullException("newlinestring", "No newline string was supplied");
            }
            // Changes the terminator that later read() calls wait for and strip; an empty string
            // makes EndsWith true at once, so read() would return without reading.
            _SerialSocket.NewLine = newlinestring;
        }

        /// <summary>
        /// The send.
        /// </summary>
        /// <param name="_outputBuffer">The _outputBuffer<see cref="string"/>.</param>
        public void send(string _outputBuffer)
        {
            if (_outputBuffer == null)
            {
                ArgumentNullException e = new ArgumentNullException("_outputBuffer", "No string was given to send");
                throw e;
            }

            try
            {
                // Drops any bytes still waiting to go out before writing the new command.
                _SerialSocket.DiscardOutBuffer();
                // No terminator is added here; the caller must include it in the string.
                _SerialSocket.Write(_outputBuffer);
                if (_debug)
                {
                    Console.WriteLine("send: " + _outputBuffer);
                }
            }
            catch (TimeoutException e)
            {
                //throw exception if port is not responding in that time
                throw new InvalidOperationException("Writing to port failed!", e);
            }
            catch (InvalidOperationException e)
            {
                // throw exception if connection is broken
                throw new ObjectDisposedException("Connection to reader broken!", e);
            }
        }

        /// <summary>
        /// The read.
        /// </summary>
        /// <returns>The <see cref="string"/>.</returns>
        public string read()
        {
            byte[] ReadData = new byte[1];

            StringBuilder ReadString = new StringBuilder();
            ReadString.Append(_remainsstring);

            // Rebuilds the string once per byte, so a long reply costs time quadratic in its
            // length.
            while (!ReadString.ToString().EndsWith(_SerialSocket.NewLine))
            {
                try
                {
                    // read one byte from the port
                    ReadData[0] = (byte)_SerialSocket.ReadByte();
                }
                catch (TimeoutException e)
                {
                    //throw timeout exception if port is not responding in that time
                    _remainsstring = ReadString.ToString();
                    throw new TimeoutException("Reading from port timed out / was interrupted", e);
                }
                catch (InvalidOperationException e)
                {
                    //throw failure exception if connection is broken
                    _remainsstring = ReadString.ToString();
                    throw new ObjectDisposedException("Connection to reader lost", e);
                }

                // add read byte converted to string to answerstring
                ReadString.Append(Encoding.UTF8.GetString(ReadData));
            }

            // A complete reply clears the carried-over text so it is not prefixed to the next one.
            _remainsstring = "";
            if (_debug)
            {
                Console.WriteLine("read: " + ReadString.ToString().Substring(0,ReadString.Length - _SerialSocket.NewLine.Length).Trim());
            }
            // Cuts off the terminator and then trims whitespace; with "\r", "OK\r" becomes "OK".
            return ReadString.ToString().Substring(0, ReadString.Length - _SerialSocket.NewLine.Length).Trim();
        }

        /// <summary>
        /// The CloseConnection.
        /// </summary>
        public void CloseConnection()
        {
            if (_SerialSocket != null)
            {
                if (_SerialSocket.IsOpen)
                {
                    _SerialSocket.Close();
                }
                _SerialSocket.Dispose();
            }
        }

        #endregion
    }
}
