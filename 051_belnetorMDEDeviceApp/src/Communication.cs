/*
 * Server helpers: one reads a JSON response stream into a typed object with Newtonsoft.Json, the
 * other prepares a GET request that presents a client certificate.
 */
using System.Net;
using System.Data.SqlServerCe;
using System.Windows.Forms;
using System.Security.Cryptography.X509Certificates;
using Ionic.Zip;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System.Xml.Serialization;

namespace belnetor.MDE.Device.App
{
    public static class Communication
    {
        public static T Deserialize<T>(System.IO.Stream dataStream)
        {
            System.IO.StreamReader input = new System.IO.StreamReader(dataStream);
            JsonTextReader jsonreader = new JsonTextReader(input);
            JsonSerializer serializer = new JsonSerializer();
            T result = serializer.Deserialize<T>(jsonreader);
            // Closing the readers also closes the passed stream, so it cannot be read again after
            // the call.
            jsonreader.Close();
            input.Close();
            return result;
        }

        // erzeugt eine GET-Anforderung mit Client-Zertifikat
        public static HttpWebRequest CreateSecureHttpGetRequest(string url, X509Certificate cert)
        {
            // Redirects are not followed, the connection is kept alive and no proxy is used; the
            // caller still sends the request, for example with GetResponse.
            HttpWebRequest loginReq = (HttpWebRequest)WebRequest.Create(url);
            loginReq.AllowAutoRedirect = false;
            loginReq.KeepAlive = true;
            loginReq.Method = "GET";
            loginReq.Proxy = null;
            loginReq.ClientCertificates.Add(cert);
            return loginReq;
        }
    }
}
