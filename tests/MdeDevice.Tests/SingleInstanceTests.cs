/*
 * Checks Konfigurator.IsProgrammRuning with helper processes shown under the app's program name.
 * With one such process it reports false, and with two it reports true.
 */
using System.Diagnostics;
using belnetor.MDE.Device.App;
using Xunit;

namespace MdeDevice.Tests
{
    public class SingleInstanceTests
    {
        static Process StartNamed(string name)
        {
            // a process whose program name is the app's, as the device's process list shows it
            ProcessStartInfo start = new ProcessStartInfo("bash", "-c 'exec -a \"" + name + "\" sleep 30'");
            start.UseShellExecute = false;
            return Process.Start(start);
        }

        [Fact]
        public void ASecondRunningCopyOfTheAppIsFound()
        {
            Process first = StartNamed("MDE Belege.exe");
            Process second = null;
            try
            {
                // Gives the new process time to appear in the process list.
                System.Threading.Thread.Sleep(300);
                Assert.False(Konfigurator.IsProgrammRuning());

                second = StartNamed("MDE Belege.exe");
                System.Threading.Thread.Sleep(300);
                Assert.True(Konfigurator.IsProgrammRuning());
            }
            finally
            {
                first.Kill();
                if (second != null) second.Kill();
            }
        }
    }
}
