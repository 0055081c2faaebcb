/*
 * Entry point that shows the update form and, once its message loop ends, starts "MDE Belege.exe"
 * from the program's own folder, but only if the form set IsRunMDE after a successful install.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using Terranova.API;

namespace belnetor.MDE.InstallCAB
{
    class Program
    {
        public static bool IsRunMDE = false;
        /// <summary>
        /// Der Haupteinstiegspunkt für die Anwendung.
        /// </summary>
        [MTAThread]
        static void Main(string[] args)
        {          
            Application.Run(new frmStart());

            if (IsRunMDE)
            {
                RunMDE();
            }
        }

        /// <summary>
        /// MDE-Anwendung starten
        /// </summary>
        public static void RunMDE()
        {
            string exe = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            // Adds the separator that Path.GetDirectoryName leaves off, so the name is appended as
            // a file inside that folder.
            if (!exe.EndsWith("\\")) exe += "\\";
            exe += "MDE Belege.exe";

            // Pruefen ob File existiert
            if (!File.Exists(exe))
            {
                return ;
            }

            // Anwendung ausfuehren
             InstallCAB.execute(exe);

        }
    }
}
