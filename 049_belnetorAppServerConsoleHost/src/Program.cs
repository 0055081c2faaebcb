/*
 * Entry point that registers a fatal-error handler, starts the server and waits for a key press
 * before returning.
 */
using belnetor.App.Server.Domain.Hosting;
using System;

namespace belnetor.App.Server.ConsoleHost
{
    class Program
    {
        static void Main(string[] args)
        {
            // Subscribed before Start so a failure raised during startup reaches the handler.
            Startup.FatalFailure += CriticalFailureHandler;
            Startup.Start();
            Console.ReadKey();
        }

        static Action<Exception> CriticalFailureHandler
            => e =>
            {
                Console.WriteLine("=======================================================================");
                Console.WriteLine("FATAL ERROR FATAL ERROR FATAL ERROR FATAL ERROR FATAL ERROR FATAL ERROR");

                Console.WriteLine(e);
                // Waits for a key before exiting with code 2, so the printed exception stays
                // readable.
                Console.ReadKey();
                Environment.Exit(2);
            };
    }
}
