using belnetor.Shared.Data;

namespace belnetor.Sage100.Integration
{
    /// <summary>
    /// Opens the ERP company of a connection; the caller disposes it.
    /// </summary>
    public class MandantProvider
    {
        public object GetMandant(DataConnection conn)
        {
            return new MandantCache().Get(conn, "", false);
        }
    }
}
