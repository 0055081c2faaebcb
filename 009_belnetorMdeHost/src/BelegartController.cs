/*
 * Serves the document types of one named connection, with a catch-all "*" entry ("Alle") seeded
 * ahead of the database rows. Results are sorted by Kennzeichen and reduced to three fields, and
 * any exception becomes a 400 carrying its message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;

namespace belnetor.Mde.Host
{
  [RoutePrefix("api/mde/belegart")]
  public class BelegartController : ApiController
  {
    [Route("{connName}")]
    [HttpGet]
    public IHttpActionResult Get(string connName)
    {
      try
      {
        var dataConnection = ConnectionsManager.Instance.GetDataConnection(connName);
        var belegarten = new Dictionary<string, MdeBelegart> { { "*", new MdeBelegart { Kennzeichen = "*", Bezeichnung = "Alle" } } };
        foreach (var belegart in MdeBelegartData.Get(dataConnection.GetDbConnection()))
        {
          // A database row keyed "*" collides with the seeded entry, so Add throws and the request
          // answers 400.
          belegarten.Add(belegart.Key, belegart.Value);
        }
        return Ok(belegarten.Values.OrderBy(v => v.Kennzeichen).Select(v => new { v.Kennzeichen, v.Bezeichnung, v.Beschreibung }));
      }
      catch (Exception e)
      {
        return BadRequest(e.Message);
      }
    }
  }
}
