// Stand-in for NORDIC_MHL.MHL, the .NET wrapper of the Nordic ID handheld's hardware layer
// (mhl_srv.dll). This machine has no RFID reader: no driver opens, so every handle is invalid
// and reads on it report an error and no data.
using System;
using System.Collections.Generic;

namespace NORDIC_MHL
{
    public class MHL
    {
        public const int INVALID_HANDLE_VALUE = -1;
        const uint ERROR_INVALID_HANDLE = 6;

        private readonly Dictionary<string, object> _values = new Dictionary<string, object>();

        /// <summary>No reader is present: the driver never opens.</summary>
        public int OpenDrv(string driver)
        {
            return INVALID_HANDLE_VALUE;
        }

        public void CloseDrv(int handle)
        {
        }

        public void Execute(int handle, string command)
        {
            _values[command] = ERROR_INVALID_HANDLE;
        }

        public uint GetDword(int handle, string name)
        {
            return handle == INVALID_HANDLE_VALUE ? ERROR_INVALID_HANDLE : 0u;
        }

        public int GetInt(int handle, string name)
        {
            return 0;
        }

        public byte[] GetBin(int handle, string name)
        {
            return new byte[0];
        }

        public string GetString(int handle, string name)
        {
            object v;
            return _values.TryGetValue(name, out v) ? v as string ?? string.Empty : string.Empty;
        }

        public void SetDword(int handle, string name, uint value)
        {
            _values[name] = value;
        }

        public void SetString(int handle, string name, string value)
        {
            _values[name] = value;
        }
    }
}
