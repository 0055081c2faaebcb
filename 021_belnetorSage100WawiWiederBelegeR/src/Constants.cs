namespace belnetor.Sage100.Wawi.WiederBelege.RealTimeData
{
    /// <summary>
    /// Holds application-wide constants; the nested Security struct groups the identifiers and
    /// capability flags used when the application registers and checks its licence/security state.
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// Security
        /// </summary>
        public struct Security
        {
            /// <summary>
            /// Identifier der Anwendung
            /// </summary>
            public const short APP_WIEDER_BELEGE = 6;

            /// <summary>
            /// Name der Anwendung in den Meldungen
            /// </summary>
            public const string APP_NAME_WIEDER_BELEGE = "wiederkehrende Belege";

            /// <summary>
            /// Revision der Anwendung
            /// </summary>
            public const short APP_REVISION = 2;

            /// <summary>
            /// Ist die Anwendung im Client lauffähig?
            /// </summary>
            public const bool SUPPORTS_CLIENT = true;

            /// <summary>
            /// Ist die Anwendung im Light lauffähig?
            /// </summary>
            public const bool SUPPORTS_LIGHT = false;
        }
    }
}
