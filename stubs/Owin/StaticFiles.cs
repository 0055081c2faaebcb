// Stand-in for Katana's Microsoft.Owin.StaticFiles and Microsoft.Owin.FileSystems: serves files of
// a folder (default files for folders), passing anything else on.
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using Microsoft.Owin;
using Microsoft.Owin.FileSystems;
using Microsoft.Owin.StaticFiles;

namespace Microsoft.Owin.FileSystems
{
    /// <summary>
    /// GET and HEAD requests under RequestPath map to files below the root, with a folder giving
    /// its first listed default file; anything else passes on.
    /// </summary>
    public interface IFileSystem
    {
        string Root { get; }
    }

    public class PhysicalFileSystem : IFileSystem
    {
        /// <summary>
        /// A relative root is taken from the application folder.
        /// </summary>
        public PhysicalFileSystem(string root)
        {
            Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, root));
        }

        public string Root { get; private set; }
    }
}

namespace Microsoft.Owin.StaticFiles
{
    public class DefaultFilesOptions
    {
        public IList<string> DefaultFileNames { get; } = new List<string> { "default.htm", "default.html", "index.htm", "index.html" };
    }

    public class FileServerOptions
    {
        public PathString RequestPath { get; set; }
        public IFileSystem FileSystem { get; set; }
        public bool EnableDefaultFiles { get; set; }
        /// <summary>
        /// Never read here: unlike Katana, turning this on lists no folder contents.
        /// </summary>
        public bool EnableDirectoryBrowsing { get; set; }
        public DefaultFilesOptions DefaultFilesOptions { get; } = new DefaultFilesOptions();
    }
}

namespace Owin
{
    public static class FileServerExtensions
    {
        private static readonly Dictionary<string, string> ContentTypes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { ".html", "text/html" }, { ".htm", "text/html" }, { ".js", "application/javascript" }, { ".css", "text/css" },
            { ".json", "application/json" }, { ".txt", "text/plain" }, { ".xml", "text/xml" }, { ".png", "image/png" },
            { ".jpg", "image/jpeg" }, { ".gif", "image/gif" }, { ".svg", "image/svg+xml" }, { ".ico", "image/x-icon" },
            { ".woff", "font/woff" }, { ".woff2", "font/woff2" }, { ".ttf", "font/ttf" }, { ".map", "application/json" }
        };

        public static IAppBuilder UseFileServer(this IAppBuilder app, FileServerOptions options)
        {
            return app.Use(async (ctx, next) =>
            {
                PathString subPath;
                var method = ctx.Request.Method;
                if ((method != "GET" && method != "HEAD") || !ctx.Request.Path.StartsWithSegments(options.RequestPath, out subPath))
                {
                    await next();
                    return;
                }
                var file = Path.GetFullPath(Path.Combine(options.FileSystem.Root, (subPath.Value ?? "").TrimStart('/')));
                if (!file.StartsWith(options.FileSystem.Root, StringComparison.Ordinal))
                    file = null;
                if (file != null && options.EnableDefaultFiles && Directory.Exists(file))
                {
                    var dir = file;
                    file = null;
                    foreach (var name in options.DefaultFilesOptions.DefaultFileNames)
                        if (File.Exists(Path.Combine(dir, name))) { file = Path.Combine(dir, name); break; }
                }
                string contentType;
                // Katana's much larger content-type table is not copied; a file whose extension is
                // absent here passes on.
                if (file == null || !File.Exists(file) || !ContentTypes.TryGetValue(Path.GetExtension(file), out contentType))
                {
                    await next();
                    return;
                }
                ctx.Response.StatusCode = 200;
                ctx.Response.ContentType = contentType;
                var bytes = File.ReadAllBytes(file);
                ctx.Response.Body = new MemoryStream();
                await ctx.Response.Body.WriteAsync(bytes, 0, bytes.Length);
            });
        }
    }
}
