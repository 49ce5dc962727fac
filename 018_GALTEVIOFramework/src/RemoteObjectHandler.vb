' Serves as the base for remote-object request handlers: it builds the response envelope from an
' incoming request, authenticates the caller, and collects what the derived handler produces
' before that envelope goes back. A handler calls initRequest first. That call creates response
' and data, reads parms, checks the license registration, the auth ticket, an optional request
' token and an optional act-as-user switch, and sets userKey and companyKey. The derived handler
' then fills data through addTable, appendError, appendWarning and addAutomationEvent, while
' permissions is bound lazily to the current user and company keys. setResponse is called last to
' stamp timing, write the optional database logs and return response.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.IO
Imports System.Web.HttpContext
Imports System.Xml

Public Class RemoteObjectHandler
    Inherits Utilities
    ''' <summary>
    ''' The envelope returned to the caller. It holds tranID, data, errors, warnings, timing values
    ''' and flags, and it is replaced on every initRequest.
    ''' </summary>
    Public response As ASObject
    Public companyKey As Long
    Public userKey As Long
    ''' <summary>
    ''' Payload object placed under response("data"). initRequest swaps in a new instance, so
    ''' anything added before that call is lost.
    ''' </summary>
    Public data As New ASObject
    ''' <summary>
    ''' The request's "parameters" object. applyAsUserKey and loaded index into it, so it must be
    ''' set before they run.
    ''' </summary>
    Public parms As ASObject
    ''' <summary>
    ''' When True, initRequest builds the envelope and returns before any authentication,
    ''' registration or timing work.
    ''' </summary>
    Public isSynchronous As Boolean = False

    Protected parmProp As ASObject
    Protected d As New DAL
    Protected f As New Functions
    Protected dt As DataTable
    Protected u As New Utilities
    ''' <summary>
    ''' While this is Nothing, initRequest first tries DispatchGate.VerifiedClaims. Once it is set,
    ''' only parseAuthTicket is used, and this value is passed to it.
    ''' </summary>
    Protected ticketScopes As String = Nothing
    Protected ticketClaims As AuthTicket.Claims = Nothing


    ''' <summary>
    ''' logKey holds the row key returned by sptDBLogInsert, and setEndTime marks that row complete
    ''' only when the key is positive. logUserKey is non-zero only when the configured LogUserKey
    ''' matches the authenticated user.
    ''' </summary>
    Private logID As String = "", logKey As Long = 0, methodName As String = "", logUserKey As Long = 0
    ''' <summary>
    ''' startTime is reset after authentication, so serverDuration covers the handler's work rather
    ''' than the ticket checks.
    ''' </summary>
    Private startTime As Date = Now, endTime As Date
    ''' <summary>
    ''' clientCompanyKey is set only when the validated user's own CompanyKey differs from the
    ''' ticket's company. loggedUserKey keeps the authenticated user before applyAsUserKey can
    ''' switch userKey.
    ''' </summary>
    Protected clientCompanyKey As Long = 0, loggedUserKey As Long
    ''' <summary>
    ''' Copied from the user row's ClientVendorLogin column during client-login validation. A value
    ''' of 1 makes isClientVendorLogin True.
    ''' </summary>
    Private isClientLogin As Int16 = 0
    Public ReadOnly Property isClientVendorLogin() As Boolean
        Get
            Return (isClientLogin = 1)
        End Get
    End Property
    ''' <summary>
    ''' Holds only the most recent registration failure message, because each later check in
    ''' ValidateRegistration overwrites it.
    ''' </summary>
    Public msRegistrationError As String = ""
    Private msRequestTokenError As String = ""

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Used when the caller already knows the keys. Setting isSynchronous makes initRequest skip
    ''' ticket, registration and token checks.
    ''' </summary>
    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
        Me.companyKey = companyKey
        Me.userKey = userKey
        Me.isSynchronous = True
    End Sub

    ''' <summary>
    ''' Returns False on any failed check. In most failure paths an entry is first appended to
    ''' response("errors"), but the request-token failure writes ErrorString and ErrorCode -99
    ''' instead, and the inactive-user failure adds nothing.
    ''' </summary>
    Public Overridable Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        response = New ASObject
        ' Echoing tranID lets the client match this response to its request.
        response("tranID") = request("tranID")
        data = New ASObject()
        response("data") = data
        parms = request("parameters")
        parmProp = request("parameterProperties")

        Dim initStartTime As Date = Now, initEndTime As Date
        ' Synchronous handlers return here, so initTime is never set and startTime keeps its
        ' construction value.
        If isSynchronous Then Return True

        Dim ticket As String = request("authentication")

        If validateTicket Then
            If ValidateRegistration() = False Then
                appendError(msRegistrationError)
                Return False
            End If

            ' Claims verified by DispatchGate are tried only when no ticket scopes are set. A
            ' non-Nothing principal also lets the active-user check further down be skipped.
            Dim principal As AuthTicket.Claims = If(ticketScopes Is Nothing, DispatchGate.VerifiedClaims(request, ticket), Nothing)
            If principal IsNot Nothing Then
                ticketClaims = principal
                userKey = ticketClaims.UserKey
                companyKey = ticketClaims.CompanyKey
            ElseIf u.parseAuthTicket(ticket, ticketClaims, False, ticketScopes) Then
                userKey = ticketClaims.UserKey
                companyKey = ticketClaims.CompanyKey
            Else
                u.logDebug("[AUTH] RemoteObjectHandler parseAuth failed method=" & u.OverrideBlank(request("methodName")) & " app=" & u.OverrideBlank(request("app")))
                appendError("Invalid Authentication")
                Return False
            End If

            startTime = Now

            ' validate request token
            If (u.OverrideBlank(request("app")) = "platinum" Or u.OverrideBlank(request("app")) = "internal") And u.OverrideBlank(u.GetAppSetting("EnableRequestToken"), False, "") Then
                If Not ValidateRequestToken(request("requestToken"), u.OverrideBlank(request("app"))) Then
                    response.Add("ErrorString", msRequestTokenError)
                    response.Add("ErrorCode", -99)
                    Return False
                End If
            End If


            ' Database request logging is limited to one configured user. For example, if
            ' LogUserKey is 17 and the caller is user 17, the key stays 17; for any other caller
            ' it drops to 0 and no log row is written.
            logUserKey = u.OverrideBlank(u.GetAppSetting("LogUserKey"), 0, "")

            If logUserKey <> userKey Then
                logUserKey = 0
            End If

            methodName = u.OverrideBlank(request("methodName"))


            If logUserKey > 0 Then
                Dim sqlIn As String = ""
                ' The log text joins procedureName from parms and sql from the request, each
                ' preceded by a CRLF.
                If parms.ContainsKey("procedureName") Then
                    sqlIn += vbCrLf & parms("procedureName")
                End If


                If request.ContainsKey("sql") Then
                    sqlIn += vbCrLf & request("sql")
                End If

                If Not sqlIn Is Nothing Then
                    ' Logging failures are written to the debug output only, so they do not fail
                    ' the request.
                    Try
                        d.RemoveParameters()
                        d.AddParameter("@UserKey", logUserKey)
                        d.AddParameter("@Method", methodName)
                        d.AddParameter("@Parameters", u.OverrideBlank(sqlIn))

                        d.ExecNonQuery("sptDBLogInsert")
                        logKey = d.ReturnValue
                        d.RemoveParameters()
                    Catch ex As Exception
                        Debug.WriteLine(ex.Message)
                    End Try
                Else
                    logKey = 0
                End If


            End If

            ' Captured before validateClientLogin can replace userKey with an act-as user.
            loggedUserKey = userKey


            If validateClientLogin Then

                ' May switch userKey to parms("asUserKey"). Every later check in this block then
                ' reads the target user's row.
                If Not applyAsUserKey() Then
                    Return False
                End If

                Dim userRow As DataRow = f.GetUserRow(userKey)

                If userRow IsNot Nothing Then
                    ' A positive OwnerCompanyKey marks a user owned by another company. That owner
                    ' must be the ticket's company, or the request is refused.
                    If u.OverrideNull(userRow("OwnerCompanyKey"), 0) > 0 Then
                        If u.OverrideNull(userRow("OwnerCompanyKey"), 0) <> companyKey Then
                            appendError("Invalid Authentication")
                            Return False
                        End If

                        ' A user with no security group gets the default contact group assigned by
                        ' the stored procedure. A return value of -1 means no default exists, and
                        ' the request fails.
                        If u.OverrideNull(userRow("SecurityGroupKey"), 0) = 0 Then
                            d.RemoveParameters()
                            d.AddParameter("@UserKey", userKey)
                            d.ExecNonQuery("sptUserDefaultContactSecurityGroup")
                            If d.ReturnValue = -1 Then
                                appendError("No default contact security group has been set")
                                Return False
                            End If
                        End If
                    End If

                    If companyKey <> u.OverrideNull(userRow("CompanyKey"), 0) Then
                        clientCompanyKey = u.OverrideNull(userRow("CompanyKey"), 0)
                    End If

                    isClientLogin = CShort(u.OverrideNull(userRow("ClientVendorLogin"), 0))
                End If
            End If

            ' The stored active-user check runs for any positive userKey, unless DispatchGate
            ' claims were verified and neither key has changed since. An act-as switch therefore
            ' always forces the check.
            If userKey > 0 AndAlso Not (principal IsNot Nothing AndAlso userKey = principal.UserKey AndAlso companyKey = principal.CompanyKey) Then
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@CompanyKey", companyKey)
                d.ExecNonQuery("sptUserIsActive")
                ' A negative return from sptUserIsActive ends initialization with False and no
                ' error entry.
                If d.ReturnValue < 0 Then
                    Return False
                End If
                d.RemoveParameters()
            End If

            initEndTime = Now
            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds. For
            ' example, 2,500,000 ticks become 0.25.
            response("initTime") = (initEndTime.Ticks - initStartTime.Ticks) / 10000000

            Return True
        Else
            ' When ticket validation is skipped, the timing is still recorded and startTime is
            ' reset so serverDuration starts here.
            initEndTime = Now
            response("initTime") = (initEndTime.Ticks - initStartTime.Ticks) / 10000000
            startTime = Now
            Return True
        End If
    End Function
    ''' <summary>
    ''' Called by setResponse. It writes serverDuration in seconds, completes the per-user log row,
    ''' and records requests slower than the LogLongRequests threshold.
    ''' </summary>
    Protected Sub setEndTime()
        endTime = Now
        response("serverDuration") = (endTime.Ticks - startTime.Ticks) / 10000000

        If logKey > 0 Then
            Try
                d.RemoveParameters(False)
                d.AddParameter("@DBLogKey", logKey)
                d.ExecNonQuery("sptDBLogUpdateComplete")
            Catch ex As Exception
                Debug.WriteLine(ex.Message)
            End Try

        End If


        ' LogLongRequests is a threshold in seconds, and 0 or blank turns it off. With a setting
        ' of 5 and a duration of 6.2, a long-request row is written.
        If u.OverrideBlank(u.GetAppSetting("LogLongRequests"), 0, "") > 0 Then


            If u.OverrideBlank(u.GetAppSetting("LogLongRequests"), 0, "") < response("serverDuration") Then

                Try
                    d.RemoveParameters(False)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@Method", methodName)
                    d.AddParameter("TranTime", SqlDbType.DateTime, startTime)
                    d.AddParameter("CompleteTime", SqlDbType.DateTime, endTime)
                    ' The duration is passed as a decimal, so fractional seconds are kept.
                    d.AddParameterDec("Duration", response("serverDuration"))

                    If Not parms Is Nothing Then
                        Try
                            Dim s As New Converters.WJsonSerializer
                            Dim parmsString As String = s.SerializeASObject(parms, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                            Dim lenToUse As Integer = parmsString.Length
                            ' Only the first 100 characters of the serialized parameters are
                            ' logged. A 250-character JSON string is cut to 100, while a
                            ' 60-character one is kept whole.
                            If lenToUse > 100 Then lenToUse = 100

                            d.AddParameter("@Parameters", parmsString.Substring(0, lenToUse))
                        Catch ex As Exception

                        End Try
                    End If


                    d.ExecNonQuery("sptDBLogLongRequest")
                Catch ex As Exception
                    Debug.WriteLine(ex.Message)
                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' Marks the response as denied with no custom message, then finishes it through setResponse so
    ''' timing and logging still run.
    ''' </summary>
    Protected Function setResponseAccessDenied() As ASObject
        appendAccessDenied("")

        'allows response to be set and triggers logging process
        Return setResponse()
    End Function

    ''' <summary>
    ''' Same as the parameterless overload, but it also stores customMessage under
    ''' accessDeniedMessage.
    ''' </summary>
    Protected Function setResponseAccessDenied(ByVal customMessage As String) As ASObject
        appendAccessDenied(customMessage)

        'allows response to be set and triggers logging process
        Return setResponse()
    End Function

    ''' <summary>
    ''' customMessage has its Length read, so it must be a string and not Nothing. An empty message
    ''' sets only the flag.
    ''' </summary>
    Public Sub appendAccessDenied(Optional ByVal customMessage As String = "")
        response("accessDenied") = True
        If customMessage.Length > 0 Then
            response.Add("accessDeniedMessage", customMessage)
        End If
    End Sub

    Public ReadOnly Property accessDenied() As Boolean
        Get
            ' The stored flag is read through OverrideBlank with False as its default.
            If response.ContainsKey("accessDenied") Then Return u.OverrideBlank(response("accessDenied"), False, "")
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Creates response and its errors list on demand, so it works even before initRequest. Each
    ''' entry records message, entity (default "row"), rowIndex and errorType, and
    ''' errorsExistForEntity and getErrorsForEntity filter on that entity.
    ''' </summary>
    Public Sub appendError(ByVal message As String, Optional ByVal entity As String = "row", Optional ByVal rowindexOrKey As String = "", Optional ByVal errorType As String = "")
        If response Is Nothing Then response = New ASObject
        If Not response.ContainsKey("errors") Then response("errors") = New ArrayList


        Dim row As New ASObject
        Dim errList As ArrayList = response("errors")
        row.Add("message", message)
        row.Add("entity", entity)
        row.Add("rowIndex", rowindexOrKey)
        row.Add("errorType", errorType)
        errList.Add(row)
    End Sub
    ''' <summary>
    ''' Per-record form: the errors are kept inside the given data object, keyed by field. A second
    ''' message for the same field replaces the first.
    ''' </summary>
    Public Sub appendError(ByVal message As String, ByVal data As ASObject, Optional ByVal field As String = "row")
        If Not data.ContainsKey("errors") Then data("errors") = New ASObject
        data("errors")(field) = message
    End Sub

    ''' <summary>
    ''' Only the data object is touched. Entries that appendError and appendAccessDenied place on
    ''' response stay.
    ''' </summary>
    Protected Sub clearAllErrors()
        data.Remove("errors")
        data.Remove("accessDenied")
    End Sub

    ''' <summary>
    ''' Unlike appendError, this does not create response, so it needs initRequest to have run.
    ''' rowindexOrKey defaults to 0.
    ''' </summary>
    Public Sub appendWarning(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = Nothing, Optional ByVal errorType As String = "")
        If Not response.ContainsKey("warnings") Then response("warnings") = New ArrayList


        Dim row As New ASObject
        Dim warnList As ArrayList = response("warnings")
        row.Add("message", message)
        row.Add("entity", entity)
        row.Add("rowIndex", rowindexOrKey)
        row.Add("errorType", errorType)
        warnList.Add(row)
    End Sub

    ''' <summary>
    ''' Adds an error for Nothing, DBNull or an empty string. A value such as 0 converts to "0",
    ''' whose length is 1, so it passes.
    ''' </summary>
    Public Sub appendRequired(ByVal value As Object, ByVal message As String, Optional ByVal entity As String = "row", Optional ByVal rowindexOrKey As String = "", Optional ByVal errorType As String = "")
        If value Is Nothing Then
            appendError(message, entity, rowindexOrKey, errorType)
        ElseIf IsDBNull(value) Then
            appendError(message, entity, rowindexOrKey, errorType)
        ElseIf Len(CStr(value)) = 0 Then
            appendError(message, entity, rowindexOrKey, errorType)
        End If
    End Sub

    ''' <summary>
    ''' Filtering happens in place before the table is stored. The table is added with Add under
    ''' tableName, so that name must not already be in use in data.
    ''' </summary>
    Public Sub addTable(ByVal tbl As DataTable, Optional ByVal tableName As String = "table", Optional ByVal restrictFields As String = "")
        If restrictFields.Length > 0 Then
            filterTableColumns(tbl, restrictFields)
        End If
        data.Add(tableName, tbl)
    End Sub
    Public Sub filterTableColumns(ByRef table As DataTable, ByVal fields As String)
        u.filterTableColumns(table, fields)
    End Sub
    Public Sub removeTableColumns(ByRef table As DataTable, ByVal fields As String)
        u.removeTableColumns(table, fields)
    End Sub
    Public ReadOnly Property errorsExist() As Boolean
        Get
            ' True only when the errors list exists and has at least one entry. An empty list
            ' counts as no errors.
            If response.ContainsKey("errors") Then
                Dim errList As ArrayList = response("errors")
                If Not IsNothing(errList) Then
                    If errList.Count > 0 Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Get
    End Property


    Public Function errorsExistForEntity(ByVal entity As String) As Boolean
        If response.ContainsKey("errors") Then
            Dim errList As ArrayList = response("errors")
            If Not IsNothing(errList) Then
                ' Looping over a copied array means the list can change while it is scanned
                ' without breaking the loop.
                Dim errArray As Array = errList.ToArray
                Dim errorRow As ASObject
                For i As Long = 0 To errArray.Length - 1
                    errorRow = CType(errArray(i), ASObject)
                    If errorRow("entity") = entity Then Return True
                Next


            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the matching error rows, or an empty array when nothing matches or no errors list
    ''' exists.
    ''' </summary>
    Public Function getErrorsForEntity(ByVal entity As String) As Array
        Dim result As New ArrayList
        If response.ContainsKey("errors") Then
            Dim errList As ArrayList = response("errors")
            If Not IsNothing(errList) Then
                Dim errArray As Array = errList.ToArray
                Dim errorRow As ASObject
                For i As Long = 0 To errArray.Length - 1
                    errorRow = CType(errArray(i), ASObject)
                    If errorRow("entity") = entity Then result.Add(errorRow)
                Next

            End If
        End If

        Return result.ToArray

    End Function

    ''' <summary>
    ''' A result is cached in application state: once AppRegistrationKey is non-empty, every later
    ''' request returns True at once. A failure clears the cache, so the next request checks again.
    ''' </summary>
    Public Function ValidateRegistration() As Boolean
        Try
            Dim curContext As HttpContext = HttpContext.Current
            If Len(curContext.Application("AppRegistrationKey")) > 0 Then
                Return True
            End If

            ' Development installs are registered without a key, with MaxUserCount set to -1.
            If u.GetAppSetting("InstallLocation") = "Development" Then
                curContext.Application.Lock()
                curContext.Application("AppRegistrationKey") = "REGISTERED"
                curContext.Application("MaxUserCount") = -1
                curContext.Application.UnLock()
                Return True
            End If

            Dim m As New Encryptor, regKey As String, sep As Int16, keyValid As Boolean = True, runSub As Boolean
            Dim maxUsers As Int16 = -1, keyParts() As String, dr As DataRow, maxCompanies As Int16, stopDate As Date

            ' The decrypted key is pipe-separated. In this method, part 0 is matched to the
            ' machine name, part 1 is the user limit, part 2 the company limit, part 3 the
            ' subscription flag and part 4 the stop date.
            regKey = m.Decrypt(u.GetAppSetting("RegistrationKey"), "<registration-passphrase>", True)

            If regKey.Length = 0 Then
                msRegistrationError = "Invalid Registration Code"
                Return False
            Else
                ' A key with no separator is rejected, so at least two parts always reach the
                ' checks below.
                sep = InStr(regKey, "|")
                If sep = 0 Then
                    msRegistrationError = "Invalid Registration Code"
                    Return False
                End If
            End If

            keyParts = regKey.Split("|")


            If keyParts.Length >= 4 Then
                ' Subscription mode applies only when part 3 equals 1.
                runSub = (CInt(keyParts(3)) = 1)
            Else
                runSub = False
            End If

            If keyParts.Length = 5 Then
                Dim s As String = keyParts(4)
                ' With no stop date given, subscription keys get yesterday's date, which forces
                ' renewal below. Other keys get a date ten years ahead.
                If s.Length = 0 Then
                    If runSub Then
                        stopDate = Now.AddDays(-1)
                    Else
                        stopDate = Now.AddYears(10)
                    End If
                Else
                    If IsDate(s) = False Then
                        msRegistrationError = "Invalid Stop Date"
                        Return False
                    Else
                        stopDate = CDate(s)
                    End If
                End If
            Else
                If runSub Then
                    stopDate = Now.AddDays(-1)
                Else
                    stopDate = Now.AddYears(10)
                End If

            End If

            If runSub Then


                ' Renewal is attempted once the stop date is five days away or closer. For
                ' example, with a stop date of the 20th, attempts begin on the 15th.
                If Now >= stopDate.AddDays(-5) Then


                    Try

                        Dim xml As New Chilkat.Xml
                        Dim xmlDoc As New Chilkat.Xml


                        xmlDoc.LoadXml("<Request></Request>")
                        ' The request document carries the ValidateSubscription action and the
                        ' InstallLocation setting as the site ID.
                        xmlDoc.AddAttribute("Action", "ValidateSubscription")
                        xmlDoc.NewChild2("SiteID", u.GetAppSetting("InstallLocation"))


                        Try


                            xml.LoadXml(CStr(HTTPService.Send("https://admin.vendor.example/services.aspx", "xml=" & xmlDoc.GetXml())))

                            If IsNothing(xml) = True Then
                                msRegistrationError = "Unable to connect to the Evrebex Admin server."
                                keyValid = False
                            Else

                                ' If the reply has any child element, the subscription is refused
                                ' and its XML becomes the error message. An empty reply means the
                                ' subscription is renewed.
                                If xml.NumChildren > 0 Then
                                    msRegistrationError = xml.GetXml
                                    keyValid = False
                                Else


                                    ' The extension counts from whichever is later, the stop date
                                    ' or now. A date three days past becomes now plus 30 days, and
                                    ' a date two days ahead becomes now plus 32 days.
                                    If stopDate < Now Then
                                        stopDate = Now
                                    End If

                                    stopDate = stopDate.AddDays(30)

                                    regKey = ""

                                    ' The key is rebuilt from parts 0 to 2, then the subscription
                                    ' flag, then the new short date. This keeps the same
                                    ' pipe-separated layout that was parsed above.
                                    For i As Integer = 0 To 2
                                        If regKey.Length > 0 Then
                                            regKey &= "|"
                                        End If
                                        regKey &= keyParts(i)

                                    Next

                                    If runSub Then
                                        regKey = u.EndsWith(regKey, "|") & "1"
                                    Else
                                        regKey = u.EndsWith(regKey, "|") & "0"
                                    End If

                                    regKey = u.EndsWith(regKey, "|") & stopDate.ToShortDateString

                                    Try
                                        ' The renewed key is encrypted back into the
                                        ' RegistrationKey appSettings entry of web.config. Any
                                        ' failure while doing so is ignored, and the in-memory
                                        ' stopDate still carries the extension.
                                        Dim displayFile As String = u.EndsWith(u.MapPath(""), "\") & "web.config"


                                        If u.FileExists(displayFile) Then
                                            Dim xmlDocWC As XmlDocument = New XmlDocument
                                            xmlDocWC.Load(displayFile)
                                            Dim nodeList As XmlNodeList
                                            Dim node As XmlNode
                                            Dim appSetNode As XmlNode

                                            appSetNode = xmlDocWC.GetElementsByTagName("appSettings").Item(0)
                                            nodeList = appSetNode.ChildNodes

                                            For i As Integer = 0 To nodeList.Count
                                                node = nodeList(i)
                                                If Not IsNothing(node) Then
                                                    If node.Name = "add" Then


                                                        Dim nodeName As String = u.XMLGetAttrValue(node, "key")

                                                        If nodeName = "RegistrationKey" Then
                                                            node.Attributes.RemoveNamedItem("value")
                                                            u.XMLSetAttrValue(xmlDocWC, node, "value", m.Encrypt(regKey, "<registration-passphrase>", True))
                                                            Exit For
                                                        End If
                                                    End If

                                                End If
                                            Next

                                            xmlDocWC.Save(displayFile)

                                        End If

                                    Catch ex As Exception

                                    End Try

                                    maxUsers = -1


                                End If


                            End If
                        Catch ex As Exception
                            msRegistrationError = "Unable to connect to the Evrebex Admin server."
                            keyValid = False

                            ' If the service cannot be reached, a key that has an explicit stop
                            ' date stays valid. The stop-date check below then decides, which
                            ' gives a grace period until that date.
                            If keyParts.Length = 5 Then
                                If keyParts(4).Length > 0 Then
                                    maxUsers = -1
                                    keyValid = True
                                End If
                            End If

                        End Try
                    Catch ex As Exception
                        msRegistrationError = "Unable to connect to the Evrebex Admin server."
                        keyValid = False
                    End Try
                End If
            End If


            ' A stop date that has passed, including one not extended above, clears the cached
            ' registration and returns False at once.
            If Now > stopDate Then
                curContext.Application.Lock()
                curContext.Application("AppRegistrationKey") = ""
                curContext.Application("MaxUserCount") = 0
                curContext.Application.UnLock()
                msRegistrationError = "In order to have continued access, a new key is required. Visit our <a href=""https://support.vendor.example/registration-key-update"">help guide</a> to learn more. If you are still having difficulty please email support@vendor.example."
                Return False
            End If


            ' The key is bound to one server, compared by machine name without regard to case.
            If curContext.Server.MachineName.ToUpper = keyParts(0).ToUpper Then
                ' A two-part key allows exactly one company. Otherwise part 2 sets the limit, and
                ' a value of 0 or less skips the company count.
                If keyParts.Length = 2 Then
                    maxCompanies = 1
                Else
                    maxCompanies = CShort(keyParts(2))
                End If

                If maxCompanies > 0 Then


                    d.RemoveParameters()

                    ' Only unlocked top-level companies (no OwnerCompanyKey) count toward the
                    ' limit.
                    dr = d.ExecuteDataRow(CommandType.Text, "Select Count(*) as CompCount from tCompany (nolock) Where OwnerCompanyKey IS NULL and ISNULL(Locked, 0) = 0")

                    If u.OverrideNull(dr("CompCount"), 0) > maxCompanies Then
                        msRegistrationError = "You have exceeded your maximum company count of: " & maxCompanies
                        keyValid = False
                    End If

                End If

                ' A user limit of -1 skips the count and leaves maxUsers at its current value.
                ' Otherwise the limit is compared to active, non-client users in unlocked
                ' companies. For example, a limit of 25 with 26 such users fails.
                If CInt(keyParts(1)) > -1 Then

                    d.RemoveParameters()

                    dr = d.ExecuteDataRow(CommandType.Text, "Select Count(*) as CompCount from tUser u (nolock) inner join tCompany c (nolock) on ISNULL(u.OwnerCompanyKey, u.CompanyKey) = c.CompanyKey Where u.UserID is not null and u.Active = 1 and ISNULL(c.Locked, 0) = 0 and ISNULL(u.ClientVendorLogin, 0) = 0")

                    If u.OverrideNull(dr("CompCount"), 0) > u.OverrideBlank(keyParts(1), 0, "") Then
                        msRegistrationError = "You have exceeded your maximum user count of: " & u.OverrideBlank(keyParts(1), 0, "")
                        keyValid = False
                    Else
                        maxUsers = u.OverrideBlank(keyParts(1), 0, "")
                    End If
                End If

            Else
                msRegistrationError = "The Machine ID does not match the registration key."
                keyValid = False
            End If


            ' Per-level limits use the format "level:max|level:max". With "1:10|2:5" and 6 active
            ' level-2 users, the check fails with the message "Level 2 (6 of: 5)".
            Dim levelList As String = m.Decrypt(u.GetAppSetting("UserLevels"), "<registration-passphrase>", True)

            If levelList.Length > 0 Then
                Dim levels() As String = levelList.Split("|")

                For Each item As String In levels
                    Dim pieces() As String = item.Split(":")
                    Dim level As Int16 = u.OverrideBlank(pieces(0), 0, "")
                    Dim maxCount As Long = u.OverrideBlank(pieces(1), 0, "")


                    d.RemoveParameters()

                    dr = d.ExecuteDataRow(CommandType.Text, "Select Count(*) as CompCount from tUser Where UserID is not null and Active = 1 and ISNULL(ClientVendorLogin, 0) = 0 and RightLevel = " & level)

                    If maxCount < u.OverrideNull(dr("CompCount"), 0) Then
                        msRegistrationError = "You have exceeded the maximum users at Level " & level & " (" & u.OverrideNull(dr("CompCount"), 0) & " of: " & maxCount & ")"
                        keyValid = False

                    End If


                Next

            End If

            ' MaxUserCount stores the user limit from the key, or -1 when no limit was checked or
            ' the subscription was renewed.
            If keyValid Then
                curContext.Application.Lock()
                curContext.Application("AppRegistrationKey") = "REGISTERED"
                curContext.Application("MaxUserCount") = maxUsers
                curContext.Application.UnLock()
                Return True
            Else
                curContext.Application.Lock()
                curContext.Application("AppRegistrationKey") = ""
                curContext.Application("MaxUserCount") = 0
                curContext.Application.UnLock()

                If msRegistrationError.Length > 0 Then
                    appendError(msRegistrationError)
                End If

                Return False
            End If
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Checks the request token in order: the fixed internal-app token, then the per-user cache in
    ''' application state, then the user row's RequestToken. A match from the database is cached by
    ''' user key for later requests.
    ''' </summary>
    Public Function ValidateRequestToken(ByVal reqToken As String, ByVal app As String) As Boolean
        Try
            If userKey > 0 Then

                If reqToken.Length > 0 Then

                    If app = "internal" Then
                        If u.Decrypt(reqToken) = "<internal-request-token>" Then
                            Return True
                        End If
                    End If


                    If Current.Application("RequestTokens") IsNot Nothing Then

                        ' The cache is keyed by the user key as a string, so a token stored for
                        ' one user never satisfies another.
                        If Current.Application("RequestTokens")(userKey.ToString) = reqToken Then
                            Return True
                        End If

                    End If

                    Dim r As DataRow = f.GetUserRow(userKey)

                    If u.OverrideBlank(r("RequestToken")) = reqToken Then
                        If Current.Application("RequestTokens") Is Nothing Then
                            Current.Application.Lock()
                            Current.Application("RequestTokens") = New ASObject
                            Current.Application("RequestTokens").Add(userKey.ToString, reqToken)
                            Current.Application.UnLock()
                        Else
                            Current.Application.Lock()
                            Current.Application("RequestTokens")(userKey.ToString) = reqToken
                            Current.Application.UnLock()
                        End If
                        Return True
                    End If

                End If
            Else
                ' With no positive userKey, the request is accepted only when the decrypted token
                ' contains the guest-login marker.
                Dim s As String = u.Decrypt(reqToken)
                If s.Contains("|GuestLogin") Then Return True
            End If

            msRequestTokenError = "Authorization failed.  Please logout and sign back in before retrying your request."
            Return False
        Catch ex As Exception
            u.logError(ex.Message & ex.StackTrace)
            Return False
        End Try
    End Function

    Protected Sub addIdentity(ByVal identity As Long)
        response("identity") = identity
    End Sub

    ''' <summary>
    ''' Reads the named output parameter from the last DAL call and also writes it to
    ''' response("identity"). It therefore has to follow the insert that produced it.
    ''' </summary>
    Protected Function addIdentity(Optional ByVal paramName As String = "@oIdentity") As Long
        Dim identityVal As Long
        identityVal = d.GetIdentity(paramName)
        addIdentity(identityVal)
        Return identityVal
    End Function

    ''' <summary>
    ''' The company-level lab check from Functions is tried first. Failing that, a per-user session
    ''' flag named "LAB_" plus labID can still grant the lab.
    ''' </summary>
    Protected Function hasLab(ByVal labID As String) As Boolean
        Dim f As New Functions
        If f.hasLab(companyKey, userKey, labID) = True Then Return True

        Dim userSession As New DBSession
        userSession.Load("user", userKey)
        Return u.OverrideBlank(u.DBBool(userSession.Session("LAB_" & labID)), False, "")
    End Function

    ''' <summary>
    ''' Finishes the handler by stamping the client-vendor flag and running setEndTime. Derived
    ''' handlers that override it must still reach setEndTime, or timing and log completion are
    ''' lost.
    ''' </summary>
    Protected Overridable Function setResponse() As ASObject
        response("isClientVendorLogin") = isClientVendorLogin
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Derived handlers override this to name the right that checkAccess uses when it is given no
    ''' rightList.
    ''' </summary>
    Protected Overridable ReadOnly Property actionRightID() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Rights are built on first access from the current userKey and companyKey. Touching any
    ''' rights-based member before initRequest or applyAsUserKey binds them to the earlier keys,
    ''' unless the setter replaces them.
    ''' </summary>
    Public Property permissions() As Rights
        Get
            If _permissions Is Nothing Then _permissions = New Rights(userKey, companyKey, True)
            Return _permissions
        End Get
        Set(ByVal value As Rights)
            _permissions = value
        End Set
    End Property
    Private _permissions As Rights

    Protected ReadOnly Property timeZoneIndex() As Long
        Get
            Return permissions.TimeZoneIndex
        End Get
    End Property
    Protected ReadOnly Property culture() As Int32
        Get
            Return permissions.Culture
        End Get
    End Property
    Protected ReadOnly Property printCulture() As Int32
        Get
            Return permissions.printCulture
        End Get
    End Property
    Protected ReadOnly Property userName() As String
        Get
            Return permissions.FullName
        End Get
    End Property
    ''' <summary>
    ''' Gives the user's local date by converting UTC with their time zone index and cutting it to
    ''' the date. It falls back to the server's date when there is no user record or the conversion
    ''' fails.
    ''' </summary>
    Protected ReadOnly Property Today() As Date
        Get
            Try
                If Not permissions.user Is Nothing Then
                    Return CDate(u.ToLocalTime(Now.ToUniversalTime, CInt(timeZoneIndex)).ToShortDateString)
                Else
                    Return CDate(Now.ToShortDateString)
                End If
            Catch ex As Exception
                Return CDate(Now.ToShortDateString)
            End Try
        End Get
    End Property

    Protected ReadOnly Property userEmail() As String
        Get
            Return permissions.Email
        End Get
    End Property


    Protected Function loadRights(Optional ByVal rightIDs As String = "", Optional ByVal setGroup As String = "") As ASObject
        Return permissions.loadRights(rightIDs, setGroup)
    End Function
    ''' <summary>
    ''' On success the handler acts as the target user for the rest of the request. companyKey is
    ''' unchanged, and loggedUserKey still holds the caller.
    ''' </summary>
    Protected Function applyAsUserKey() As Boolean
        ' parms must be set, since it is indexed here. A missing or blank asUserKey reads as 0,
        ' which means no switch.
        Dim asUserKey As Long = u.OverrideBlank(parms("asUserKey"), 0, "")
        If asUserKey <= 0 OrElse asUserKey = userKey Then
            'Not requesting to be acted upon as a different user
            Return True
        End If

        'Acting as a different user is only allowed when the target user is a client vendor
        'login owned by the caller's company, and the caller is an admin or has the
        'editOtherContacts right.
        Dim targetUserRow As DataRow = f.GetUserRow(asUserKey)
        Dim allowed As Boolean = (Not targetUserRow Is Nothing AndAlso
            u.OverrideNull(targetUserRow("ClientVendorLogin"), 0) = 1 AndAlso
            u.OverrideNull(targetUserRow("OwnerCompanyKey"), 0) = companyKey AndAlso
            (f.UserIsAdmin(userKey) OrElse f.GetUserRight(userKey, "editOtherContacts")))

        If Not allowed Then
            u.logDebug("[AUTH] asUserKey refused user=" & userKey & " company=" & companyKey & " asUser=" & asUserKey & " method=" & methodName)
            appendError("Invalid Authentication")
            Return False
        End If

        userKey = asUserKey
        Return True
    End Function

    Protected Function getRight(ByVal rightID As Object) As Boolean
        Return permissions.getRight(rightID)
    End Function
    Protected Function hasRight(ByVal rightsList As String, Optional ByVal anyRight As Boolean = True) As Boolean
        Return permissions.hasRight(rightsList, anyRight)
    End Function
    Protected Function hasCustomization(ByVal modName As String) As Boolean
        Return permissions.hasCustomization(modName)
    End Function
    Protected Sub packageSetup(ByVal data As ASObject, Optional ByVal sessionIDs As String = "", Optional ByVal rightsList As String = "", Optional ByVal pref As String = "", Optional ByVal settingsGroups As String = "", Optional ByVal companyCounts As String = "")
        permissions.packageSetup(data, sessionIDs, rightsList, pref, settingsGroups, companyCounts)
    End Sub
    ''' <summary>
    ''' An empty rightList means the handler's actionRightID is used, and a single space means no
    ''' rights are required. Client-vendor logins always pass allowClient as True. The elapsed time
    ''' in seconds is stored under response("checkAccess").
    ''' </summary>
    Public Function checkAccess(Optional ByVal entity As String = "", Optional ByVal entityKey As Long = 0, Optional ByVal rightList As String = "", Optional ByVal anyRight As Boolean = True, Optional ByVal allowGuest As Boolean = False, Optional ByVal allowClient As Boolean = False, Optional ByVal entityGuid As String = "") As Boolean
        If response Is Nothing Then response = New ASObject
        Dim startTime As Date = Now
        If rightList.Length = 0 Then
            rightList = actionRightID
        ElseIf rightList = " " Then 'use empty action right list
            rightList = ""
        End If

        If isClientVendorLogin Then allowClient = True
        Dim result As Boolean = permissions.checkAccess(companyKey, entity, entityKey, rightList, anyRight, allowGuest, allowClient, entityGuid)
        Dim endTime As Date = Now
        response("checkAccess") = (endTime.Ticks - startTime.Ticks) / 10000000
        Return result
    End Function
    Protected Function resolveOwnReportFile(ByVal fileName As String) As String
        Dim f As String = HttpUtility.UrlDecode(u.OverrideBlank(fileName))

        Dim result As String = ""

        ' The shared report folder is tried first, only when CommonFilePath is set and
        ' SaveReportsLocal is 0. The application's own report_files folder is the fallback when
        ' the first lookup yields nothing.
        If u.GetAppSetting("CommonFilePath").Length > 0 AndAlso u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
            result = ownReportFile(u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files", f)
        End If

        If result.Length = 0 Then
            result = ownReportFile(Current.Server.MapPath("report_files/"), f)
        End If

        Return result

    End Function
    ''' <summary>
    ''' Returns a path only for an existing file under reportRoot whose name starts with the user's
    ''' key and an underscore. With root C:\r and user 42, C:\r\42_a.pdf qualifies, while
    ''' C:\r\4_a.pdf and C:\r\420_a.pdf do not.
    ''' </summary>
    Private Function ownReportFile(ByVal reportRoot As String, ByVal relativePath As String) As String
        Dim f As String = u.ResolveUnderRoot(reportRoot, relativePath)
        If f.Length = 0 Then Return ""
        If Not f.StartsWith(u.EndsWith(Path.GetFullPath(reportRoot), Path.DirectorySeparatorChar) & userKey.ToString & "_", StringComparison.OrdinalIgnoreCase) Then Return ""
        If Not u.FileExists(f) Then Return ""
        Return f
    End Function
    Protected Function getGroupSettings(ByVal groupID As String) As ASObject
        Return permissions.getGroupSettings(groupID)
    End Function
    Protected Function getSettings(ByVal sessionIDs As String, Optional ByVal groupID As String = "") As ASObject
        Return permissions.getSettings(sessionIDs, groupID)
    End Function
    Protected Function loadPreferences(Optional ByVal preferences As String = "") As ASObject
        Return permissions.loadPreferences(companyKey, preferences)
    End Function
    ''' <summary>
    ''' Loads just the one preference and returns its value, or Nothing when the load gives no
    ''' object.
    ''' </summary>
    Protected Function getPreference(ByVal preference As String) As Object
        Dim result As ASObject = loadPreferences(preference)
        If Not result Is Nothing Then Return result(preference)
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a boolean flag from parms, False when it is missing or blank. The parameter name
    ''' defaults to "loaded".
    ''' </summary>
    Protected Function loaded(Optional ByVal loadedParmName As String = "loaded") As Boolean
        Return u.OverrideBlank(parms(loadedParmName), False, "")
    End Function

    Protected ReadOnly Property parmsForTest() As String
        Get
            Return u.getROParmsForTest(parms, "ro")
        End Get
    End Property
    Private tempAutomationList As ArrayList
    ''' <summary>
    ''' Until response exists, the list lives in tempAutomationList. The first get after response
    ''' exists moves that list into response, or creates an empty one, so events queued early are
    ''' not lost.
    ''' </summary>
    Public Property automationList() As ArrayList
        Get
            If Me.response Is Nothing Then Return tempAutomationList
            If response("automationList") Is Nothing Then
                If Not tempAutomationList Is Nothing Then
                    response("automationList") = tempAutomationList
                    tempAutomationList = Nothing
                Else
                    response("automationList") = New ArrayList
                End If
            End If
            Return response("automationList")
        End Get
        Set(ByVal value As ArrayList)
            If response Is Nothing Then
                tempAutomationList = value
            Else
                response("automationList") = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' A project status event also queues a task status event, which is added before the project
    ''' event. When response is Nothing, events go to resp's list if one is given and are otherwise
    ''' dropped.
    ''' </summary>
    Protected Sub addAutomationEvent(ByVal scope As String, ByVal trigger As String, ByVal triggeringEntityKey As Long, Optional ByVal originalData As String = "", Optional ByVal newData As String = "", Optional ByVal otherData As ASObject = Nothing, Optional ByVal thisScopeOnly As Boolean = False, Optional ByVal resp As ASObject = Nothing)

        If Not thisScopeOnly Then
            'automatically add events for project status changes
            Select Case scope
                Case "project"
                    If trigger = "status" Then addAutomationEvent("task", "status", triggeringEntityKey, originalData, newData, otherData, False, resp)
            End Select
        End If

        Dim ao As New ASObject
        ao("scope") = scope
        ao("trigger") = trigger
        ao("triggeringEntityKey") = triggeringEntityKey
        ao("eventData") = u.createAutomationEventData(originalData, newData, otherData)

        If response Is Nothing Then
            If Not resp Is Nothing Then
                If resp("automationList") Is Nothing Then resp("automationList") = New ArrayList
                resp("automationList").Add(ao)
            End If
        Else
            automationList.Add(ao)
        End If
    End Sub

    ''' <summary>
    ''' Appends through automationList, so a response or an earlier list must exist. Nothing and
    ''' empty lists are ignored.
    ''' </summary>
    Protected Sub mergeAutomationEvents(ByVal otherAutomationList As ArrayList)
        If otherAutomationList Is Nothing Then Return
        If otherAutomationList.Count = 0 Then Return
        automationList.AddRange(otherAutomationList)
    End Sub
    ''' <summary>
    ''' These helpers pass straight through to the shared RemoteObjectRequest routines, which read
    ''' tables, rows and errors from another response object.
    ''' </summary>
    Protected Function getDataTable(ByVal response As ASObject, Optional ByVal tableName As String = "table") As DataTable
        Return RemoteObjectRequest.getDataTable(response, tableName)
    End Function
    Protected Function getDataRow(ByVal response As ASObject, Optional ByVal tableName As String = "table") As DataRow
        Return RemoteObjectRequest.getDataRow(response, tableName)
    End Function
    Protected Function getASObjectFromFirstRow(ByVal response As ASObject, Optional ByVal tableName As String = "table", Optional ByVal includeNullColumnValue As Boolean = False) As ASObject
        Return RemoteObjectRequest.getASObjectFromFirstRow(response, tableName, includeNullColumnValue)
    End Function
    Protected Function getArrayFromDataTable(ByVal dt As DataTable, Optional ByVal includeNullColumnValue As Boolean = False) As Array
        Return RemoteObjectRequest.getArrayFromDataTable(dt, includeNullColumnValue)
    End Function
    Protected Function getArrayFromDataTable(ByVal response As ASObject, Optional ByVal tableName As String = "table", Optional ByVal includeNullColumnValue As Boolean = False) As Array
        Return RemoteObjectRequest.getArrayFromDataTable(response, tableName, includeNullColumnValue)
    End Function
    Protected Function responseErrorsExist(ByVal response As ASObject) As Boolean
        Return RemoteObjectRequest.responseErrorsExist(response)
    End Function
    Protected Function getResponseErrorMessage(ByVal response As ASObject) As String
        Return RemoteObjectRequest.getResponseErrorMessage(response)
    End Function
    Protected Function getASObjectFromDataRow(ByVal row As DataRow, Optional ByVal includeNullColumnValue As Boolean = False) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRow(row, includeNullColumnValue)
    End Function
    Protected Function getASObjectFromDataRow(ByVal tbl As DataTable, Optional ByVal includeNullColumnValue As Boolean = False) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRow(tbl, includeNullColumnValue)
    End Function
    Protected Function getASObjectFromDataRow(ByVal row As DataRowView, Optional ByVal includeNullColumnValue As Boolean = False) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRow(row, includeNullColumnValue)
    End Function
    Protected Function getASObjectFromDataRows(ByVal listOfRows As ArrayList) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRows(listOfRows)
    End Function
    ''' <summary>
    ''' Wraps the raw object in a DataManager and delegates to the DataManager overload. The
    ''' returned array is the kind of key map that findKey searches.
    ''' </summary>
    Public Function updateDM(ByVal dm As ASObject, ByVal tableName As String, ByVal primaryKeyField As String,
                              ByRef insertFunction As DataManager.UpdateMethodCall, ByVal updateFunction As DataManager.UpdateMethodCall,
                              ByVal deleteFunction As DataManager.DeleteMethodCall, Optional sortInserted As Boolean = False) As Array
        Return updateDM(New DataManager(dm), tableName, primaryKeyField, insertFunction, updateFunction, deleteFunction, sortInserted)
    End Function
    Public Function updateDM(ByVal dm As DataManager, ByVal tableName As String, ByVal primaryKeyField As String,
                              ByRef insertFunction As DataManager.UpdateMethodCall, ByVal updateFunction As DataManager.UpdateMethodCall,
                              ByVal deleteFunction As DataManager.DeleteMethodCall, Optional sortInserted As Boolean = False) As Array
        Return dm.update(tableName, primaryKeyField, insertFunction, updateFunction, deleteFunction, sortInserted)
    End Function

    ''' <summary>
    ''' Returns the first positive NewKey whose OldKey matches, or 0 when there is none. For
    ''' example, with rows (-3→120) and (-4→0), oldKey -3 gives 120 and -4 gives 0.
    ''' </summary>
    Protected Function findKey(ByVal keyMapArray As Array, ByVal oldKey As Long) As Long
        Dim newKey As Long = Nothing

        For Each rw In keyMapArray
            If rw.OldKey = oldKey AndAlso rw.NewKey > 0 Then newKey = rw.NewKey
            If newKey > 0 Then Exit For
        Next

        Return newKey
    End Function
    ''' <summary>
    ''' Replaces all child links for one entity and key with the comma-separated childrenKeys, in
    ''' one transaction. It returns False when entity or entityKey is blank or zero, or when any key
    ''' is not numeric. An empty childrenKeys fails that check, so nothing is deleted.
    ''' </summary>
    Public Function updateChildEntityTable(ByVal tbl As String, ByVal entity As String, ByVal entityKey As Long, ByVal childKeyField As String, ByVal childrenKeys As String) As Boolean

        If u.OverrideBlank(entity).Length = 0 Or u.OverrideBlank(entityKey, 0, "") = 0 Then
            Return False
        End If

        ' A TOP 1 query is used only to read the schema. The columns are present even when no rows
        ' come back, so the CompanyKey test works on an empty table.
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "Select TOP 1 * FROM " & tbl & " (NOLOCK);")

        Dim bCompanyKey As Boolean = False


        For Each col In dt.Columns
            If col.ColumnName = "CompanyKey" Then
                bCompanyKey = True
                Exit For
            End If
        Next

        Dim sql As String = ""
        Dim aKey As Array = childrenKeys.Split(",")
        ' Single quotes in the entity name are doubled before it is placed in a SQL string
        ' literal.
        Dim safeEntity As String = entity.Replace("'", "''")

        ' When the table has a CompanyKey column, both the delete and the inserts are limited to
        ' the current companyKey.
        If bCompanyKey Then
            sql = "DELETE " & tbl & " WHERE CompanyKey = " & companyKey.ToString & " And Entity = '" & safeEntity & "' AND EntityKey = " & entityKey.ToString & ";"
        Else
            sql = "DELETE " & tbl & " WHERE Entity = '" & safeEntity & "' AND EntityKey = " & entityKey.ToString & ";"
        End If


        ' The batch is built entirely before any write. For example, "5,9" produces one delete
        ' followed by two inserts, and "5,x" returns False with nothing run.
        For Each k In aKey
            If Not IsNumeric(k) Then Return False
            If bCompanyKey Then
                sql &= "INSERT INTO " & tbl & "(Entity, EntityKey, " & childKeyField & ", CompanyKey) VALUES ('" & safeEntity & "', " & entityKey.ToString & ", " & k.ToString & "," & companyKey.ToString & ");"
            Else
                sql &= "INSERT INTO " & tbl & "(Entity, EntityKey, " & childKeyField & ") VALUES ('" & safeEntity & "', " & entityKey.ToString & ", " & k.ToString & ");"
            End If


        Next


        ' Keeping the connection open lets the begin, the batch and the commit share one
        ' connection. Auto-close is restored on both the success and rollback paths.
        d.AutoCloseConnection = False
        d.BeginTransaction()
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            d.RollbackTransaction()
            d.AutoCloseConnection = True
            Return False
        End Try
        d.CommitTransaction()
        d.AutoCloseConnection = True

        Return True

    End Function
    ''' <summary>
    ''' Works like updateChildEntityTable, but the links are identified by a parent key column and
    ''' value instead of an entity name. The same numeric-key rule, CompanyKey scoping and
    ''' single-transaction batch apply.
    ''' </summary>
    Public Function updateChildTable(ByVal tbl As String, ByVal parentKeyfield As String, ByVal parentKey As Long, ByVal childKeyField As String, ByVal childrenKeys As String) As Boolean

        If u.OverrideBlank(parentKeyfield).Length = 0 Or u.OverrideBlank(parentKey, 0, "") = 0 Then
            Return False
        End If

        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "SELECT TOP 1 * FROM " & tbl & " (NOLOCK);")

        Dim bCompanyKey As Boolean = False


        For Each col In dt.Columns
            If col.ColumnName = "CompanyKey" Then
                bCompanyKey = True
                Exit For
            End If
        Next

        Dim sql As String = ""
        Dim aKey As Array = childrenKeys.Split(",")

        ' The delete clears every existing link for this parent, so childrenKeys must list the
        ' full set that should remain.
        If bCompanyKey Then
            sql = "DELETE " & tbl & " WHERE " & parentKeyfield & " = " & parentKey.ToString & " AND CompanyKey = " & companyKey.ToString & ";"
        Else
            sql = "DELETE " & tbl & " WHERE " & parentKeyfield & " = " & parentKey.ToString & ";"
        End If


        For Each k In aKey
            If Not IsNumeric(k) Then Return False
            If bCompanyKey Then
                sql &= "INSERT INTO " & tbl & "(" & parentKeyfield & ", " & childKeyField & ", CompanyKey) VALUES (" & parentKey.ToString & "," & k.ToString & "," & companyKey.ToString & ");"
            Else
                sql &= "INSERT INTO " & tbl & "(" & parentKeyfield & ", " & childKeyField & ") VALUES (" & parentKey.ToString & "," & k.ToString & ");"
            End If


        Next

        ' A failed batch is rolled back in full and the method returns False, so a partial
        ' replacement is never committed.
        d.AutoCloseConnection = False
        d.BeginTransaction()
        Try
            d.ExecNonQuery(CommandType.Text, sql, True)
        Catch ex As Exception
            d.RollbackTransaction()
            d.AutoCloseConnection = True
            Return False
        End Try
        d.CommitTransaction()
        d.AutoCloseConnection = True
        Return True

    End Function

End Class
