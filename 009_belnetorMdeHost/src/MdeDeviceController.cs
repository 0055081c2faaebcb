/*
 * Lists the data-collection devices known to the configured connections. The parameterless route
 * queries every connection, skips any connection whose query fails, and keeps only the most recent
 * login for each machine id. The per-connection route returns every row of one connection, tagged
 * with that connection's name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;
using belnetor.Shared.Tools;

namespace belnetor.Mde.Host
{
  [RoutePrefix(@"api/mde/mdedevices")]
  public class MdeDeviceController : ApiController
  {
    [HttpGet]
    [Route("")]
    public IHttpActionResult Get()
    {
      var clients = new List<MdeDeviceDto>();
      foreach (var connection in ConnectionsManager.Instance.DataConnections.Values)
      {
        try
        {
          var devicesOfCurrentConnection = MdeDeviceData.GetDevices<MdeDeviceDto>(connection.GetDbConnection());
          clients.AddRange(devicesOfCurrentConnection);
        }
        catch (Exception)
        {
          //Default:  table mde_Device might not exist !!!
        }
      }

      //select only latest session per MdeDevice
      var sortedAndFiltered = new Dictionary<string, MdeDevice>();
      // Sorting newest login first means the first entry seen for a machine id is its latest one,
      // and later duplicates are skipped; for example, rows for machine A with logins at 10:00 and
      // 08:00 keep only the 10:00 row.
      foreach (var mdeDevice in clients.OrderByDescending(x => x.DatumLetzteAnmeldung))
      {
        if (!sortedAndFiltered.ContainsKey(mdeDevice.MachineID))
          sortedAndFiltered.Add(mdeDevice.MachineID, mdeDevice);
      }

      var result = Ok(sortedAndFiltered.Select(kvp => kvp.Value).ToList());
      return result;
    }

    [HttpGet]
    [Route("{connName}")]
    public IHttpActionResult Get(string connName)
    {
      var mdeClients = new List<MdeDeviceDto>();
      // Unlike the parameterless route, a failing connection or query here is not caught and
      // reaches the caller as an error.
      var dataConnection = ConnectionsManager.Instance.GetDataConnection(connName);

      mdeClients.AddRange(MdeDeviceData.GetDevices<MdeDeviceDto>(dataConnection.GetDbConnection()));
      // Tags each row so the caller knows which connection it came from.
      foreach (var mdeClient in mdeClients) mdeClient.ConnectionName = connName;

      return Ok(mdeClients);
    }

  }

  /// <summary>
  /// Adds the connection name to the shared device shape.
  /// </summary>
  public class MdeDeviceDto : MdeDevice
  {
    public string ConnectionName { get; set; }
  }

}
