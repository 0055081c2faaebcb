/*
 * Declares the REST GET contract for listing open document headers. All three query values arrive
 * as strings and are converted by the implementation.
 */
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Web;

namespace belnetor.MDE.BelegeServices
{
    [ServiceContract]
    public interface IBelegService
    {
        [OperationContract]
        [WebGet(UriTemplate = "opensollbelegkoepfe?mandant={mandantId}&machine={machineId}&browserId={browserId}")]
        List<SollBelegkopf> ListOpenSollBelegkoepfe(string mandantId, string machineID, string browserId);
    }
}
