using System;
using Sagede.Core.Logging;

namespace belnetor.Sage100.Wawi.Waage.RENROZO.Helper
{
    /// <summary>
    /// Writes errors of the handlers to the host's log.
    /// </summary>
    public static class TraceLog
    {
        static readonly ILogger logger = LogManager.GetLogger("belnetor", "Waage.RENROZO");

        public static void LogException(Exception ex)
        {
            logger.LogError(ex.ToString());
        }
    }
}
