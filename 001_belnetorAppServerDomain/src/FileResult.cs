/*
 * Streams a file from disk as an HTTP 200 response, using the given content type or one inferred
 * from the file extension.
 */
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;

namespace belnetor.App.Server.Domain
{
    public class FileResult : IHttpActionResult
    {
        private readonly string filePath;
        private readonly string contentType;

        public FileResult(string filePath, string contentType = null)
        {
            this.filePath = filePath;
            this.contentType = contentType;
        }

        public Task<HttpResponseMessage> ExecuteAsync(CancellationToken cancellationToken)
        {
            return Task.Run(() =>
            {
                // The file is opened when the result executes, not when it is built, so a missing
                // file surfaces as a faulted task.
                var response = new HttpResponseMessage(HttpStatusCode.OK)
                {
                    Content = new StreamContent(File.OpenRead(filePath))
                };
                // For example, with no explicit type, a path ending in .pdf maps to
                // application/pdf, and unknown extensions fall back to application/octet-stream.
                var ct = contentType ?? MimeMapping.GetMimeMapping(Path.GetExtension(filePath));
                response.Content.Headers.ContentType = new MediaTypeHeaderValue(ct);
                return response;
            }, cancellationToken);
        }
    }
}
