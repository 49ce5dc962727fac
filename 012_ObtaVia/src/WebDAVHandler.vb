' Handles every HTTP request aimed at the WebDAV server. ProcessRequest sets up the file logger,
' applies an optional active-folder setting, loads custom MIME types and creates one
' DORLEMEXInterface for the request. Crossdomain.xml and version probes are answered directly,
' before authentication. Otherwise the request is authenticated (except OPTIONS), a WDEngine is
' created and given a custom handler for the request's method, and the engine runs. The response
' status is then logged. The interface object is shared by the engine, the handler and all log
' calls for that request.
Imports ITHit.WebDAV
Imports System.Web
Imports ITHit
Imports System.IO

Public Class WebDAVHandler
    Implements IHttpHandler

    Dim u As New Utilities

    ''' <summary>
    ''' Returning True lets ASP.NET reuse one instance across requests, so per-request data is kept
    ''' in locals rather than fields.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        ' Output is sent as it is written rather than held back. Once sending starts, the status
        ' code can no longer be changed, which is why the 500 assignment below is wrapped in its
        ' own Try.
        context.Response.BufferOutput = False

        Logger.FileLogger.MaxBackups = 100
        ' Debug builds log everything; otherwise only errors reach the log file.
        Logger.FileLogger.Level = IIf(Common.isDebug, Logger.LogLevel.All, Logger.LogLevel.Error)
        Logger.FileLogger.LogFile = Common.logFilePath

        ' The method is upper-cased so that the comparisons and Select Case below match whatever
        ' case the client used.
        Dim method As String = u.OverrideBlank(context.Request.HttpMethod).ToUpper
        Dim filePath As String = context.Request.FilePath

        Dim customActiveFolder As String = u.OverrideBlank(u.GetAppSetting("CustomActiveFolder"))
        If customActiveFolder.Length > 0 Then
            Common.ACTIVE_FOLDER = customActiveFolder
        End If

        ' Runs on every request, re-adding the configured extensions to the library's MIME table.
        loadMimeTypes()

        Dim dorlemexInterface As New ObtaVia.DORLEMEXInterface

        Dim logKey As Guid

        ' GET and PROPFIND only get a fresh key on the interface and leave the local logKey at
        ' Guid.Empty. As a result, neither logRequest nor, further down, logResponse runs for
        ' them.
        If method = "GET" Or method = "PROPFIND" Then
            dorlemexInterface.logKey = Guid.NewGuid
        Else
            logKey = dorlemexInterface.logRequest(method, filePath)
            dorlemexInterface.logKey = logKey
        End If

        ' Answered before authentication. Only the host part of DORLEMEXUrl is allowed, so port
        ' and path are dropped; if that URL is not absolute, the policy allows no domain.
        If method = "GET" And filePath.EndsWith("/crossdomain.xml") Then
            ' Only plugin content of the application site (the host of DORLEMEXUrl) may call the server.
            Dim siteUri As Uri = Nothing
            Uri.TryCreate(Common.DORLEMEXUrl, UriKind.Absolute, siteUri)
            context.Response.Write("<?xml version=""1.0""?><!DOCTYPE cross-domain-policy SYSTEM ""http://www.macromedia.com/xml/dtds/cross-domain-policy.dtd""><cross-domain-policy>" & If(siteUri Is Nothing, "", "<allow-access-from domain=""" & siteUri.Host & """ />") & "</cross-domain-policy>")
            context.Response.End()
            Return
        End If

        ' Any non-empty version query value on a GET returns the version text without
        ' authentication.
        If method = "GET" And context.Request.QueryString("version") <> "" Then
            context.Response.Write("WebDAV Server Version: " & Common.serverVersion)
            context.Response.End()
            Return
        End If

        Common.writeMessage("BEGINNING REQUEST ------------------------------------------------------------------", dorlemexInterface, Logger.LogLevel.Debug)
        Common.writeMessage("Request HTTP Method: " & method & "; File Path: " & filePath, dorlemexInterface, Logger.LogLevel.Debug)

        Common.writeMessage("Headers: " & Common.httpHeadersToString(context.Request), dorlemexInterface, Logger.LogLevel.Debug)

        '----------------------------Authenticate----------------------------------
        Dim authorized As Boolean = True

        ' OPTIONS skips authentication, and authorized stays True for it.
        If method <> "OPTIONS" Then
            authorized = dorlemexInterface.authenticate(context.Request, context.Response)
        End If

        If authorized Then

            Common.writeMessage("Authorized", dorlemexInterface, Logger.LogLevel.Debug)

            Common.embed = u.OverrideBlank(context.Request.QueryString("embed"), False, "")

            'Process the WebDAV request.
            Dim prp As New WDEngine

            Dim runEngine As Boolean = False


            prp.DORLEMEX = dorlemexInterface
            ' Each case gives a new handler the interface and the engine, then registers it for
            ' the method. The handler it replaces, returned by registration, is kept as
            ' OriginalHandler. Methods not listed run with the engine's own handlers.
            Select Case method
                Case "GET"
                    Dim myGetHandler As GetHandler = New GetHandler()
                    myGetHandler.DORLEMEX = dorlemexInterface
                    myGetHandler.engine = prp
                    myGetHandler.OriginalHandler = prp.RegisterMethodHandler("GET", myGetHandler)
                    runEngine = True
                Case "PROPFIND"
                    Dim myPropfindHandler As PropfindHandler = New PropfindHandler()
                    myPropfindHandler.DORLEMEX = dorlemexInterface
                    myPropfindHandler.engine = prp
                    myPropfindHandler.OriginalHandler = prp.RegisterMethodHandler("PROPFIND", myPropfindHandler)
                    runEngine = True
                Case "DELETE"
                    Dim myDeleteHandler As DeleteHandler = New DeleteHandler()
                    myDeleteHandler.DORLEMEX = dorlemexInterface
                    myDeleteHandler.engine = prp
                    myDeleteHandler.OriginalHandler = prp.RegisterMethodHandler("DELETE", myDeleteHandler)
                Case "MOVE"
                    Dim myMoveHandler As MoveHandler = New MoveHandler()
                    myMoveHandler.DORLEMEX = dorlemexInterface
                    myMoveHandler.engine = prp
                    myMoveHandler.OriginalHandler = prp.RegisterMethodHandler("MOVE", myMoveHandler)
                Case "COPY"
                    Dim myCopyHandler As CopyHandler = New CopyHandler()
                    myCopyHandler.DORLEMEX = dorlemexInterface
                    myCopyHandler.engine = prp
                    myCopyHandler.OriginalHandler = prp.RegisterMethodHandler("COPY", myCopyHandler)
                ' POST and PUT share one handler, registered under the method actually used. The
                ' acl query value, defaulting to 0, becomes the interface's actual content length.
                Case "POST", "PUT"
                    Dim myPostHandler As PostHandler = New PostHandler()
                    myPostHandler.DORLEMEX = dorlemexInterface
                    myPostHandler.engine = prp
                    myPostHandler.OriginalHandler = prp.RegisterMethodHandler(method, myPostHandler)
                    dorlemexInterface.actualContentLength = u.OverrideBlank(context.Request.QueryString("acl"), 0L, "")
                Case "MKCOL"
                    Dim myMkcolHandler As MkcolHandler = New MkcolHandler()
                    myMkcolHandler.DORLEMEX = dorlemexInterface
                    myMkcolHandler.engine = prp
                    myMkcolHandler.OriginalHandler = prp.RegisterMethodHandler("MKCOL", myMkcolHandler)
                Case "PROPPATCH"
                    Dim myProppatchHandler As ProppatchHandler = New ProppatchHandler()
                    myProppatchHandler.DORLEMEX = dorlemexInterface
                    myProppatchHandler.engine = prp
                    myProppatchHandler.OriginalHandler = prp.RegisterMethodHandler("PROPPATCH", myProppatchHandler)

            End Select

            ' logUser runs for every method except GET and PROPFIND, using the key logRequest
            ' returned.
            If Not runEngine Then
                dorlemexInterface.logUser(logKey)
            End If

            Try

                ' Kept in its own Try so that failing to log the length cannot stop the engine
                ' from running.
                Try
                    If method = "POST" Or method = "PUT" Then
                        Common.writeMessage("Upload file request content length: " & context.Request.ContentLength.ToString, dorlemexInterface, Logger.LogLevel.Debug)
                    End If
                Catch ex As Exception

                End Try


                ' The library dispatches to the handler registered above and calls
                ' WDEngine.GetHierarchyItem to resolve paths.
                prp.Run(context)

            Catch ex As Exception
                ' Any exception from the engine is logged with its stack trace and reported to the
                ' client as status 500 where the response still allows that.
                Common.writeMessage("Error: " & ex.Message & "; Call Stack: " & ex.StackTrace, dorlemexInterface, Logger.LogLevel.Error)
                Try
                    context.Response.StatusCode = 500
                Catch
                End Try
            End Try

            Common.writeMessage("Response Status Code: " & context.Response.StatusCode, dorlemexInterface, Logger.LogLevel.Debug)

            ' Skipped for GET and PROPFIND, whose logKey is still Guid.Empty.
            If logKey <> Guid.Empty Then
                dorlemexInterface.logResponse(logKey, context.Response.StatusCode)
            End If

            Common.writeMessage("Response Complete", dorlemexInterface, Logger.LogLevel.Debug)

        Else

            Common.writeMessage("NOT Authorized", dorlemexInterface, Logger.LogLevel.Debug)

        End If

        Common.writeMessage("ENDING REQUEST --------------------------------------------------------------------------", dorlemexInterface, Logger.LogLevel.Debug)
        ' Two blank log lines separate this request from the next; no interface is passed for
        ' them.
        Common.writeMessage("", Nothing, Logger.LogLevel.Debug)
        Common.writeMessage("", Nothing, Logger.LogLevel.Debug)


    End Sub

    ''' <summary>
    ''' Adds each extension and MIME type pair from Common.getMimeTypes to the library's table. Any
    ''' failure, including a missing list, is logged only at Debug level and stops the loop, while
    ''' entries added before the failure stay.
    ''' </summary>
    Private Sub loadMimeTypes()

        'Custom Mime Types

        Dim items As Common.MimeTypeItem()

        Try
            items = Common.getMimeTypes()

            Common.writeMessage("MIME type list length: " & items.Length, Nothing, Logger.LogLevel.Debug)


            For Each item As Common.MimeTypeItem In items
                ITHit.WebDAV.Server.MimeType.ExtendTypesTable(item.extension, item.mimeType)
            Next
        Catch ex As Exception
            Common.writeMessage("Error loading MIME types: " & ex.Message, Nothing, Logger.LogLevel.Debug)
        End Try


    End Sub

End Class
