/*
 * Returns the users of one connection plus a "*" entry standing for all users, ordered by key; any
 * failure becomes a 400 carrying the exception message.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Http;
using belnetor.Shared.Data;

namespace belnetor.Mde.Host
{
  [RoutePrefix("api/mde/users")]
  public class MdeUserController : ApiController
  {
    [Route("{connName}")]
    [HttpGet]
    public IHttpActionResult Get(string connName)
    {
      try
      {
        var dataConnection = ConnectionsManager.Instance.GetDataConnection(connName);
        var benutzer = MdeUserData.Get(dataConnection.GetDbConnection());
        benutzer.Add("*", new MdeUser{UserName = "*", Description = "<Alle>"});
        return Ok(benutzer.OrderBy(u => u.Key));
      }
      catch (Exception e)
      {
        return BadRequest(e.Message);
      }
    }
  }
}
