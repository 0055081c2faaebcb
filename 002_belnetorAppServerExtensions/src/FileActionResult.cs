/*
 * Builds Web API download responses from a file path. One class streams the file unchanged with a
 * caller-chosen media type and optional encoding header; the other gzips the whole file into
 * memory first. Both are returned from controller actions and complete synchronously through
 * Task.FromResult.
 */
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http;
using System.IO;
using System.IO.Compression;


namespace belnetor.App.Server.Extensions
{
    public class FileActionResult : IHttpActionResult
    {
        public string FileName { get; private set; }

        public string ContentTyp { get; private set; }
        public string ContentEncoding { get; private set; }

        public FileActionResult( string file, string contentTyp = null, string contentEncoding = null)
        {
            FileName = file;
            // A null, empty or whitespace type falls back to the generic binary type, so the
            // Content-Type header is always set.
            ContentTyp = (!string.IsNullOrWhiteSpace(contentTyp)) ? contentTyp : "application/octet-stream";
            ContentEncoding = contentEncoding;
      }

        public Task<HttpResponseMessage> ExecuteAsync(CancellationToken cancellationToken)
        {
            var response = new HttpResponseMessage();
            // The file is opened only when the response is built, not in the constructor;
            // StreamContent disposes the stream together with the response.
            response.Content = new StreamContent(File.OpenRead(FileName));
            response.Content.Headers.ContentDisposition = new ContentDispositionHeaderValue("attachment");
            response.Content.Headers.ContentType = new MediaTypeHeaderValue(ContentTyp);
            if (!string.IsNullOrWhiteSpace(ContentEncoding))
                response.Content.Headers.ContentEncoding.Add(ContentEncoding);
            return Task.FromResult(response);
        }
    }

    public class FileActionResultCompressed : IHttpActionResult
    {
        public string FileName { get; private set; }

        public FileActionResultCompressed( string file)
        {
            FileName = file;
        }

        public Task<HttpResponseMessage> ExecuteAsync(CancellationToken cancellationToken)
        {
            var response = new HttpResponseMessage();
            // The whole compressed file is held in memory so that its length is known before
            // sending.
            var stream = new MemoryStream();

            using (var gz = new GZipStream(stream, CompressionLevel.Optimal, leaveOpen: true)) // close Arch to be able to fully read ms
            {
                using (var input = File.OpenRead(FileName))
                {
                    input.CopyTo(gz);
                }
            }

            // Rewinds to the start of the bytes GZipStream wrote; without this the content would
            // be read from the end and nothing would be sent.
            stream.Seek(0, SeekOrigin.Begin);
            response.Content = new StreamContent(stream);
            response.Content.Headers.ContentDisposition = new ContentDispositionHeaderValue("attachment");
            response.Content.Headers.ContentType = new MediaTypeHeaderValue("application/zip");
            response.Content.Headers.ContentEncoding.Add("gzip");
            response.Content.Headers.ContentLength = stream.Length;
            return Task.FromResult(response);
        }
    }
}
