using Sagede.Core.Logging;
using System;
using System.Diagnostics;

namespace belnetor.Sage100.Wawi.WiederBelege.RealTimeData
{
    /// <summary>
    /// Encapsulates logging entry points for this component.
    /// </summary>
    static class TraceLog
    {
        /// <summary>
        /// Guards lazy creation of the shared logger so concurrent callers get one instance.
        /// </summary>
        private static readonly object LockObject = new object();

        private static ILogger _logger;

        /// <summary>
        /// Created on first access and cached; every read takes the lock, even after
        /// initialisation.
        /// </summary>
        internal static ILogger Logger
        {
            get
            {
                lock (LockObject)
                {
                    if (_logger != null)
                    {
                        return _logger;
                    }
                    else
                    {
                        _logger = LogManager.GetLogger("belnetor.Sage100.Wawi.WiederBelege.RealTimeData", "TraceLog");
                        return _logger;
                    }
                }
            }
        }


        /// <summary>
        /// Use this method to log a verbose message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="args">The optional list of arguments to format into the message.</param>
        public static void LogVerbose(string message, params object[] args)
        {
            // string.Format throws FormatException when message holds braces that do not match
            // args, so literal braces must be doubled.
            Logger.Verbose(string.Format(message, args));
        }


        /// <summary>
        /// Use this method to log an exception.
        /// </summary>
        /// <param name="ex">the exception that was caught.</param>
        public static void LogException(Exception ex)
        {

            // Message and stack trace are joined by commas around a newline; a null ex throws
            // NullReferenceException here.
            Logger.Error(string.Format("{0},{1},{2}", ex.Message, Environment.NewLine, ex.StackTrace));
        }


        /// <summary>
        /// Use this method to log a time measurement.
        /// Usage: LogTime("Important Operation Time: ", DateTime.Now.Ticks);
        /// </summary>
        /// <param name="measurement">string passed to describe the operation being measured.</param>
        /// <param name="start">The start time in ticks as passed by caller.</param>
        public static void LogTime(string measurement, long start)
        {
            Logger.LogTime(measurement, start);
        }


        /// <summary>
        /// Use this method to log an error message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="args">array storage that contains arguments for formatting.</param>
        public static void LogError(string message, params object[] args)
        {
            // Same formatting rule as LogVerbose: unmatched braces in message make string.Format
            // throw.
            Logger.LogError(string.Format(message, args));
        }
    }
}
