/*
 * Wraps a Psion barcode scanner behind static enable and disable calls. The first call to either
 * method creates the scanner, attaches a scanner services driver and checks a fixed set of click,
 * beep, indicator, log and result-time settings. It writes and applies them only if any current
 * value differs. The scanner and driver stay in static fields for later calls.
 */
using System;

namespace belnetor.Scanner.Psion {

	public static class Hardware {

		/// <summary>
		/// Null until the first enable or disable call runs init.
		/// </summary>
		static PsionTeklogix.Barcode.Scanner scanner;
		static PsionTeklogix.Barcode.ScannerServices.ScannerServicesDriver scannerServicesDriver;

		public static void ScannerDisable() {
			if (scanner == null) init();
			if (scanner == null) return;

			scanner.Enabled = false;
		}

		public static void ScannerEnable() {
			if (scanner == null) init();
			scanner.Enabled = true;
		}

		static void init() {
			scanner = new PsionTeklogix.Barcode.Scanner();
			scannerServicesDriver = new PsionTeklogix.Barcode.ScannerServices.ScannerServicesDriver();

			// The driver is attached first, so the settings below are read and written through the
			// driver this scanner uses.
			scanner.Driver = scannerServicesDriver;

			// These are the wanted values, compared one by one with the driver's current values.
			var dataBarcode = 0;
			var beepDelay = 0;
			var scanGoodBeep = true;
			var scanningIndicator = true;
			var logDirectory = true;
			var scanResult = true;
			var beepScanTime = 1;
			try {

				// A failed read or conversion goes to the outer catch, leaving the scanner created
				// with its settings untouched.
				if (
					Convert.ToInt32(scannerServicesDriver.GetProperty("Scs\\Click Data")) != dataBarcode ||
					Convert.ToInt32(scannerServicesDriver.GetProperty("Scs\\Click Time")) != beepDelay ||
					Convert.ToBoolean(scannerServicesDriver.GetProperty("Scs\\Scan Good Beep")) != scanGoodBeep ||
					Convert.ToBoolean(scannerServicesDriver.GetProperty("Scs\\Scan Indic")) != scanningIndicator ||
					Convert.ToBoolean(scannerServicesDriver.GetProperty("Scs\\Scan Log File")) != logDirectory ||
					Convert.ToBoolean(scannerServicesDriver.GetProperty("Scs\\Scan Result")) != logDirectory ||
					Convert.ToInt32(scannerServicesDriver.GetProperty("Scs\\Result Time")) != beepScanTime
				) {
					try {
						scannerServicesDriver.SetProperty("Scs\\Click Data", dataBarcode);
						scannerServicesDriver.SetProperty("Scs\\Click Time", beepDelay);
						scannerServicesDriver.SetProperty("Scs\\Scan Good Beep", scanGoodBeep);
						scannerServicesDriver.SetProperty("Scs\\Scan Indic", scanningIndicator);
						scannerServicesDriver.SetProperty("Scs\\Scan Log File", logDirectory);
						scannerServicesDriver.SetProperty("Scs\\Scan Result", scanResult);
						scannerServicesDriver.SetProperty("Scs\\Result Time", beepScanTime);
					} catch (Exception) {
						// A failed write returns before ApplySettingChanges is called.
						return;
					}

					try {
						// Ensure that these settings will be saved.
						scannerServicesDriver.ApplySettingChanges();
					} catch (Exception) {
						return;
					}
				}
			} catch (Exception) {
			}
		}
	}
}
