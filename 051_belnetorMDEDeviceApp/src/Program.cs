using System;
using System.Windows.Forms;


namespace belnetor.MDE.Device.App
{
    internal static class Program
    {
        /// <summary>
        /// Der Haupteinstiegspunkt für die Anwendung.
        /// </summary>
        [MTAThread]
        static void Main()
        {
            // The system shows the default cursor again once the program waits for input; Mono keeps
            // Cursor.Current as last set, so it is reset when the message loop goes idle.
            Application.Idle += delegate { Cursor.Current = Cursors.Default; };

            Application.Run(new frmStart());

            // Runs after the main form closes so the installer can replace the application files
            // while they are not in use.
            if (UpdateMDE.RunMDEInstelroLixE)
            {
                UpdateMDE.RunInstaller("\\mde_belege.cab");
            }

        }
    }
}
