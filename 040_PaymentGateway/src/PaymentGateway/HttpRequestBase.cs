using System;
using System.IO;
using System.Net;

namespace PaymentGateway {
  /// <summary>
  /// An HTTP client: sends a request to the URL (SetUrl) with the body (SetRequestBody), content type (SetRequestContentType) and
  /// extra header lines (SetExtraHeaders), and keeps the status line, headers and body of the reply. The
  /// transfer itself (TCP, TLS, proxies, chunked bodies) goes through the platform's
  /// HttpWebRequest.
  /// </summary>
  internal class HttpRequestBase : FileTransferChannel {
    private string url = "";
    private string contentType = "";
    private byte[] postData = ChannelState.EmptyBytes;
    private string otherHeaders = "";
    private byte[] responseBody = ChannelState.EmptyBytes;
    private ObjectList responseHeaders = new ObjectList();
    private int statusCode = 0;
    private ProxySettings proxy = new ProxySettings();

    /// <summary>The status line of the last reply ("HTTP/1.1 200 OK").</summary>
    protected internal TextBuffer statusLine = new TextBuffer();

    /// <summary>The transfer state the raw-socket gateways set before their own exchange.</summary>
    protected internal int transferState = 0;

    /// <summary>The request body of the last request as sent.</summary>
    protected internal byte[] sentRequestBody = ChannelState.EmptyBytes;

    /// <summary>The exchange state the raw-socket gateways set with transferState.</summary>
    protected internal int exchangeState = 0;

    private ObjectList cookies = new ObjectList();
    private bool followRedirects = false;
    private bool keepAlive = true;
    private string user = "";
    private string password = "";
    private string authorization = "";
    private string requestHeaders = "";
    private HttpWebRequest currentRequest = null;

    public HttpRequestBase(object eventSink, object owner) : base(eventSink, owner) {
    }

    /// <summary>The request URL.</summary>
    public void SetUrl(string value) {
      url = BufferUtil.NullToEmpty(value);
    }

    public string GetUrl() {
      return url;
    }

    /// <summary>The content type of the request body.</summary>
    public void SetRequestContentType(string value) {
      contentType = BufferUtil.NullToEmpty(value);
    }

    public string GetContentType() {
      return contentType;
    }

    /// <summary>The request body.</summary>
    public void SetRequestBody(byte[] value) {
      postData = value ?? ChannelState.EmptyBytes;
    }

    public void SetRequestBody(string value) {
      SetRequestBody(BufferUtil.ToBytes(value));
    }

    public byte[] GetPostData() {
      return postData;
    }

    /// <summary>Extra request header lines ("Name: value", CRLF separated).</summary>
    public void SetExtraHeaders(string value) {
      otherHeaders = BufferUtil.NullToEmpty(value);
    }

    public string GetOtherHeaders() {
      return otherHeaders;
    }

    /// <summary>The proxy requests go through (used when it has a host).</summary>
    public ProxySettings GetProxy() {
      return proxy;
    }

    public void SetProxy(ProxySettings value) {
      proxy = value ?? new ProxySettings();
    }

    /// <summary>The body of the last reply.</summary>
    public byte[] GetResponseBody() {
      return responseBody;
    }

    /// <summary>Sends a cookie with the next requests (replacing one of the same name).</summary>
    public void SetCookie(string name, string value) {
      for (int k = 0; k < cookies.Size(); k++) {
        if (((HeaderField)cookies.ItemAt(k)).GetName() == name) {
          cookies.SetAt(new HeaderField(name, value), k);
          return;
        }
      }
      cookies.AddItem(new HeaderField(name, value));
    }

    /// <summary>Whether redirects (3xx with Location) are followed; otherwise they end the
    /// request with an error and the Location header is left in the reply headers.</summary>
    public void SetFollowRedirects(bool value) {
      followRedirects = value;
    }

    /// <summary>Whether the connection is kept open between requests.</summary>
    public void SetKeepAlive(bool value) {
      keepAlive = value;
    }

    /// <summary>The user and password sent with Basic authentication.</summary>
    public void SetAuthUser(string value) {
      user = BufferUtil.NullToEmpty(value);
    }

    public void SetPassword(string value) {
      password = BufferUtil.NullToEmpty(value);
    }

    /// <summary>An Authorization header value sent as it is (instead of user/password).</summary>
    public void SetAuthorization(string value) {
      authorization = BufferUtil.NullToEmpty(value);
    }

