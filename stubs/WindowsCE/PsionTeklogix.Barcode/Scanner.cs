// Stand-in for the Psion Teklogix barcode SDK: the Scanner object and its Scanner Services driver.
// No scan engine is attached here. The driver's settings live in memory for the process, the way
// the device keeps them for all drivers: SetProperty changes a pending value that GetProperty
// already reads, and ApplySettingChanges makes the pending values the device's settings.
using System.Collections.Generic;

namespace PsionTeklogix.Barcode
{
    public class Scanner
    {
        /// <summary>Whether the scanner reads barcodes; it starts disabled.</summary>
        public bool Enabled { get; set; }

        /// <summary>The driver that configures and runs the scan engine.</summary>
        public ScannerServices.ScannerServicesDriver Driver { get; set; }
    }
}

namespace PsionTeklogix.Barcode.ScannerServices
{
    public class ScannerServicesDriver
    {
        // Applied settings of the device, shared by every driver object.
        static readonly Dictionary<string, object> DeviceSettings = new Dictionary<string, object>();

        readonly Dictionary<string, object> pending = new Dictionary<string, object>();

        /// <summary>The pending value if one was set, else the device's; null for a setting never set.</summary>
        public object GetProperty(string name)
        {
            object value;
            if (pending.TryGetValue(name, out value)) return value;
            lock (DeviceSettings) return DeviceSettings.TryGetValue(name, out value) ? value : null;
        }

        public void SetProperty(string name, object value)
        {
            pending[name] = value;
        }

        /// <summary>Stores the pending values as the device's settings.</summary>
        public void ApplySettingChanges()
        {
            lock (DeviceSettings)
                foreach (var setting in pending) DeviceSettings[setting.Key] = setting.Value;
            pending.Clear();
        }
    }
}
