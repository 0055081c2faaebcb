/*
 * Accepts a server certificate only when the serial-number string from GetSerialNumberString
 * equals a fixed hex value once spaces are removed and letters are uppercased.
 */
using System.Net;
using System.Security.Cryptography.X509Certificates;

namespace belnetor.MDE.Device.App
{
    class CustomCertificatePolicy : ICertificatePolicy
    {
        public bool CheckValidationResult(ServicePoint srvPoint, X509Certificate certificate, WebRequest request, int certificateProblem)
        {
            string fingerPrint = "2e 9c 99 7d 47 b6 65 a3 4e 16 7c 9a 19 77 3f 12".Replace(" ", string.Empty).ToUpper();
            string serialNo = certificate.GetSerialNumberString();
            return serialNo == fingerPrint;
        }
    }
    

}
