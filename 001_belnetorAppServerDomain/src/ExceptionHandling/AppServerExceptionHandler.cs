/*
 * Turns an unhandled Web API exception into a 500 response whose body is the exception message and
 * whose reason phrase is "Exception". Handle builds that response right away and wraps it in the
 * nested ErrorMessageResult. When the pipeline later executes that result, it simply returns the
 * prebuilt message.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http;
using System.Web.Http.ExceptionHandling;
 
namespace belnetor.App.Server.Domain.ExceptionHandling
{
    public class AppServerExceptionHandler : ExceptionHandler
    {
 
        public override void Handle(ExceptionHandlerContext context)
        {
            HttpResponseMessage httpResponseMessage = new HttpResponseMessage(HttpStatusCode.InternalServerError);
            httpResponseMessage.Content = new StringContent(context.Exception.Message);
            httpResponseMessage.ReasonPhrase = "Exception";
            // Assigning context.Result makes Web API send this response in place of its default
            // error response.
            context.Result = new ErrorMessageResult(context.Request, httpResponseMessage);
        }
 
        public class ErrorMessageResult : IHttpActionResult
        {
            HttpRequestMessage _request;
            HttpResponseMessage _httpResponseMessage;
 
            public ErrorMessageResult(HttpRequestMessage request, HttpResponseMessage httpResponseMessage)
            {
                _request = request;
                _httpResponseMessage = httpResponseMessage;
            }
 
            public Task<HttpResponseMessage> ExecuteAsync(CancellationToken cancellationToken)
            {
                // Returns the same message instance built in Handle on every call and ignores the
                // cancellation token.
                return Task.FromResult(_httpResponseMessage);
            }
        }
    }
}
