/*
 * Accepts activity events posted by devices, logs them, and hands them to the publisher for live
 * display. It also lists the scanned positions recorded for one target document on a machine.
 */
using System.Collections.Generic;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;
using belnetor.Shared.Data.ERP;
using belnetor.Shared.Tools;
using NLog;

namespace belnetor.Mde.Host
{
  [RoutePrefix("api/mde/mdegescanntepositionen")]
  public class MdeGescanntePositionenController : ApiController
  {
    private MdeActivityPublisher _activityPublisher;
    private Logger logger = LogManager.GetLogger("MdeGescanntePositionenController");

    public MdeGescanntePositionenController(MdeActivityPublisher activityPublisher)
    {
      _activityPublisher = activityPublisher;
    }

    [HttpPost]
    [Route("logActivity")]
    public void LogActivity(MdeActivityDto activity)
    {
      logger.Info("event {0}: MdeDevice {1} ", activity.eventType.ToString(), activity.mdeDevice);
      // Logs the full event as JSON, in addition to the one-line summary above.
      logger.Info(Newtonsoft.Json.JsonConvert.SerializeObject(activity));
      // Publish silently drops the event while no client has subscribed, so the post still
      // succeeds with nothing sent.
      _activityPublisher.Publish(activity);
    }

    [HttpGet]
    [Route("{connName}/{machineId}/{mdeBelId}")]
    public IEnumerable<MdeGescanntePosition> Get(string connName, string machineId, long mdeBelId)
    {
      var dataConnection = ConnectionsManager.Instance.GetDataConnection(connName);
      // Filtered by the connection's ManId, the machine and the document id.
      var list = GescanntePositionenData.GetItems4SollBeleg(dataConnection.GetDbConnection(), dataConnection.ManId, machineId, mdeBelId);
      return list;
    }
  }
}
