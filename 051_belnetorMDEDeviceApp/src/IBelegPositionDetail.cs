namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Basisklasse für Detailpositionen einer Belegposition
    /// </summary>
    public class IBelegPositionDetail
    {
        #region Properties

        /// <summary>
        /// Display text for a detail line in lists; the base always returns an empty string,
        /// subclasses override it.
        /// </summary>
        public virtual string ListenEigenschaft
        {
            get
            {
                return "";
            }
        }
        #endregion
    }
}
