/*
 * Lets HTTP clients list, add and delete named database connections, and attach or read the single
 * global connection, all held by ConnectionsManager.Instance. ConnectionDto is the wire shape, and
 * the extension methods convert between it and DataConnection in both directions.
 */
using System;
using System.Linq;
using System.Web.Http;
using belnetor.Shared.Data;
using belnetor.Shared.Tools.Encryption;

namespace belnetor.App.Server.Domain
{
    internal static class ConnectionExtensionMethods
    {
        /// <summary>
        /// Outgoing copies carry the three password fields encrypted with
        /// TrippleDESCSP.EncryptText, and every other field is copied unchanged.
        /// </summary>
        public static ConnectionDto ToConnectionDto(this DataConnection val) {
            return new ConnectionDto {
                Name = val.Name, Token = val.Token, Server = val.Server, Database = val.Database,
                User = val.User, ManId = val.ManId, OLDatabase = val.OLDatabase, OLUser = val.OLUser,
                Password = TrippleDESCSP.EncryptText(val.Password), OLPassword = TrippleDESCSP.EncryptText(val.OLPassword),
                DmsUser=val.DmsUser, DmsPassword = TrippleDESCSP.EncryptText(val.DmsPassword)
            };
        }
        /// <summary>
        /// Incoming values, passwords included, are copied exactly as received.
        /// </summary>
        public static DataConnection ToDataConnection(this ConnectionDto val) {
            return new DataConnection {
                Name = val.Name, Token = val.Token, Server = val.Server, Database = val.Database, User = val.User,
                ManId = val.ManId, OLDatabase = val.OLDatabase, OLUser = val.OLUser,
                Password = val.Password, OLPassword = val.OLPassword, DmsUser=val.DmsUser, DmsPassword = val.DmsPassword
            };
        }
    }
    /// <summary>
    /// Mirrors the DataConnection fields one to one, and ManId is its only non-string field.
    /// </summary>
    public class ConnectionDto
    {
        public string Name { get; set; }
        public string Token { get; set; }
        public string Server { get; set; }
        public string Database { get; set; }
        public string User { get; set; }
        public string Password { get; set; }
        public short ManId { get; set; }
        public string OLDatabase { get; set; }
        public string OLUser { get; set; }
        public string OLPassword { get; set; }
        public string DmsUser { get; set; }
        public string DmsPassword { get; set; }
    }

    [RoutePrefix("api/connections")]
    public class ConnectionsController : ApiController
    {
        [HttpGet]
        public IHttpActionResult Get()
        {
            // Every registered connection is mapped afresh on each call, so the list reflects the
            // manager's state at request time.
            var list = ConnectionsManager.Instance.DataConnections.Values.Select(x => x.ToConnectionDto()).ToList();
            return Ok(list);
        }

        [HttpPost]
        public IHttpActionResult Post(ConnectionDto conn)
        {
            try
            {
                // Any exception from the manager comes back as a 400 carrying its message.
                ConnectionsManager.Instance.AddConnection(conn.ToDataConnection());
                return Ok();
            }
            catch (Exception e)
            {
                return BadRequest(e.Message);
            }
        }

        [Route("{name}")]
        [HttpDelete]
        public IHttpActionResult Delete(string name)
        {
            try
            {
                ConnectionsManager.Instance.DeleteConnection(name);
                return Ok();
            }
            catch (Exception e)
            {
                return BadRequest(e.Message);
            }
        }

        [Route("global")]
        [HttpPost]
        public IHttpActionResult PostGlobal(ConnectionDto conn)
        {
            try
            {
                // Attaches the connection that ConfigController later reads through
                // GlobalConnection.
                ConnectionsManager.Instance.AttachGlobalConnection(conn.ToDataConnection());
                return Ok();
            }
            catch (Exception e)
            {
                return BadRequest(e.Message);
            }
        }

        [Route("global")]
        [HttpGet]
        public IHttpActionResult GetGlobal()
        {
            // When no global connection is attached, the null-conditional yields null, so the
            // response is a 200 with a null value.
            return Ok(ConnectionsManager.Instance.GlobalConnection?.ToConnectionDto());
        }

    }
}
