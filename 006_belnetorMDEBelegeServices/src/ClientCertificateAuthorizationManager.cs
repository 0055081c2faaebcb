/*
 * Authorizes each WCF call by comparing the caller's primary identity name with one fixed literal.
 * On a match it stores the current thread principal under "Principal" in the authorization context
 * properties and allows the call; otherwise it denies it. Each step is logged.
 */
using belnetor.MDE.BelegeTools;
using System.ServiceModel;
using System.Threading;

namespace belnetor.MDE.BelegeServices
{
    class ClientCertificateAuthorizationManager : ServiceAuthorizationManager
    {
        public override bool CheckAccess(OperationContext operationContext)
        {
            Tools.LogSave("base.CheckAccess(operationContext)");
            base.CheckAccess(operationContext);
            Tools.LogSave(string.Format("Name {0}", operationContext.ServiceSecurityContext.PrimaryIdentity.Name));
            Tools.LogSave("CN=belnetor MDE; F24866A345238D6C87F3DAD2C1B30E9638A81035");
            // The comparison is an exact ordinal string match, so any difference in case or
            // spacing of the identity name denies access.
            if (operationContext.ServiceSecurityContext.PrimaryIdentity.Name == "CN=belnetor MDE; F24866A345238D6C87F3DAD2C1B30E9638A81035")
            {
                operationContext.ServiceSecurityContext.AuthorizationContext.Properties["Principal"] =
                Thread.CurrentPrincipal;
                Tools.LogSave("ClientCertificateAuthorizationManager.CheckAccess-True");
                return true;
            }
            else
            {
                Tools.LogSave("ClientCertificateAuthorizationManager.CheckAccess-False");
                return false;
            }
        }
    }
}
