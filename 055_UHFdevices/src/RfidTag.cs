using System;

namespace UHFdevices
{
    /// <summary>
    /// This class represents an RFID transponder, as seen by the reader.
    /// It is used in the transponder classes as return value and contains the information about the
    /// label in a proper manner.
    /// </summary>
    public class RfidTag
    {
        /// <summary>The constructor of the RfidTag class</summary>
        public RfidTag()
        {
            // Local time, taken when the object is built rather than reported by the reader.
            _TimeCreated = DateTime.Now;
            _TagID = "";
            _USRMemory = "";
            _EPC = "";
            _ACP = "";
            _KLP = "";
            _Type = TagType.unknown;
            _RSSI = 0;
            // Defaults to 6 words (96 bits); _NSI of -1 means not yet set.
            _EPCLength = 6;
            _NSI = -1;
            _isEPC = false;
        }

        /// <summary>
        /// The time when this instance of RfidTag was created
        /// (usually when the reader did see the transponder)
        /// </summary>
        public DateTime TimeCreated
        {
            get { return _TimeCreated; }
        }

        /// <summary>
        /// The UID of the tag (TID memory contents)
        /// </summary>
        public string TagId
        {
            get { return _TagID; }
            set { _TagID = value; }
        }

        /// <summary>
        /// Transponder type
        /// </summary>
        public TagType Type
        {
            get { return _Type; }
            set { _Type = value; }
        }

        /// <summary>
        /// USR memory contents of the label (if supported by the transponder).
        /// </summary>
        public string UserMemory
        {
            get { return _USRMemory; }
            set { _USRMemory = value; }
        }

        /// <summary>
        /// the password needed accessing the tag if locked
        /// </summary>
        public string AccessPasswd
        {
            get { return _ACP; }
            set { _ACP = value; }
        }
        
        /// <summary>
        /// the EPCC password needed to kill kill command
        /// </summary>
        public string KillPasswd
        {
            get { return _KLP; }
            set { _KLP = value; }
        }

        /// <summary>
        /// the EPC memory contents
        /// </summary>
        public string EPC
        {
            get { return _EPC; }
            set { _EPC = value; }
        }

        /// <summary>
        /// the RSSI level of the last operation. Higher value -> better communication (propably closer to the reader antenna) 
        /// </summary>
        public int RSSI
        {
            get { return _RSSI; }
            set { _RSSI = value; }
        }

        // internal data

        // the time this instance was created
        internal DateTime _TimeCreated;

        // the UID of the tag (TID memory contents)
        internal string _TagID;
        // the USR memory contents
        internal string _USRMemory;
        // the EPC memory contents
        internal string _EPC;
        // the ACP (Access Password)
        internal string _ACP;
        // the KLP (Kill Password)
        internal string _KLP;
        // the transponder type
        internal TagType _Type;
        // the RSSI 
        internal int _RSSI;
        // the EPCLength (6 words=96 bits)
        internal int _EPCLength;
        // the NSI bit
        internal int _NSI;
        // a flag telling us if a response was in fact an EPC or not
        internal bool _isEPC;
    }
}
