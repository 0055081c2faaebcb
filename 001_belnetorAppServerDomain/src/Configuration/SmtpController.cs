/*
 * Serves SMTP settings under api/smtp through Web API: GET reads the stored settings and POST
 * upserts them, both using the global database connection from ConnectionsManager.
 */
using System;
using System.Net.Mail;
using System.Web.Http;   
using belnetor.Shared;
using belnetor.Shared.Data;

namespace belnetor.App.Server.Domain.Configuration
{
    [RoutePrefix("api/smtp")]
    public class SmtpController : ApiController
    {
        [HttpGet]
        public IHttpActionResult Get()
        {
            // Unlike Post, this has no try/catch, so connection or read failures propagate to the
            // global exception handler.
            var conn = ConnectionsManager.Instance.GlobalConnection.GetDbConnection();
            
            return Ok(SmtpConfigData.Get(conn));
        }

        [HttpPost]
        public IHttpActionResult Post(SmtpConfigItem item)
        {
            try
            {
                var conn = ConnectionsManager.Instance.GlobalConnection.GetDbConnection();

                SmtpConfigData.Upsert(conn, item);

                return Ok();
            }
            catch (Exception ex)
            {
                // Any failure while connecting or upserting becomes a 400 response carrying the
                // exception message.
                return BadRequest(ex.Message);
            }
        }
    }
}
