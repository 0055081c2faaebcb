/*
 * Init packs one activity event, with the device's machine id and database, into a DTO, and Write
 * posts that DTO as JSON. Init must run before Write. The DTO stays in the instance, so Write can
 * send it again.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using belnetor.Mde.Activity.Domain;
using Newtonsoft.Json;

namespace belnetor.MDE.Device.App
{
    /// <summary>
    /// Sends one activity event of the device to the MDE host
    /// (POST http://&lt;ip:port&gt;/api/mde/mdegescanntepositionen/logActivity, JSON MdeActivityDto).
    /// Runs on its own thread (ActivityLog.Write); a failure is logged and dropped.
    /// </summary>
    public class ActivityLogWraper
    {
        private readonly Konfigurator _konfigurator;
        private readonly string _serviceIP;
        private MdeActivityDto _dto;

        public ActivityLogWraper(Konfigurator konfigurator, string serviceIP)
        {
            _konfigurator = konfigurator;
            _serviceIP = serviceIP;
        }

        public void Init(MdeActivityEventType type, MdeActivityEventDto activityEvent)
        {
            _dto = new MdeActivityDto();
            _dto.eventType = type;
            _dto.activityEvent = activityEvent;
            // Without a configurator, mdeDevice and connectionName keep their default values.
            if (_konfigurator != null)
            {
                _dto.mdeDevice = _konfigurator.MachineID;
                _dto.connectionName = _konfigurator.ServerDatabase;
            }
        }

        public void Write()
        {
            // With no service address, or when Init has not run, no request is made at all.
            if (string.IsNullOrEmpty(_serviceIP) || _dto == null) return;
            try
            {
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create("http://" + _serviceIP + "/api/mde/mdegescanntepositionen/logActivity");
                request.Method = "POST";
                request.ContentType = "application/json";
                byte[] body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(_dto));
                // ContentLength is the UTF-8 byte count and is set before the request stream is
                // opened.
                request.ContentLength = body.Length;
                using (Stream s = request.GetRequestStream()) s.Write(body, 0, body.Length);
                // GetResponse sends the request and waits for the answer. The body is not read,
                // and an error status raises a WebException that the catch handles.
                using (WebResponse response = request.GetResponse()) { }
            }
            catch (Exception ex)
            {
                Log.Save("ActivityLogWraper.Write " + ex.Message);
            }
        }
    }
}
