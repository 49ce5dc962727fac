' Serves as the base ASP.NET page for a request/response service where the client names an
' operation in the "m" value and gets back one serialized envelope. POST requests go through
' initRequest, which always builds a fresh oResponse with a nested data object, reads the
' parameters and, unless told not to, checks the "a" ticket before Page_Load dispatches to login,
' time-zone, list, user-check or the overridable handlePost. Page_Load then lifts ErrorCode and
' ErrorMessage from data to the top of the envelope and sendResponse writes it with the server
' duration. GET requests go to handleGet instead. The remaining members help derived pages record
' errors, add tables, serialize values and read an encrypted "QS" query value.
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports System.Web.UI.Page
Imports GALTEVIO.Framework
Imports GALTEVIO.PaymentGateway
Imports GALTEVIO.INEBank
Imports GALTEVIO.Framework.Converters
Imports System.Web

Imports System.Net.Mail


Namespace WJAPP
''' <summary>
''' Derived pages supply handlePost, handleGet, login and loginGuest by overriding them; everything
''' else here is shared plumbing.
''' </summary>
Public Class AppPage
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Filled from Request("m") in Page_Load and used only to choose the branch; oRequest keeps its
    ''' own copy.
    ''' </summary>
    Protected methodName As String = ""
    ''' <summary>
    ''' userKey and companyKey start at 0, are cleared and refilled by parseAuth, then overwritten
    ''' by the RemoteObjectHandler in initRequest. A userKey of 0 means no user: isUserActive then
    ''' answers True and the loadList branch skips the session load.
    ''' </summary>
    Protected userKey As Long
    Protected companyKey As Long
    ''' <summary>
    ''' The envelope that is serialized and written; initResponse replaces it on each initRequest,
    ''' so anything stored in it earlier is lost.
    ''' </summary>
    Protected oResponse As ASObject
    ''' <summary>
    ''' Created with the page instance and filled by initRequest with TranID, methodName, parameters
    ''' and, after a good ticket, authentication; RemoteObjectHandler and ListManager receive this
    ''' whole object.
    ''' </summary>
    Protected oRequest As New ASObject
    ''' <summary>
    ''' Normally the same object as oResponse("data"), so entries added here appear in the reply.
    ''' login swaps in the Login result and stores it back into oResponse.
    ''' </summary>
    Protected data As ASObject
    Protected parms As ASObject
    ''' <summary>
    ''' Taken when the page instance is built, so serverDuration covers the whole page life, not
    ''' only the operation.
    ''' </summary>
    Protected startTime As Date = Now
    Protected endTime As Date
    Protected Params As New System.Collections.Specialized.NameValueCollection
    ''' <summary>
    ''' Only a positive key makes setEndTime call sptDBLogUpdateComplete.
    ''' </summary>
    Protected logKey As Long = 0
    Protected d As New GALTEVIO.Framework.DAL
    Protected ser As New GALTEVIO.Framework.Converters.WJsonSerializer
    Public Shared ReadOnly AppBuild As String = "1780938469"
    Protected msFlashVars As String
    Protected msAppVersion As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    Protected mbDebugMode As Boolean = True
    Protected mbShowPWReminder As Integer = 0
    ''' <summary>
    ''' mhQS is built lazily by BuildQS on the first QS call; mbUseQS records whether an encrypted
    ''' "QS" value decoded into at least one character.
    ''' </summary>
    Private mhQS As Hashtable
    Private mbUseQS As Boolean
    ''' <summary>
    ''' When True, QS falls back to the plain query string if no decoded "QS" value exists; when
    ''' False, it reads only the decoded table.
    ''' </summary>
    Protected DualModeQS As Boolean = True
    Protected f As New Functions
    Protected s As New DBSession
    Protected u As New Utilities


    ''' <summary>
    ''' Only POST goes through the envelope path. login, loginCustom, loginGuest and loadTimeZones
    ''' call initRequest(False) because the caller has no ticket yet; every other method name must
    ''' pass ticket checks.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Request.HttpMethod.ToUpper = "POST" Then
            ' The HttpRequest indexer looks in the query string, form, cookies and server
            ' variables, so "m" may arrive by any of them.
            methodName = u.OverrideBlank(Request("m"))
            Select Case methodName
                Case "login"
                    If initRequest(False) Then
                        login()
                    End If
                Case "loginCustom"
                    If initRequest(False) Then
                        login()
                        Dim errorReturnPage As String = u.OverrideBlank(Request.Form("ErrorReturnPage"))
                        If Len(errorReturnPage) > 0 Then
                            If Left(errorReturnPage, 7).ToLower <> "http://" And Left(errorReturnPage, 8).ToLower <> "https://" Then
                                errorReturnPage = "http://" & errorReturnPage
                            End If
                            ' The error return page is a page of this site or of the site that posted the form; another host is not redirected to.
                            errorReturnPage = u.ReturnPageOfSite(errorReturnPage, Request)
                        End If
                        If data("ErrorCode") > 0 Then
                            If errorReturnPage.Length > 0 Then
                                Response.Redirect(errorReturnPage & "?Error=" & data("ErrorCode"))
                            End If
                        Else
                            ' A V2 ticket goes to default.aspx unchanged. Any other ticket is run
                            ' through u.Decrypt, suffixed with "|" and the UTC time twenty minutes
                            ' ahead, then run through u.Encrypt before it goes into the link.
                            ' Response.Redirect ends the response, so the envelope below is not
                            ' written on these paths.
                            If AuthTicket.IsV2(CStr(data("Authentication"))) Then
                                Response.Redirect("default.aspx?a=" & data("Authentication"))
                            Else
                                Response.Redirect("default.aspx?a=" & u.Encrypt(u.Decrypt(CStr(data("Authentication")), True) & "|" & Now.ToUniversalTime.AddMinutes(20), True))
                            End If
                        End If
                    End If
                Case "loginGuest"
                    If initRequest(False) Then
                        loginGuest()
                    End If
                Case "loadTimeZones"
                    If initRequest(False) Then
                        loadTimezones()
                    End If
                Case "loadList"
                    ' Loads the user into the session object before the lists when the ticket
                    ' names a user.
                    If initRequest(True) Then
                        If userKey > 0 Then
                            s.Load("user", userKey)
                        End If
                        loadList()
                    End If
                Case "checkUserActive"
                    If initRequest(True) Then
                        checkUserActive()
                    End If
                Case Else
                    ' handlePost is empty in this class, so an unknown method name that passes the
                    ' ticket check gets an envelope with only tranID, data and error fields.
                    If initRequest(True) Then
                        handlePost()
                    End If
            End Select
            ' Every branch above calls initRequest, which always calls initResponse first, so
            ' oResponse and data exist here even when authentication failed. Because data is the
            ' object inside oResponse, removing the two keys takes them out of the payload and
            ' leaves them only at the top level.
            oResponse.Item("ErrorCode") = data.Item("ErrorCode")
            oResponse.Item("ErrorMessage") = data.Item("ErrorMessage")
            data.Remove("ErrorCode")
            data.Remove("ErrorMessage")
            sendResponse()
        Else
            ' GETs skip initRequest, so oResponse and data are not set on this path.
            handleGet()
        End If
    End Sub
    ''' <summary>
    ''' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds as a Double;
    ''' 25,000,000 ticks gives 2.5. A logging failure is only written to debug output, so the reply
    ''' is still sent.
    ''' </summary>
    Private Sub setEndTime()
        endTime = Now
        oResponse("serverDuration") = (endTime.Ticks - startTime.Ticks) / 10000000    'seconds


        If logKey > 0 Then
            Try
                d.RemoveParameters()
                d.AddParameter("@DBLogKey", logKey)
                d.ExecNonQuery("sptDBLogUpdateComplete")
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine(ex.Message)
            End Try
        End If
    End Sub
    Private Sub sendResponse()
        setEndTime()
        Response.Write(SerializeASObject(oResponse))
    End Sub
    ''' <summary>
    ''' Each error is a {message, entity, rowIndex, errorType} object appended to the "errors" list.
    ''' It creates oResponse if needed, so it can run before initResponse, but a later initRequest
    ''' replaces that envelope and drops the errors.
    ''' </summary>
    Public Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional ByVal errorType As String = "")
        If oResponse Is Nothing Then
            oResponse = New ASObject
        End If
        If Not oResponse.ContainsKey("errors") Then
            oResponse.Item("errors") = New ArrayList
        End If
        Dim oError As New ASObject
        Dim errors As ArrayList = oResponse("errors")
        oError.Add("message", message)
        oError.Add("entity", entity)
        oError.Add("rowIndex", rowindexOrKey)
        oError.Add("errorType", errorType)
        errors.Add(oError)
    End Sub
    ''' <summary>
    ''' Unlike appendError this needs oResponse to exist already, so call it only after initRequest.
    ''' </summary>
    Public Sub appendWarning(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional ByVal errorType As String = "")
        If Not oResponse.ContainsKey("warnings") Then
            oResponse.Item("warnings") = New ArrayList
        End If
        Dim oError As New ASObject
        Dim errors As ArrayList = oResponse("warnings")
        oError.Add("message", message)
        oError.Add("entity", entity)
        oError.Add("rowIndex", rowindexOrKey)
        oError.Add("errorType", errorType)
        errors.Add(oError)
    End Sub
    ''' <summary>
    ''' A Nothing table still reserves the name with an empty list. restrictFields removes columns
    ''' from the caller's table itself. With dataOnly False the table is wrapped as {rows, success:
    ''' True, metaData{root: "rows", fields}} so a reader can find the rows and column list.
    ''' </summary>
    Public Sub addTable(ByVal tbl As DataTable, Optional ByVal tableName As String = "table", Optional ByVal restrictFields As String = "", Optional ByVal dataOnly As Boolean = True)
        Dim data_table As New ASObject
        Dim data_metadata As New ASObject
        If tbl Is Nothing Then
            data.Add(tableName, New ArrayList)
        Else
            If restrictFields.Length > 0 Then
                filterTableColumns(tbl, restrictFields)
            End If
            If dataOnly Then
                data.Add(tableName, tbl)
            Else
                data_metadata("root") = "rows"
                data_metadata("fields") = ser.SerializeColumns(tbl)
                data_table("rows") = tbl
                data_table("success") = True
                data_table("metaData") = data_metadata
                data.Add(tableName, data_table)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Filtering acts on row.Table, so the dropped columns disappear for every row of that table,
    ''' not only this one. A Nothing row yields an empty object under the name.
    ''' </summary>
    Public Sub addRow(ByVal row As DataRow, Optional ByVal tableName As String = "table", Optional ByVal restrictFields As String = "")
        If row Is Nothing Then
            data.Add(tableName, New ASObject)
        Else
            Dim data_row As New ASObject
            Dim data_metadata As New ASObject
            Dim tbl As DataTable = row.Table
            If restrictFields.Length > 0 Then
                filterTableColumns(tbl, restrictFields)
            End If
            data.Add(tableName, u.getASObjectFromDataRow(row))
        End If
    End Sub
    ''' <summary>
    ''' A comma counts as the delimiter only when it appears after the first character; otherwise
    ''' "|" is used. Names are matched case-sensitively and are not trimmed, so "Name, Email" keeps
    ''' Name and drops Email, because " Email" has a leading space. Walking from the last column
    ''' down keeps RemoveAt from shifting columns not yet checked.
    ''' </summary>
    Private Sub filterTableColumns(ByRef table As DataTable, ByVal fields As String)
        Dim delim As String = "|"
        If fields.IndexOf(",") > 0 Then
            delim = ","
        End If
        Dim fieldlist As New ArrayList(fields.Split(delim))
        If fieldlist.Count = 0 Then
            Exit Sub
        End If
        For i As Integer = table.Columns.Count - 1 To 0 Step -1
            If Not fieldlist.Contains(table.Columns.Item(i).ColumnName) Then
                table.Columns.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' True only when an "errors" list exists and holds at least one entry; oResponse must already
    ''' exist.
    ''' </summary>
    Public ReadOnly Property errorsExist() As Boolean
        Get
            If oResponse.ContainsKey("errors") Then
                Dim errors As ArrayList = oResponse.Item("errors")
                If Not IsNothing(errors) Then
                    If errors.Count > 0 Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Entries added without an entity carry "", so passing "" matches them.
    ''' </summary>
    Public Function errorsExistForEntity(ByVal entity As String) As Boolean
        If oResponse.ContainsKey("errors") Then
            Dim errors As ArrayList = oResponse.Item("errors")
            If Not IsNothing(errors) Then
                Dim errorArray As Array = errors.ToArray
                Dim oError As ASObject
                For i As Long = 0 To errorArray.Length - 1
                    oError = errorArray(i)
                    If oError("entity") = entity Then
                        Return True
                    End If
                Next
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the matching error objects in the order they were added, or an empty array.
    ''' </summary>
    Public Function getErrorsForEntity(entity As String) As Array
        Dim retErrors As New ArrayList
        If oResponse.ContainsKey("errors") Then
            Dim errors As ArrayList = oResponse.Item("errors")
            If Not IsNothing(errors) Then
                Dim errorArray As Array = errors.ToArray
                Dim oError As ASObject
                For i As Long = 0 To errorArray.Length - 1
                    oError = errorArray(i)
                    If oError("entity") = entity Then
                        retErrors.Add(oError)
                    End If
                Next
            End If
        End If
        Return retErrors.ToArray
    End Function
    ''' <summary>
    ''' NameValueCollection.Add keeps earlier values, so a repeated key ends up holding several
    ''' values.
    ''' </summary>
    Public Sub AddParam(ByVal Key As String, ByVal Val As String)
        Params.Add(Key, Val)
    End Sub
    ''' <summary>
    ''' Rebuilds the body line by line, so every line ending becomes vbNewLine and a final one is
    ''' always added: "a\nb" comes back as "a" CRLF "b" CRLF. An empty body gives an empty buffer
    ''' and an empty string.
    ''' </summary>
    Protected Function readBody() As String
        Dim length As Long = Request.InputStream.Length
        Dim bytearray(length - 1) As Byte
        Request.InputStream.Read(bytearray, 0, Request.InputStream.Length)
        Dim ms As New System.IO.MemoryStream(bytearray)
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(CType(ms, System.IO.Stream))
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim ln As String = ""
        Do
            ln = sr.ReadLine
            If ln IsNot Nothing Then sb.Append(ln & vbNewLine)
        Loop Until ln Is Nothing
        sr.Close()
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Dates are written as year-month-day, "T", then 24-hour time to the second, with no fraction
    ''' or offset; the table and row serializers use the same pattern.
    ''' </summary>
    Public Function SerializeASObject(ByVal value As ASObject) As String
        Return ser.SerializeASObject(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
    End Function
    ''' <summary>
    ''' Only Nothing skips filtering. An empty string still reaches filterTableColumns, splits into
    ''' one empty name and so removes every column. Filtering changes the passed table itself.
    ''' </summary>
    Public Function SerializeDataTable(ByVal value As DataTable, Optional ByVal restrictFields As String = Nothing) As String
        Dim strReturn As String
        If Not restrictFields Is Nothing Then
            filterTableColumns(value, restrictFields)
        End If
        strReturn = ser.SerializeDataTable(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        Return strReturn
    End Function
    Public Function SerializeDataRow(ByVal value As DataRow, Optional ByVal restrictFields As String = Nothing) As String
        Dim strReturn As String
        If Not restrictFields Is Nothing Then
            Dim tbl As DataTable = value.Table
            filterTableColumns(tbl, restrictFields)
        End If
        strReturn = ser.SerializeDataRow(value, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        Return strReturn
    End Function
    Public Function SerializeField(ByVal row As DataRow, ByVal fld As String) As String
        Return ser.SerializeField(row, fld, "=")
    End Function
    Public Function SerializeArray(ByVal value As System.Array) As String
        Return ser.SerializeArray(value)
    End Function
    Public Function DeserializeObject(ByVal val As String) As ASObject
        Return ser.DeserializeObject(val)
    End Function
    Public Function DeserializeArray(ByVal val As String) As System.Array
        Return ser.DeserializeArray(val)
    End Function
    ''' <summary>
    ''' returnSuccess and returnFailure write literal text straight to the response, bypassing
    ''' oResponse and the duration.
    ''' </summary>
    Public Sub returnSuccess()
        Response.Write("{success:true}")
    End Sub
    Public Sub returnFailure()
        Response.Write("{success:false}")
    End Sub
    Protected Overridable Sub handlePost()

    End Sub
    ''' <summary>
    ''' Any GET whose URL does not contain "launch.aspx" is sent to the application's default.aspx.
    ''' </summary>
    Protected Overridable Sub handleGet()
        If Not Request.RawUrl.Contains("launch.aspx") Then
            Response.Redirect("~/default.aspx")
        End If
    End Sub
    Public formatOutput As Boolean = False
    Protected ro As RemoteObjectRequest
    Dim serializer As New WJsonSerializer
    ''' <summary>
    ''' A ticket found through Request("a") is copied into the "a" response cookie, marked Secure
    ''' when the SecureCookies setting is non-blank. Without one the cookie must exist, giving code
    ''' 3 when missing, and must be non-blank, giving code -1 when blank. Since the indexer also
    ''' reads cookies, a stored cookie value arrives through the first branch too.
    ''' </summary>
    Protected Function authenticateRequest() As Boolean
        Dim auth As String = u.OverrideBlank(Request("a"))
        If auth.Length > 0 Then  'if auth is passed via query string
            If Request.Cookies("a") Is Nothing Then
                Response.Cookies("a").Value = auth
            Else
                If u.OverrideBlank(Request.Cookies("a").Value).Length = 0 Then
                    Response.Cookies("a").Value = auth
                Else
                    If Not (Response.Cookies("a").Value = auth) Then
                        Response.Cookies("a").Value = auth
                    End If
                End If
            End If
            If u.OverrideBlank(u.GetAppSetting("SecureCookies")).Length > 0 Then
                Response.Cookies("a").Secure = True
            End If
        Else  'pull auth token from cookies
            If Request.Cookies("a") Is Nothing Then
                addResponseError(3, "Invalid Login Info")
                Return False
            End If
            If u.OverrideBlank(Request.Cookies("a").Value).Trim.Length = 0 Then
                addResponseError(-1, "Logout Required")
                Return False
            End If
            auth = Request.Cookies("a").Value
        End If
        If auth.Length = 0 Then
            auth = u.OverrideBlank(u.GetAppSetting("a"))
            'it is possible for auth to be nothing no cookie exists and this is a local or test system
        End If
        ' The ticket is stored in oRequest only after it parses, because RemoteObjectHandler reads
        ' it from there.
        If parseAuth(auth) Then
            oRequest.Item("authentication") = auth
            Return True
        Else
            addResponseError(3, "Invalid Login Info")
            Return False
        End If
    End Function
    ''' <summary>
    ''' Both keys are set to 0 before u.parseAuth is given them.
    ''' </summary>
    Protected Function parseAuth(ByVal auth As String) As Boolean
        userKey = 0
        companyKey = 0
        Return u.parseAuth(auth, userKey, companyKey, False)
    End Function
    ''' <summary>
    ''' A POST with a non-blank "params" field is read as one serialized object and every other form
    ''' field is ignored. Otherwise each form field, or on GET each query value, becomes a separate
    ''' entry.
    ''' </summary>
    Protected Function getRequestParams() As ASObject
        '-------------------------------------------------------
        'indicates this is a GET or POST from a HTML form
        '-------------------------------------------------------
        parms = New ASObject
        If Request.HttpMethod.ToUpper = "POST" Then
            If u.OverrideBlank(Request.Form("params")).Length > 0 Then
                parms = DeserializeObject(Request.Form("params"))
            Else
                For i As Int16 = 0 To Request.Form.Count - 1
                    parms.Item(Request.Form.Keys.Item(i)) = Request.Form.Item(i)
                Next
            End If
        Else
            For i As Int16 = 0 To Request.QueryString.Count - 1
                parms.Item(Request.QueryString.GetKey(i)) = Request.QueryString.Item(Request.QueryString.GetKey(i))
            Next
        End If
        Return parms
    End Function
    ''' <summary>
    ''' Order matters: the envelope is built before parameters and authentication so error codes
    ''' have somewhere to go. With validateTicket False it always returns True and leaves the keys
    ''' and ro untouched. A failure returns False with the code already in data: 3 or -1 from the
    ''' ticket checks, -2 from the handler.
    ''' </summary>
    Protected Function initRequest(Optional ByVal validateTicket As Boolean = True) As Boolean
        '-------------------------------------------------------
        'indicates this is a GET or POST from a HTML form
        '-------------------------------------------------------
        oRequest.Item("TranID") = u.OverrideBlank(Request.Form("TranID"))            'transaction ID so the sender can have asynch calls
        oRequest.Item("methodName") = u.OverrideBlank(Request("m"))
        initResponse()
        oRequest("parameters") = getRequestParams()
        If validateTicket Then
            If authenticateRequest() Then
                Dim roh As New GALTEVIO.Framework.RemoteObjectHandler
                If roh.initRequest(oRequest, validateTicket) = False Then
                    addResponseError(-2, "Logout Required")
                    Return False
                Else
                    userKey = roh.userKey
                    companyKey = roh.companyKey
                    ro = New RemoteObjectRequest(companyKey, userKey)
                    Return True
                End If
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' tranID echoes the sender's TranID so a client with several calls in flight can match
    ''' replies; data starts with ErrorCode 0 and an empty message, which Page_Load later lifts out.
    ''' </summary>
    Private Sub initResponse()
        oResponse = New ASObject
        oResponse.Item("tranID") = oRequest.Item("TranID")
        data = New ASObject
        data.Add("ErrorCode", 0)
        data.Add("ErrorMessage", "")
        oResponse.Item("data") = data
    End Sub
    ''' <summary>
    ''' Overwrites rather than appends, so only the last code and message set reach the reply.
    ''' </summary>
    Private Sub addResponseError(ByVal code As Int16, ByVal message As String)
        data.Item("ErrorCode") = code
        data.Item("ErrorMessage") = message
    End Sub
    ''' <summary>
    ''' True only when the first element contains "=": {"k=v"} gives True, while {"k"} and an empty
    ''' array give False.
    ''' </summary>
    Protected Function authenticateQS(ByVal params As Array) As Boolean
        If params.Length > 0 Then
            If params(0).split("=").length > 1 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Setting the "a" cookie to expire yesterday makes the browser discard the ticket before code
    ''' 1111 is returned.
    ''' </summary>
    Private Sub checkUserActive()
        If Not isUserActive() Then
            Response.Cookies("a").Expires = System.DateTime.Now.AddDays(-1)
            addResponseError(1111, "User Account Not Active")
        End If
    End Sub
    ''' <summary>
    ''' The user counts as active only when Active is above 0 and ForcePwdChangeOnNextLogin is 0;
    ''' Active 1 with a forced change gives False. A missing user row gives False, and no user at
    ''' all gives True. The local f hides the page field f.
    ''' </summary>
    Protected Function isUserActive() As Boolean
        If userKey > 0 Then
            Dim f As New GALTEVIO.Framework.Functions
            Dim dr As DataRow = f.GetUserRow(userKey)
            If dr Is Nothing Then
                Return False
            Else
                Return u.OverrideNull(dr("Active"), 0) > 0 And u.OverrideNull(dr("ForcePwdChangeOnNextLogin"), 0) = 0
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Builds the same {parameters: {UserID, Password}} shape login uses and returns the Login
    ''' result as is, without setting cookies or touching data.
    ''' </summary>
    Protected Function validateLogin(ByVal userID As String, ByVal password As String) As ASObject
        Dim oLoginParams As New ASObject
        Dim login As New GALTEVIO.Framework.CommonFunctions.Login(getVersion)
        Dim params As New ASObject
        oLoginParams.Item("UserID") = u.OverrideBlank(userID)
        oLoginParams.Item("Password") = u.OverrideBlank(password)
        params.Item("parameters") = oLoginParams
        Return login.login(params)
    End Function
    ''' <summary>
    ''' IIf evaluates both branches, so u.Decrypt runs on the value even when isEncrypted is False;
    ''' the result is typed Object.
    ''' </summary>
    Protected Function getCookieValue(ByVal param As String, Optional ByVal defaultValue As String = "", Optional ByVal isEncrypted As Boolean = False)
        Dim ok As HttpCookie = Request.Cookies(param)
        If ok Is Nothing Then
            Return defaultValue
        Else
            Return IIf(isEncrypted, u.OverrideBlank(u.Decrypt(ok.Value, True), defaultValue), u.OverrideBlank(ok.Value, defaultValue))
        End If
    End Function
    ''' <summary>
    ''' Reads parms, so initRequest must run first. KeepLoggedIn goes through Convert.ToBoolean,
    ''' which accepts only "True" or "False" in any case; other text such as "1" throws.
    ''' </summary>
    Protected Overridable Sub login()
        Dim loginParms As New ASObject
        Dim params As New ASObject
        Dim keepLogin As Boolean = Convert.ToBoolean(u.OverrideBlank(parms.Item("KeepLoggedIn"), "False"))
        loginParms.Item("RequestCompanyKey") = u.OverrideBlank(parms.Item("CK"), 0, "")
        loginParms.Item("UserID") = u.OverrideBlank(parms.Item("UserID"))
        loginParms.Item("Password") = u.OverrideBlank(parms.Item("Password"))
        loginParms.Item("NewPassword") = u.OverrideBlank(parms.Item("NewPassword"))
        loginParms.Item("ConfirmPassword") = u.OverrideBlank(parms.Item("ConfirmPassword"))
        params.Item("parameters") = loginParms
        Dim login As New GALTEVIO.Framework.CommonFunctions.Login(getVersion)
        Dim loginResp As ASObject
        ' With a new password, SavePassword runs first. If it succeeds, the login parameters are
        ' rebuilt with the new password as Password, leaving out the company and confirmation
        ' fields. If it fails, its data becomes the reply and no login is attempted.
        If u.OverrideBlank(parms.Item("NewPassword")).Length > 0 Then
            loginResp = login.SavePassword(params)
            If loginResp.Item("data")("ErrorCode") = 0 Then
                loginParms = New ASObject
                loginParms.Item("UserID") = u.OverrideBlank(parms.Item("UserID"))
                loginParms.Item("Password") = u.OverrideBlank(parms.Item("NewPassword"))
                params.Item("parameters") = loginParms
            Else
                data = loginResp.Item("data")
                oResponse.Item("data") = data
                Exit Sub
            End If
        End If
        loginResp = login.login(params)
        data = loginResp.Item("data")
        If data("ErrorCode") = 0 Then
            ' The ticket cookie lasts only for the browser session unless KeepLoggedIn, which
            ' gives it thirty days.
            Response.Cookies("a").Value = data("Authentication")
            If keepLogin Then
                Response.Cookies("a").Expires = System.DateTime.Now.AddDays(30)
            End If
            If u.OverrideBlank(u.GetAppSetting("SecureCookies")).Length > 0 Then
                Response.Cookies("a").Secure = True
            End If
            data.Add("RequestColor", u.OverrideBlank(parms("color"), u.GetAppSetting("BackgroundColor")))
            ' Each request value falls back to an app setting; the LogoPosition setting itself
            ' falls back to 2.
            data.Add("LogoPos", u.OverrideBlank(parms("logopos"), u.OverrideBlank(u.GetAppSetting("LogoPosition"), 2, ""), ""))
            params.Item("authentication") = data("Authentication")  'so loadSession has a valid ticket
            loginResp = login.loadSession(params)
            data.Add("Session", loginResp("data"))
        End If
        ' data now refers to the Login result, so it must be stored back or the reply would carry
        ' the empty data from initResponse.
        oResponse.Item("data") = data
    End Sub
    ''' <summary>
    ''' Always answers code 1001 in this class.
    ''' </summary>
    Protected Overridable Sub loginGuest()
        'Disabled
        addResponseError(1001, "This link no longer allows guest logins")
    End Sub
    ''' <summary>
    ''' Zones are sorted with the framework comparer and each becomes one row of names, offsets in
    ''' minutes and daylight rules. Rule months are shifted to zero-based, so March (3) is sent as
    ''' 2, and the change time is sent as fractional hours, 2:30 as 2.5. The rows end up under
    ''' data("TimeZones").rows.
    ''' </summary>
    Private Sub loadTimezones()
        Dim tzar As New ArrayList
        Dim tz As GALTEVIO.Framework.Win32TimeZone
        Dim x As ASObject
        Dim tza() = GALTEVIO.Framework.TimeZones.GetTimeZones
        Array.Sort(tza, New GALTEVIO.Framework.Win32TimeZoneComparer)
        Dim dlst As System.Globalization.DaylightTime
        For Each tz In tza
            x = New ASObject
            x.Add("timeZone", tz.DisplayName)
            x.Add("index", tz.Index)
            x.Add("standardAbbreviation", tz.StandardAbbreviation)
            x.Add("standardName", tz.StandardName)
            x.Add("standardOffset", tz.StandardOffset.TotalMinutes)
            x.Add("daylightAbbreviation", tz.DaylightAbbreviation)
            x.Add("daylightName", tz.DaylightName)
            x.Add("daylightOffset", tz.DaylightOffset.TotalMinutes)
            x.Add("standardAlways", tz.standardAlways)
            x.Add("displayName", tz.DisplayName)
            Dim dlstStart As New ASObject
            If Not IsNothing(tz.daylightTimeChangeStart) Then
                dlstStart.Add("month", tz.daylightTimeChangeStart.month - 1)
                dlstStart.Add("dayOfWeek", tz.daylightTimeChangeStart.dayOfWeek)
                dlstStart.Add("dayOfWeekIndex", tz.daylightTimeChangeStart.dayOfWeekIndex)
                dlstStart.Add("hours", tz.daylightTimeChangeStart.timeOfDay.TotalHours)
                x.Add("daylightStart", dlstStart)
            End If
            Dim dlstEnd As New ASObject
            If Not IsNothing(tz.daylightTimeChangeEnd) Then
                dlstEnd.Add("month", tz.daylightTimeChangeEnd.month - 1)
                dlstEnd.Add("dayOfWeek", tz.daylightTimeChangeEnd.dayOfWeek)
                dlstEnd.Add("dayOfWeekIndex", tz.daylightTimeChangeEnd.dayOfWeekIndex)
                dlstEnd.Add("hours", tz.daylightTimeChangeEnd.timeOfDay.TotalHours)
                x.Add("daylightEnd", dlstEnd)
            End If
            'start daylight time is set differently in the snippet above because you do not always have a start and end date nor have you always had them
            Dim years As New ASObject
            ' Covers ten years back through twenty ahead, at most 31 entries keyed by year; a year
            ' with no daylight data gets no entry.
            For i As Integer = -10 To 20
                dlst = tz.GetDaylightChanges(Now.AddYears(i).Year)
                If Not IsNothing(dlst) Then
                    Dim t As New ASObject
                    t.Add("startDate", dlst.Start)
                    t.Add("endDate", dlst.End)
                    years.Add(Now.AddYears(i).Year, t)
                End If
            Next
            x.Add("years", years)
            tzar.Add(x)
        Next
        Dim xx As New ASObject
        xx.Add("rows", tzar.ToArray)
        data.Add("TimeZones", xx)
    End Sub

    ''' <summary>
    ''' The whole oRequest, parameters and ticket included, goes to ListManager, and data is
    ''' replaced by the "data" of its result.
    ''' </summary>
    Private Sub loadList()
        Dim lm As New GALTEVIO.Framework.CommonFunctions.ListManager
        Dim loginResp As ASObject = lm.loadStandardLists(oRequest)
        data = loginResp.Item("data")
    End Sub
    ''' <summary>
    ''' Reads from the decoded "QS" table or the plain query string, following DualModeQS and
    ''' mbUseQS. The one exception is a postback without ForceQS, which reads the form field of that
    ''' name. With DualModeQS True and no "QS" value, QS("id") reads Request.QueryString("id").
    ''' </summary>
    Protected Function QS(ByVal Key As String, Optional ByVal ForceQS As Boolean = False) As String
        If ForceQS Then
            If mhQS Is Nothing Then
                BuildQS()
            End If
            If DualModeQS Then
                If mbUseQS Then
                    Return u.OverrideBlank(mhQS(Key))
                Else
                    Return u.OverrideBlank(Request.QueryString(Key))
                End If
            Else
                Return u.OverrideBlank(mhQS(Key))
            End If
        Else
            If IsPostBack Then
                Return u.OverrideBlank(Request.Form(Key))
            Else
                If mhQS Is Nothing Then
                    BuildQS()
                End If
                If DualModeQS Then
                    If mbUseQS Then
                        Return u.OverrideBlank(mhQS(Key))
                    Else
                        Return u.OverrideBlank(Request.QueryString(Key))
                    End If
                Else
                    Return u.OverrideBlank(mhQS(Key))
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' The "QS" value comes from the form on postback, otherwise from the query string. If
    ''' u.Decrypt returns Nothing and the value ends in "&gt;", that character is dropped and it is
    ''' tried once more. A missing, undecodable or empty result leaves the table empty and mbUseQS
    ''' False.
    ''' </summary>
    Private Sub BuildQS()
        Dim i As Int16
        Dim DestDoc As String
        Dim L As Long
        Dim Key As String
        mhQS = New Hashtable
        If IsPostBack Then
            DestDoc = u.OverrideBlank(Request.Form("QS"))
        Else
            DestDoc = u.OverrideBlank(Request.QueryString("QS"))
        End If
        If Len(DestDoc) > 0 Then
            mbUseQS = True
            Dim blDecode As String = u.Decrypt(DestDoc, True)
            If blDecode Is Nothing Then
                If DestDoc.EndsWith(">") Then
                    DestDoc = DestDoc.Substring(0, DestDoc.Length - 1)
                    blDecode = u.Decrypt(DestDoc, True)
                End If
            End If
            If blDecode IsNot Nothing AndAlso blDecode.Length > 0 Then
                ' The decoded text is split on "&" and each "|" inside a value becomes "&". For
                ' example "id=5&name=a|b&id=7" gives id "5" and name "a&b", because the first id
                ' wins, and a pair without "=" is skipped.
                Dim parms() = blDecode.Split("&")
                For i = 0 To parms.Length - 1
                    Key = u.OverrideBlank(parms(i))
                    L = InStr(Key, "=")
                    If L > 0 Then
                        ' InStr is 1-based: for "id=5" it returns 3, Left takes "id" and Mid from
                        ' 4 takes "5".
                        If Not mhQS.Contains(Left(Key, L - 1)) Then
                            mhQS.Add(Left(Key, L - 1), Replace(Mid(Key, L + 1), "|", "&"))
                        End If
                    End If
                Next
            Else
                mbUseQS = False
            End If
        Else
            mbUseQS = False
        End If
    End Sub
    ''' <summary>
    ''' Shared so Login objects can be built with it; any failure reading the assembly yields a
    ''' fixed message instead of an exception.
    ''' </summary>
    Public Shared Function getVersion() As String
        Try
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Catch ex As Exception
            Return "Version could not be retreived"
        End Try
    End Function
End Class

End Namespace
