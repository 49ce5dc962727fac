/*
 * Runs FormRequest against local servers. An HttpListener on a free loopback port answers one
 * request, so the tests can inspect what was sent and what FormRequest kept of the reply. A raw
 * TcpListener echoes bytes for the socket path. Serve hands a fresh FormRequest to the test's
 * callback on the calling thread while the listener runs on its own thread.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // The gateways post their requests through FormRequest -> HttpRequestBase; a listener on
  // 127.0.0.1 plays the gateway.
  public class TransportTests {
    /// <summary>
    /// Binding port 0 lets the system pick a free port, which is then released so HttpListener can
    /// take it.
    /// </summary>
    static int FreePort() {
      var probe = new TcpListener(IPAddress.Loopback, 0);
      probe.Start();
      int port = ((IPEndPoint)probe.LocalEndpoint).Port;
      probe.Stop();
      return port;
    }

    /// <summary>
    /// Records the method, content type and body of the single request it accepts; the finally
    /// block waits up to five seconds for the server thread and stops the listener even when send
    /// throws.
    /// </summary>
    static string Serve(string prefix, int status, string reply, Action<FormRequest> send) {
      var listener = new HttpListener();
      listener.Prefixes.Add(prefix);
      listener.Start();
      string seen = null;
      var server = new Thread(() => {
        var context = listener.GetContext();
        seen = context.Request.HttpMethod + " " + context.Request.ContentType + "\n" + new StreamReader(context.Request.InputStream).ReadToEnd();
        context.Response.StatusCode = status;
        byte[] body = Encoding.UTF8.GetBytes(reply);
        context.Response.OutputStream.Write(body, 0, body.Length);
        context.Response.Close();
      });
      server.Start();
      try {
        send(new FormRequest(null, new object()));
      } finally {
        server.Join(5000);
        listener.Stop();
      }
      return seen;
    }

    // A new form posts URL-encoded (mode 0) and keeps the reply; mode 1 sends each variable as
    // a multipart part.
    [Fact]
    public void FormIsPostedUrlEncodedOrMultipartAndReplyKept() {
      string prefix = "http://127.0.0.1:" + FreePort() + "/";
      FormRequest request = null;
      string seen = Serve(prefix, 200, "RESULT=0&RESPMSG=Approved", form => {
        request = form;
        // The space and the ampersand must be escaped, giving 1.00+%26+up.
        form.AddFormVariable("AMT", "1.00 & up");
        form.AddFormVariable("TENDER", "C");
        form.SetUrl(prefix + "pay");
        form.SendMultipart();
      });
      Assert.Equal("POST application/x-www-form-urlencoded\nAMT=1.00+%26+up&TENDER=C", seen);
      Assert.Equal("RESULT=0&RESPMSG=Approved", Encoding.UTF8.GetString(request.GetResponseBody()));
      Assert.StartsWith("HTTP/1.1 200", request.GetStatusLine());
      prefix = "http://127.0.0.1:" + FreePort() + "/";
      seen = Serve(prefix, 200, "", form => {
        form.AddFormVariable("name", "value");
        form.SetUrl(prefix);
        form.SetEncodingMode(1);
        form.SendMultipart();
      });
      Assert.Contains("multipart/form-data; boundary=", seen);
      // Each part carries its name in a Content-Disposition header, then a blank line, the value,
      // and the next boundary.
      Assert.Contains("Content-Disposition: form-data; name=\"name\"\r\n\r\nvalue\r\n--", seen);
    }

    [Fact]
    public void ErrorStatusEndsTheRequest() {
      string prefix = "http://127.0.0.1:" + FreePort() + "/";
      // A 500 status makes RunRequest throw, and the message names the status.
      var error = Assert.Throws<CodedException>(() => Serve(prefix, 500, "down", form => {
        form.SetUrl(prefix);
        form.SetRequestBody("x=1");
        form.RunRequest(2);
      }));
      Assert.Contains("500", error.Message);
    }

    // Gateways with their own socket protocol connect, send the request body and read until the
    // server closes; what arrives is the reply body.
    [Fact]
    public void RawExchangeReplyBecomesTheBody() {
      var listener = new TcpListener(IPAddress.Loopback, 0);
      listener.Start();
      int port = ((IPEndPoint)listener.LocalEndpoint).Port;
      var server = new Thread(() => {
        using (var client = listener.AcceptTcpClient()) {
          var stream = client.GetStream();
          byte[] buffer = new byte[100];
          // The server reads once, answers ACK plus what it got, then closes the connection by
          // disposing the client, which ends ReceiveAll.
          int count = stream.Read(buffer, 0, buffer.Length);
          byte[] reply = Encoding.ASCII.GetBytes("ACK " + Encoding.ASCII.GetString(buffer, 0, count));
          stream.Write(reply, 0, reply.Length);
        }
      });
      server.Start();
      var form = new FormRequest(null, new object());
      form.SetRequestBody("REQ");
      // With an empty line end nothing follows the body, so the echo is exactly REQ.
      form.SetLineEnd(ChannelState.EmptyBytes);
      form.Connect("127.0.0.1", port);
      form.SendAll(form.GetPostData());
      form.ReceiveAll();
      server.Join(5000);
      listener.Stop();
      Assert.Equal("ACK REQ", Encoding.ASCII.GetString(form.GetResponseBody()));
      Assert.False(form.IsConnected());
    }
  }
}
