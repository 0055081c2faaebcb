/*
 * Runs the console host as separate mono processes from a temporary copy of the test output
 * folder. layout builds that folder and writes the chosen port into the exe's config. start
 * launches a process with redirected output and sets APPSERVER_TEST_FATAL, which
 * TestFailureReporter reads. The first test polls the served client folder on the configured port.
 * The second has the plug-in report a failure at once and expects FATAL ERROR output and exit code
 * 2. These tests use only FreePort and BinDir from the fixture, so reading them does not start the
 * in-process server.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static AppServer.Tests.AppServerFixture;

namespace AppServer.Tests
{
    /// <summary>
    /// Runs 049 as a user does: its exe folder (copied from this test's output), its port from
    /// the exe's config, this test assembly as a plug-in in plugins/test/.
    /// </summary>
    public class HostProcessTests
    {
        private static string layout(int port)
        {
            var dir = Path.Combine(Path.GetTempPath(), "appserver-049-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "plugins", "test"));
            Directory.CreateDirectory(Path.Combine(dir, "client"));
            // connections.json is left out so connections saved by an earlier run are not carried
            // into the host's folder.
            foreach (var f in Directory.GetFiles(BinDir).Where(f => !f.EndsWith("connections.json")))
                File.Copy(f, Path.Combine(dir, Path.GetFileName(f)));
            File.Copy(Path.Combine(BinDir, "client", "index.html"), Path.Combine(dir, "client", "index.html"));
            // The test host assembly is moved, not copied, so it is found only under plugins/test.
            File.Move(Path.Combine(dir, "AppServer.Tests.Host.dll"), Path.Combine(dir, "plugins", "test", "AppServer.Tests.Host.dll"));
            var cfg = Path.Combine(dir, "belnetor.App.Server.ConsoleHost.exe.config");
            // Replaces the numeric value of the port appSetting; if the pattern does not match,
            // the file is written back unchanged and the host keeps its configured port.
            File.WriteAllText(cfg, Regex.Replace(File.ReadAllText(cfg), "key=\"port\" value=\"\\d+\"", "key=\"port\" value=\"" + port + "\""));
            return dir;
        }

        private static Process start(string dir, string file, string args, bool fatal)
        {
            var psi = new ProcessStartInfo(file, args)
            {
                WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true
            };
            // "1" makes TestFailureReporter raise a failure as soon as the host subscribes to it;
            // "0" leaves the host running.
            psi.EnvironmentVariables["APPSERVER_TEST_FATAL"] = fatal ? "1" : "0";
            // Asks Mono to map file paths case-insensitively when it opens files.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(psi);
        }

        [Fact]
        public void Host_049_serves_the_client_folder_and_its_spa_fallback_on_the_configured_port()
        {
            // The port is chosen before layout so the same value goes into the config and into the
            // HttpClient's base address.
            var port = FreePort();
            var dir = layout(port);
            // 049 waits in Console.ReadKey, which needs a terminal: script gives it one.
            using (var p = start(dir, "script", "-qfc \"mono belnetor.App.Server.ConsoleHost.exe\" /dev/null", false))
            using (var http = new HttpClient { BaseAddress = new Uri("http://127.0.0.1:" + port) })
            {
                try
                {
                    string index = null;
                    // Polls up to 60 times, 500 ms apart, which is about 30 s; while the host is
                    // not yet listening, .Result throws AggregateException.
                    for (var i = 0; i < 60 && index == null; i++)
                    {
                        try { index = http.GetStringAsync("/").Result; }
                        catch (AggregateException) { Thread.Sleep(500); }
                    }
                    Assert.Contains("<html>", index);
                    // A client route such as /kunden/42 returns the same index.html, while unknown
                    // api paths and missing files get 404.
                    Assert.Equal(index, http.GetStringAsync("/kunden/42").Result);
                    Assert.Equal(HttpStatusCode.NotFound, http.GetAsync("/api/nothing/here").Result.StatusCode);
                    Assert.Equal(HttpStatusCode.NotFound, http.GetAsync("/missing.js").Result.StatusCode);
                }
                finally
                {
                    // The process is killed and given up to 10 s to exit before its folder is
                    // deleted, since its files may still be open.
                    p.Kill();
                    p.WaitForExit(10000);
                    Directory.Delete(dir, true);
                }
            }
        }

        [Fact]
        public void Host_049_loads_plugins_from_its_plugins_folder_and_exits_with_2_on_a_fatal_failure()
        {
            var dir = layout(FreePort());
            using (var p = start(dir, "mono", "belnetor.App.Server.ConsoleHost.exe", true))
            {
                // Output is read asynchronously before waiting, so the child cannot block on a
                // full output pipe.
                var output = p.StandardOutput.ReadToEndAsync();
                Assert.True(p.WaitForExit(60000));
                Assert.Contains("FATAL ERROR", output.Result);
                Assert.Contains("test plug-in failure", output.Result);
                Assert.Equal(2, p.ExitCode);
            }
            // The delete is outside any finally, so a failed assertion leaves the folder behind.
            Directory.Delete(dir, true);
        }
    }
}
