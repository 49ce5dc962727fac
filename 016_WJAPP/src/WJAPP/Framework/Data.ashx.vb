' Runs a JSON call: it reads a class name ("c") and a method name ("m"), builds a request object
' from the transaction id, host, request token, app, parameters and authentication, then creates
' that class by reflection from an allowed assembly and calls the method with the request object.
' Whatever the method returns becomes the response; an exception replaces it with an "errors"
' array instead. After the call it may push back the expiry of the "a" cookie, writes the response
' as JSON (gzip unless turned off), and may append a timing line to a daily log file. The fields
' are per-request page state shared by Page_Load and its helpers.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.Configuration
Imports System.Configuration
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters

Namespace WJAPP.Framework
Public Class Data
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Kept as fields so the error message and the timing log line can name the class and method
    ''' even after a failure.
    ''' </summary>
    Dim sClass As String
    Dim methodName As String

    Dim oRequest As ASObject = New ASObject
    Dim oResponse As ASObject = New ASObject
    Dim data As ASObject = New ASObject
    Dim parms As ASObject = New ASObject
    Dim ser As WJsonSerializer = New WJsonSerializer
    ''' <summary>
    ''' Taken when the page is constructed; setEndTime measures from this moment.
    ''' </summary>
    Dim startTime As Date = Now
    Dim endTime As Date
    ''' <summary>
    ''' Shared across every request in the AppDomain, so concurrent requests append to the log file
    ''' one at a time.
    ''' </summary>
    Private Shared ReadOnly logLock As New Object

    Protected Sub Page_Load(sender as Object, e as EventArgs) Handles Me.Load
        Dim TimerStart As Date = Now
        Try
            sClass = Request("c")
            methodName = Request("m")

            ' Default payload, which is only sent if the invoked method is refused or throws,
            ' because its return value replaces oResponse as a whole.
            data.Add("ErrorCode", 0)
            data.Add("ErrorMessage", "")
            oResponse("data") = data
            oResponse("tranID") = Request("tranID")
            oRequest("tranID") = Request("tranID")
            oRequest("methodName") = Request("m")
            oRequest("url") = Request.Url.Host
            oRequest("requestToken") = Request("rt")
            ' ob turns a missing value into "", so an absent "app" becomes "platinum".
            If ob(Request("app")) = "" Then
                oRequest("app") = "platinum"
            Else
                oRequest("app") = Request("app")
            End If
            oRequest("parameters") = getRequestParams()
            ' A cookie named "a" takes precedence over a form or query value "a".
            If Not Request.Cookies("a") Is Nothing Then
                oRequest("authentication") = ob(Request.Cookies("a").Value)
            Else
                If Not Request("a") Is Nothing Then oRequest("authentication") = Request("a")
            End If

            'limit the classes that can be accessed
            Dim slimit As String = sClass.Split(".")(0)
            ' Any other first segment is treated as a WJAPP class: "Orders.List" becomes
            ' "WJAPP.Orders.List", loaded from assembly WJAPP. A missing "c" makes Split throw,
            ' which ends up as an error response.
            If slimit.ToUpper <> "GALTEVIO" And slimit.ToUpper <> "WJAPP" And slimit.ToUpper <> "WJFRAMEWORK" And slimit.ToUpper <> "MELVOTRO" Then
                slimit = "WJAPP"
                sClass = "WJAPP." & sClass
            End If
            ' The assembly name stays the original first segment, so "WJFramework.X" loads type
            ' "GALTEVIO.Framework.X" from the assembly named WJFramework.
            If slimit.ToUpper = "WJFRAMEWORK" Then sClass = sClass.Replace("WJFramework", "GALTEVIO.Framework")
            ' Report classes load from assembly WJRpt, which keeps them clear of the rejection on
            ' the next line.
            If sClass.ToUpper.StartsWith("GALTEVIO.REPORTS") Then slimit = "WJRpt"

            ' Every other class under GALTEVIO is refused outright.
            If slimit.ToUpper = "GALTEVIO" Then Throw New Exception("Invalid class")

            ' Assembly.Load throws if the assembly is missing; CreateInstance returns Nothing if
            ' the type is not found in it.
            Dim m As Object = System.Reflection.Assembly.Load(slimit).CreateInstance(sClass)
            If GALTEVIO.Framework.DispatchGate.Refuse(m, sClass, methodName, oRequest) Then
                oResponse("errors") = (New ArrayList From {GALTEVIO.Framework.DispatchGate.RefusalError()})
            Else
                ' The late-bound method gets the whole request object, and its return becomes the
                ' response, so tranID and data appear only if the method puts them there.
                oResponse = CallByName(m, methodName, CallType.Method, oRequest)
            End If
        Catch ex As Exception
            Dim errors As ArrayList = New ArrayList
            Dim error1 As ASObject = New ASObject
            ' The message is HTML-encoded and starts with the class and method that were asked
            ' for.
            error1("message") = Server.HtmlEncode("Class: " & sClass & " Method: " & methodName & " " & ex.Message)
            ' Stack traces are sent only when the setting is exactly "true"; the default "" leaves
            ' them out.
            If getAppSetting("sendStackTrace", "") = "true" Then
                error1("stackTrace") = Server.HtmlEncode(ex.StackTrace)
            End If
            error1("logError") = 1
            errors.Add(error1)
            oResponse("errors") = errors.ToArray()
        End Try
        'popping in interval lifetime every time we accept a call.
        'this should refresh the coookie and keep the user logged in
        'by continuous use. the cookie will expire if the user
        'does not call the DLL in the specified time
        If Not Request.Cookies("il") Is Nothing Then
            ' "il" holds a number of minutes: with "il" = 30, cookie "a" expires 30 minutes from
            ' now. A missing "a" cookie or a non-numeric "il" is swallowed and the cookie is left
            ' alone.
            Try
                If Request.Cookies("il").Value.Length > 0 Then
                    Response.Cookies("a").Value = Request.Cookies("a").Value
                    Response.Cookies("a").Expires = System.DateTime.Now.AddMinutes(CInt(Request.Cookies("il").Value))
                End If
            Catch ex As Exception

            End Try
        End If
        Response.ContentType = "application/json"
        ' The GZip filter wraps the output stream, so the Write below is compressed, and the
        ' header tells the client. The "internal" app and compressJson = False get plain UTF-8
        ' instead.
        If CBool(getAppSetting("compressJson", "True")) = False Or ob(Request("app")) = "internal" Then
            Response.Charset = "utf-8"
        Else
            Response.Filter = New System.IO.Compression.GZipStream(Response.Filter, System.IO.Compression.CompressionMode.Compress)
            Response.AppendHeader("Content-Encoding", "gzip")
        End If
        ' Dates are written in this fixed pattern, with no time zone.
        Response.Write(ser.SerializeASObject(oResponse, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
        ' Any non-empty LogServerCalls value turns logging on.
        If getAppSetting("LogServerCalls", "").Length > 0 Then
            Dim longTicks As Long = Now.Ticks - TimerStart.Ticks
            Dim myTimeSpan As TimeSpan = TimeSpan.FromTicks(longTicks)
            ' The elapsed time runs from the start of Page_Load and includes serialization. Only
            ' the first 8 bytes of the token's SHA-256 are logged, as 16 hex characters, never the
            ' token itself.
            Dim logString As String = sClass & "." & methodName & ", " & CLng(myTimeSpan.TotalMilliseconds) & "ms at " & Now.ToLongTimeString & " By "
            Dim authToken As String = ob(oRequest("authentication"))
            If authToken.Length > 0 Then
                Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                    logString &= BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(authToken)), 0, 8).Replace("-", "")
                End Using
            End If
            SyncLock logLock
                Dim oWriter As System.IO.StreamWriter
                ' One file per calendar day, in the log folder under the application base, opened
                ' in append mode.
                oWriter = New System.IO.StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\log\" & Now.Year & Now.Month & Now.Day & "servercalls.wjlog", True)
                oWriter.WriteLine(logString)
                oWriter.Close()
                oWriter = Nothing
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' A POST with a "params" field is parsed as JSON. Any other POST copies every form field, and
    ''' a GET copies every query-string key, including "c" and "m".
    ''' </summary>
    Protected Function getRequestParams() As ASObject
        parms = New ASObject
        Dim i As Short
        If Request.HttpMethod.ToUpper = "POST" Then
            If ob(Request.Form("params")).Length > 0 Then
                parms = ser.DeserializeObject(Request.Form("params").ToString)
            Else
                For i = 0 To Request.Form.Count - 1
                    parms(Request.Form.Keys(i)) = Request.Form(i)
                Next
            End If
        Else
            For i = 0 To Request.QueryString.Count - 1
                parms(Request.QueryString.GetKey(i)) = Request.QueryString(Request.QueryString.GetKey(i))
            Next
        End If
        Return parms
    End Function

    ''' <summary>
    ''' Returns "" for Nothing, otherwise the value's text.
    ''' </summary>
    Public Function ob(ByVal sValue As Object) As String
        If IsNothing(sValue) Then Return ""
        Dim s As String = sValue.ToString
        If s.Length = 0 Then Return ""
        Return s
    End Function

    ''' <summary>
    ''' Ticks are 100 ns each, so 25,000,000 ticks gives serverDuration 2.5 seconds.
    ''' </summary>
    Protected Sub setEndTime()
        endTime = Now
        oResponse("serverDuration") = (endTime.Ticks - startTime.Ticks) / 10000000
    End Sub

    ''' <summary>
    ''' The first read of a key caches its value in Application state. A key missing from config
    ''' caches the override, so later calls with another override still get the first cached value.
    ''' Any failure returns the override.
    ''' </summary>
    Private Function getAppSetting(ByVal sKey As String, Optional ByVal override As String = "") As String
        Try
            If HttpContext.Current.Application(sKey) Is Nothing Then
                Dim ar As New AppSettingsReader
                Dim val As String
                Try
                    val = ar.GetValue(sKey, GetType(System.String))
                Catch ex As Exception
                    val = override
                End Try
                HttpContext.Current.Application.Lock()
                HttpContext.Current.Application(sKey) = val
                HttpContext.Current.Application.UnLock()
                Return val
            Else
                Return HttpContext.Current.Application(sKey)
            End If
        Catch ex As Exception
            Return override
        End Try
    End Function

End Class
End Namespace
