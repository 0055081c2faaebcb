/*
 * Web API endpoints under api/tasks that list, delete, add and enqueue tasks by delegating to the
 * TaskManager singleton. Listing, deleting and enqueueing select tasks by connection name. Delete,
 * Post and Enqueue catch any exception and return a 400 response carrying only the exception
 * message.
 */
using belnetor.GeplanteAufgaben;
using System;
using System.Collections.Generic;
using System.Web.Http;

namespace belnetor.GeplanteAufgaben.Host
{
    [RoutePrefix("api/tasks")]
    public class TaskController : ApiController
    {
        [Route("{connName}")]
        [HttpGet]
        public IHttpActionResult Get(string connName)
        {
            // The task list for the connection is returned exactly as the task manager produces
            // it.
            return Ok(TaskManager.Instance.GetTasks(connName));
        }

        [Route("{connName}/{name}")]
        [HttpDelete]
        public IHttpActionResult Delete(string connName, string name)
        {
            try
            {
                TaskManager.Instance.DeleteTask(connName, name);
                return Ok();
            }
            catch (Exception ex)
            {
                return BadRequest(ex.Message);
            }
        }

        [Route("{connName}")]
        [HttpPost]
        public IHttpActionResult Post(string connName, Task task)
        {
            try
            {
                // When the optional start date is set, it overrides the trigger configuration's
                // start date before the task is added.
                if (task.StartDatum.HasValue)
                    task.TriggerConfig.StartDate = task.StartDatum.GetValueOrDefault();

                // A value that is not already local is treated as UTC and shifted to this server's
                // local clock, so 12:00 UTC becomes local clock time here.
                if (task.EndExecutionPeriodTime != null)
                    task.EndExecutionPeriodTime = task.EndExecutionPeriodTime.Value.ToLocalTime();

                TaskManager.Instance.AddTask(task);
                return Ok();
            }
            catch (Exception ex)
            {
                return BadRequest(ex.Message);
            }
        }

        [Route("enqueue/{connName}/{taskName}")]
        [HttpPost]
        public IHttpActionResult Enqueue(string connName, string taskName)
        {
            try
            {
                TaskManager.Instance.EnqueueTask(connName, taskName);
                return Ok();
            }
            catch (Exception ex)
            {
                return BadRequest(ex.Message);
            }
        }
    }
}
