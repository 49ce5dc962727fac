/*
 * Runs the PDF export program in-process by invoking the MelteTec assembly's entry point with
 * key=value arguments, then checks the exit code and the PDF written. The tests cover converting a
 * local HTML file, fetching a URL from a local HttpListener with a session cookie and locale, and
 * rejecting an argument with no value. Each test writes into its own temp folder.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using Xunit;

namespace MelteTec.Tests
{
    public class ExportToPDFTests
    {
        private static int Run(params string[] args)
        {
            // The entry point takes the argument array as its single parameter, and its int return
            // is the exit code.
            return (int)Assembly.Load("MelteTec").EntryPoint.Invoke(null, new object[] { args });
        }

        private static string NewDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void FileIsConvertedInsteadOfUrlAndWrittenToOutdir()
        {
            string dir = NewDir();
            string html = Path.Combine(dir, "in.html");
            File.WriteAllText(html, "<html><body><p>Hello report</p></body></html>");

            // A closed local port as url: the file must win over it.
            Assert.Equal(0, Run("url=http://127.0.0.1:1/", "file=" + html, "outdir=" + dir, "outfilename=x.pdf", "orientation=LANDSCAPE"));

            // The page text is expected as a parenthesized literal in the PDF. A landscape US
            // Letter page measures 792 by 612 points.
            string pdf = File.ReadAllText(Path.Combine(dir, "x.pdf"));
            Assert.StartsWith("%PDF-", pdf);
            Assert.Contains("(Hello report)", pdf);
            Assert.Contains("/MediaBox [0 0 792 612]", pdf);
        }

        [Fact]
        public void UrlIsFetchedWithSessionCookieAndLocaleAndSessionIsNotPrinted()
        {
            // Binding to port 0 lets the OS pick a free port. That port is then reused for the
            // HttpListener, which needs an explicit prefix.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            string cookie = null, language = null, query = null;
            // Serves one request on a background task, recording the headers and query the
            // exporter sent, then answers with a small HTML page.
            Task.Run(() =>
            {
                HttpListenerContext context = listener.GetContext();
                cookie = context.Request.Headers["Cookie"];
                language = context.Request.Headers["Accept-Language"];
                query = context.Request.Url.Query;
                byte[] body = Encoding.UTF8.GetBytes("<html><body>Survey totals</body></html>");
                context.Response.ContentType = "text/html; charset=utf-8";
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            });
            string dir = NewDir();
            StringWriter output = new StringWriter();
            TextWriter console = Console.Out;
            // Console output is captured so the test can check that the session id is never
            // printed, even with debug on. The finally block restores the console and stops the
            // listener even if Run throws.
            Console.SetOut(output);
            int result;
            try
            {
                result = Run("url=http://127.0.0.1:" + port + "/report?a=1&b=2", "sessionid=s3cret", "locale=de_DE",
                    "outdir=" + dir, "outfilename=u.pdf", "debug=1");
            }
            finally
            {
                Console.SetOut(console);
                listener.Stop();
            }

            Assert.Equal(0, result);
            // The sessionid argument becomes a JSESSIONID cookie and the locale goes out as
            // Accept-Language. The URL's query string arrives unchanged.
            Assert.Equal("JSESSIONID=s3cret", cookie);
            Assert.Equal("de_DE", language);
            Assert.Equal("?a=1&b=2", query);
            Assert.DoesNotContain("s3cret", output.ToString());
            Assert.Contains("(Survey totals)", File.ReadAllText(Path.Combine(dir, "u.pdf")));
        }

        [Fact]
        public void ArgumentWithoutValueExitsWithMinusOne()
        {
            // "debug" has no "=value" part, so the program returns -1.
            Assert.Equal(-1, Run("debug"));
        }
    }
}
