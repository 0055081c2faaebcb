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
