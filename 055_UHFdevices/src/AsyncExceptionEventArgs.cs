using System;

namespace UHFdevices
{
    /// <summary>
    /// Describes an exception in an asynchronous operation.
    /// </summary>
    public class AsyncExceptionEventArgs : EventArgs
    {
        /// <summary>
        /// The exception that occurred during an asynchronous operation.
        /// </summary>
        public string errormessage;

        /// <summary>
        /// Initializes a new instance of the AsyncExceptionEventArgs class.
        /// </summary>
        /// <param name='errormessage'>A message describing the exception.</param>
        public AsyncExceptionEventArgs(string errormessage)
        {
            this.errormessage = errormessage;
        }
    }

    /// <summary>
    /// a helper class for using selection masks
    /// </summary>
    public class SelectionMask
    {
        // define internal variables

        internal string _masktype = "EPC";
        internal string _maskstring = "";
        internal uint _offset = 0;

        /// <summary>The constructor of the selectionmask class</summary>
        /// <param name="masktype">the memory location to apply the mask to (EPC, USR, RES, TID, OFF)</param>
        /// <param name="mask">the mask itself as hex string (in hexadecimal notation)</param>
        /// <param name="offset">the offset in bits from the beginning of the memory location </param>
        public SelectionMask(string masktype, string mask, uint offset)
        {
            // Only the first three characters decide the type, case-insensitively, so "epcmem"
            // selects EPC; shorter input is rejected before Substring could throw.
            if (masktype.Length < 3)
                throw new System.InvalidOperationException();

            switch (masktype.ToUpper().Substring(0, 3))
            {
                case "EPC":
                    _masktype = "EPC";
                    break;
                case "USR":
                    _masktype = "USR";
                    break;
                case "RES":
                    _masktype = "RES";
                    break;
                case "TID":
                    _masktype = "TID";
                    break;
                case "OFF":
                    _masktype = "OFF";
                    break;
                default:
                    throw new System.InvalidOperationException("Unknown mask type");
            }
            
            // Any parse failure in the loop is rethrown as the same InvalidOperationException, so
            // callers see one error type for bad mask text.
            try {
                if (mask.Length == 0)
                    _maskstring = "";
                else
                {
                    // check if any non hex-digit chars are in mask string or not
                    for(int i=0; i < mask.Length; i++)
                        int.Parse(mask.Substring(i,1), System.Globalization.NumberStyles.HexNumber);

                    // The mask is stored exactly as given, not upper-cased or trimmed.
                    _maskstring = mask;
                }
            } catch {
                throw new System.InvalidOperationException("Mask string passed was not composed of hex digits");
            }

            // Each hex digit covers 4 bits, so offset plus mask length must fit in a uint; an
            // 8-digit mask allows offsets up to 4294967295 - 32. The offset < 0 test can never be
            // true for a uint.
            if (offset < 0 || offset > 4294967295 - (mask.Length*4))
            {
                throw new System.InvalidOperationException("Offset given was too large");
            }

            _offset = offset;
        }

        /// <summary>Sets or gets the type of the mask</summary>
        public string masktype
        {
            get
            {
                return _masktype;
            }
            set
            {
                if (value.Length < 3)
                    throw new System.InvalidOperationException();

                // Same three-character, case-insensitive rule as the constructor, so both paths
                // accept the same spellings.
                switch (value.ToUpper().Substring(0, 3))
                {
                    case "EPC":
                        _masktype = "EPC";
                        break;
                    case "USR":
                        _masktype = "USR";
                        break;
                    case "RES":
                        _masktype = "RES";
                        break;
                    case "TID":
                        _masktype = "TID";
                        break;
                    case "OFF":
                        _masktype = "OFF";
                        break;
                    default:
                        throw new System.InvalidOperationException("Unknown mask type");
                }
            }
        }

        /// <summary>Sets or gets the mask as hexstring</summary>
        public string maskstring
        {
            get { return _maskstring; }
            set
            {
                try
                {
                    if (value.Length > 0)
                    {
                        // Checks digit by digit, as the constructor does.
                        for (int i = 0; i < value.Length; i++)
                            int.Parse(value.Substring(i, 1), System.Globalization.NumberStyles.HexNumber);
                        _maskstring = value;
                    }
                    else
                    {
                        _maskstring = "";
                    }
                }
                catch
                {
                    throw new System.InvalidOperationException("Mask string passed was not composed of hex digits");
                }
            }
        }

        /// <summary>Sets or gets the offset in bit from the begin of the memory location</summary>
        public uint offset
        {
            get { return _offset; }
            set 
            {
                // The limit uses the currently stored mask, so set the mask before the offset when
                // both change.
                if (value < 0 || value > 4294967295 - (_maskstring.Length * 4))
                {
                    throw new System.InvalidOperationException("Offset given was too large");
                }

                _offset = value; 
            }
        }
    }
}
