/*
 * Data a listener receives: read-only connection details, plus Cancel and Exception, which
 * listeners and DcmManager write back.
 */
using System;

namespace belnetor.MDE.Shared.Customizing
{
    public interface IDcmContext
    {
        DCMDefinitionList ListId { get; }
        string SqlConnectionString { get; }
        string Benutzer { get; }
        Int16 ManId { get; }
        bool Cancel { get; set; }
        Exception Exception { get; set; }
    }
}
