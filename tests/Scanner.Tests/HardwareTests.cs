/*
 * Tests Hardware's static scanner control by reading its private static field "scanner" through
 * reflection. Each test resets that field to null, sets driver properties through separate
 * ScannerServicesDriver instances, calls ScannerEnable, and reads the properties and the Enabled
 * state back.
 */
using System.Reflection;
using belnetor.Scanner.Psion;
using PsionTeklogix.Barcode;
using PsionTeklogix.Barcode.ScannerServices;
using Xunit;

public class HardwareTests
{
    /// <summary>
    /// If the field is not found, this is null and every test fails at SetValue.
    /// </summary>
    static readonly FieldInfo ScannerField = typeof(Hardware).GetField("scanner", BindingFlags.NonPublic | BindingFlags.Static);

    /// <summary>
    /// Uses a new driver for each setting and applies it at once, so the values are in place before
    /// Hardware reads them.
    /// </summary>
    static void SetDevice(string name, object value)
    {
        var driver = new ScannerServicesDriver();
        driver.SetProperty(name, value);
        driver.ApplySettingChanges();
    }

    [Fact]
    public void EnableRewritesDifferingDriverSettingsAndDisableTurnsTheScannerOff()
    {
        // Clears the static field so ScannerEnable cannot reuse a scanner left over from the other
        // test.
        ScannerField.SetValue(null, null);
        // Three values that differ from what Enable writes: Click Data 0, Click Time 0 and Scan
        // Good Beep true, along with Scan Result true and Result Time 1.
        SetDevice("Scs\\Click Data", 7);
        SetDevice("Scs\\Click Time", 300);
        SetDevice("Scs\\Scan Good Beep", false);

        Hardware.ScannerEnable();

        var device = new ScannerServicesDriver();
        Assert.Equal(0, device.GetProperty("Scs\\Click Data"));
        Assert.Equal(0, device.GetProperty("Scs\\Click Time"));
        Assert.Equal(true, device.GetProperty("Scs\\Scan Good Beep"));
        Assert.Equal(true, device.GetProperty("Scs\\Scan Result"));
        Assert.Equal(1, device.GetProperty("Scs\\Result Time"));
        Assert.True(((Scanner)ScannerField.GetValue(null)).Enabled);

        Hardware.ScannerDisable();
        Assert.False(((Scanner)ScannerField.GetValue(null)).Enabled);
    }

    [Fact]
    public void UnreadableSettingSkipsTheRewriteButTheScannerStillEnables()
    {
        ScannerField.SetValue(null, null);
        // A Click Data value that is not a number makes Enable skip the whole rewrite, so Result
        // Time keeps 5 instead of 1.
        SetDevice("Scs\\Click Data", "kein Wert");
        SetDevice("Scs\\Result Time", 5);

        Hardware.ScannerEnable();

        Assert.Equal(5, new ScannerServicesDriver().GetProperty("Scs\\Result Time"));
        Assert.True(((Scanner)ScannerField.GetValue(null)).Enabled);
    }
}
