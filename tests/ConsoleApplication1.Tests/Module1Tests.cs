/*
 * Runs the ConsoleApplication1 program under mono as a child process and checks it only through
 * its exit code, standard error and output file. The MHTML test serves a page, a stylesheet and
 * two images from an HttpListener on a free local port. It passes a session value, the page URL
 * and a temp file path. It then expects a multipart/related file holding every served body
 * base64-encoded, and a JSESSIONID cookie on each request. The second test passes only the session
 * value and expects a nonzero exit with a stack trace through MHTML.GetMHTML. RunProgram is the
 * launcher both tests share.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Xunit;

namespace ConsoleApplication1.Tests
{
    // Main reads the process's command line (My.Application.CommandLineArgs), so the program runs in its own process.
    public class Module1Tests
    {
        /// <summary>
        /// Returns the child's exit code and hands back everything it wrote to standard error.
        /// Standard output is read but thrown away.
        /// </summary>
        private static int RunProgram(out string error, params string[] args)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConsoleApplication1.exe");
            // Each argument is wrapped in double quotes and the arguments are joined by a space.
            // For example, ("s3cret", url, file) becomes "exe" "s3cret" "url" "file", so mono
            // passes them to the program as three separate arguments.
            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\" \"" + string.Join("\" \"", args) + "\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (Process process = Process.Start(start))
            {
                // Standard error is read in the background while standard output is drained on
                // this thread. Reading one pipe to its end before touching the other could block
                // both processes once the child fills the unread pipe's buffer.
                Task<string> errors = process.StandardError.ReadToEndAsync();
                process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                error = errors.Result;
                return process.ExitCode;
            }
        }

        [Fact]
        public void PageIsSavedAsMhtmlWithItsLinkedFilesOverExistingFileWithSessionCookie()
        {
            // Binding to port 0 makes the system pick a free port. The probe is stopped right away
            // so that the HttpListener below can take that port.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string site = "http://127.0.0.1:" + port;
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add(site + "/");
            listener.Start();
            Dictionary<string, byte[]> files = new Dictionary<string, byte[]>
            {
                { "/report", Encoding.UTF8.GetBytes("<html><head><link rel=\"stylesheet\" href=\"css/site.css\"></head><body>Survey report<img src='logo.png'></body></html>") },
                { "/css/site.css", Encoding.UTF8.GetBytes("h1 { background: url(../img/head.png); }") },
                { "/logo.png", new byte[] { 0x89, 0x50, 0x4e, 0x47, 0, 0xff } },
                { "/img/head.png", new byte[] { 0x89, 0x50, 0x4e, 0x47, 1, 0xfe } }
            };
            ConcurrentDictionary<string, string> cookies = new ConcurrentDictionary<string, string>();
            // The background server records each request's Cookie header under its path, then
            // writes that path's bytes. Once listener.Stop runs, GetContext throws, and the catch
            // ends the loop.
            Task.Run(() =>
            {
                while (true)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); } catch (Exception) { return; }
                    cookies[context.Request.Url.AbsolutePath] = context.Request.Headers["Cookie"];
                    byte[] body = files[context.Request.Url.AbsolutePath];
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                }
            });
            // GetTempFileName creates an empty file. The program therefore has to write over a
            // file that already exists.
            string file = Path.GetTempFileName();
            int result;
            try
            {
                // The argument order is session value, page URL, output file.
                result = RunProgram(out _, "s3cret", site + "/report", file);
            }
            finally
            {
                // The listener is stopped even if the launch throws, so the server loop always
                // ends.
                listener.Stop();
            }

            Assert.Equal(0, result);
            string mhtml = File.ReadAllText(file);
            Assert.Contains("multipart/related", mhtml);
            foreach (KeyValuePair<string, byte[]> served in files)
            {
                // The indexer throws for a path that was never requested. So this line also proves
                // that each file was fetched, including img/head.png, which is reachable only
                // through the stylesheet's ../img/ link.
                Assert.Equal("JSESSIONID=s3cret", cookies[served.Key]);
                // Each part must show its absolute URL, a blank line, then the body in base64
                // broken into 76-character lines, followed by CRLF.
                Assert.Contains("Content-Location: " + site + served.Key + "\r\n\r\n" + Convert.ToBase64String(served.Value, Base64FormattingOptions.InsertLineBreaks) + "\r\n", mhtml);
            }
        }

        [Fact]
        public void MissingArgumentsEndTheProgramWithAnError()
        {
            string error;
            // With only one argument the program has no URL or output path.
            Assert.NotEqual(0, RunProgram(out error, "s3cret"));
            Assert.Contains("at ConsoleApplication1.MHTML.GetMHTML", error);
        }
    }
}