    /// <summary>Resets the request settings (mode 2: URL, body, content type, extra headers,
    /// cookies and credentials).</summary>
    public void ResetRequest(int mode) {
      url = "";
      postData = ChannelState.EmptyBytes;
      contentType = "";
      otherHeaders = "";
      cookies.Clear();
      user = "";
      password = "";
      authorization = "";
    }

    /// <summary>Clears the last reply and what was sent (state 0).</summary>
    public void ClearLastExchange(int state) {
      ClearReply();
      sentRequestBody = ChannelState.EmptyBytes;
      requestHeaders = "";
      exchangeState = state;
    }

    /// <summary>The request headers of the last request, as sent.</summary>
    public string GetRequestHeaders() {
      return requestHeaders;
    }

    /// <summary>The status line of the last reply.</summary>
    public string GetStatusLine() {
      return statusLine.GetText();
    }

    /// <summary>The headers of the last reply as text lines.</summary>
    public string GetResponseHeaders() {
      return HeaderParser.FormatHeaders(responseHeaders);
    }

    /// <summary>The number of reply headers, and the list (HeaderField items).</summary>
    public int GetResponseHeaderCount() {
      return responseHeaders.Size();
    }

    public ObjectList GetResponseHeaderList() {
      return responseHeaders;
    }

    /// <summary>Clears the reply of the last request.</summary>
    public void ClearReply() {
      responseBody = ChannelState.EmptyBytes;
      responseHeaders.Clear();
      statusCode = 0;
      statusLine.Clear();
    }

    /// <summary>
    /// Runs a request: 1 GET, 2 POST, 3 PUT, 5 DELETE; 4 resets the request settings (URL, body,
    /// content type, headers).
    /// </summary>
    public void RunRequest(int method) {
      if (method == 4) {
        ResetRequest(2);
        ClearReply();
        return;
      }
      string verb = method == 1 ? "GET" : method == 3 ? "PUT" : method == 5 ? "DELETE" : "POST";
      PerformRequest(verb);
    }

    /// <summary>Aborts the request that is running, if any.</summary>
    public void Interrupt() {
      HttpWebRequest running = currentRequest;
      if (running != null) running.Abort();
      InterruptConnection();
    }

    private void PerformRequest(string verb) {
      if (url.Length == 0) throw new CodedException(101, "No URL specified.");
      ClearReply();
      HttpWebRequest request;
      try {
        request = (HttpWebRequest)WebRequest.Create(url);
      } catch (Exception ex) {
        throw new CodedException(101, "Invalid URL: " + ex.Message);
      }
      currentRequest = request;
      request.ServerCertificateValidationCallback = delegate (object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors errors) {
        return AcceptServerCertificate(certificate, errors);
      };
      request.ClientCertificates = ClientCertificates();
      request.Method = verb;
      if (proxy.GetHost().Length > 0) {
        WebProxy webProxy = new WebProxy(proxy.GetHost(), proxy.GetPort() > 0 ? proxy.GetPort() : 80);
        if (proxy.GetUsername().Length > 0) webProxy.Credentials = new NetworkCredential(proxy.GetUsername(), proxy.GetPassword());
        request.Proxy = webProxy;
      }
      request.AllowAutoRedirect = followRedirects;
      request.KeepAlive = keepAlive;
      if (GetTimeout() > 0) {
        request.Timeout = GetTimeout() * 1000;
        request.ReadWriteTimeout = GetTimeout() * 1000;
      }
      foreach (string line in otherHeaders.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries)) {
        int colon = line.IndexOf(':');
        if (colon <= 0) continue;
        string name = line.Substring(0, colon).Trim();
        string value = line.Substring(colon + 1).Trim();
        if (name.Equals("Content-Type", StringComparison.OrdinalIgnoreCase)) request.ContentType = value;
        else if (name.Equals("User-Agent", StringComparison.OrdinalIgnoreCase)) request.UserAgent = value;
        else if (name.Equals("Accept", StringComparison.OrdinalIgnoreCase)) request.Accept = value;
        else if (name.Equals("Referer", StringComparison.OrdinalIgnoreCase)) request.Referer = value;
        else if (name.Equals("Host", StringComparison.OrdinalIgnoreCase)) request.Host = value;
        else if (WebHeaderCollection.IsRestricted(name)) continue; // set by the transfer itself (Content-Length, Connection, ...)
        else request.Headers[name] = value;
      }
      if (contentType.Length > 0) request.ContentType = contentType;
      if (authorization.Length > 0) {
        request.Headers["Authorization"] = authorization;
      } else if (user.Length > 0) {
        request.Headers["Authorization"] = "Basic " + Convert.ToBase64String(BufferUtil.ToBytes(user + ":" + password));
      }
      if (cookies.Size() > 0) {
        string cookieText = "";
        for (int k = 0; k < cookies.Size(); k++) {
          HeaderField cookie = (HeaderField)cookies.ItemAt(k);
          cookieText += (k > 0 ? "; " : "") + cookie.GetName() + "=" + cookie.GetValue();
        }
        request.Headers["Cookie"] = cookieText;
      }
      HttpWebResponse response = null;
      try {
        if (verb != "GET" && verb != "DELETE") {
          request.ContentLength = postData.Length;
          FireStartTransfer(0);
          using (Stream body = request.GetRequestStream()) {
            body.Write(postData, 0, postData.Length);
          }
          FireTransfer(0, postData.Length, postData);
        }
        try {
          response = (HttpWebResponse)request.GetResponse();
        } catch (WebException ex) {
          response = ex.Response as HttpWebResponse;
          if (response == null) throw new CodedException(ex, 301, ex.Message);
        }
        requestHeaders = request.Headers.ToString();
        sentRequestBody = postData;
        ReadResponse(response);
      } catch (IOException ex) {
        throw new CodedException(ex, 301, ex.Message);
      } finally {
        if (response != null) response.Close();
        currentRequest = null;
      }
      if (statusCode >= 400 || (statusCode >= 300 && !followRedirects)) {
        throw new CodedException(151, "HTTP protocol error. " + statusCode + " " + response.StatusDescription);
      }
    }

