/*
 * Flips the current user's debug setting: it reads the current state, writes the opposite value
 * under Options/Debug, then prints the new state.
 */
using Sagede.Settings.OfficeLine.ConfigurationService;
using System;
using System.Threading;

namespace OLUserDebugModeSwitcher
{
    class Program
    {
        static void Main(string[] args)
        {
            // The message names the new state: a debug-on setting gets 0, an off setting gets -1.
            if (CommonSettings.IsDebugMode)
            {
                Console.ForegroundColor = ConsoleColor.Green;
                Console.WriteLine("Debug mode is off");
                ConfigurationAccess.CurrentUserConfig.SetValue(@"Options", @"Debug", 0);
            }

            else
            {
                Console.ForegroundColor = ConsoleColor.Red;
                Console.WriteLine("Debug mode is on");
                ConfigurationAccess.CurrentUserConfig.SetValue(@"Options", @"Debug", -1);
            }

            // Pauses so the message stays readable before the console closes.
            Thread.Sleep(1000);
        }
    }
}
