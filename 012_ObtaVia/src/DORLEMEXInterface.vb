' Connects a WebDAV server to its backend in one of two ways, fixed in the constructor: stored
' procedures through DAL when a connection string is configured, otherwise form posts through the
' nested HTTP class to a service page. authenticate must run first, because it sets the user and
' company keys, initializes Security, and in web mode gives the HTTP client its auth token. Every
' later logging, security and attachment call then branches on the mode. getProjectPath splits the
' request path into status, client, project and sub-path parts, and it writes statusFolder and the
' attachment and review flags onto the instance. isArchive and buildProjectPath read that state
' afterwards.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports ITHit.WebDAV.Server

Public Class DORLEMEXInterface

    ''' <summary>
    ''' Set by getProjectPath to the lower-cased active-folder name or "archive", and stays as it is
    ''' when no status folder is found. isArchive and buildProjectPath depend on it being set first.
    ''' </summary>
    Public statusFolder As String = ""

    ''' <summary>
    ''' Chosen once in the constructor. Every data method branches on it through isDBMode.
    ''' </summary>
    Private mode As ConnectionMode
    ''' <summary>
    ''' Created only in DB mode, so it is Nothing in web mode.
    ''' </summary>
    Private d As DAL
    Private ro As New RemoteObjectRequest
    ''' <summary>
    ''' Created in web mode by the constructor, or on demand by checkVersion. It is Nothing in DB
    ''' mode until checkVersion runs.
    ''' </summary>
    Private wj As HTTP
    Private u As New Utilities

    ''' <summary>
    ''' Project numbers decrypted from the ProjectUpdate header. It stays Nothing when the header is
    ''' absent or decrypts to an empty string.
    ''' </summary>
    Private projectUpdate() As String

    Private _companyKey As Long
    Private _userKey As Long
    ''' <summary>
    ''' Built with a reference to this instance. It receives keys and the parsed project path in
    ''' every successful branch of authenticate.
    ''' </summary>
    Private _sec As New Security(Me)
    ''' <summary>
    ''' These four flags are set to True by getProjectPath. Only the root flags are set back to
    ''' False there, so isAttachment and isReview stay True for the life of the instance once
    ''' raised.
    ''' </summary>
    Private _isAttachment As Boolean = False
    Private _isAttachmentRoot As Boolean = False
    Private _isReview As Boolean = False
    Private _isReviewRoot As Boolean = False

    Public actualContentLength As Long = 0
    Public logKey As Guid

    Private Enum ConnectionMode
        DB
        Web
    End Enum

    ''' <summary>
    ''' Level defaults to Warning. Passing Me lets the shared writer tie the message to this
    ''' instance.
    ''' </summary>
    Private Sub writeMessage(ByVal message As String, Optional ByVal level As ITHit.WebDAV.Logger.LogLevel = ITHit.WebDAV.Logger.LogLevel.Warning)
        ObtaVia.Common.writeMessage(message, Me, level)
    End Sub


    ''' <summary>
    ''' Exactly one of d and wj is created here, so code that uses the other must check isDBMode
    ''' first.
    ''' </summary>
    Public Sub New()

        If Common.connectionString.Length > 0 Then
            ' DB connection is configured in web.config
            mode = ConnectionMode.DB
            d = New DAL
        Else
            ' DB connection is not configured in web.config, must use HTTP
            mode = ConnectionMode.Web
            wj = New HTTP(Common.DORLEMEXUrl)
        End If
    End Sub

    Public ReadOnly Property isDBMode() As Boolean
        Get
            Return mode = ConnectionMode.DB
        End Get
    End Property

    ReadOnly Property companyKey() As Long
        Get
            Return _companyKey
        End Get
    End Property

    ReadOnly Property userKey() As Long
        Get
            Return _userKey
        End Get
    End Property

    ReadOnly Property sec() As Security
        Get
            Return _sec
        End Get
    End Property

    ReadOnly Property isAttachment() As Boolean
        Get
            Return _isAttachment
        End Get
    End Property

    ReadOnly Property isAttachmentRoot() As Boolean
        Get
            Return _isAttachmentRoot
        End Get
    End Property

    ReadOnly Property isReview() As Boolean
        Get
            Return _isReview
        End Get
    End Property

    ReadOnly Property isReviewRoot() As Boolean
        Get
            Return _isReviewRoot
        End Get
    End Property

    ReadOnly Property isArchive() As Boolean
        Get
            ' True only after getProjectPath has met an "archive" segment ahead of any
            ' active-folder segment.
            Return statusFolder = "archive"
        End Get
    End Property

    ''' <summary>
    ''' Tries a v2 signed ticket, then the older decrypted pipe-separated ticket, then digest
    ''' authentication. A refused v2 ticket, a missing ticket, or a decrypted ticket with fewer than
    ''' two fields all fall through to the digest check at the end. On success the keys are stored,
    ''' Security is initialized, web mode's client is given a token, and the ProjectUpdate header is
    ''' read.
    ''' </summary>
    Public Function authenticate(ByRef request As HttpRequest, ByRef response As HttpResponse) As Boolean

        ' The nesting makes the request header the first choice, then the query-string value "a",
        ' then the cookie.
        Dim t As String = u.OverrideBlank(request.Headers("DORLEMEXAuthentication"), u.OverrideBlank(request.QueryString("a"), u.OverrideBlank(request.Cookies("DORLEMEXAuthentication"))))

        If AuthTicket.IsV2(t) Then

            Dim parsedTicket As AuthTicket.Claims = Nothing
            ' The ticket is accepted only if its scope is one of the four listed.
            If AuthTicket.TryParseV2(t, "webdav,session,link,webdavserver", parsedTicket) Then

                _userKey = parsedTicket.UserKey
                _companyKey = parsedTicket.CompanyKey
                ' A server stamp needs both the webdavserver scope and delivery in the header. The
                ' same ticket passed by query string or cookie is not treated as server-stamped.
                Dim isServerStamp As Boolean = parsedTicket.Scope = "webdavserver" AndAlso u.OverrideBlank(request.Headers("DORLEMEXAuthentication")).Length > 0
                ' getProjectPath runs here for its result and also sets statusFolder and the
                ' attachment and review flags.
                _sec.init(_userKey, _companyKey, getProjectPath(), isServerStamp)
                If Not isDBMode Then
                    wj.init(_userKey, _companyKey)
                End If

                ' A non-empty Extra binds the ticket to one path. The request must match that
                ' path, and only read methods may be used with it.
                If parsedTicket.Extra.Length > 0 Then
                    If Not validatePathFromAuth(parsedTicket.Extra) Then
                        writeMessage("Not authenticated: validatePathFromAuth is false", ITHit.WebDAV.Logger.LogLevel.Warning)
                        Return False
                    End If
                    If Not pathTicketAllowsMethod(request, response) Then
                        Return False
                    End If
                End If

                getProjectUpdateHeader(request)

                Return True
            Else
                ' Execution continues to the digest check below rather than returning False here.
                writeMessage("v2 ticket refused (signature, expiry or scope)", ITHit.WebDAV.Logger.LogLevel.Warning)
            End If

        ElseIf t.Length > 0 Then
            ' Some validation if using spIQ cookie

            Dim arr() As String = u.Decrypt(t, True).Split("|")
            ' Four or five fields hold user at index 1, company at 2, stamp at 3, and an optional
            ' bound path at 4. Two or three fields, or six or more, take the shorter layout
            ' handled further down.
            Dim isServerStamp As Boolean = False
            If arr.Length = 4 OrElse arr.Length = 5 Then
                ' if called by xopen then there will be a timestamp
                If u.OverrideBlank(request.Headers("DORLEMEXAuthentication")).Length > 0 Then
                    ' Only the header-delivered ticket has its ticks stamp checked. Ticks are 100 ns
                    ' units; a stamp later than UTC now plus 15 minutes, or a server stamp earlier than
                    ' UTC now less 15 minutes, is refused. At 10:00 UTC stamps of 10:20 and 09:00 fail.
                    Dim compare As Long = u.OverrideBlank(arr(3), 0)
                    Dim now As Date = DateAndTime.Now
                    now = now.ToUniversalTime
                    now = now.AddMinutes(15)
                    Dim timeStamp As Long = now.Ticks
                    ' AndAlso binds tighter than OrElse. A future stamp fails on its own, while a
                    ' stale stamp fails only when IsServerStamp is true. Because now already has
                    ' 15 minutes added, adding -30 compares against UTC now less 15.
                    If compare > timeStamp OrElse AuthTicket.IsServerStamp(compare) AndAlso now.AddMinutes(-30).Ticks > compare Then
                        writeMessage("Not authenticated: ts > compare", ITHit.WebDAV.Logger.LogLevel.Warning)
                        response.StatusCode = 401
                        Return False
                    End If
                    isServerStamp = AuthTicket.IsServerStamp(compare)
                End If
                ' A timestamp that reads as a date is the ticket's expiry, in UTC.
                Dim expiry As Date
                ' This expiry check runs whatever the ticket's source. A stamp that does not parse
                ' as a date skips the check.
                If Date.TryParse(arr(3), expiry) AndAlso expiry < DateAndTime.Now.ToUniversalTime Then
                    writeMessage("Not authenticated: ticket expired", ITHit.WebDAV.Logger.LogLevel.Warning)
                    response.StatusCode = 401
                    Return False
                End If

                ' parse userKey and companyKey after validating possible timestamp
                _userKey = u.OverrideBlank(arr(1), 0)
                _companyKey = u.OverrideBlank(arr(2), 0)
                ' Runs after the keys are parsed because the check takes them. Per its log
                ' message, it refuses old-format tickets once their allowed period has ended.
                If Not AuthTicket.LegacyAllowed("v1-webdav", _userKey, _companyKey) Then
                    writeMessage("Not authenticated: old-format ticket after AuthTicketLegacyUntil", ITHit.WebDAV.Logger.LogLevel.Warning)
                    response.StatusCode = 401
                    Return False
                End If
                _sec.init(_userKey, _companyKey, getProjectPath(), isServerStamp)
                If Not isDBMode Then
                    wj.init(_userKey, _companyKey)
                End If

                ' In this branch the array has four or five fields, so a bound path exists only
                ' when there are exactly five.
                If arr.Length >= 5 Then
                    If Not validatePathFromAuth(u.OverrideBlank(arr(4))) Then
                        writeMessage("Not authenticated: validatePathFromAuth is false", ITHit.WebDAV.Logger.LogLevel.Warning)
                        Return False
                    End If
                    If Not pathTicketAllowsMethod(request, response) Then
                        Return False
                    End If
                End If

                getProjectUpdateHeader(request)

                Return True

            ElseIf arr.Length >= 2 Then

                ' In the shorter layout a stamp is required only for a header-delivered ticket. A
                ' two-field ticket from a cookie or query string passes with no time check.
                If u.OverrideBlank(request.Headers("DORLEMEXAuthentication")).Length > 0 Then
                    If arr.Length < 3 Then
                        writeMessage("Not authenticated: arr.Length < 3", ITHit.WebDAV.Logger.LogLevel.Warning)
                        response.StatusCode = 401
                        Return False
                    End If
                    ' The stamp sits at index 2 here and the user and company keys at 0 and 1. The
                    ' same 15-minute window applies as in the longer layout.
                    Dim compare As Long = u.OverrideBlank(arr(2), 0)
                    Dim now As Date = DateAndTime.Now
                    now = now.ToUniversalTime
                    now = now.AddMinutes(15)
                    Dim timeStamp As Long = now.Ticks
                    If compare > timeStamp OrElse AuthTicket.IsServerStamp(compare) AndAlso now.AddMinutes(-30).Ticks > compare Then
                        writeMessage("Not authenticated: ts > compare", ITHit.WebDAV.Logger.LogLevel.Warning)
                        response.StatusCode = 401
                        Return False
                    End If
                    isServerStamp = AuthTicket.IsServerStamp(compare)
                End If

                ' parse userKey and companyKey after validating possible timestamp
                _userKey = u.OverrideBlank(arr(0), 0)
                _companyKey = u.OverrideBlank(arr(1), 0)
                If Not AuthTicket.LegacyAllowed("v1-webdav", _userKey, _companyKey) Then
                    writeMessage("Not authenticated: old-format ticket after AuthTicketLegacyUntil", ITHit.WebDAV.Logger.LogLevel.Warning)
                    response.StatusCode = 401
                    Return False
                End If
                _sec.init(_userKey, _companyKey, getProjectPath(), isServerStamp)
                If Not isDBMode Then
                    wj.init(_userKey, _companyKey)
                End If

                ' Four or more fields put the bound path at index 3.
                If arr.Length >= 4 Then
                    If Not validatePathFromAuth(u.OverrideBlank(arr(3))) Then
                        writeMessage("Not authenticated: validatePathFromAuth is false", ITHit.WebDAV.Logger.LogLevel.Warning)
                        Return False
                    End If
                    If Not pathTicketAllowsMethod(request, response) Then
                        Return False
                    End If
                End If

                getProjectUpdateHeader(request)

                Return True
            End If

        End If

        ' Assigned to DORLEMEX before authenticated is read, so the digest check has this instance
        ' available.
        Dim digest As New DigestAuthentication(request, response, HttpContext.Current.Application)
        digest.DORLEMEX = Me
        Dim authenticated As Boolean = digest.authenticated
        If authenticated Then
            _companyKey = digest.companyKey
            _userKey = digest.userKey
            ' Digest logins are never treated as server-stamped.
            _sec.init(_userKey, _companyKey, getProjectPath(), False)
            If Not isDBMode Then
                wj.init(_userKey, _companyKey)
            End If

            getProjectUpdateHeader(request)
        Else
            writeMessage("Not authenticated: Digest authentication failed", ITHit.WebDAV.Logger.LogLevel.Warning)
        End If
        Return authenticated
    End Function

    ''' <summary>
    ''' Allows GET, HEAD and PROPFIND, whatever their letter case. Any other method gets status 403
    ''' and a logged warning.
    ''' </summary>
    Private Function pathTicketAllowsMethod(ByRef request As HttpRequest, ByRef response As HttpResponse) As Boolean
        Dim method As String = request.HttpMethod.ToUpper()
        If method = "GET" OrElse method = "HEAD" OrElse method = "PROPFIND" Then
            Return True
        Else
            response.StatusCode = 403
            writeMessage("Not authenticated: " & request.HttpMethod & " on a path-bound ticket", ITHit.WebDAV.Logger.LogLevel.Warning)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True when the ticket binds no path. Otherwise each request segment except "~" must
    ''' equal the ticket segment at the same position, ignoring case. A "+" in the request may also
    ''' stand for a space. Both lists must run out together. With ticket "active/c1/P1", the request
    ''' "~/active/C1/P1" passes, "~/active/c1/P1/x" fails because it has an extra segment, and
    ''' "~/active/c1" fails because a ticket segment is left over. Failures here leave the response
    ''' status untouched.
    ''' </summary>
    Private Function validatePathFromAuth(ByVal pathFromAuth As String) As Boolean
        If pathFromAuth.Length = 0 Then
            Return True
        End If

        Dim reqPath As String = getRelativePath()
        writeMessage("validatePathFromAuth: pathFromAuth= " & pathFromAuth, ITHit.WebDAV.Logger.LogLevel.Warning)
        writeMessage("validatePathFromAuth: reqPath= " & reqPath, ITHit.WebDAV.Logger.LogLevel.Warning)
        reqPath = Common.removeSubFolderPath(Me, reqPath, "/")

        ' Empty segments, such as one from a trailing slash, count as segments and must match too.
        Dim reqPathArray() As String = reqPath.Split("/")
        Dim validPathArray() As String = pathFromAuth.Split("/")

        Dim reqIndex As Integer = 0
        For index As Integer = 0 To reqPathArray.Length - 1
            Dim item As String = u.OverrideBlank(reqPathArray(index))
            If item = "~" Then
                Continue For
            End If
            If reqIndex >= validPathArray.Length Then
                Return False
            End If
            If item.ToLower <> u.OverrideBlank(validPathArray(reqIndex)).ToLower AndAlso item.Replace("+", " ").ToLower <> u.OverrideBlank(validPathArray(reqIndex)).ToLower Then
                Return False
            End If
            reqIndex += 1
        Next

        If reqIndex < validPathArray.Length Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The decrypted value is split on "|" into project numbers. An empty decryption leaves any
    ''' earlier list in place.
    ''' </summary>
    Private Sub getProjectUpdateHeader(ByRef request As HttpRequest)
        Dim val As String = u.OverrideBlank(request.Headers("ProjectUpdate"))
        If val.Length > 0 Then
            ' custom header used for secure delta updates
            Dim dec As String = u.Decrypt(val, True)
            If dec.Length > 0 Then
                projectUpdate = dec.Split("|")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches ignoring case. With the header decrypting to "P100|p200", "P200" returns True. It
    ''' returns False when no ProjectUpdate header was stored.
    ''' </summary>
    Public Function projectUpdateValid(ByVal projectNumber As String) As Boolean
        If Not projectUpdate Is Nothing AndAlso projectUpdate.Length > 0 Then
            For Each p As String In projectUpdate
                If projectNumber.ToLower = p.ToLower Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs a lookup in DB mode only. Web mode, or a user ID with no row, gives an empty ASObject.
    ''' </summary>
    Public Function getUserRow(ByVal userID As String) As ASObject
        If isDBMode Then
            d.RemoveParameters()
            d.AddParameter("@UserID", userID)
            Dim dr As DataRow = d.ExecuteDataRow("sptUserGetByID")
            If Not dr Is Nothing Then
                Return ro.buildASObjectFromDataRow(dr)
            End If
        End If
        Return New ASObject
    End Function

    ''' <summary>
    ''' Sends encodeParams True, so the digest header is percent-escaped before being put into the
    ''' form body. Any exception, including one from a missing client, is logged and gives Nothing.
    ''' </summary>
    Public Function verifyDigest(ByVal authorizationHeader As String, ByVal httpMethod As String) As ASObject
        Try
            wj.clearParams()
            wj.addParam("digestAuthorizationHeader", authorizationHeader)
            wj.addParam("requestHTTPMethod", httpMethod)
            Return wj.exec("verifyDigest", True)
        Catch ex As Exception
            writeMessage("verifyDigest failed: " & ex.Message, ITHit.WebDAV.Logger.LogLevel.Error_)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the new log entry's key: the output parameter in DB mode, or "logKey" from the reply
    ''' in web mode. Errors are swallowed, and an empty web reply or any exception makes the
    ''' function return the default Guid.
    ''' </summary>
    Public Function logRequest(ByVal method As String, ByVal url As String) As Guid
        Try
            If isDBMode Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", _companyKey)
                d.AddParameter("@UserKey", _userKey)
                d.AddParameter("@Method", method)
                d.AddParameter("@URL", url)

                ' The key is produced by the procedure and read back through the output parameter
                ' after execution.
                d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
                d.ExecNonQuery("sptWebDavLogInsert")

                Return u.cGUID(u.OverrideBlank(d.GetParameterValue("@WebDavLogKey")))
            Else
                wj.clearParams()
                wj.addParam("method", method)
                wj.addParam("url", url)
                Dim resp As ASObject = wj.exec("logRequest", False)
                If Not resp Is Nothing Then
                    Return u.cGUID(u.OverrideBlank(resp.Item("logKey")))
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Records the response code against the key from logRequest. Failures in either mode are
    ''' ignored so logging cannot break the request.
    ''' </summary>
    Public Sub logResponse(ByVal logKey As Guid, ByVal responseCode As Integer)
        Try
            If isDBMode Then
                d.RemoveParameters()
                d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, logKey)
                d.AddParameter("@ResponseCode", responseCode)
                d.ExecNonQuery("sptWebDavLogUpdateResponse")
            Else
                wj.clearParams()
                wj.addParam("logKey", logKey.ToString)
                wj.addParam("responseCode", responseCode)
                wj.exec("logResponse", False)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Attaches the authenticated user to an existing log entry. In web mode only the key is
    ''' posted, and the identity travels in the auth token set by wj.init.
    ''' </summary>
    Public Sub logUser(ByVal logKey As Guid)
        Try
            If isDBMode Then
                d.RemoveParameters()
                d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, logKey)
                d.AddParameter("@CompanyKey", _companyKey)
                d.AddParameter("@UserKey", _userKey)
                d.ExecNonQuery("sptWebDavLogUpdateUser")
            Else
                wj.clearParams()
                wj.addParam("logKey", logKey.ToString)
                wj.exec("logUser", False)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' nullPath separates a Nothing path from an empty one. DB mode passes DBNull for Nothing, and
    ''' web mode sends the flag next to the path. Web failures and missing data give an empty array,
    ''' but DB-mode exceptions are not caught here.
    ''' </summary>
    Public Function getSecurity(ByVal projectNumber As String, Optional ByVal path As String = Nothing) As Array
        Dim nullPath As Boolean = path Is Nothing

        If isDBMode Then
            d.RemoveParameters()
            d.AddParameter("@UserKey", _userKey)
            d.AddParameter("@ProjectNumber", projectNumber)
            d.AddParameter("@Path", IIf(nullPath, DBNull.Value, path))
            Return ro.getArrayFromDataTable(d.ExecuteDataTable("sptWebDavSecurityGet"))
        Else
            wj.clearParams()
            wj.addParam("userKey", _userKey)
            wj.addParam("projectNumber", projectNumber)
            wj.addParam("path", path)
            wj.addParam("nullPath", nullPath)
            Try
                writeMessage("Getting security from DORLEMEX. userKey: " & _userKey.ToString &
                             ". projectNumber: " & projectNumber &
                             ". path: " & path &
                             ". nullPath: " & nullPath.ToString, ITHit.WebDAV.Logger.LogLevel.Warning)
                Dim resp As ASObject = wj.exec("getSecurity")
                If Not resp Is Nothing AndAlso Not resp.Item("data") Is Nothing Then
                    writeMessage("resp('data') is not null", ITHit.WebDAV.Logger.LogLevel.Warning)
                    ' The rows are taken from the "table" member nested in the reply's "data"
                    ' object.
                    If Not resp.Item("data")("table") Is Nothing Then
                        writeMessage("resp('data')('table') is not null", ITHit.WebDAV.Logger.LogLevel.Warning)
                        Return resp.Item("data")("table")
                    End If
                End If
            Catch ex As Exception
                writeMessage("Error getting security from DORLEMEX: " & ex.Message, ITHit.WebDAV.Logger.LogLevel.Warning)
            End Try
            Return New ArrayList().ToArray
        End If
    End Function

    ''' <summary>
    ''' isCopy tells the backend to copy the security rules from originalPath to newPath instead of
    ''' moving them. Web mode sends no company key because the posted token carries it.
    ''' </summary>
    Public Sub updateSecurityPath(ByVal projectNumber As String, ByVal originalPath As String, ByVal newPath As String, ByVal isCopy As Boolean)
        writeMessage("updateSecurityPath. projectNumber = " & projectNumber & ". originalPath = " & originalPath & ". newPath = " & newPath & ". isCopy = " & isCopy.ToString, ITHit.WebDAV.Logger.LogLevel.Warning)
        If isDBMode Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectNumber", projectNumber)
            d.AddParameter("@OriginalPath", originalPath)
            d.AddParameter("@NewPath", newPath)
            d.AddParameter("@IsCopy", u.DBBoolValue(isCopy))
            d.ExecNonQuery("sptWebDavSecurityUpdatePath")
        Else
            wj.clearParams()
            wj.addParam("projectNumber", projectNumber)
            wj.addParam("originalPath", originalPath)
            wj.addParam("newPath", newPath)
            wj.addParam("isCopy", isCopy)
            wj.exec("updateSecurityPath", False)
        End If
        writeMessage("updateSecurityPath complete", ITHit.WebDAV.Logger.LogLevel.Warning)
    End Sub

    ''' <summary>
    ''' Removes the security rules stored for the path. The company in DB mode comes from the
    ''' authenticated keys.
    ''' </summary>
    Public Sub deleteSecurityPath(ByVal projectNumber As String, ByVal path As String)
        If isDBMode Then
            writeMessage("deleteSecurityPath: companyKey = " & companyKey.ToString & ", projectNumber = " & projectNumber & ", path = " & path, ITHit.WebDAV.Logger.LogLevel.Warning)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectNumber", projectNumber)
            d.AddParameter("@Path", path)
            d.ExecNonQuery("sptWebDavSecurityDeletePath")
        Else
            wj.clearParams()
            wj.addParam("projectNumber", projectNumber)
            wj.addParam("path", path)
            wj.exec("deleteSecurityPath", False)
        End If
    End Sub

    ''' <summary>
    ''' Comments is always stored as NULL. In web mode the company is taken from the posted token,
    ''' not from a parameter.
    ''' </summary>
    Public Sub addAttachment(ByVal entity As String, ByVal entityKey As Long, ByVal path As String, ByVal fileName As String, ByVal size As Long)
        If isDBMode Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@AssociatedEntity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@AddedBy", userKey)
            d.AddParameter("@FileName", fileName)
            d.AddParameter("@Comments", DBNull.Value)
            d.AddParameter("@Path", path)
            d.AddParameter("@Size", size)
            d.ExecNonQuery("sptAttachmentInsertWebDav")
        Else
            wj.clearParams()
            wj.addParam("entity", entity)
            wj.addParam("entityKey", entityKey)
            wj.addParam("addedBy", userKey)
            wj.addParam("fileName", fileName)
            wj.addParam("path", path)
            wj.addParam("size", size)
            wj.exec("addAttachment", False)
        End If
    End Sub

    ''' <summary>
    ''' Compares this server's version with the one the backend requires and starts Update on any
    ''' difference, whether newer or older. A failed update is only logged.
    ''' </summary>
    Public Sub checkVersion()
        If Common.skipVersionCheck Then
            Exit Sub
        End If

        ' Logger level and file are set before the first message so the messages below reach the
        ' configured log.
        ITHit.WebDAV.Logger.FileLogger.Level = IIf(Common.isDebug, ITHit.WebDAV.Logger.LogLevel.All, ITHit.WebDAV.Logger.LogLevel.Error_)
        ITHit.WebDAV.Logger.FileLogger.LogFile = Common.logFilePath

        writeMessage("Checking required version. Current version: " & Common.serverVersion, ITHit.WebDAV.Logger.LogLevel.Warning)
        ' DB mode has no client yet, so one is made here. It is never given a token, so the post
        ' carries an empty auth value unless authenticate ran earlier.
        If wj Is Nothing Then
            wj = New HTTP(Common.DORLEMEXUrl)
        End If

        wj.clearParams()
        Dim resp As ASObject = wj.exec("checkVersion", False)
        If Not resp Is Nothing Then
            Dim requiredVersion As String = u.OverrideBlank(resp.Item("requiredVersion"))
            If requiredVersion.Length > 0 Then
                writeMessage("Required version:" & requiredVersion, ITHit.WebDAV.Logger.LogLevel.Warning)
                If requiredVersion <> Common.serverVersion Then
                    writeMessage("About to check for update from server", ITHit.WebDAV.Logger.LogLevel.Warning)
                    Dim UA As New Update
                    If Not UA.getUpdate Then
                        writeMessage("An error occurred during the update", ITHit.WebDAV.Logger.LogLevel.Warning)
                    End If
                End If
            End If
        Else
            writeMessage("Error checking required version.", ITHit.WebDAV.Logger.LogLevel.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Uses the ASP.NET app-relative form, such as "~/active/c1/P1/doc.pdf". The other path methods
    ''' parse this form.
    ''' </summary>
    Public Function getRelativePath() As String
        Return HttpContext.Current.Request.AppRelativeCurrentExecutionFilePath
    End Function

    ''' <summary>
    ''' Scans segments up to and including the first active or archive segment and leaves index one
    ''' past it. If no such segment exists, index ends at the array length and no project fields are
    ''' filled. With client folders in use, "~/active/c1/P1/docs/a.pdf" gives clientID "c1",
    ''' projectFolderName "P1" and path "docs/a.pdf". Without client folders, "~/active/P1/docs"
    ''' gives "P1" and "docs".
    ''' </summary>
    Public Function getProjectPath(Optional ByVal path As String = "") As ProjectPath
        Dim fo As New FolderOptions
        Dim pp As New ProjectPath

        If path = "" Then
            path = getRelativePath()
        End If

        path = Common.removeSubFolderPath(Me, path, "/")
        Dim parray() As String = path.Split("/")
        If parray.Length > 0 Then
            Dim index As Integer = 0
            Dim statusFolderFound As Boolean = False
            While Not statusFolderFound And index < parray.Length
                If parray(index).ToLower = Common.ACTIVE_FOLDER Or parray(index).ToLower = "archive" Then
                    statusFolder = parray(index).ToLower
                    statusFolderFound = True
                End If

                'If we find either of these set isAttachment = true and it will 
                'prevent us from attempting to populate projectnumber, projectname, etc
                'as those do not exist if isAttachment is True
                If Not statusFolderFound Then
                    ' A non-empty segment after "attachments" means the request is inside an
                    ' attachment, not at its root. "~/attachments/12/f" clears the root flag,
                    ' while "~/attachments/" keeps it.
                    If _isAttachment And _isAttachmentRoot Then
                        Try
                            If parray(index).Length > 0 Then
                                _isAttachmentRoot = False
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    If _isReview And _isReviewRoot Then
                        Try
                            If parray(index).Length > 0 Then
                                _isReviewRoot = False
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    If parray(index).ToLower = "attachments" Then
                        _isAttachment = True
                        _isAttachmentRoot = True
                    End If

                    ' A "reviews" segment counts only if no "attachments" segment came earlier.
                    If Not (_isAttachment) Then
                        If parray(index).ToLower = "reviews" Then
                            _isReview = True
                            _isReviewRoot = True
                        End If
                    End If

                End If
                index += 1
            End While

            If Not (_isAttachment) And Not (_isReview) Then
                If fo.clientFolder <> FolderOptions.ClientOption.NOT_USED Then
                    ' At least two segments after the status folder are needed for the client and
                    ' the project folder. A third or later segment becomes the slash-joined
                    ' sub-path.
                    If parray.Length >= index + 2 Then
                        pp.clientID = parray(index)
                        pp.projectFolderName = parray(index + 1)
                        pp.projectNumber = fo.getProjectNumber(pp.projectFolderName)
                        If parray.Length >= index + 3 Then
                            Dim p As String = ""
                            For i As Integer = index + 2 To parray.Length - 1
                                If p.Length > 0 Then
                                    p = p & "/"
                                End If
                                p = p & parray(i)
                            Next
                            pp.path = p
                        End If
                    End If
                ElseIf parray.Length > index + 1 Then
                    pp.projectFolderName = parray(index)
                    pp.projectNumber = fo.getProjectNumber(pp.projectFolderName)
                    If parray.Length >= index + 2 Then
                        Dim p As String = ""
                        For i As Integer = index + 1 To parray.Length - 1
                            If p.Length > 0 Then
                                p = p & "/"
                            End If
                            p = p & parray(i)
                        Next
                        pp.path = p
                    End If

                ElseIf parray.Length > index Then
                    pp.projectFolderName = parray(index)
                    pp.projectNumber = fo.getProjectNumber(pp.projectFolderName)
                End If
            End If
        End If
        Return pp
    End Function

    ''' <summary>
    ''' Joins the DAV root, statusFolder, client and project folder with backslashes, and converts
    ''' any slashes in path. With root "D:\dav\", "active", "c1", "P1" and "docs/a.pdf" the result
    ''' is "D:\dav\active\c1\P1\docs\a.pdf". An empty clientID leaves two backslashes next to each
    ''' other.
    ''' </summary>
    Public Function buildProjectPath(ByVal pp As ProjectPath, Optional ByVal path As String = "") As String
        Return u.EndsWith(Common.DAVFilePath(Me), "\") & Me.statusFolder & "\" & pp.clientID & "\" & pp.projectFolderName & IIf(path.Length > 0, "\" & path.Replace("/", "\"), "")
    End Function

    ''' <summary>
    ''' Returns the segment right after the first "attachments" segment, ignoring case, or "" if
    ''' that segment is last or absent. "~/attachments/12/f.pdf" gives "12". Unlike getProjectPath,
    ''' it does not remove the sub-folder part of the path first.
    ''' </summary>
    Public Function getAttachmentPath(Optional ByVal path As String = "") As String
        If path = "" Then
            path = getRelativePath()
        End If
        Dim parray() As String = path.Split("/")
        If parray.Length > 0 Then
            For x As Integer = 0 To parray.Length - 1
                If parray(x).ToLower = "attachments" Then
                    Dim atp As String = ""
                    If x + 1 < parray.Length Then
                        atp = parray(x + 1)
                    End If
                    Return atp
                End If
            Next
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Posts each backend call as a form to services/WebDAV.aspx under the configured URL and
    ''' deserializes the reply into an ASObject. The parameter collections live on the instance, so
    ''' callers clear them before each call.
    ''' </summary>
    Private Class HTTP
        Private u As New Utilities
        Private ser As New WJsonSerializer
        Private Const PAGE As String = "services/WebDAV.aspx"
        Private url As String = ""
        Private qs As New ASObject
        Private parms As New ASObject
        ''' <summary>
        ''' Empty until init runs. It is sent as the "a" form field on every post.
        ''' </summary>
        Private auth As String = ""

        Public Sub New(ByVal url As String)
            Me.url = u.EndsWith(url, "/") & PAGE
        End Sub

        Public Sub init(ByVal userKey As Long, ByVal companyKey As Long)
            auth = u.getEncryptedAuthToken(userKey, companyKey, 5)
        End Sub

        ''' <summary>
        ''' Replaces both collections so values from the previous call are not sent again.
        ''' </summary>
        Public Sub clearParams()
            qs = Nothing
            qs = New ASObject
            parms = Nothing
            parms = New ASObject
        End Sub
        ''' <summary>
        ''' Values are added to the URL exactly as given, with no escaping.
        ''' </summary>
        Public Sub addQSParam(ByVal paramName As String, ByVal value As Object)
            qs(paramName) = u.OverrideBlank(value)
        End Sub
        Public Sub addParam(ByVal paramName As String, ByVal value As Object)
            parms(paramName) = u.OverrideBlank(value)
        End Sub

        Public Function exec(ByVal methodName As String, Optional ByVal encodeParams As Boolean = False) As ASObject
            Return DeserializeObject(postReturnString(methodName, encodeParams))
        End Function

        ''' <summary>
        ''' The query-string entries are joined with "?" and then "&amp;". The form body carries the
        ''' method name in "m", the serialized parameters in "params", and the token in "a".
        ''' </summary>
        Public Function postReturnString(ByVal methodName As String, Optional ByVal encodeParams As Boolean = False) As String
            Dim url As String = Me.url
            Dim qsFirst As Boolean = False
            For Each de As DictionaryEntry In qs
                If qsFirst Then
                    url = url & "&"
                Else
                    url = url & "?"
                End If
                url = url & de.Key & "=" & de.Value
                qsFirst = True
            Next

            Dim params As String = SerializeASObject(parms)
            ' EscapeDataString percent-encodes "&", "=" and "+", so a serialized value containing
            ' them cannot split or corrupt the form fields. Without encodeParams the serialized
            ' text goes into the body raw.
            If encodeParams Then
                params = System.Uri.EscapeDataString(params)
            End If

            Dim postData As String = "m=" & methodName & "&params=" & params & "&a=" & auth

            Return u.httpPostXML(url, postData, 180000, "POST", "application/x-www-form-urlencoded; charset=UTF-8")
        End Function

        Public Function SerializeASObject(ByVal value As ASObject) As String
            Return ser.SerializeASObject(value)
        End Function

        Public Function DeserializeObject(ByVal val As String) As ASObject
            Return ser.DeserializeObject(val)
        End Function

        Public Function DeserializeArray(ByVal val As String) As Array
            Return ser.DeserializeArray(val)
        End Function
    End Class

End Class
