/*
 * Declares a REST GET that streams the file named in the URI, e.g. database=M1.zip.
 */
using System.ServiceModel;
using System.ServiceModel.Web;

namespace belnetor.MDE.BelegeServices
{
    [ServiceContract]
    public interface IFileTransfer
    {
        [OperationContract]
        [WebGet(UriTemplate = "database={fileName}")]
        System.IO.Stream GetDatabaseFile(string fileName);
    }
}
