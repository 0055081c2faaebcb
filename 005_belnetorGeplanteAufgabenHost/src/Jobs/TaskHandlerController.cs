/*
 * Web API endpoints that list the available task handlers, either filtered by name or looked up by
 * handler identifier.
 */
using belnetor.GeplanteAufgaben.Extensibility;
using System.Linq;
using System.Web.Http;

namespace belnetor.GeplanteAufgaben.Host.Jobs
{
    [RoutePrefix("api/taskhandlers")]
    public class TaskHandlerController : ApiController
    {
        [Route("name/{query}")]
        [HttpGet]
        public IHttpActionResult Get(string query)
        {
            // A lone asterisk returns every handler; any other query keeps handlers whose
            // lowercased name contains the lowercased query, so "Mail" matches "sendmail".
            if (query == "*")
                return Ok(TaskHandlerData.GetAvailableHandlers());
            else
                return Ok(TaskHandlerData.GetAvailableHandlers().Where(x => x.Name.ToLower().Contains(query.ToLower())));
        }

        [Route("id/{Id}")]
        [HttpGet]
        public IHttpActionResult GetById(string Id)
        {
            // Compares the handler string exactly and case-sensitively; when nothing matches, the
            // response is still Ok, with a null body.
            return Ok(TaskHandlerData.GetAvailableHandlers().FirstOrDefault(x => x.Handler == Id));
        }
    }

}
