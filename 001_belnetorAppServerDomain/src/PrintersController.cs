/*
 * Returns the printer list from PrintersData as JSON at GET /api/printers.
 */
using System.Web.Http;
using belnetor.Shared;

namespace belnetor.App.Server.Domain
{
    [RoutePrefix("api/printers")]
    public class PrintersController : ApiController
    {
        [Route("")]
        [HttpGet]
        public IHttpActionResult Get()
        {
            var printers = PrintersData.GetPrinterList();
            return Ok(printers);
        }
    }
    
}
