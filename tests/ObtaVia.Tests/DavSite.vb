' The requests share the application state and the back end's answers.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs requests in-process through WebDAVHandler at /webdav, in web mode: settings come from the
''' application state, the back end (023's services/WebDAV.aspx) is a local listener.
''' </summary>
Public NotInheritable Class DavSite
    ''' <summary>
    ''' A folder under the temp path named with a fresh GUID, so each test run gets its own tree. It
    ''' is the application's physical path, and Start puts the dav and temp folders under it.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "obtavia-tests-" & Guid.NewGuid.ToString("N"))
    Public Shared ReadOnly Calls As New List(Of NameValueCollection)
    ''' <summary>The JSON rows getSecurity answers with.</summary>
    Public Shared SecurityRows As String = "[]"
    ''' <summary>
    ''' The only password VerifyDigest accepts. Tests use it to build a digest response, and the
    ''' back end uses it to recompute the expected one.
    ''' </summary>
    Public Const Password As String = "pw"
    ''' <summary>
    ''' Initialising this shared field runs Start once, when DavSite is first used. Send reads it,
    ''' so no request is handled before the listener and the application settings exist.
    ''' </summary>
    Private Shared ReadOnly Started As Boolean = Start()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Prepares the process to host the handler: it checks two preconditions, points the app domain
    ''' at Root as the /webdav application, starts the back-end listener on a free loopback port and
    ''' fills the application state the handler reads. It throws instead of returning False, so a
    ''' badly set up run fails when the type is initialised.
    ''' </summary>
    Private Shared Function Start() As Boolean
        ' KeyRing keeps the ring it reads first: read it from App.config before the web settings below
        ' turn the configuration over to the (absent) site web.config.
        If Not ObtaVia.KeyRing.IsConfigured Then Throw New InvalidOperationException("App.config holds no WJKeyRing")
        ' The server builds its paths with "\"; on Mono they work with MONO_IOMAP=all (set by .ci/run).
        If Environment.GetEnvironmentVariable("MONO_IOMAP") <> "all" Then Throw New InvalidOperationException("run with MONO_IOMAP=all")
        ' The active folder is made beforehand, as hosting/start makes it for the site.
        Directory.CreateDirectory(Path.Combine(Root, "dav", "active"))
        ' The site's Web.config turns request validation to 2.0 mode (WebDAV headers carry "<...>");
        ' outside a host Mono reads no Web.config, so the same setting is made here.
        GetType(HttpRequest).GetField("validateRequestNewMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
        ' System.Web reads the application's virtual path, physical path and id from these app
        ' domain entries. They must agree with DavRequest.GetAppPath and GetAppPathTranslated.
        AppDomain.CurrentDomain.SetData(".appVPath", "/webdav")
        AppDomain.CurrentDomain.SetData(".appPath", Root & "/")
        AppDomain.CurrentDomain.SetData(".appId", "obtavia-tests")
        ' Binding to port 0 lets the OS pick a free port. The probe is stopped at once so that
        ' HttpListener can take the same port for the back end.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' The thread is a background thread, so the endless Serve loop does not keep the test
        ' process alive.
        Dim t As New Thread(Sub() Serve(listener)) With {.IsBackground = True}
        t.Start()
        ' This context is created only to reach the application state. Values stored here are the
        ' ones the handler reads in later requests made by Send, and FolderAndUploadTests changes
        ' settings the same way.
        Dim app As HttpApplicationState = New HttpContext(New DavRequest("GET", "/webdav/", Nothing, Nothing)).Application
        ' As in the site's Web.config, the attachments and reviews roots are folders of their own in the DAV root.
        For Each key As String In {"DAVFilePath", "ArchiveFilePath"}
            ' Both roots point at Root/dav, so a URL such as /webdav/active/C1/ maps to
            ' Root/dav/active/C1, under the active folder made above.
            app(key) = Path.Combine(Root, "dav")
        Next
        app("AttachmentFilePath") = Path.Combine(Root, "dav", "attachments")
        app("ReviewFilePath") = Path.Combine(Root, "dav", "reviews")
        app("DAVTempPath") = Path.Combine(Root, "temp")
        app("LogFile") = Path.Combine(Root, "webdav.log")
        app("ConnectionString") = ""
        app("DORLEMEXUrl") = "http://127.0.0.1:" & port & "/"
        Return True
    End Function

    ''' <summary>Stands in for services/WebDAV.aspx: records each call and answers the methods the server reads.</summary>
    Private Shared Sub Serve(ByVal listener As HttpListener)
        ' Handles one call at a time for as long as the process lives. GetContext blocks until the
        ' next call arrives.
        While True
            Dim ctx As HttpListenerContext = listener.GetContext()
            ' Each call is a form-encoded body: field m names the method and, where used, field
            ' params holds JSON arguments.
            Dim form As NameValueCollection = HttpUtility.ParseQueryString(New StreamReader(ctx.Request.InputStream).ReadToEnd())
            SyncLock Calls
                Calls.Add(form)
            End SyncLock
            ' Methods not listed below, and any that throw, are answered with an empty JSON
            ' object.
            Dim json As String = "{}"
            Try
                Select Case form("m")
                    Case "logRequest"
                        json = "{""logKey"":""" & Guid.NewGuid.ToString & """}"
                    Case "getSecurity"
                        ' SecurityRows is inserted as raw text, so it must hold a JSON array.
                        ' Because it is a public shared field, a test can set it before a request.
                        json = "{""data"":{""table"":" & SecurityRows & "}}"
                    Case "verifyDigest"
                        json = VerifyDigest(New ObtaVia.WJsonSerializer().DeserializeObject(form("params")))
                End Select
            Catch ex As Exception
                ' A failure is only written to stderr, and the caller still gets the {} answer.
                Console.Error.WriteLine("back end: " & ex.ToString)
            End Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(json)
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ' Closing the response sends the bytes and completes the call the handler is waiting
            ' on.
            ctx.Response.Close()
        End While
    End Sub

    ' The back end checks the digest response against the user's stored secret (user "ann").
    Private Shared Function VerifyDigest(ByVal p As com.TheSilentGroup.Fluorine.ASObject) As String
        ' Recomputes the qop=auth digest. HA1 = MD5(user:realm:password), HA2 = MD5(method:uri),
        ' and the expected response = MD5(HA1:nonce:nc:cnonce:qop:HA2). Every value comes from the
        ' header the server forwards, except the password, which is Password.
        Dim f As Dictionary(Of String, String) = DigestFields(CStr(p("digestAuthorizationHeader")))
        Dim ha1 As String = Md5(f("username") & ":" & f("realm") & ":" & Password)
        Dim expected As String = Md5(ha1 & ":" & f("nonce") & ":" & f("nc") & ":" & f("cnonce") & ":" & f("qop") & ":" & Md5(CStr(p("requestHTTPMethod")) & ":" & f("uri")))
        ' Only user ann is accepted, and only with Password, whatever realm and nonce were sent.
        If f("username") = "ann" AndAlso expected = f("response") Then
            ' HA1 is returned together with the user key 5 and company key 7, which are the same
            ' keys Ticket mints. The authentication test relies on the server keeping this HA1 for
            ' a later login.
            Return "{""authenticated"":true,""ha1"":""" & ha1 & """,""userKey"":5,""companyKey"":7}"
        End If
        Return "{""authenticated"":false}"
    End Function

    ''' <summary>
    ''' Parses a header such as 'Digest realm="r", qop=auth' into realm→r and qop→auth. It drops the
    ''' scheme up to the first space, splits on commas, and trims spaces and then quotes from each
    ''' value. A part with no '=' after its first character is skipped, and a repeated key keeps the
    ''' last value.
    ''' </summary>
    Public Shared Function DigestFields(ByVal header As String) As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        For Each part As String In header.Substring(header.IndexOf(" "c) + 1).Split(","c)
            Dim i As Integer = part.IndexOf("="c)
            If i > 0 Then f(part.Substring(0, i).Trim) = part.Substring(i + 1).Trim.Trim(""""c)
        Next
        Return f
    End Function

    ''' <summary>
    ''' Returns lowercase hex, the form digest hashes take. BitConverter gives "AB-CD-…", so the
    ''' dashes are removed and the letters lowered.
    ''' </summary>
    Public Shared Function Md5(ByVal s As String) As String
        Using h = System.Security.Cryptography.MD5.Create()
            Return BitConverter.ToString(h.ComputeHash(Encoding.UTF8.GetBytes(s))).Replace("-", "").ToLower
        End Using
    End Function

    ''' <summary>
    ''' Mints a ticket for user 5 and company 7 in the given scope. An omitted Date arrives as
    ''' Nothing, which is Date.MinValue, and then the ticket expires an hour from now. Passing
    ''' MinValue explicitly also gets the hour.
    ''' </summary>
    Public Shared Function Ticket(ByVal scope As String, Optional ByVal expires As Date = Nothing) As String
        Return ObtaVia.AuthTicket.Mint(5, 7, scope, If(expires = Nothing, Date.UtcNow.AddHours(1), expires))
    End Function

    ''' <summary>Sends one request through WebDAVHandler; headers are "Name: value".</summary>
    Public Shared Function Send(ByVal verb As String, ByVal url As String, Optional ByVal headers As String() = Nothing, Optional ByVal body As String = Nothing) As DavRequest
        ' Reading Started ensures Start has run before the first request.
        If Not Started Then Throw New InvalidOperationException()
        Dim wr As New DavRequest(verb, url, headers, body)
        Dim ctx As New HttpContext(wr)
        ' Setting HttpContext.Current lets code that reads the current context see this request.
        ' It is cleared in Finally so that no context carries over to the next request.
        HttpContext.Current = ctx
        Try
            Call New ObtaVia.WebDAVHandler().ProcessRequest(ctx)
            ' Flush pushes the status, headers and body through the DavRequest overrides. Status
            ' is then taken from the response's own StatusCode.
            ctx.Response.Flush()
            wr.Status = ctx.Response.StatusCode
        Finally
            HttpContext.Current = Nothing
        End Try
        Return wr
    End Function
End Class

''' <summary>An HTTP/1.0 request held in memory, with the response it gets.</summary>
Public Class DavRequest
    Inherits System.Web.HttpWorkerRequest

    Private ReadOnly verb As String
    Private ReadOnly url As String
    Private ReadOnly body As Byte()
    ''' <summary>
    ''' Request headers by name. Host and Content-Length are always present, and a later line with
    ''' the same name replaces an earlier one.
    ''' </summary>
    Private ReadOnly headers As New NameValueCollection
    Public Status As Integer
    ''' <summary>
    ''' Each header the handler sends, by name. A repeated name keeps only its last value.
    ''' </summary>
    Public ReadOnly ResponseHeaders As New NameValueCollection
    ''' <summary>
    ''' Body bytes collect here and are read back through Text.
    ''' </summary>
    Private ReadOnly output As New MemoryStream

    Public Sub New(ByVal verb As String, ByVal url As String, ByVal headerLines As String(), ByVal body As String)
        Me.verb = verb
        Me.url = url
        ' A missing body becomes zero bytes, so Content-Length is "0".
        Me.body = Encoding.UTF8.GetBytes(If(body, ""))
        headers("Host") = "127.0.0.1"
        headers("Content-Length") = Me.body.Length.ToString
        For Each line As String In If(headerLines, New String() {})
            headers(line.Substring(0, line.IndexOf(":"c))) = line.Substring(line.IndexOf(":"c) + 1).Trim
        Next
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return Encoding.UTF8.GetString(output.ToArray)
        End Get
    End Property

    Public Overrides Function GetUriPath() As String
        ' Returns the part of the URL before any '?', percent-decoded.
        Return Uri.UnescapeDataString(url.Split("?"c)(0))
    End Function
    Public Overrides Function GetQueryString() As String
        Return If(url.Contains("?"), url.Substring(url.IndexOf("?"c) + 1), "")
    End Function
    Public Overrides Function GetRawUrl() As String
        Return url
    End Function
    Public Overrides Function GetHttpVerbName() As String
        Return verb
    End Function
    Public Overrides Function GetHttpVersion() As String
        Return "HTTP/1.0"
    End Function
    ''' <summary>
    ''' Both ends of every request are reported as 127.0.0.1.
    ''' </summary>
    Public Overrides Function GetRemoteAddress() As String
        Return "127.0.0.1"
    End Function
    Public Overrides Function GetRemotePort() As Integer
        Return 40000
    End Function
    Public Overrides Function GetLocalAddress() As String
        Return "127.0.0.1"
    End Function
    Public Overrides Function GetLocalPort() As Integer
        Return 80
    End Function
    ''' <summary>
    ''' This must match the .appVPath that Start sets.
    ''' </summary>
    Public Overrides Function GetAppPath() As String
        Return "/webdav"
    End Function
    Public Overrides Function GetAppPathTranslated() As String
        Return DavSite.Root & "/"
    End Function
    Public Overrides Function GetFilePath() As String
        Return GetUriPath()
    End Function
    Public Overrides Function GetFilePathTranslated() As String
        Return MapPath(GetUriPath())
    End Function
    Public Overrides Function MapPath(ByVal virtualPath As String) As String
        ' Removes "/webdav" and the leading slash, then joins the rest onto Root. For example,
        ' "/webdav/active/a.txt" gives Root/active/a.txt.
        Return Path.Combine(DavSite.Root, If(virtualPath, "").Replace("/webdav", "").TrimStart("/"c))
    End Function
    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        ' Known headers are found by the name System.Web gives their index. A header that was
        ' never set yields Nothing.
        Return headers(GetKnownRequestHeaderName(index))
    End Function
    Public Overrides Function GetUnknownRequestHeaders() As String()()
        ' Headers with no known index, such as Depth, Destination, Lock-Token, Timeout and the
        ' ticket header, are passed as name/value pairs.
        Return headers.AllKeys.Where(Function(k) GetKnownRequestHeaderIndex(k) < 0).Select(Function(k) New String() {k, headers(k)}).ToArray
    End Function
    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return body
    End Function
    ''' <summary>
    ''' The whole body is handed over up front through GetPreloadedEntityBody, so System.Web does
    ''' not need to read any more of it.
    ''' </summary>
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function
    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Status = statusCode
    End Sub
    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        ResponseHeaders(GetKnownResponseHeaderName(index)) = value
    End Sub
    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        ResponseHeaders(name) = value
    End Sub
    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        output.Write(data, 0, length)
    End Sub
    ''' <summary>
    ''' File responses, flushes and the end of the request do nothing here, so only memory output
    ''' reaches Text.
    ''' </summary>
    Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
    End Sub
    Public Overrides Sub SendResponseFromFile(ByVal handle As IntPtr, ByVal offset As Long, ByVal length As Long)
    End Sub
    Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
    End Sub
    Public Overrides Sub EndOfRequest()
    End Sub
End Class
