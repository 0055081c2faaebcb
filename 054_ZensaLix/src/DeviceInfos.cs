/*
 * Holds the connection settings for one reader, and the interface chosen in the constructor
 * decides which of them can change. Network setters take effect only for Ethernet, and serial
 * setters only for RS232 or Usb. On any other interface the setter silently drops the value and
 * the getter keeps returning the default. SerialDevice copies the serial group into its SerialPort
 * once, in its own constructor, so later changes here do not reach a port that is already open.
 */
namespace ZensaLix
{
    using System.IO.Ports;

    // here are some structures used internally
    internal class DeviceInfos
    {
        #region Fields

        /// <summary>
        /// Parity, DTR, RTS and Handshake have no initializer, so they start at Parity.None, false,
        /// false and Handshake.None until a setter on a serial interface changes them.
        /// </summary>
        private Parity _parityBit;

        private bool _DTRenabled;

        private bool _RTSenabled;

        private Handshake _Handshake;

        private ReaderType _ReaderType;

        private InterfaceType _CommunicationInterface;

        /// <summary>
        /// A getter returns these defaults whenever its setter was ignored for the wrong interface,
        /// so COMPort still reads COM3 on an Ethernet device.
        /// </summary>
        private string _ReaderIPAdress = "192.168.0.240";

        private int _TCPPort = 10001;

        private string _COMPort = "COM3";

        private int _dataBits = 8;

        private StopBits _stopBits = StopBits.One;

        /// <summary>
        /// NumberIOPins and BaudRate have setters without an interface check, so they can be
        /// changed on every interface.
        /// </summary>
        private byte _NumberIOPins = 8;

        private int _BaudRate = 9600;

        #endregion

        #region Constructors

        /// <summary>
        /// Any comInterface other than Ethernet or RS232 is stored as Usb, including an undefined
        /// value such as (InterfaceType)7; readerType is stored as given, without a range check.
        /// </summary>
        public DeviceInfos(ReaderType readerType, InterfaceType comInterface)
        {
            _CommunicationInterface = InterfaceType.Usb;

            if (comInterface == InterfaceType.Ethernet)
            {
                _CommunicationInterface = InterfaceType.Ethernet;
            }
            else if (comInterface == InterfaceType.RS232)
            {
                _CommunicationInterface = InterfaceType.RS232;
            }
            else
            {
                _CommunicationInterface = InterfaceType.Usb;
            }

            _ReaderType = ReaderType.QuasarMR1;
            _ReaderType = readerType;
        }

        #endregion

        #region Properties

        // properties
        /// <summary>
        /// Gets or sets the IPAddress.
        /// </summary>
        public string IPAddress
        {
            get => _ReaderIPAdress;
            // The setter throws no exception, so a caller cannot tell that a value was dropped on
            // a non-Ethernet device; the address text is not validated here.
            set
            {
                if (CommunicationInterface == InterfaceType.Ethernet)
                {
                    _ReaderIPAdress = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the TCPPort.
        /// </summary>
        public int TCPPort
        {
            get => _TCPPort;
            // Not range checked here, so 0 or 70000 is stored; Ethernet2Device rejects ports
            // outside 1 to 65535 when it is given one.
            set
            {
                if (CommunicationInterface == InterfaceType.Ethernet)
                {
                    _TCPPort = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the COMPort.
        /// </summary>
        public string COMPort
        {
            get => _COMPort;
            // Usb and RS232 share this serial group of settings, and each setter in the group
            // applies the same two-interface check.
            set
            {
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _COMPort = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the Parity.
        /// </summary>
        public Parity Parity
        {
            get => _parityBit;
            set
            {
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _parityBit = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the DataBits.
        /// </summary>
        public int DataBits
        {
            get => _dataBits;
            set
            {
                // Stored without a range check; the value is only checked when SerialDevice
                // assigns it to SerialPort.DataBits.
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _dataBits = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the StopBits.
        /// </summary>
        public StopBits StopBits
        {
            get => _stopBits;
            set
            {
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _stopBits = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the DTR.
        /// </summary>
        public bool DTR
        {
            get => _DTRenabled;
            set
            {
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _DTRenabled = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the RTS.
        /// </summary>
        public bool RTS
        {
            get => _RTSenabled;
            set
            {
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _RTSenabled = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the Handshake.
        /// </summary>
        public Handshake Handshake
        {
            get => _Handshake;
            set
            {
                if (CommunicationInterface == InterfaceType.RS232 || CommunicationInterface == InterfaceType.Usb)
                {
                    _Handshake = value;
                }
            }
        }

        /// <summary>
        /// Gets the ReaderType.
        /// </summary>
        public ReaderType ReaderType { get => _ReaderType; }

        /// <summary>
        /// Gets or sets the NumberIOPins.
        /// </summary>
        public byte NumberIOPins
        {
            get => _NumberIOPins;
            set => _NumberIOPins = value;
        }

        /// <summary>
        /// Gets the CommunicationInterface.
        /// </summary>
        public InterfaceType CommunicationInterface { get => _CommunicationInterface; }

        /// <summary>
        /// Gets or sets the BaudRate.
        /// </summary>
        public int BaudRate
        {
            get => _BaudRate;
            set => _BaudRate = value;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The IsUsb.
        /// </summary>
        /// <returns>The <see cref="bool"/>.</returns>
        public bool IsUsb()
        {
            // Since the constructor always stores one of the three named values, exactly one of
            // IsUsb, IsEthernet and IsRs232 returns true.
            return (CommunicationInterface == InterfaceType.Usb);
        }

        /// <summary>
        /// The IsEthernet.
        /// </summary>
        /// <returns>The <see cref="bool"/>.</returns>
        public bool IsEthernet()
        {
            return (CommunicationInterface == InterfaceType.Ethernet);
        }

        /// <summary>
        /// The IsRs232.
        /// </summary>
        /// <returns>The <see cref="bool"/>.</returns>
        public bool IsRs232()
        {
            return (CommunicationInterface == InterfaceType.RS232);
        }

        #endregion
    }
}
