' Serves as the entry point of the web API. Each request is first screened by IP, and its
' credentials are gathered from headers, the query string or an OAuth bearer token. Its path is
' then reduced to /api/{version}/{endpoint} segments. A few routes are answered or handed off
' before the normal token checks: CORS preflight, pairing claim, folder ZIP download and AI
' attachment finalize. Every other request passes validate and validateAll, which fill the userKey
' and companyKey fields, and is then dispatched on route(3) to an endpoint object whose
' processRequest writes the response. The fields carry one request's state, shared by these steps
' and by Log, so the order is fixed: tokens, path, validation, then dispatch.
Imports System.Web
Imports GALTEVIO.Framework
Imports System.Web.SessionState
Namespace WJAPP.API
''' <summary>
''' Endpoints come from two families: reqMethod holds types from this namespace deriving from
''' APIBase, and reqMethodCS holds types from WJAPI.API; dispatch fills exactly one of them per
''' request.
''' </summary>
Public Class HttpHandler : Implements System.Web.IHttpHandler
    ''' <summary>
    ''' Holds the request path after trailing-character trimming and virtual-path stripping; it
    ''' stays empty until ProcessRequest sets it, and Log reads PATH_INFO instead while it is empty.
    ''' </summary>
    Private path As String = ""
    Private d As New DAL
    Private u As New Utilities
    Private reqMethod As APIBase
    Private reqMethodCS As WJAPI.API.APIBase
    ''' <summary>
    ''' userKey and companyKey stay 0 until validation fills them; they are copied to the endpoint
    ''' object and written by every Log call, so log rows made before validation carry 0.
    ''' </summary>
    Dim userKey As Long
    Dim companyKey As Long
    ''' <summary>
    ''' Holds a new GUID string per request that ties together the file log lines, the
    ''' sptApiLogInsert rows and the endpoint object's guid.
    ''' </summary>
    Dim apiLogKey As String
    Dim apiAccessToken As String
    Dim userToken As String
    Dim ip As String
    ''' <summary>
    ''' Set only by validate when the referrer is the admin imports page, then passed on to the
    ''' endpoint object.
    ''' </summary>
    Dim isImport As Boolean = False

    ''' <summary>
    ''' validateAll requires route(2) to equal this value, so only /api/beta1/... URLs get past
    ''' validation.
    ''' </summary>
    Private Const CURRENT_VERSION As String = "beta1"

    ''' <summary>
    ''' Returning False makes ASP.NET build a new handler for each request, which this class needs
    ''' because its fields hold one request's tokens and keys.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Try
            ' Created before any guard so the early Log calls, the file log and the exception
            ' handler can all refer to this request.
            apiLogKey = Guid.NewGuid.ToString()

            ' A missing context or request returns without writing a response or a log row.
            If context Is Nothing Then Exit Sub
            If context.Request Is Nothing Then Exit Sub

            ip = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            Dim blockedIPs As String = u.GetAppSetting("APIBlockIPs")
            ' The APIBlockIPs setting is searched as one string, so the caller is refused with 403
            ' when its REMOTE_ADDR appears anywhere in that text.
            If blockedIPs.Contains(ip) Then
                Dim sMsg As String = "{ ACCESS DENIED }"
                APIBase.setupResponse(context, APIBase.StatusCodes.FORBIDDEN, 0, "application/json")
                context.Response.Write(sMsg)
                Exit Sub
            End If

            ' Tokens come from the APIAccessToken and UserToken headers; the same-named query
            ' parameters are tried only for GET and only when the header is empty.
            apiAccessToken = u.OverrideBlank(context.Request.Headers("APIAccessToken"))
            If apiAccessToken.Length = 0 And context.Request.HttpMethod = "GET" Then
                ' Query-string decoding turns '+' into a space, so spaces are turned back into '+'
                ' to restore tokens that contain that character.
                apiAccessToken = u.OverrideBlank(context.Request.QueryString("APIAccessToken")).Replace(" ", "+")
            End If
            userToken = u.OverrideBlank(context.Request.Headers("UserToken"))
            If userToken.Length = 0 And context.Request.HttpMethod = "GET" Then
                userToken = u.OverrideBlank(context.Request.QueryString("UserToken")).Replace(" ", "+")
            End If

            ' MCP OAuth 2.0 Bearer token: accepted via Authorization header.
            Dim bearerToken As String = ""
            Dim authHeader As String = u.OverrideBlank(context.Request.Headers("Authorization"))
            ' The prefix match ignores case; Substring(7) drops the seven characters of "Bearer "
            ' and Trim removes extra spacing around the token.
            If authHeader.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then
                bearerToken = authHeader.Substring(7).Trim()
            End If

            ' The query string of a pairing claim is not written to the log.
            Dim isPairingClaimPath As Boolean = context.Request.Path.ToLower().Contains("/api/beta1/pairing/claim")
            ' For GET and DELETE the full query string is appended to the log message; other
            ' verbs, and the pairing claim path, log only the fixed text.
            If (context.Request.HttpMethod = "GET" Or context.Request.HttpMethod = "DELETE") AndAlso Not isPairingClaimPath Then
                ' path is still empty here, so Log records PATH_INFO; userKey and companyKey are
                ' still 0.
                Log("Reached HttpHandler - Process Request. QS=?" & context.Request.QueryString.ToString, context.Request.HttpMethod)
            Else
                Log("Reached HttpHandler - Process Request", context.Request.HttpMethod)
            End If

            ' The file log brackets each request with START and END lines under apiLogKey; early
            ' exits, apart from the finalize route, write no END line.
            APIBase.writeToFileLog("")
            APIBase.writeToFileLog(Now.ToString & " API START ------------------------------------------------------------------------------")
            APIBase.writeToFileLog("apilogkey : " & apiLogKey)

            APIBase.writeToFileLog("Reached HttpHandler - Process Request : " & context.Request.HttpMethod)

            ' CORS preflight requests end here with 200 and no token check;
            ' Access-Control-Allow-Methods is added only when the preflight asks for PUT.
            If context.Request.HttpMethod.ToUpper = "OPTIONS" Then
                Log("Options Request", context.Request.HttpMethod)
                If context.Request.Headers.Item("Access-Control-Request-Method") = "PUT" Then
                    context.Response.AddHeader("Access-Control-Allow-Methods", "PUT")
                End If
                APIBase.setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json")
                Exit Sub
            End If

            'strips off any invisible white spaces or control characters at end of path.
            path = u.OverrideBlank(context.Request.Path)
            ' Walks back from the last character and stops at the first letter; each non-letter
            ' met is removed from the end with TrimEnd, so trailing spaces, slashes and digits all
            ' go, e.g. "/api/beta1/projects/ " becomes "/api/beta1/projects".
            For i As Integer = path.Length - 1 To 1 Step -1
                If Char.IsLetter(path.Substring(i)) Then
                    Exit For
                End If
                path = path.TrimEnd(path.Substring(i))
            Next

            ' After StripAppVirtualPath the path must start with /api/, because the split below
            ' depends on fixed segment positions.
            path = u.StripAppVirtualPath(path)
            APIBase.writeToFileLog("path : " & path.ToString)
            ' The leading slash gives an empty first element: "/api/beta1/projects" splits into
            ' {"", "api", "beta1", "projects"}, so route(1) is "api", route(2) is the version and
            ' route(3) is the endpoint name used everywhere below.
            Dim route As Array = path.Split("/"c)

            ' Fewer than four segments means no endpoint, e.g. "/api/beta1" gives three, and the
            ' request ends with 400.
            If route.Length < 4 Then
                context.Response.Write("{""status"":400,""description"":""bad request - check your is formatted correctly /api/{version}/{endpoint} ""}")
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                APIBase.writeToFileLog("Bad Request : " & "bad request - check your is formatted correctly /api/{version}/{endpoint} ")
                Exit Sub
            Else
                ' --- MCP OAuth 2.0 Bearer token resolution ---
                ' If Authorization: Bearer <token> was provided, resolve the stored
                ' ApiAccessToken + UserToken and override the request-supplied values.
                ' This happens before validate() so downstream auth logic works unchanged.
                If bearerToken.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@Token", bearerToken, 0, 0)
                    ' Only a returned row counts as a match; its UserKey is used here just for the
                    ' file log line.
                    Dim bearerRow As DataRow = d.ExecuteDataRow("sptMCPTokenGet")
                    If bearerRow IsNot Nothing Then
                        ' These overwrite the request-supplied fields, so the blank-token checks
                        ' and validateAll below test the stored pair.
                        apiAccessToken = u.OverrideBlank(bearerRow("APIAccessToken"))
                        userToken = u.OverrideBlank(bearerRow("UserToken"))
                        APIBase.writeToFileLog("MCP Bearer token resolved for UserKey=" & bearerRow("UserKey").ToString())
                    Else
                        ' Unknown or expired token.  Return 401 and allow the
                        ' client to re-authenticate via OAuth.
                        context.Response.Write("{""status"":401,""description"":""Bearer token is invalid or expired. Re-authenticate via OAuth.""}")
                        APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                        Exit Sub
                    End If
                End If
                ' --- end MCP Bearer token resolution ---

                ' aiattachment/finalize bypasses the standard API token validation;
                ' authentication is enforced inside the handler.
                Dim isAiFinalizeRoute = (route.Length >= 5 AndAlso route(3).ToString().ToLower() = "aiattachment" AndAlso route(4).ToString().ToLower() = "finalize" AndAlso context.Request.HttpMethod = "POST")
                Dim isWebDAVDownloadRoute = (route.Length >= 4 AndAlso route(3).ToString().ToLower() = "folderdownload" AndAlso context.Request.HttpMethod = "GET")
                ' Each route flag compares lower-cased segments and also needs the exact HTTP
                ' verb, so a POST to pairing/claim or a GET to aiattachment/finalize goes through
                ' normal token validation.
                Dim isPairingClaimRoute = (route.Length >= 5 AndAlso route(3).ToString().ToLower() = "pairing" AndAlso route(4).ToString().ToLower() = "claim" AndAlso context.Request.HttpMethod = "GET")
                ' The Pairing object receives the log key, context and ip but no keys or tokens;
                ' processClaim writes the whole response.
                If isPairingClaimRoute Then
                    ' Unauthenticated CLI pairing poll endpoint; the pairing handler performs its own validation.
                    Dim pHandler As New Pairing(path)
                    pHandler.guid = apiLogKey
                    pHandler.context = context
                    pHandler.request = context.Request
                    pHandler.response = context.Response
                    pHandler.ip = ip
                    pHandler.processClaim()
                    Exit Sub
                End If
                If isWebDAVDownloadRoute Then
                    ' Streams a folder ZIP download.
                    ' Auth: WebDAV action token.
                    Dim wdToken As String = u.OverrideBlank(context.Request.QueryString("a"))
                    ' Both keys stay 0 unless the ticket parses, which answers 401 below.
                    Dim wdUserKey As Long = 0
                    Dim wdCompanyKey As Long = 0
                    Dim wdTicket As GALTEVIO.Framework.AuthTicket.Claims = Nothing
                    ' parseAuthTicket is given the ticket kinds allowed for this call; a ticket
                    ' with a non-empty Extra is not accepted here and leaves both keys at 0.
                    If u.parseAuthTicket(wdToken, wdTicket, False, "session,link,addin,webdav") Then
                        If wdTicket.Extra.Length = 0 Then
                            wdUserKey = wdTicket.UserKey
                            wdCompanyKey = wdTicket.CompanyKey
                        End If
                    End If
                    If wdUserKey <= 0 OrElse wdCompanyKey <= 0 Then
                        APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                        context.Response.Write("{""status"":401,""description"":""invalid auth token""}")
                        Exit Sub
                    End If
                    ' Resolve WebDAV connection for this project.
                    Dim wdFn As New GALTEVIO.Framework.Functions
                    ' A missing projectKey yields 0, which skips the project lookup; a missing
                    ' name gives the archive the name "download".
                    Dim wdProjectKey As Long = u.OverrideBlank(context.Request.QueryString("projectKey"), 0, "")
                    Dim wdFolderPath As String = u.OverrideBlank(context.Request.QueryString("path"))
                    Dim wdArchiveName As String = u.OverrideBlank(context.Request.QueryString("name"), "download")
                    ' Characters not allowed in file names become '_' before the name goes into
                    ' Content-Disposition, e.g. "Q1/Q2" becomes "Q1_Q2".
                    For Each wdInvalidChar As Char In System.IO.Path.GetInvalidFileNameChars()
                        wdArchiveName = wdArchiveName.Replace(wdInvalidChar, "_"c)
                    Next
                    Dim wdProjectRow As DataRow = If(wdProjectKey <> 0, wdFn.GetWebDavProjectFolderRow(wdProjectKey), Nothing)
                    ' OfficeKey comes from the project row; without a project, office 0 is passed
                    ' to GetWebDAVServerOptions.
                    Dim wdOfficeKey As Long = If(wdProjectRow IsNot Nothing, u.OverrideNull(wdProjectRow("OfficeKey"), 0), 0)
                    Dim wdServerOptions As GALTEVIO.Framework.WebDAVServerOptions = wdFn.GetWebDAVServerOptions(wdCompanyKey, wdOfficeKey)
                    Dim wdAmzDl As GALTEVIO.Framework.AmazonWebDAV
                    If wdProjectRow IsNot Nothing Then
                        ' Each WebDav* column falls back to the plain project or client column,
                        ' and then to a fixed default, before the storage object is built for that
                        ' project.
                        Dim wdProjNum As String = u.OverrideNull(wdProjectRow("WebDavProjectNumber"), u.OverrideNull(wdProjectRow("ProjectNumber"), ""))
                        Dim wdProjName As String = u.OverrideNull(wdProjectRow("WebDavProjectName"), u.OverrideNull(wdProjectRow("ProjectName"), ""))
                        Dim wdCustID As String = u.OverrideNull(wdProjectRow("WebDavClientID"), u.OverrideNull(wdProjectRow("CustomerID"), "None"))
                        Dim wdCompName As String = u.OverrideNull(wdProjectRow("WebDavCompanyName"), u.OverrideNull(wdProjectRow("CompanyName"), "No Client"))
                        ' FilesArchived is narrowed to Short for getAmazonWD; a null value gives
                        ' 0.
                        Dim wdFA As Short = CShort(u.OverrideNull(wdProjectRow("FilesArchived"), 0))
                        wdAmzDl = GALTEVIO.Framework.AmazonWebDAV.getAmazonWD(wdUserKey, wdCompanyKey, context.Server, Nothing, wdProjectKey, wdServerOptions, wdProjNum, wdProjName, wdCustID, wdCompName, wdFA)
                    Else
                        ' Without a project row, the storage object is built from the company's
                        ' server options only.
                        wdAmzDl = GALTEVIO.Framework.AmazonWebDAV.getAmazonWD(wdUserKey, wdCompanyKey, context.Server, wdServerOptions, Nothing)
                    End If
                    ' The flat list holds the full storage paths of every file under the requested
                    ' folder.
                    Dim wdDlFileList As List(Of String) = wdAmzDl.getFlatFileList(wdFolderPath)
                    ' Guard: if WebDAV misconfigured or folder path wrong, return 404.
                    Dim wdDlPrefix As String = wdAmzDl.pathEndsWith(wdAmzDl.getFullPath(wdFolderPath, True), False)
                    ' A missing or empty list ends the request with 404, and the body echoes the
                    ' prefix, root path and requested folder.
                    If wdDlFileList Is Nothing OrElse wdDlFileList.Count = 0 Then
                        APIBase.setupResponse(context, APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
                        context.Response.Write("{""status"":404,""description"":""folder is empty or does not exist"",""debug_prefix"":""" & wdDlPrefix & """,""debug_rootPath"":""" & wdAmzDl.rootPath & """,""debug_folderPath"":""" & wdFolderPath & """}")
                        Exit Sub
                    End If
                    ' The archive is built in memory; leaveOpen True keeps the MemoryStream usable
                    ' after the ZipArchive is disposed, and that disposal at End Using must come
                    ' before the length and bytes are read, since ZipArchive writes its closing
                    ' records then.
                    Using wdZipMs As New IO.MemoryStream()
                        Using wdZip As New System.IO.Compression.ZipArchive(wdZipMs, System.IO.Compression.ZipArchiveMode.Create, True)
                            For Each wdDlFilePath As String In wdDlFileList
                                Try
                                    ' For example, prefix "p/f/" and file "p/f/a/b.txt" give the
                                    ' entry "a/b.txt"; a file equal to the prefix gives an empty
                                    ' name and is skipped.
                                    Dim wdRelativePath As String = If(wdDlFilePath.StartsWith(wdDlPrefix), wdDlFilePath.Substring(wdDlPrefix.Length), wdDlFilePath)
                                    If wdRelativePath.Length = 0 Then Continue For
                                    ' Each file is fetched over HTTP from the link getDownloadLink
                                    ' returns and copied straight into its entry; an empty link
                                    ' skips the file.
                                    Dim wdPresignedUrl As String = wdAmzDl.getDownloadLink(wdDlFilePath, False, False)
                                    If wdPresignedUrl.Length = 0 Then Continue For
                                    Dim wdReq As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(wdPresignedUrl), System.Net.HttpWebRequest)
                                    Using wdResp As System.Net.HttpWebResponse = CType(wdReq.GetResponse(), System.Net.HttpWebResponse)
                                        Using wdStream As System.IO.Stream = wdResp.GetResponseStream()
                                            Dim wdEntry As System.IO.Compression.ZipArchiveEntry = wdZip.CreateEntry(wdRelativePath, System.IO.Compression.CompressionLevel.Optimal)
                                            Using wdEntryStream As System.IO.Stream = wdEntry.Open()
                                                wdStream.CopyTo(wdEntryStream)
                                            End Using
                                        End Using
                                    End Using
                                Catch exWD As Exception
                                    ' A failure on one file is logged and that file is left out;
                                    ' the archive is still sent with the remaining files.
                                    APIBase.writeToFileLog("HttpHandler folderDownload: failed to add " & wdDlFilePath & " - " & exWD.Message)
                                End Try
                            Next
                        End Using
                        ' Clear drops anything already buffered so only the ZIP bytes go out;
                        ' CompleteRequest then ends the ASP.NET pipeline for this request.
                        context.Response.Clear()
                        context.Response.ContentType = "application/zip"
                        context.Response.AddHeader("Content-Disposition", "attachment; filename=""" & wdArchiveName & ".zip""")
                        context.Response.AddHeader("Content-Length", wdZipMs.Length.ToString())
                        ' The whole archive goes out in one write, with Content-Length taken from
                        ' the buffered stream.
                        context.Response.BinaryWrite(wdZipMs.ToArray())
                        context.Response.Flush()
                        context.ApplicationInstance.CompleteRequest()
                    End Using
                    Exit Sub
                ElseIf isAiFinalizeRoute Then
                    APIBase.writeToFileLog("HttpHandler: bypassing API token check for aiattachment/finalize (token-authenticated)")
                    ' The endpoint gets userKey and companyKey 0 and empty tokens, so nothing in
                    ' this handler vouches for the caller on this route.
                    reqMethodCS = New WJAPI.API.AIAttachment(path)
                    reqMethodCS.guid = apiLogKey
                    reqMethodCS.userKey = 0
                    reqMethodCS.companyKey = 0
                    reqMethodCS.context = context
                    reqMethodCS.request = context.Request
                    reqMethodCS.response = context.Response
                    reqMethodCS.apiAccessToken = ""
                    reqMethodCS.userToken = ""
                    reqMethodCS.ip = ip
                    reqMethodCS.isImport = False
                    reqMethodCS.processRequest()
                    APIBase.writeToFileLog(Now.ToString & " API END (token-auth finalize) ----------------------------------")
                    Exit Sub
                ElseIf route.Length >= 4 AndAlso route(3).ToString().ToLower() = "mcp" Then
                    ' For MCP, missing standard API tokens means return 401 + WWW-Authenticate
                    ' to trigger the OAuth 2.0 PKCE flow (RFC 9728 / MCP spec 2025-03-26 §2).
                    If apiAccessToken.Length < 10 OrElse userToken.Length = 0 Then
                        Dim mcpHost As String = u.OverrideBlank(context.Request.Headers("X-Forwarded-Host"), context.Request.ServerVariables("HTTP_HOST"))
                        Dim mcpScheme As String = If(context.Request.IsSecureConnection, "https", "http")
                        Dim mcpMetadata As String = mcpScheme & "://" & mcpHost & "/.well-known/oauth-protected-resource"
                        context.Response.AddHeader("WWW-Authenticate", "Bearer resource_metadata=""" & mcpMetadata & """")
                        context.Response.Write("{""status"":401,""description"":""Authentication required. Use OAuth 2.0 Bearer token.""}")
                        APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                        Exit Sub
                    End If
                End If
            End If
            'this check is because we don't support the authenticate endpoint for link authentication.
            ' also SSE notification stream GET does not carry a user token header; allow it through
            ' and let notificationsSSE.ashx perform its own auth (cookie/ticket/link).
            Dim isSSENotificationsRoute = (context.Request.HttpMethod.ToUpper() = "GET" AndAlso route.Length > 3 AndAlso route(3).ToString().ToLower() = "notifications")
            ' Without a referrer, the checks are skipped only when the URL query begins with
            ' linkKey, because IndexOf looks for "?linkKey=" so it must be the first parameter;
            ' with a referrer, only when the referrer's query begins with aid=admin.imports.
            If context.Request.UrlReferrer Is Nothing Then
                ' The request is refused when the access token is under 10 characters, or when the
                ' user token is empty on any endpoint other than authenticate and the SSE
                ' notifications GET.
                If (apiAccessToken.Length < 10 Or
                    ((userToken.Length = 0 And route(3).ToLower <> "authenticate") AndAlso Not isSSENotificationsRoute)) _
                    And context.Request.Url.Query.IndexOf("?linkKey=") < 0 Then
                    context.Response.Write("{""status"":400,""description"":""bad request - you have a missing token or invalid token""}")
                    APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                    APIBase.writeToFileLog("Bad Request : " & "bad request - you have a missing token or invalid token ")
                    Exit Sub
                End If
            Else
                If (apiAccessToken.Length < 10 Or
                    ((userToken.Length = 0 And route(3).ToLower <> "authenticate") AndAlso Not isSSENotificationsRoute)) _
                    And context.Request.UrlReferrer.Query.IndexOf("?aid=admin.imports") < 0 Then
                    context.Response.Write("{""status"":400,""description"":""bad request - you have a missing token or invalid token""}")
                    APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                    APIBase.writeToFileLog("Bad Request : " & "bad request - you have a missing token or invalid token")
                    Exit Sub
                End If
            End If

            APIBase.writeToFileLog("Validating ..... ")

            ' On False, validate or validateAll has already written the response body, so nothing
            ' more is sent and only the END lines follow.
            If validate(context, route, u.OverrideBlank(apiAccessToken), u.OverrideBlank(userToken)) Then

                APIBase.writeToFileLog("Processing - " & route(3).ToLower)

                'check for CRM HTTP Handlers
                If route(3).ToString().ToLowerInvariant() = "attachments" AndAlso route.Length >= 5 Then
                    Dim crmAction = route(4).ToString().ToLowerInvariant()
                    If crmAction = "thumbnail" OrElse crmAction = "content" Then
                        AttachmentBinaryHandler.Process(context, crmAction, companyKey, userKey)
                        Exit Sub
                    End If
                End If
                If route(3).ToString().ToLowerInvariant() = "deliverablereviews" AndAlso route.Length >= 5 Then
                    Dim drAction = route(4).ToString().ToLowerInvariant()
                    If drAction = "thumbnail" OrElse drAction = "content" Then
                        DeliverableReviewBinaryHandler.Process(context, drAction, companyKey, userKey)
                        Exit Sub
                    End If
                End If

                'load the correct api call for processing
                Select Case route(3).ToLower
                    ' Answers 200 only after validation has passed, so it works as a credential
                    ' check.
                    Case "ping"
                        context.Response.Write("{""code"":200,""description"":""successfully authenticated""}")
                        APIBase.setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json")
                        Exit Sub
                    Case "activities"
                        reqMethod = New Activities(path)
                    Case "activitytypes"
                        reqMethodCS = New WJAPI.API.ActivityTypes(path)
                    ' mcp arrives here only with both tokens present, because the earlier mcp
                    ' check answered 401 otherwise.
                    Case "mcp"
                        reqMethodCS = New WJAPI.API.MCPHandler(path)
                    Case "approvals"
                        reqMethod = New Approvals(path)
                    Case "notifications"
                        reqMethod = New Notifications(path)
                    Case "usernotifications"
                        reqMethod = New UserNotifications(path)
                    Case "notificationentities"
                        reqMethod = New NotificationEntities(path)
                    Case "address"
                        reqMethodCS = New WJAPI.API.Address(path)
                    Case "aiattachment"
                        reqMethodCS = New WJAPI.API.AIAttachment(path)
                    Case "attachments"
                        ' Attachments use two implementations: GET goes to AttachmentsX, and every
                        ' other verb goes to the WJAPI.API class.
                        If context.Request.HttpMethod = "GET" Then
                            reqMethod = New AttachmentsX(path)
                        Else
                            reqMethodCS = New WJAPI.API.Attachments(path)
                        End If

                    Case "authenticate"
                        reqMethodCS = New WJAPI.API.Authenticate(path)
                    Case "broadcastitems"
                        reqMethodCS = New WJAPI.API.BroadcastItems(path)
                    Case "broadcastorders"
                        reqMethod = New BroadcastOrders(path)
                    Case "billingitems"
                        reqMethodCS = New WJAPI.API.BillingItems(path)
                    Case "billinggroups"
                        reqMethodCS = New WJAPI.API.BillingGroups(path)
                    Case "billingworksheets"
                        reqMethod = New BillingWorksheets(path)
                    Case "billingschedule"
                        reqMethod = New BillingSchedule(path)
                    Case "calendarresources"
                        reqMethodCS = New WJAPI.API.CalendarResources(path)
                    Case "calendartypes"
                        reqMethodCS = New WJAPI.API.CalendarTypes(path)
                    Case "meetings"
                        reqMethod = New Meetings(path)
                    Case "meetingattendance"
                        reqMethod = New MeetingAttendance(path)
                    Case "campaigns"
                        reqMethod = New Campaigns(path)
                    Case "clientpayments"
                        reqMethod = New ClientPayments(path)
                    Case "clients"
                        ' Only a path of exactly five segments, /api/beta1/clients/billing,
                        ' reaches ClientBilling; every other clients path goes to Clients.
                        If route.Length = 5 AndAlso route(4).ToString.ToLowerInvariant = "billing" Then
                            reqMethod = New ClientBilling(path)
                        Else
                            reqMethod = New Clients(path)
                        End If
                    Case "contacts"
                        reqMethod = New Contacts(path)

                    Case "companies"
                        reqMethod = New Companies(path)
                    Case "companytypes"
                        reqMethodCS = New WJAPI.API.CompanyTypes(path)
                    Case "conversations"
                        reqMethod = New Conversations(path)
                    Case "creditcardcharges"
                        reqMethod = New CreditCardCharges(path)
                    Case "creditcardtransactions"
                        reqMethod = New CreditCardTransactions(path)
                    Case "currencyrates"
                        reqMethodCS = New WJAPI.API.CurrencyRates(path)
                    Case "customfield"
                        reqMethodCS = New WJAPI.API.CustomField(path)
                    Case "departments"
                        reqMethodCS = New WJAPI.API.Departments(path)
                    Case "deliverables"
                        reqMethod = New Deliverables(path)
                    Case "deliverablereviews"
                        reqMethod = New DeliverableReviews(path)
                    Case "employees"
                        reqMethod = New Employees(path)
                    Case "estimates"
                        reqMethod = New Estimates(path)
                    Case "expensereportitems"
                        reqMethodCS = New WJAPI.API.ExpenseReportItems(path)
                    Case "expensereports"
                        reqMethod = New ExpenseReports(path)

                    Case "filestorage"
                        reqMethodCS = New WJAPI.API.FileStorage(path)
                    Case "financialbudgets"
                        reqMethod = New FinancialBudgets(path)
                    Case "glaccounts"
                        reqMethod = New GLAccount(path)
                    Case "glclasses"
                        reqMethodCS = New WJAPI.API.GLClasses(path)
                    Case "glcompanies"
                        reqMethodCS = New WJAPI.API.GLCompanies(path)
                    Case "groups"
                        reqMethodCS = New WJAPI.API.Groups(path)
                    Case "hooks"
                        reqMethodCS = New WJAPI.API.Hooks(path)
                    Case "insertionorders"
                        reqMethod = New InsertionOrders(path)
                    Case "invoices"
                        reqMethod = New Invoices(path)
                    Case "itemratesheets"
                        reqMethodCS = New WJAPI.API.ItemRateSheets(path)
                    Case "journalentries"
                        reqMethod = New JournalEntries(path)
                    Case "laborbudgets"
                        reqMethod = New LaborBudgets(path)
                    Case "leads"
                        reqMethod = New Leads(path)
                    Case "mediamarkets"
                        reqMethodCS = New WJAPI.API.MediaMarkets(path)
                    Case "mediaplans"
                        reqMethod = New MediaPlans(path)
                    Case "mediaplanvouchers"
                        reqMethod = New MediaPlanVouchers(path)
                    Case "mediaplanrelease"
                        reqMethod = New MediaPlanRelease(path)
                    Case "misccosts"
                        reqMethod = New MiscCosts(path)
                    Case "list"
                        reqMethodCS = New WJAPI.API.List(path)
                    Case "offices"
                        reqMethodCS = New WJAPI.API.Offices(path)
                    Case "opportunities"
                        reqMethod = New Opportunities(path)
                    Case "opportunityoutcome"
                        reqMethodCS = New WJAPI.API.OpportunityOutcome(path)
                    Case "opportunitystages"
                        reqMethodCS = New WJAPI.API.OpportunityStages(path)
                    Case "opportunitystatus"
                        reqMethodCS = New WJAPI.API.OpportunityStatus(path)

                    Case "paymentmethods"
                        reqMethodCS = New WJAPI.API.PaymentMethods(path)
                    Case "paymentterms"
                        reqMethodCS = New WJAPI.API.PaymentTerms(path)
                    Case "polling"
                        reqMethodCS = New WJAPI.API.Polling(path)
                    Case "printitems"
                        reqMethodCS = New WJAPI.API.PrintItems(path)
                    Case "projects"
                        ' Likewise, only /api/beta1/projects/settings reaches ProjectSettings.
                        If route.Length = 5 AndAlso route(4).ToString.ToLowerInvariant = "settings" Then
                            reqMethod = New ProjectSettings(path)
                        Else
                            reqMethod = New Projects(path)
                        End If
                    Case "quotereplies"
                        reqMethod = New QuoteReplies(path)
                    Case "projectbillingcodes"
                        reqMethodCS = New WJAPI.API.ProjectBillingCodes(path)
                    Case "projectrequests"
                        reqMethod = New ProjectRequests(path)
                    Case "projectspecsheets"
                        reqMethod = New ProjectSpecSheets(path)
                    Case "projectstaffrates"
                        reqMethod = New ProjectStaffRates(path)
                    Case "projectstatuscodes"
                        reqMethodCS = New WJAPI.API.ProjectStatusCodes(path)
                    Case "projectteams"
                        reqMethodCS = New WJAPI.API.ProjectTeams(path)
                    Case "projecttypes"
                        reqMethod = New ProjectTypes(path)
                    Case "publications"
                        reqMethod = New Publications(path)
                    Case "purchaseitem"
                        reqMethodCS = New WJAPI.API.PurchaseItem(path)
                    Case "purchaseorders"
                        reqMethod = New PurchaseOrders(path)
                    Case "receipts"
                        reqMethod = New Receipts(path)
                    Case "reportgroups"
                        reqMethodCS = New WJAPI.API.ReportGroups(path)
                    Case "reports"
                        reqMethodCS = New WJAPI.API.Reports(path)
                    Case "requestrejectreasons"
                        reqMethodCS = New WJAPI.API.RequestRejectReasons(path)
                    Case "requests"
                        reqMethod = New Requests(path)
                    Case "requestspecsheets"
                        reqMethod = New RequestSpecSheets(path)
                    Case "retainer"
                        reqMethod = New Retainer(path)
                    Case "self"
                        reqMethodCS = New WJAPI.API.Self(path)
                    Case "salestaxrates"
                        reqMethodCS = New WJAPI.API.SalesTaxRates(path)
                    Case "serviceratesheets"
                        reqMethodCS = New WJAPI.API.ServiceRateSheets(path)
                    Case "services"
                        reqMethodCS = New WJAPI.API.Services(path)
                    Case "sources"
                        reqMethodCS = New WJAPI.API.Sources(path)
                    Case "standardtext"
                        reqMethodCS = New WJAPI.API.StandardText(path)

                    Case "stations"
                        reqMethod = New Stations(path)
                    Case "tasks"
                        reqMethod = New Tasks(path)
                    Case "teams"
                        reqMethodCS = New WJAPI.API.Teams(path)
                    Case "time"
                        reqMethod = New Time(path)
                    Case "timesheets"
                        reqMethod = New Timesheets(path)
                    Case "titleratesheets"
                        reqMethodCS = New WJAPI.API.TitleRateSheets(path)
                    Case "titles"
                        reqMethodCS = New WJAPI.API.Titles(path)
                    Case "todos"
                        reqMethod = New Todos(path)
                    Case "users"
                        reqMethodCS = New WJAPI.API.Users(path)
                    Case "vouchers"
                        reqMethod = New Vouchers(path)
                    Case "vendorpayments"
                        reqMethod = New VendorPayments(path)
                    Case "vendors"
                        reqMethod = New Vendors(path)

                    Case "view"
                        reqMethodCS = New WJAPI.API.View(path)

                    Case "writeoffreasons"
                        reqMethodCS = New WJAPI.API.WriteOffReasons(path)


                    ' An unknown endpoint name answers with body code 405 and the matching status.
                    Case Else
                        context.Response.Write("{""code"":405,""description"":""method not allowed - unsupported route""}")
                        APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
                        Exit Sub
                End Select

                ' Each case that does not exit assigns exactly one of reqMethod or reqMethodCS,
                ' and a new handler starts with both Nothing, so reqMethodCS is set whenever
                ' reqMethod is Nothing.
                If reqMethod Is Nothing Then
                    reqMethodCS.guid = apiLogKey
                    reqMethodCS.userKey = userKey
                    reqMethodCS.companyKey = companyKey
                    reqMethodCS.context = context
                    reqMethodCS.request = context.Request
                    reqMethodCS.response = context.Response
                    reqMethodCS.apiAccessToken = apiAccessToken
                    reqMethodCS.userToken = userToken
                    ' Read again from REMOTE_ADDR, the same source as the ip field.
                    reqMethodCS.ip = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
                    reqMethodCS.isImport = isImport
                    reqMethodCS.processRequest()
                Else

                    reqMethod.guid = apiLogKey
                    reqMethod.userKey = userKey
                    reqMethod.companyKey = companyKey
                    reqMethod.context = context
                    reqMethod.request = context.Request
                    reqMethod.response = context.Response
                    reqMethod.apiAccessToken = apiAccessToken
                    reqMethod.userToken = userToken
                    reqMethod.ip = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
                    reqMethod.isImport = isImport

                    reqMethod.processRequest()
                End If

            End If

            APIBase.writeToFileLog(Now.ToString & " API END ------------------------------------------------------------------------------")
            APIBase.writeToFileLog("")
            APIBase.writeToFileLog("")

        Catch ex As Exception

            ' The body holds the exception message and the Encrypt output for the stack trace; it
            ' is logged as a response row and returned with status 500.
            Dim sErr As String = "{ ""Error Message"":"" " & ex.Message & """,""Stack Trace"":"" " & u.Encrypt(ex.StackTrace, True, False, False) & """}"


            Log(sErr, context.Request.HttpMethod, True)
            APIBase.setupResponse(context, APIBase.StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
            context.Response.Write(sErr)

        End Try
    End Sub

    ''' <summary>
    ''' Requests referred from the admin imports page are authenticated by the x-authentication
    ''' header alone: validateAll, with its route, company-lock and registration checks, is skipped
    ''' for them, and isImport is set. A missing header answers with body code 405.
    ''' </summary>
    Private Function validate(context As HttpContext, route As Array, apiAccessToken As String, Optional publicUserToken As String = "") As Boolean

        If Not context.Request.UrlReferrer Is Nothing Then
            If (context.Request.UrlReferrer.Query.IndexOf("?aid=admin.imports") >= 0) Then
                Dim auth As String
                auth = u.OverrideBlank(context.Request.Headers("x-authentication"))
                If auth.Length = 0 Then
                    context.Response.Write("{""code"":405,""description"":""method not allowed - unsupported route""}")
                    APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
                    Return False
                End If
                ' parseAuth is given the userKey and companyKey fields; a False result returns
                ' without writing a body here.
                If u.parseAuth(auth, userKey, companyKey, False, Nothing) = False Then
                    Return False
                End If
                Me.isImport = True
                'this is for export imports
                Return True
            End If

        End If

        Return validateAll(context, route, apiAccessToken, publicUserToken)

    End Function

    ''' <summary>
    ''' Picks one lookup by request kind to get a DataRow and requires it to hold exactly one row.
    ''' It then sets companyKey, and userKey where needed, from that row, and enforces the
    ''' user-token hash and API/MCP permission on the standard path. Finally it checks the URL
    ''' format, company lock and registration. Any failure writes a JSON body and returns False.
    ''' </summary>
    Private Function validateAll(context As HttpContext, route As Array, apiAccessToken As String, Optional publicUserToken As String = "") As Boolean

        Dim sPublicUserToken As String = ""

        Dim dr As DataRow = Nothing

        Dim linkKey As String = u.OverrideBlank(context.Request.QueryString("linkKey"), "")
        ' Computed the same way as in ProcessRequest, so both agree on which requests may omit the
        ' user token.
        Dim isSSENotificationsRoute As Boolean = (context.Request.HttpMethod.ToUpper() = "GET" AndAlso route.Length > 3 AndAlso route(3).ToString().ToLower() = "notifications")

        ' SSE requests and token-less authenticate calls look up only the access token through
        ' sptPreferenceGetAccessToken; the row supplies CompanyKey, and no user check happens
        ' here.
        If isSSENotificationsRoute Then
            'SSE notifications GET has no Authorization header in the browser; resolve the API access token directly from preferences. Cookie-based user auth is handled by notificationsSSE.ashx
            d.RemoveParameters(False)
            d.AddParameter("ApiAccessToken", apiAccessToken, 0, 0)
            dr = d.ExecuteDataRow("sptPreferenceGetAccessToken")
        ElseIf publicUserToken.Length = 0 And route(3).ToLower = "authenticate" Then

            'pass - public token can be added
            d.RemoveParameters(False)
            d.AddParameter("ApiAccessToken", apiAccessToken, 0, 0)
            dr = d.ExecuteDataRow("sptPreferenceGetAccessToken")

        ElseIf linkKey.Length > 0 And route(3).toLower = "reports" Then
            ' linkKey is URL-token decoded, read as UTF-8, passed to Decrypt and parsed as a Long;
            ' malformed input throws and ends in ProcessRequest's catch with a 500 response.
            Dim b() As Byte = HttpServerUtility.UrlTokenDecode(linkKey)
            Dim decodedString As String = u.Decrypt(System.Text.Encoding.UTF8.GetString(b), True, True)
            Dim urlKey As Long = Long.Parse(decodedString)

            d.RemoveParameters(False)
            d.AddParameter("@UrlKey", urlKey, 0, 0)
            ' The sptUrlGet row supplies the link owner's UserKey and the link's DateExpires.
            dr = d.ExecuteDataRow("sptUrlGet")

            userKey = dr("UserKey")

            Dim drUPref As DataRow
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            drUPref = d.ExecuteDataRow("sptUserPreferenceGet")

            ' The link holds only while the UserToken field equals the owner's current
            ' PublicUserToken preference, so changing that preference voids every earlier link.
            If userToken <> drUPref("PublicUserToken") Then
                context.Response.Write("{""description"":""link has expired""}")
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                Return False
            End If

            Dim drUser As DataRow
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            drUser = d.ExecuteDataRow("sptUserGet")

            ' The owner's Active value must equal 1 for the link to be served.
            If u.OverrideBlank(drUser("Active"), 0, "") <> 1 Then
                context.Response.Write("{""description"":""user is not active""}")
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                Return False
            End If

            ' A null DateExpires means the link never expires; otherwise it is compared with the
            ' current UTC time, so the stored value is treated as UTC.
            If Not IsDBNull(dr("DateExpires")) Then
                Dim expires As Date = dr("DateExpires")
                If expires < Now.ToUniversalTime Then
                    context.Response.Write("{""description"":""link has expired""}")
                    APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                    Return False
                End If
            End If
            userKey = dr("UserKey")


        ElseIf publicUserToken.Length = 0 Then
            ' Every remaining route needs a user token.
            context.Response.Write("{""description"":""user access token required""}")
            APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
            Return False
        Else
            'NOTE: If you change the first two lines below make sure you cover all variations of lower/upper case for each of the fields like PublicUserToken returned from the database.
            d.RemoveParameters(False)
            d.AddParameter("APIAccessToken", apiAccessToken, 0, 0)
            d.AddParameter("PublicUserToken", publicUserToken, 0, 0)
            ' sptUserApiGet matches the access token and public user token together; its row
            ' carries the PrivateUserToken, CompanyKey and EnableAPIMCPUse values used below.
            dr = d.ExecuteDataRow("sptUserApiGet")
            If Not IsNothing(dr) Then userKey = dr("UserKey")
        End If


        ' Zero rows and more than one row are both refused; several rows mean the token pair is
        ' ambiguous, and the reply asks for a new user token.
        If dr Is Nothing Then
            context.Response.Write("{""status"":401, ""description"":""access denied - invalid token""}")
            APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
            Return False
        ElseIf dr.Table.Rows.Count = 0 Then
            context.Response.Write("{""status"":401, ""description"":""access denied - invalid user access token""}")
            APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
            Return False
        ElseIf dr.Table.Rows.Count > 1 Then
            context.Response.Write("{""status"":500, ""description"":""token collision, please generate a new user token""}")
            APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
            Return False
        Else
            ' Only the final Else compares hashes and checks EnableAPIMCPUse; SSE, token-less
            ' authenticate and reports requests take CompanyKey from the row without those checks.
            If isSSENotificationsRoute Then
                companyKey = dr("CompanyKey")
            ElseIf publicUserToken.Length = 0 And (route(3).ToString.ToLower = "authenticate" Or route(3).ToString.ToLower = "reports") Then
                companyKey = dr("CompanyKey")
            ElseIf publicUserToken.Length > 0 And route(3).ToString.ToLower = "reports" Then
                companyKey = dr("CompanyKey")
            Else
                ' The stored PrivateUserToken and the supplied public token go through
                ' ComputeHash, and the result must equal the supplied token itself.
                sPublicUserToken = u.ComputeHash(dr("PrivateUserToken"), publicUserToken)
                If publicUserToken <> sPublicUserToken Then
                    context.Response.Write("{""status"":401, ""description"":""access denied - please verify your user access token""}")
                    APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                    Return False
                Else
                    userKey = dr("UserKey")
                    companyKey = dr("CompanyKey")

                    ' A blank EnableAPIMCPUse counts as "0", and only "1" enables access.
                    If u.OverrideBlank(dr("EnableAPIMCPUse"), "0") <> "1" Then
                        ' For MCP route: store a sentinel so the MCP handler returns
                        ' 403 (not 401) without triggering the OAuth WWW-Authenticate redirect loop.
                        If route.Length >= 4 AndAlso route(3).ToString().ToLower() = "mcp" Then
                            ' The request goes on to dispatch with this item set in
                            ' HttpContext.Items, where the MCP handler reads it.
                            System.Web.HttpContext.Current.Items("MCPAccessDenied") = True
                        Else
                            context.Response.Write("{""status"":403, ""description"":""access denied - API/MCP access is not enabled for this user""}")
                            APIBase.setupResponse(context, APIBase.StatusCodes.FORBIDDEN, 0, "application/json")
                            Return False
                        End If
                    End If
                End If
            End If

            If route.Length = 0 Then
                Return validationError(context, "{""status"":400,""description"":""bad request - check your url for the correct format""}")

            End If

            ' route(1) must be "api" in any letter case, and route(2) must equal CURRENT_VERSION;
            ' otherwise the answer is 400.
            If route(1).ToString.ToLower <> "api" Then
                Return validationError(context, "{""status"":400,""description"":""bad request - check your url for the correct format""}")
            End If

            If route(2) <> CURRENT_VERSION Then
                Return validationError(context, "{""status"":400,""description"":""bad request - check your url for the correct format""}")
            End If

            ' The company row is fetched with the companyKey set above; a missing row or Locked
            ' equal to 1 refuses access with 401.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            dr = d.ExecuteDataRow("sptCompanyGet")

            If dr Is Nothing Then
                context.Response.Write("{""status"":401, ""description"":""access denied - invalid token""}")
                APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                Return False
            End If

            If dr("Locked") = 1 Then
                context.Response.Write("{""status"":401, ""description"":""access denied - locked company""}")
                APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json")
                Return False
            End If

            ' RemoteObjectHandler checks registration for this company and user; its error text
            ' has double quotes changed to single quotes so it fits inside the JSON string.
            Dim rh As New RemoteObjectHandler(companyKey, userKey)

            If Not rh.ValidateRegistration() Then
                Return validationError(context, "{""status"":400,""description"":""" & rh.msRegistrationError.Replace("""", "'") & """}")
            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' Writes the given body and sets 400, returning False so callers can return its result
    ''' directly.
    ''' </summary>
    Private Function validationError(context As HttpContext, msg As String) As Boolean

        context.Response.Write(msg)
        APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
        Return False

    End Function

    ''' <summary>
    ''' Inserts one sptApiLogInsert row with the request's log key, keys, tokens, IP, path, verb and
    ''' message; the local d and u shadow the fields, so a Log call leaves the field d's parameter
    ''' list untouched.
    ''' </summary>
    Private Sub Log(msg As String, Optional verb As String = "", Optional isResponse As Boolean = False)
        Dim sPath As String
        Dim d As New DAL
        Dim u As New Utilities

        ' Before ProcessRequest sets path, the raw PATH_INFO with the virtual path stripped is
        ' logged instead.
        If path.Length = 0 Then
            sPath = System.Web.HttpContext.Current.Request.ServerVariables("PATH_INFO")
            sPath = u.StripAppVirtualPath(sPath)
        Else
            sPath = path
        End If
        d.RemoveParameters(False)
        d.AddParameter("ApiLogKey", apiLogKey, 0, 0)
        d.AddParameter("CompanyKey", companyKey, 0, 0)
        d.AddParameter("UserKey", userKey, 0, 0)
        d.AddParameter("ApiAccessToken", u.OverrideBlank(apiAccessToken), 0, 0)
        d.AddParameter("UserToken", u.OverrideBlank(userToken), 0, 0)
        d.AddParameter("IP", ip, 0, 0)
        d.AddParameter("Path", sPath, 0, 0)
        d.AddParameter("Verb", verb, 0, 0)
        ' A CRLF is appended to every logged message.
        d.AddParameter("Message", msg & vbCrLf, 0, 0)
        d.AddParameter("IsResponse", isResponse, 0, 0)
        d.ExecNonQuery("sptApiLogInsert")
    End Sub


End Class
End Namespace