    private void ReadResponse(HttpWebResponse response) {
      statusCode = (int)response.StatusCode;
      statusLine.Set("HTTP/" + response.ProtocolVersion + " " + statusCode + " " + response.StatusDescription);
      FireConnected(statusCode, statusLine.GetText());
      foreach (string name in response.Headers.AllKeys) {
        string value = response.Headers[name];
        responseHeaders.AddItem(new HeaderField(name, value));
        FireHeader(name, value);
        if (name.Equals("Set-Cookie", StringComparison.OrdinalIgnoreCase)) {
          ObjectList parts = CookiePair.ParseList(value);
          if (parts.Size() > 0) {
            CookiePair cookie = (CookiePair)parts.ItemAt(0);
            FireSetCookie(cookie.GetName(), cookie.GetValue(), CookiePair.FindValue(parts, "expires"), CookiePair.FindValue(parts, "domain"), CookiePair.FindValue(parts, "path"), CookiePair.HasKey(parts, "secure"));
          }
        }
      }
      FireStartTransfer(1);
      MemoryStream body = new MemoryStream();
      using (Stream input = response.GetResponseStream()) {
        byte[] chunk = new byte[16384];
        int count;
        while ((count = input.Read(chunk, 0, chunk.Length)) > 0) {
          body.Write(chunk, 0, count);
          FireTransfer(1, body.Length, BufferUtil.CopyRange(chunk, 0, count));
        }
      }
      responseBody = body.ToArray();
      FireDisconnected(statusCode, response.StatusDescription);
    }

    /// <summary>Data of a raw socket exchange (Connect, SendAll, ReceiveAll) becomes the reply body.</summary>
    public override void HandleData(byte[] data, bool complete) {
      if (data.Length == 0) return;
      byte[] joined = new byte[responseBody.Length + data.Length];
      responseBody.CopyTo(joined, 0);
      data.CopyTo(joined, responseBody.Length);
      responseBody = joined;
      FireTransfer(1, responseBody.Length, data);
    }

    public virtual void Dispose(bool disposing) {
      base.Dispose();
    }

    public override void Dispose() {
      Dispose(true);
    }

    public virtual void FireStatusPart(string name, int index, string value, string extra) { }

    public virtual void FireStatusFlags(string name, bool[] flags) { }

    /// <summary>A header of the reply.</summary>
    public virtual void FireHeader(string name, string value) { }

    /// <summary>A cookie the server set (name, value, expires, domain, path, secure).</summary>
    public virtual void FireSetCookie(string first, string second, string third, string fourth, string fifth, bool flag) { }

    public virtual void FireStatusCount(int count) { }

    /// <summary>Bytes sent (direction 0) or received (1) so far, with the latest chunk.</summary>
    public virtual void FireTransfer(int index, long offset, byte[] data) { }

    /// <summary>A transfer starts: 0 sending, 1 receiving.</summary>
    public virtual void FireStartTransfer(int limit) { }
  }
}
