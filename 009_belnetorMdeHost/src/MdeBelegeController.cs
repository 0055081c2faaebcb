/*
 * Returns one device document, read from the productive tables, for a given connection, session,
 * machine and document id.
 */
using System;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;

namespace belnetor.Mde.Host
{
  [RoutePrefix("api/mde/beleg")]
  public class MdeBelegeController : ApiController
  {
    [Route(@"{connName}/{machineId}/{sessionId}/{mdeBelId}")]
    [HttpGet]
    public IHttpActionResult Get(string connName, string machineId, int sessionId, long mdeBelId)
    {
      try
      {
        var dataConnection = ConnectionsManager.Instance.GetDataConnection(connName);
        var beleg = MdeBelegeData.Get(dataConnection.GetDbConnection(), null, dataConnection.ManId, sessionId, machineId, mdeBelId, TableMode.Produktiv);
        // Parent back-references are cleared on every flattened position and on its references, so
        // the JSON output holds no child-to-parent links that would lead back into the document.
        foreach (var position in beleg.PositionenFlattern())
        {
          position.Parent = null;
          foreach (var reference in position.Referenzen) reference.Parent = null;
        }
        return Ok(beleg);
      }
      catch (Exception)
      {
        throw;
      }
    }
  }
}
