Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Net.Configuration
Imports System.Reflection


''' <summary>
''' Shared helper that builds a new HttpWebRequest on every call. When the DebugHTTPSend app setting
''' is on, each step is traced to httpsend.wjlog.
''' </summary>
Public Class HTTPService

#Region " Enumerations "

    ''' <summary>
    ''' Member names matter. Send drops the first five characters of the name ("HTTP_") to get the
    ''' verb, so renaming a member changes the verb that goes on the wire.
    ''' </summary>
    Public Enum HTTPMethod As Short
        HTTP_GET = 0 'Sends a HTTP GET request to the specified URL
        HTTP_POST = 1 'Sends a HTTP POST request to the specified URL
        HTTP_DELETE = 2 'Sends a HTTP DELETE request to the specified URL
        HTTP_PUT = 3 'Sends a HTTP PUT request to the specified URL
        HTTP_PROPFIND = 4
    End Enum

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Send a file via a HTTP POST, HTTP GET, HTTP PUT or HTTP Delete method
    ''' </summary>
    ''' <param name="URL">Specify the destination to send the request to e.g. http://www.example.com</param>
    ''' <param name="PostData">The file contents to post, or, if GET the querystring to send e.g. [email]=user@example.com</param>
    ''' <param name="Method">The HTTP Method to use (defaults the GET)</param>
    ''' <param name="ContentType">The ContentType to post to the receiver, defaults to 'application/x-www-form-urlencoded'</param>
    ''' <param name="headerString"></param>
    ''' <param name="splitHeader"></param>
    ''' <param name="userId"></param>
    ''' <param name="pwd"></param>
    ''' <param name="encodedContentLength">Specify whether you wish to encoded the ContentLength or not. Defaults to False</param>
    ''' <param name="allowAutoRedirect">Specify whether you wish to automatically redirect requests to the specified URL or not. Defaults to True</param>
    ''' <param name="useTLS12">Specify whether you wish to use TLS version 1.2. Defaults to True</param>
    ''' <param name="appendErrorException"></param>
    ''' <param name="allowUnsafeHeaderParsing"></param>
    ''' <returns>The response from the web server as returned by the response page</returns>
    ''' <remarks>The ContentType would be set to application/x-www-form-urlencoded for posting data to a webserver, or set to
    ''' text/xml (in SOAP) or text/html for returning documents.</remarks>
    Public Shared Function Send(ByVal URL As String,
                                Optional ByVal PostData As String = "",
                                Optional ByVal Method As HTTPMethod = HTTPMethod.HTTP_GET,
                                Optional ByVal ContentType As String = "",
                                Optional ByVal headerString As String = "",
                                Optional ByVal splitHeader As Boolean = False,
                                Optional ByVal userId As String = "",
                                Optional ByVal pwd As String = "",
                                Optional ByVal encodedContentLength As Boolean = False,
                                Optional ByVal allowAutoRedirect As Boolean = True,
                                Optional ByVal useTLS12 As Boolean = True,
                                Optional ByVal appendErrorException As Boolean = True,
                                Optional ByVal allowUnsafeHeaderParsing As Boolean = False,
                                Optional ByVal userAgent As String = ""
                               )
        'As string
        Dim u As New Utilities
        ' The False argument is the fallback, so tracing stays off unless the setting is present.
        Dim debugHTTPSend As Boolean = u.OverrideBlank(u.GetAppSetting("DebugHTTPSend"), False, "")

        If debugHTTPSend Then
            u.writeToLog("starting", "httpsend.wjlog")
            u.writeToLog("create HttpWebRequest", "httpsend.wjlog")
        End If

        'Create a WebRequest object to the specified URL 
        If Method = HTTPMethod.HTTP_GET AndAlso PostData <> "" Then URL &= If(URL.Contains("?"), "&", "?") & PostData
        Dim req As HttpWebRequest
        Try
            req = CType(WebRequest.Create(URL), HttpWebRequest)
        Catch ex As Exception
            If debugHTTPSend Then
                u.writeToLog("throwing webrequest exception", "httpsend.wjlog")
            End If
            ' Only the message and trace text are carried over; the caught exception is not
            ' attached as an inner exception.
            Throw New Exception("[[Web Reqest Error]]: " & ex.Message & " [[TRACE]]: " & ex.StackTrace)
        End Try

        If debugHTTPSend Then
            u.writeToLog("after HttpWebRequest", "httpsend.wjlog")
        End If

        Dim wrt As StreamWriter = Nothing
        Dim getresponse As StreamReader = Nothing

        Dim responseText As String
        If debugHTTPSend Then
            u.writeToLog("<<a>> starting try catch", "httpsend.wjlog")
        End If

        Try

            ' This sets a private field on the single process-wide settings instance, so it
            ' affects every request in the AppDomain until it is reset below.
            If allowUnsafeHeaderParsing Then setUnsafeHeaderParsing(True)

            If debugHTTPSend Then
                u.writeToLog("<<b> setting TLS", "httpsend.wjlog")
            End If
            ' SecurityProtocol is static on ServicePointManager. Setting it here changes it for
            ' the whole process and it is never restored. With useTLS12 False the current value is
            ' left alone.
            If useTLS12 Then System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls12

            If debugHTTPSend Then
                u.writeToLog("<<c> checking for credentials", "httpsend.wjlog")
            End If
            ' Credentials are attached only when both values are non-empty. Because And evaluates
            ' both sides, userId and pwd must not be Nothing.
            If userId.Length > 0 And pwd.Length > 0 Then
                Dim myCredentials As New NetworkCredential(userId, pwd)
                req.Credentials = myCredentials
            End If

            If debugHTTPSend Then
                u.writeToLog("<<d> preparing request", "httpsend.wjlog")
            End If
            req.AllowAutoRedirect = allowAutoRedirect
            req.Accept = "*/*"
            req.KeepAlive = True
            If userAgent.Length > 0 Then
                req.UserAgent = userAgent
            Else
                ' The default agent string carries the executing assembly's four-part version.
                req.UserAgent = "EvrebexPlatinum/" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
            End If
            ' For example, HTTP_PROPFIND becomes "PROPFIND" and HTTP_DELETE becomes "DELETE".
            req.Method = Method.ToString.Substring(5)
            If debugHTTPSend Then
                u.writeToLog("<<e> setting headers", "httpsend.wjlog")
            End If
            ' headerString must not be Nothing. Each piece must be in "Name: value" form; with
            ' splitHeader, "A: 1^B: 2" adds two headers.
            If headerString.Length > 0 Then
                If splitHeader Then
                    Dim strings() As String = headerString.Split("^")
                    For i As Integer = 0 To strings.Length - 1
                        req.Headers.Add(strings(i))
                    Next
                Else
                    req.Headers.Add(headerString)
                End If
            End If
            If debugHTTPSend Then
                u.writeToLog("<<f> setting httpmethod", "httpsend.wjlog")
            End If
            ' The default content type is only supplied for a POST that has data. GET, PUT and
            ' DELETE keep whatever the caller passed.
            If Method = HTTPMethod.HTTP_POST AndAlso PostData <> "" AndAlso ContentType = "" Then
                'If it's a post and no content type then fill in a default one
                ContentType = "application/x-www-form-urlencoded"
            End If
            If debugHTTPSend Then
                u.writeToLog("<<g> setting content type", "httpsend.wjlog")
            End If
            ' ContentLength is only preset when there is a content type. Without
            ' encodedContentLength it is the character count, which can be below the UTF-8 byte
            ' count: "é" is 1 character but 2 bytes.
            If ContentType <> "" Then
                'Custom content types e.g. text/xml ; charset=utf-8 (when writing SOAP)
                req.ContentType = ContentType
                'Whether we wish to post an encoded contentlength or not
                If Method = HTTPMethod.HTTP_GET Then
                    ' A GET carries its data in the query string, so no body length is set.
                ElseIf encodedContentLength Then
                    req.ContentLength = Encoding.UTF8.GetBytes(PostData).Length
                Else
                    req.ContentLength = PostData.Length
                End If
            End If
            If debugHTTPSend Then
                u.writeToLog("<<h> checking PUT request", "httpsend.wjlog")
            End If

            ' The length must be final before GetRequestStream, and it is only ever raised. A PUT
            ' with no content type starts at -1 and becomes the byte count here.
            If Method = HTTPMethod.HTTP_PUT Then
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(PostData)
                If req.ContentLength < bytes.Length Then req.ContentLength = bytes.Length
                Using wrt_1 As Stream = req.GetRequestStream()

                    wrt_1.Write(bytes, 0, bytes.Length)
                    wrt_1.Close()
                End Using
            End If

            If debugHTTPSend Then
                u.writeToLog("<<i> sending request", "httpsend.wjlog")
            End If
            ' Only POST and PROPFIND write a body here. An empty PostData writes zero bytes.
            If Method = HTTPMethod.HTTP_POST Or Method = HTTPMethod.HTTP_PROPFIND Then
                If debugHTTPSend Then
                    u.writeToLog("<<i2> inside sending request", "httpsend.wjlog")
                    u.writeToLog("<<i2> " + PostData, "httpsend.wjlog")
                End If


                ' get a Stream and write the PostData to it
                '
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(PostData)
                If req.ContentLength < bytes.Length Then req.ContentLength = bytes.Length


                If debugHTTPSend Then
                    u.writeToLog("<<i2> streaming ", "httpsend.wjlog")
                End If
                Using wrt_1 As Stream = req.GetRequestStream()

                    wrt_1.Write(bytes, 0, bytes.Length)
                    wrt_1.Close()
                End Using
                If debugHTTPSend Then
                    u.writeToLog("<<i2> closing ", "httpsend.wjlog")
                End If
            End If
        Catch ex As Exception
            If debugHTTPSend Then
                u.writeToLog("<<exception> " + ex.Message, "httpsend.wjlog")
                u.writeToLog("<<trace> " + ex.StackTrace, "httpsend.wjlog")
            End If

            If allowUnsafeHeaderParsing Then setUnsafeHeaderParsing(False)

            ' Failures before the response is requested are tagged EXCEPTION A, so callers can
            ' tell which phase failed.
            Throw New Exception("<<EXCEPTION A>> :: " + ex.Message + "[[TRACE]] : " + ex.StackTrace)
        End Try

        Try

            If debugHTTPSend Then
                u.writeToLog("<<j> GetResponse", "httpsend.wjlog")
            End If
            ' get the Response
            Dim resp As HttpWebResponse = CType(req.GetResponse, HttpWebResponse)

            'Write the response text
            If debugHTTPSend Then
                u.writeToLog("<<k> GetResponseStream", "httpsend.wjlog")
            End If
            getresponse = New StreamReader(resp.GetResponseStream)
            If debugHTTPSend Then
                u.writeToLog("<<l> GetResponseStream", "httpsend.wjlog")
            End If

            'Send the redirected page
            If Not (allowAutoRedirect) Then
                ' With redirects off, the caller gets the Location header instead of the body, and
                ' the body is never read. A response without that header returns Nothing.
                responseText = resp.Headers("Location")
            Else
                responseText = getresponse.ReadToEnd
            End If
            If debugHTTPSend Then
                u.writeToLog("<<m> ReadToEnd", "httpsend.wjlog")
            End If


        Catch wex As WebException
            If debugHTTPSend Then
                u.writeToLog("<<exception wex>> " + wex.Message, "httpsend.wjlog")
                u.writeToLog("<<stacktrace wex>> " + wex.StackTrace, "httpsend.wjlog")
            End If
            ' When the server did answer (for example with a 404 or 500), its error body is
            ' returned in the exception text. Without a response the text is empty.
            If wex.Response IsNot Nothing Then
                getresponse = New StreamReader(wex.Response.GetResponseStream)
                responseText = getresponse.ReadToEnd ' | let's log the error message to see if we get anything
            Else
                responseText = ""
            End If
            Dim statusCode As String = ""
            Dim resp As HttpWebResponse = TryCast(wex.Response, HttpWebResponse)
            If resp IsNot Nothing Then
                ' Assigning the enum to a String gives its number, for example "404", not the
                ' name.
                statusCode = resp.StatusCode
            End If
            If appendErrorException Then
                Throw New Exception(responseText & "   EXCEPTION: " & wex.Message & "; CODE: " & statusCode)
            Else
                ' The message can be an empty string when the server sent no body.
                Throw New Exception(responseText)
            End If
        Catch ex As Exception
            'Display exception
            If debugHTTPSend Then
                u.writeToLog("<<exception a>> " + ex.Message, "httpsend.wjlog")
            End If
            ' Exceptions thrown inside the WebException handler are not caught here, so EXCEPTION
            ' B only marks non-web failures.
            Throw New Exception("<<EXCEPTION B>> :: " + ex.Message + "[[TRACE]] : " + ex.StackTrace)
        Finally
            ' The flag is always reset to False, not to whatever it held before the call.
            If allowUnsafeHeaderParsing Then setUnsafeHeaderParsing(False)
            ' The response is only released by closing this reader.
            If getresponse IsNot Nothing Then getresponse.Close()
        End Try
        Return responseText
    End Function

    ''' <summary>
    ''' Sets the private useUnsafeHeaderParsing field on the single process-wide settings instance.
    ''' </summary>
    Private Shared Sub setUnsafeHeaderParsing(ByVal value As Boolean)
        Dim settings As SettingsSection = New SettingsSection()
        Dim assy = System.Reflection.Assembly.GetAssembly(settings.GetType)
        Dim settingsType = assy.GetType("System.Net.Configuration.SettingsSectionInternal")
        Dim obj = settingsType.InvokeMember("Section", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetProperty, Nothing, Nothing, Nothing)
        Dim FI As Reflection.FieldInfo = settingsType.GetField("useUnsafeHeaderParsing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        FI.SetValue(obj, value)
    End Sub


#End Region


End Class
