using System;
using System.Text;
using System.IO.Ports;

namespace UHFdevices
{
    /// <summary>
    /// implements the communication interface using a COM port
    /// </summary>
    internal class SerialDevice : ICommunicationInterface
    {
        #region private fields

        /// <summary>the socket we use for comunication</summary>
        private System.IO.Ports.SerialPort _SerialSocket;

        #endregion

        #region public methods

        /// <summary>
        /// Class constructor for COM port based communications
        /// </summary>
        /// <param name="baudrate">the baudrate to use with the device</param>
        /// <param name="COMPort">the port to use</param>
        public SerialDevice(int baudrate, string COMPort)
        {
            // now create the COM port ...
            _SerialSocket = new System.IO.Ports.SerialPort();

            // 8 data bits, no parity, one stop bit, no handshake; DTR and RTS stay low.
            _SerialSocket.BaudRate = baudrate;
            _SerialSocket.DataBits = 8;
            _SerialSocket.DtrEnable = false;
            _SerialSocket.Handshake = Handshake.None;
            _SerialSocket.Parity = System.IO.Ports.Parity.None;
            _SerialSocket.PortName = COMPort;
            // Reads wait up to 2 s per byte; writes give up after 400 ms.
            _SerialSocket.ReadTimeout = 2000;
            _SerialSocket.RtsEnable = false;
            _SerialSocket.StopBits = System.IO.Ports.StopBits.One;
            _SerialSocket.WriteTimeout = 400;
            _SerialSocket.ReadBufferSize = 1024;
            // NewLine ends every sent command and marks the end of every reply.
            _SerialSocket.NewLine = "\r";
            try
            {
                _SerialSocket.Open();
                // Both buffers are cleared right after opening so stale bytes are not taken as a
                // reply.
                _SerialSocket.DiscardOutBuffer();
                _SerialSocket.DiscardInBuffer();
            }
            catch( Exception exc )
            {
                // something went wrong!
                throw new System.InvalidOperationException("Serial port could not be set up", exc);
            }
        }

        /// <summary>
        /// discards the in buffer (clears it)
        /// </summary>
        public void discardInBuffer()
        {
            _SerialSocket.DiscardInBuffer();
        }

        /// <summary>
        /// discards the out buffer (clears it)
        /// </summary>
        public void discardOutBuffer()
        {
            _SerialSocket.DiscardOutBuffer();
        }

        /// <summary>
        /// Sets the newline string that is used for terminating a command and recognizing the end of the response
        /// </summary>
        /// <param name="newlinestring">the string to be used for (e.g. "\r")</param>
        public void setnewline(string newlinestring)
        {
            if (newlinestring == null)
            {
                throw new ArgumentNullException("newlinestring", "No newline string was supplied");
            }
            _SerialSocket.NewLine = newlinestring;
        }

        /// <summary>
        /// sends a command to the COM port
        /// </summary>
        /// <param name="_outputBuffer">the command to be sent</param>
        public void send(string _outputBuffer)
        {
            if (_outputBuffer == null)
            {
                var edata = new ArgumentNullException("_outputBuffer", "No string was given to send");
                throw edata;
            }

            try
            {
                _SerialSocket.DiscardOutBuffer();
                // The newline is appended here, so callers pass the bare command.
                _SerialSocket.Write( _outputBuffer + _SerialSocket.NewLine);
                Console.WriteLine("Send: " + _outputBuffer);
            }
            catch (System.TimeoutException exc)
            {
                throw new System.InvalidOperationException("Writing to port failed!", exc);
            }
            catch (System.InvalidOperationException exc2)
            {
                // this can happen if a device is suddenly disconnected (e.g. USB cable)
                throw new System.ObjectDisposedException("Connection to reader broken!", exc2);
            }

        }

        /// <summary>
        /// Held per SerialDevice instance; it keeps bytes received before a timeout so the next
        /// read on the same port continues the same reply.
        /// </summary>
        private string _remainsstring = "";

        /// <summary>
        /// reads a response to a command from the COM port
        /// </summary>
        public string read()
        {
            byte[] _inputBuffer = new byte[1];
            StringBuilder _inputstring = new StringBuilder(_remainsstring);

            while (!_inputstring.ToString().EndsWith(_SerialSocket.NewLine))
            {
                try
                {
                    // Bytes are read one at a time and each is decoded on its own, so only
                    // single-byte UTF-8 characters come through intact.
                    _inputBuffer[0] = (byte)_SerialSocket.ReadByte();
                }
                catch (System.TimeoutException exc)
                {                    
                    // Saved before rethrowing so a retried read does not lose the bytes already
                    // received.
                    _remainsstring = _inputstring.ToString();
                    
                    // probably the reader just did not react, throw exception
                    throw new System.TimeoutException("Reading from port timed out / was interrupted", exc);
                }
                catch (System.InvalidOperationException exc2)
                {                    
                    _remainsstring = _inputstring.ToString();
                    
                    // this can happen if a device is suddenly disconnected (e.g. USB cable)
                    throw new ObjectDisposedException("Connection to reader lost", exc2);
                }
                _inputstring.Append(Encoding.UTF8.GetString(_inputBuffer));
            }
            // Cleared only once a full line has arrived.
            _remainsstring = "";
            // Strips the terminator by length, then trims; for "OK\r" with NewLine "\r" this
            // returns "OK".
            Console.WriteLine("Read: " + _inputstring.ToString().Substring(0, (_inputstring.Length - _SerialSocket.NewLine.Length)).Trim());
            // remove newline char(s) at end and whitespaces at the begin and end
            return _inputstring.ToString().Substring(0, (_inputstring.Length - _SerialSocket.NewLine.Length)).Trim();
        }

        /// <summary>
        /// close the socket
        /// </summary>
        public void CloseConnection()
        {
            // Safe to call more than once for the port object's state, since it closes only if
            // still open.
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
