using System;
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
        private static int RunProgram(out string error, params string[] args)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConsoleApplication1.exe");
            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\" \"" + string.Join("\" \"", args) + "\"")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (Process process = Process.Start(start))
            {
                Task<string> errors = process.StandardError.ReadToEndAsync();
                process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                error = errors.Result;
                return process.ExitCode;
            }
        }

        [Fact]
        public void PageIsSavedAsMhtmlOverExistingFileWithSessionCookie()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            byte[] page = Encoding.UTF8.GetBytes("<html><body>Survey report</body></html>");
            string cookie = null;
            Task.Run(() =>
            {
                HttpListenerContext context = listener.GetContext();
                cookie = context.Request.Headers["Cookie"];
                context.Response.ContentType = "text/html";
                context.Response.OutputStream.Write(page, 0, page.Length);
                context.Response.Close();
            });
            string file = Path.GetTempFileName();
            int result;
            try
            {
                result = RunProgram(out _, "s3cret", "http://127.0.0.1:" + port + "/report", file);
            }
            finally
            {
                listener.Stop();
            }

            Assert.Equal(0, result);
            Assert.Equal("JSESSIONID=s3cret", cookie);
            string mhtml = File.ReadAllText(file);
            Assert.Contains("multipart/related", mhtml);
            Assert.Contains(Convert.ToBase64String(page), mhtml);
        }

        [Fact]
        public void MissingArgumentsEndTheProgramWithAnError()
        {
            string error;
            Assert.NotEqual(0, RunProgram(out error, "s3cret"));
            Assert.Contains("at ConsoleApplication1.MHTML.GetMHTML", error);
        }
    }
}
