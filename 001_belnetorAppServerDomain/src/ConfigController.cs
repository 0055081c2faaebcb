/*
 * Reads and saves configuration entries in the database behind the global connection, creating a
 * fresh ConfigDataDb for each request.
 */
using System;
using System.Web.Http;
using belnetor.Shared.Configuration;
using belnetor.Shared.Data;

namespace belnetor.App.Server.Domain
{
    [RoutePrefix("api/configurations")]
    public class ConfigController :  ApiController
    {
        [Route("")]
        [HttpGet]
        public IHttpActionResult Get()
        {
            var configData = new ConfigDataDb();
            return Ok(configData.Get(ConnectionsManager.Instance.GlobalConnection.GetDbConnection()));
        }
        
        /// <summary>
        /// The trailing property segment is optional and defaults to an empty string, so both
        /// /api/configurations/a/b and /api/configurations/a/b/c reach this action.
        /// </summary>
        [Route("{tree}/{token}/{property?}")]
        [HttpGet]
        public IHttpActionResult Get(string tree, string token, string property = "")
        {
            // The read actions have no try block, so a failure here reaches the registered Web API
            // exception handler instead of becoming a 400 with the message.
            var c = ConnectionsManager.Instance.GlobalConnection.GetDbConnection();
            var configData = new ConfigDataDb();
            return Ok(configData.Get(c, tree, token, property));
        }

        [HttpPost]
        public IHttpActionResult Post(ConfigItem item)
        {
            try
            {
                var c = ConnectionsManager.Instance.GlobalConnection.GetDbConnection();
                var configData = new ConfigDataDb();
                configData.Save(c, item);
                return Ok();
            }
            catch (Exception e)
            {
                return BadRequest(e.Message);
            }
        }
    }
}
