' Wraps the HMRC VAT and sandbox test REST endpoints for one company and user, returning each
' result as the ASObject produced by setResponse(). Each VAT method follows the same sequence:
' read criteria from the request, clamp the date range where there is one, and get a bearer token
' from getOAuthToken. It then adds fraud-prevention headers built from the browser's screenVars,
' sends an HttpWebRequest, and deserializes the JSON body into data("apiResponse"). Token, refresh
' token, expiry and scope are loaded from the user's AppSession in init and written back by
' updateToken, so later instances reuse them. When no usable token exists, getOAuthToken puts an
' authorize URL under data("apiResponse")("redirect") and the caller skips the request; that URL
' carries the serialized, encrypted State. Failures are caught and recorded through appendError
' codes instead of being rethrown.
Imports System.Net
Imports com.TheSilentGroup.Fluorine
Imports Newtonsoft.Json
Imports System.IO
Imports System.Text
Imports GALTEVIO.Framework.Converters
Imports System.Web
Imports System.Reflection

''' <summary>
''' Members such as data, response, userKey, companyKey, isSynchronous, initRequest, appendError and
''' setResponse are not declared in this class, so they come from RemoteObjectHandler or elsewhere
''' in the project.
''' </summary>
Public Class HMRC
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' The application client ID, sent in the token requests and the authorize URL; init replaces
    ''' all three credentials when test mode is on.
    ''' </summary>
    Private _clientID As String = "YOUR_HMRC_CLIENT_ID"
    ''' <summary>
    ''' Server token used as the bearer for application-level calls (hello application, create test
    ''' user, fraud header validation), which need no user authorization.
    ''' </summary>
    Private _serverToken As String = "YOUR_HMRC_SERVER_TOKEN"
    ''' <summary>
    ''' Client secret sent only in the token endpoint bodies of getOAuthToken and refreshAuthToken.
    ''' </summary>
    Private _clientSecret As String = "YOUR_HMRC_CLIENT_SECRET"
    ''' <summary>
    ''' Every endpoint URL, including OauthGetTokenURI and OAuthAuthorizeURI, is built from this
    ''' base, so changing it in init moves all calls to the other environment together.
    ''' </summary>
    Private _apiBaseURI As String = "https://api.service.hmrc.gov.uk" 'Test URL - "https://test-api.service.hmrc.gov.uk"
    ''' <summary>
    ''' An empty string means "no access token"; getOAuthToken tests Length = 0 to decide whether to
    ''' refresh or redirect.
    ''' </summary>
    Private _authToken As String = ""
    ''' <summary>
    ''' The 1900 default puts the expiry far in the past, so getOAuthToken's expiry test treats a
    ''' fresh instance as expired until a saved or new token sets a real value.
    ''' </summary>
    Private _authTokenExp As Date = "#1/1/1900 12:00:00#"
    ''' <summary>
    ''' Exchanged for a new access token by refreshAuthToken; an empty value makes getOAuthToken
    ''' fall back to sending the user to the authorize URL.
    ''' </summary>
    Private _refreshToken As String = ""
    ''' <summary>
    ''' VAT registration number placed unencoded into every /organisations/vat/ path; it is loaded
    ''' in init and can be changed and persisted through the VRN property.
    ''' </summary>
    Private _vrn As String = ""
    ''' <summary>
    ''' Carries company, user, scope and the pending method and data; OAuthAuthorizeURI serializes
    ''' it into the OAuth state parameter, so fields set here travel through the authorization
    ''' redirect.
    ''' </summary>
    Private _state As New State
    ''' <summary>
    ''' Reported by HasAuthToken; set when a saved token is found or a token is obtained, and
    ''' cleared by removeToken.
    ''' </summary>
    Private _hasAuthToken As Boolean = False

    ''' <summary>
    ''' Shares the caller's State object rather than copying its fields, so later changes to Scope
    ''' or Method here are visible to the caller.
    ''' </summary>
    Public Sub New(State As State)
        _state = State
        init()
    End Sub

    ''' <summary>
    ''' Fills the default State created by the field initializer; Scope keeps whatever that State
    ''' starts with, and init may then take the saved scope.
    ''' </summary>
    Public Sub New(CompanyKey As Long, UserKey As Long)
        _state.CompanyKey = CompanyKey
        _state.UserKey = UserKey
        init()
    End Sub

    ''' <summary>
    ''' Giving a Scope here stops init from replacing it with the scope saved with the stored token.
    ''' </summary>
    Public Sub New(CompanyKey As Long, UserKey As Long, Scope As String)
        _state.CompanyKey = CompanyKey
        _state.UserKey = UserKey
        _state.Scope = Scope
        init()
    End Sub

    ''' <summary>
    ''' Rebuilds the State from JSON text holding CompanyKey, UserKey, Scope, Method and Data,
    ''' matching the fields OAuthAuthorizeURI serializes.
    ''' </summary>
    Public Sub New(State As String)
        Try
            Dim jSON As New WJsonSerializer(), o As ASObject
            ' The deserializer returns an ASObject keyed by property name; a missing key or a
            ' value that CType cannot convert raises an exception.
            o = jSON.DeserializeObject(State)
            _state.CompanyKey = CType(o("CompanyKey"), Long)
            _state.UserKey = CType(o("UserKey"), Long)
            _state.Scope = CType(o("Scope"), String)
            _state.Method = CType(o("Method"), String)
            _state.Data = CType(o("Data"), String)
            init()
        Catch ex As Exception
            ' Any failure in parsing or in init lands here as error -9999, and the instance is
            ' left with whatever fields were set before the failure.
            appendError(-9999, "row", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any API method: it prepares the response containers, copies the keys into
    ''' the base fields, loads the saved token and VRN, and picks the environment.
    ''' </summary>
    Private Sub init()
        Dim authToken As ASObject, appSession As AppSession

        'Set up sync process
        isSynchronous = True 'set this in Init() when requires synchronous operation
        ' Synchronous mode is set before initRequest is called.
        initRequest(New ASObject, True, False)
        ' Seeding apiResponse with an empty ASObject lets later code assign
        ' data("apiResponse")("return") or ("redirect") directly without first creating the parent
        ' object.
        data.Add("apiResponse", New ASObject)

        'Set references from state object to session classes
        userKey = _state.UserKey
        ' userKey must be set before the AppSession below is created from it; otherwise the token
        ' and VRN would be read for the wrong user.
        companyKey = _state.CompanyKey

        'Try to get authentication token
        Dim jSON As New WJsonSerializer()
        appSession = New AppSession(userKey)
        ' The token is stored as serialized JSON under "authToken" in the "hmrc" group;
        ' updateToken writes the same four keys that are read back here.
        authToken = jSON.DeserializeObject(appSession.getValue("authToken", "", "hmrc"))
        ' With nothing saved, every token field keeps its default, so the first API call goes
        ' through the authorize-redirect branch of getOAuthToken.
        If Not authToken Is Nothing Then
            _authTokenExp = OverrideBlank(authToken("AuthTokenExpiration"), "#1/1/1900 12:00:00#")
            _refreshToken = OverrideBlank(authToken("RefreshToken"))
            _authToken = OverrideBlank(authToken("AuthToken"))
            ' A scope already present on the State takes priority; the saved scope is used only
            ' when the State's scope is empty.
            If _state.Scope.Length = 0 Then _state.Scope = OverrideBlank(authToken("Scope"))
            ' This flag records only that a saved token object was found, not that the access
            ' token inside it is still valid.
            _hasAuthToken = True
        End If

        'Get organisation's VRN
        _vrn = appSession.getValue("vrn", "", "hmrc")

        'Set up test scenario environment
        If OverrideBlank(GetAppSetting("HMRC_TEST_MODE"), "False") = "True" Then
            _clientID = "YOUR_HMRC_TEST_CLIENT_ID"
            _serverToken = "YOUR_HMRC_TEST_SERVER_TOKEN"
            _clientSecret = "YOUR_HMRC_TEST_CLIENT_SECRET"
            _apiBaseURI = "https://test-api.service.hmrc.gov.uk"
        End If
    End Sub

#Region "Vat Returns"

    ''' <summary>
    ''' Get VAT returns obligations
    ''' </summary>
    ''' <param name="request">A set of request parameters with the following format: {
    ''' criteria: { 
    '''     From: From and To dateRange must not be more than a year apart
    '''     To: Date
    '''     Status: Fulfilled, Open
    '''     Scenario: NOT CONTRACT 
    ''' }</param>
    ''' <returns>Response object with the VAT obligations in response.data.apiResponse</returns>
    Public Function getVatObligations(request As ASObject) As ASObject
        ' criteria holds the query fields and screenVars holds the browser values needed for the
        ' fraud-prevention headers.
        Dim Criteria As ASObject = request("criteria")
        Dim ScreenVars As ASObject = request("screenVars")
        Dim startDate As String = OverrideBlank(Criteria("From"))
        Dim datefrom As Date = #1/1/1900#
        Dim endDate As String = OverrideBlank(Criteria("To"))
        Dim dateTo as Date = Today
        Dim obStatus As String = OverrideBlank(Criteria("Status"))
        Dim testScenario As String = OverrideBlank(Criteria("Scenario"))
        Dim criteriaStr As String = ""
        Dim jSONobj As New WJsonSerializer()
        Dim me2 As New HMRC(CompanyKey,UserKey)

        ' Method and Data are recorded before getOAuthToken runs, so an authorize redirect built
        ' by that call carries the pending request inside the serialized State.
        _state.Method = "getVatObligations"
        _state.Data = jSONobj.SerializeASObject(Criteria, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        ' An empty or unparseable From becomes today; the later check then moves it one day before
        ' To.
        If Not Date.TryParse(startDate, datefrom) Then datefrom = Today
        startDate = getFormatedDateString(datefrom)
        If Not Date.TryParse(endDate, dateTo) Then dateTo = Today
        endDate = getFormatedDateString(dateTo)
        ' A future To is pulled back to today and its string is rebuilt so that the query matches
        ' the clamped date.
        If dateTo > Today Then
            dateTo = Today
            endDate = getFormatedDateString(dateTo)
        End If
        ' A range that is empty or reversed becomes one day long; for example, From and To both
        ' today gives From as yesterday.
        If datefrom >= dateTo Then
            datefrom = DateAdd(DateInterval.Day, -1, dateTo)
            startDate = getFormatedDateString(datefrom)
        End If
        ' A span over 365 days is cut to exactly 365 days ending at To; for example, a 400-day
        ' range keeps To and moves From 35 days later.
        If DateDiff(DateInterval.Day, datefrom, dateTo) > 365
            datefrom = DateAdd(DateInterval.Day, -365, dateTo)
            startDate = getFormatedDateString(datefrom)
        End If

        'Build criteria string
        criteriaStr = "?from=" & startDate & "&to=" & endDate
        ' The status filter is appended only when supplied, so a blank Status asks for obligations
        ' of every status.
        If obStatus.Length > 0 Then
            criteriaStr += "&status=" & obStatus
        End If

        ' Creating the request sends nothing; the connection is made only at GetResponse, after
        ' the token check.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/organisations/vat/" & _vrn & "/obligations"  & criteriaStr)
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        ' An empty result means no request can be authorized; getOAuthToken has then either
        ' recorded an error or left a redirect URL in data("apiResponse").
        Dim authToken As String = getOAuthToken("read:vat write:vat")

        Try
            ' With no token the request is never sent, and data("apiResponse") keeps whatever
            ' getOAuthToken put there, such as the redirect.
            If authToken.Length > 0 Then
                _hasAuthToken = true
                apiRequest.Method = "GET"
                apiRequest.Accept = "application/vnd.hmrc.1.0+json"
                apiRequest.ContentType = "application/json"
                apiRequest.Headers.Add("Authorization", "Bearer " & authToken)
                ' The Gov-Test-Scenario header is sent only when a Scenario is given.
                If testScenario.Length > 0 Then apiRequest.Headers.Add("Gov-Test-Scenario", testScenario)
                setFraudPreventionHeaders(apiRequest, ScreenVars)

                ' HttpWebRequest throws a WebException for error status codes, so HTTP failures as
                ' well as network failures reach the Catch block.
                apiResponse = apiRequest.GetResponse()
                apiResponseStream = apiResponse.GetResponseStream()
                apiStreamReader = New IO.StreamReader(apiResponseStream)
                apiJsonReader = New JsonTextReader(apiStreamReader)
                ' The parsed response body replaces the whole apiResponse object.
                data("apiResponse") = jSONobj.DeserializeJSON(apiJsonReader)

                apiStreamReader.Close()
                apiResponseStream.Close()
                apiResponse.Close()
            End If
        Catch ex As Exception
            'Errors array needs initializing incase many results from return are displayed or not
            Dim statusCode As Integer = getErrorCode(ex.Message)
            closeErrorResponse(ex)
            ' A 404 is taken to mean there are no obligations in the range, so no error is added.
            If statusCode = 404 Then
                'No records found
            Else
                appendError(-9999, "row", "", "")
            End If
            ' On any failure the caller still receives apiResponse.obligations as an empty array,
            ' so display code can loop over it unchanged.
            Dim AS4 as new asobject
            AS4.add("obligations", New Object() {})
            data("apiResponse") = AS4
        Finally
            ' Closes the response if an exception was raised after it was obtained, before the
            ' normal Close calls ran.
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Get VAT returns
    ''' </summary>
    ''' <param name="request">A set of request parameters with the following format: {
    ''' criteria: { 
    '''     PeriodKey: Period Key from VAT obligations that returns the VAT return
    '''     VAT: VAT field names with value along with scenario field name and value
    ''' }</param>
    ''' <returns>Response object with the VAT return in response.data.apiResponse.return</returns>
    Public Function getVatReturn(request As ASObject) As ASObject
        ' Only periodKey and screenVars are used to build this request.
        Dim Criteria As ASObject = request("criteria")
        Dim ScreenVars As ASObject = request("screenVars")
        Dim periodKey As String = OverrideBlank(Criteria("periodKey"))
        Dim testScenario As String = OverrideBlank(Criteria("Scenario"))
        ' The period key is the last path segment and passes through URLSafe before it is
        ' inserted.
        Dim apiURL As String = _apiBaseURI & "/organisations/vat/" & _vrn & "/returns/" & URLSafe(periodKey) 
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(apiURL)
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        Dim jSONobj As New WJsonSerializer()
        Dim authToken As String = getOAuthToken("read:vat write:vat")

        _state.Method = "0"
        _state.Data = jSONobj.SerializeASObject(Criteria, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

        Try
            If authToken.Length > 0 Then
                _hasAuthToken = true
                apiRequest.Method = "GET"
                apiRequest.Accept = "application/vnd.hmrc.1.0+json"
                apiRequest.ContentType = "application/json"
                apiRequest.Headers.Add("Authorization", "Bearer " & authToken)
                setFraudPreventionHeaders(apiRequest, ScreenVars)

                apiResponse = apiRequest.GetResponse()
                apiResponseStream = apiResponse.GetResponseStream()
                apiStreamReader = New IO.StreamReader(apiResponseStream)
                apiJsonReader = New JsonTextReader(apiStreamReader)
                ' The return is nested under "return" inside the apiResponse object seeded by
                ' init, not assigned to apiResponse itself.
                data("apiResponse")("return") = jSONobj.DeserializeJSON(apiJsonReader)

                apiStreamReader.Close()
                apiResponseStream.Close()
                apiResponse.Close()
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            appendError(-9999, "row", "", "")
            ' On failure, a stub return holding just the requested periodKey is left so the caller
            ' can still tell which period failed.
            data("apiResponse")("return") = New ASObject
            data("apiResponse")("return")("periodKey") = periodKey
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

#End Region

#Region "Vat Liabilities"

    ''' <summary>
    ''' Get VAT liabilities
    ''' </summary>
    ''' <param name="request">A set of request parameters with the following format: {
    ''' criteria: { 
    '''     From: From and To dateRange must not be more than a year apart
    '''     To: Date
    '''     Scenario: NOT CONTRACT 
    ''' }</param>
    ''' <returns>Response object with the VAT liabilities in response.data.apiResponse</returns>
    Public Function getVatLiabilities(request As ASObject) As ASObject
        ' Reads the same From, To and Scenario criteria as getVatObligations and applies the same
        ' date clamping before querying liabilities.
        Dim Criteria As ASObject = request("criteria")
        Dim ScreenVars As ASObject = request("screenVars")
        Dim startDate As String = OverrideBlank(Criteria("From"))
        Dim datefrom As Date = #1/1/1900#
        Dim endDate As String = OverrideBlank(Criteria("To"))
        Dim dateTo as Date = Today
        Dim testScenario As String = OverrideBlank(Criteria("Scenario"))
        Dim criteriaStr As String = ""
        Dim jSONobj As New WJsonSerializer()

        _state.Method = "getVatLiabilities"
        _state.Data = jSONobj.SerializeASObject(Criteria, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        ' Same clamping as in getVatObligations: missing dates become today, To is capped at
        ' today, the range is at least one day and at most 365 days.
        If Not Date.TryParse(startDate, datefrom) Then datefrom = Today
        startDate = getFormatedDateString(datefrom)
        If Not Date.TryParse(endDate, dateTo) Then dateTo = Today
        endDate = getFormatedDateString(dateTo)
        If dateTo > Today Then
            dateTo = Today
            endDate = getFormatedDateString(dateTo)
        End If
        If datefrom >= dateTo Then
            datefrom = DateAdd(DateInterval.Day, -1, dateTo)
            startDate = getFormatedDateString(datefrom)
        End If
        If DateDiff(DateInterval.Day, datefrom, dateTo) > 365
            datefrom = DateAdd(DateInterval.Day, -365, dateTo)
            startDate = getFormatedDateString(datefrom)
        End If

        'Build criteria string
        criteriaStr = "?from=" & startDate & "&to=" & endDate

        ' The liabilities query takes only from and to; no status filter is sent here.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/organisations/vat/" & _vrn & "/liabilities" & criteriaStr)
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        ' Requested with the same combined read and write VAT scope as the obligations call.
        Dim authToken As String = getOAuthToken("read:vat write:vat")

        Try
            If authToken.Length > 0 Then
                _hasAuthToken = true
                apiRequest.Method = "GET"
                apiRequest.Accept = "application/vnd.hmrc.1.0+json"
                apiRequest.ContentType = "application/json"
                apiRequest.Headers.Add("Authorization", "Bearer " & authToken)
                If testScenario.Length > 0 Then apiRequest.Headers.Add("Gov-Test-Scenario", testScenario)
                setFraudPreventionHeaders(apiRequest, ScreenVars)

                apiResponse = apiRequest.GetResponse()
                apiResponseStream = apiResponse.GetResponseStream()
                apiStreamReader = New IO.StreamReader(apiResponseStream)
                apiJsonReader = New JsonTextReader(apiStreamReader)
                data("apiResponse") = jSONobj.DeserializeJSON(apiJsonReader)

                apiStreamReader.Close()
                apiResponseStream.Close()
                apiResponse.Close()
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            'Errors array needs initializing incase many results from return are displayed or not
            Dim statusCode As Integer = getErrorCode(ex.Message)
            ' A 404 is treated as "no liabilities in range" and produces no error entry.
            If statusCode = 404 Then
                'No records found
            Else
                appendError(-9999, "row", "", "")
            End If
            ' The caller receives apiResponse.liabilities as an empty array whenever the call
            ' fails.
            Dim emptyResult As New ASObject
            emptyResult.Add("liabilities", New Object() {})
            data("apiResponse") = emptyResult
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

#End Region

#Region "Vat Payments"

    ''' <summary>
    ''' Get VAT payments
    ''' </summary>
    ''' <param name="request">A set of request parameters with the following format: {
    ''' criteria: { 
    '''     From: From and To dateRange must not be more than a year apart
    '''     To: Date
    '''     Scenario: NOT CONTRACT 
    ''' }</param>
    ''' <returns>Response object with the VAT payments in response.data.apiResponse</returns>
    Public Function getVatPayments(request As ASObject) As ASObject
        ' Same criteria handling as the liabilities call, against the payments endpoint.
        Dim Criteria As ASObject = request("criteria")
        Dim ScreenVars As ASObject = request("screenVars")
        Dim startDate As String = OverrideBlank(Criteria("From"))
        Dim datefrom As Date = #1/1/1900#
        Dim endDate As String = OverrideBlank(Criteria("To"))
        Dim dateTo as Date = Today
        Dim testScenario As String = OverrideBlank(Criteria("Scenario"))
        Dim criteriaStr As String = ""
        Dim jSONobj As New WJsonSerializer()

        _state.Method = "getVatPayments"
        _state.Data = jSONobj.SerializeASObject(Criteria, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        ' Applies the same date clamping as the other range queries; for example, a To date in the
        ' future and no From gives the range yesterday to today.
        If Not Date.TryParse(startDate, datefrom) Then datefrom = Today
        startDate = getFormatedDateString(datefrom)
        If Not Date.TryParse(endDate, dateTo) Then dateTo = Today
        endDate = getFormatedDateString(dateTo)
        If dateTo > Today Then
            dateTo = Today
            endDate = getFormatedDateString(dateTo)
        End If
        If datefrom >= dateTo Then
            datefrom = DateAdd(DateInterval.Day, -1, dateTo)
            startDate = getFormatedDateString(datefrom)
        End If
        If DateDiff(DateInterval.Day, datefrom, dateTo) > 365
            datefrom = DateAdd(DateInterval.Day, -365, dateTo)
            startDate = getFormatedDateString(datefrom)
        End If

        'Build criteria string
        criteriaStr = "?from=" & startDate & "&to=" & endDate

        ' Payments are queried by date range alone.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/organisations/vat/" & _vrn & "/payments" & criteriaStr)
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        ' The scope string is passed as given to getOAuthToken, which compares it against the
        ' State with HasScope.
        Dim authToken As String = getOAuthToken("read:vat+write:vat")

        Try
            If authToken.Length > 0 Then
                _hasAuthToken = true
                apiRequest.Method = "GET"
                apiRequest.Accept = "application/vnd.hmrc.1.0+json"
                apiRequest.ContentType = "application/json"
                apiRequest.Headers.Add("Authorization", "Bearer " & authToken)
                If testScenario.Length > 0 Then apiRequest.Headers.Add("Gov-Test-Scenario", testScenario)
                setFraudPreventionHeaders(apiRequest, ScreenVars)

                apiResponse = apiRequest.GetResponse()
                apiResponseStream = apiResponse.GetResponseStream()
                apiStreamReader = New IO.StreamReader(apiResponseStream)
                apiJsonReader = New JsonTextReader(apiStreamReader)
                data("apiResponse") = jSONobj.DeserializeJSON(apiJsonReader)

                apiStreamReader.Close()
                apiResponseStream.Close()
                apiResponse.Close()
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            'Errors array needs initializing incase many results from return are displayed or not
            Dim statusCode As Integer = getErrorCode(ex.Message)
            ' A 404 means "no payments in range" and produces no error entry.
            If statusCode = 404 Then
                'No records found
            Else
                appendError(-9999, "row", "", "")
            End If
            ' The caller receives apiResponse.payments as an empty array whenever the call fails.
            Dim emptyResult As New ASObject
            emptyResult.Add("payments", New Object() {})
            data("apiResponse") = emptyResult
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

#End Region

#Region "Period Statement"

    ''' <summary>
    ''' Submits one VAT return built from request("vals"). Nothing is sent unless vals.final is
    ''' true, and the request goes out only when getOAuthToken returns a token with write scope.
    ''' </summary>
    Public Function submitVatReturn(request As ASObject) As ASObject
        Dim vals As ASObject = request("vals")
        Dim ScreenVars As ASObject = request("screenVars")
        Dim testScenario As String = OverrideBlank(vals("Scenario"))
        Dim submitted As String = OverrideBlank(vals("periodKey"))
        ' The five VAT amounts are read as Decimal with 0 as the second argument and 2 as the
        ' fourth; the four totals below are read as Long, so they enter the body as whole numbers.
        Dim vatDueSales As Decimal = OverrideBlank(vals("vatDueSales"), 0.00, "",2)
        Dim vatDueAcquisitions As Decimal = OverrideBlank(vals("vatDueAcquisitions"), 0.00, "",2)
        Dim totalVatDue As Decimal = OverrideBlank(vals("totalVatDue"), 0.00, "",2)
        Dim vatReclaimedCurrPeriod As Decimal = OverrideBlank(vals("vatReclaimedCurrPeriod"), 0.00, "",2)
        Dim NetVatDue As Decimal = OverrideBlank(vals("netVatDue"), 0.00, "",2)
        Dim totalValueSalesExVAT as Long = OverrideBlank(vals("totalValueSalesExVAT"), 0L, "")
        Dim totalValuePurchasesExVAT as Long = OverrideBlank(vals("totalValuePurchasesExVAT"), 0L, "")
        Dim totalValueGoodsSuppliedExVAT as Long = OverrideBlank(vals("totalValueGoodsSuppliedExVAT"), 0L, "")
        Dim totalAcquisitionsExVAT as Long = OverrideBlank(vals("totalAcquisitionsExVAT"), 0L, "")
        ' The final flag becomes the "finalised" field of the body and also gates the whole
        ' submission.
        Dim Final As Boolean = OverrideBlank(vals("final"), False, "")

        Dim apiURL As String = _apiBaseURI & "/organisations/vat/" & _vrn & "/returns"
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(apiURL)
        Dim apiResponse As WebResponse
        ' The JSON body is built by string concatenation in a fixed field order; the periodKey is
        ' quoted, the numbers are not, and finalised is written as a literal true or false.
        Dim jsonBody As String = "{ ""periodKey"":""" & submitted & """, ""vatDueSales"":" & vatDueSales & ", ""vatDueAcquisitions"":" & vatDueAcquisitions & ", ""totalVatDue"":" & totalVatDue & ", ""vatReclaimedCurrPeriod"":" & vatReclaimedCurrPeriod & ", ""netVatDue"":" & NetVatDue & ", ""totalValueSalesExVAT"":" & totalValueSalesExVAT & ", ""totalValuePurchasesExVAT"":" & totalValuePurchasesExVAT & ", ""totalValueGoodsSuppliedExVAT"":" & totalValueGoodsSuppliedExVAT & ", ""totalAcquisitionsExVAT"":" & totalAcquisitionsExVAT & ", ""finalised"":" & IIf(Final, "true", "false") & "}"
        ' UTF-8 bytes are computed before sending because ContentLength must equal the exact byte
        ' count written to the request stream.
        Dim bodyBytes() As Byte = Encoding.UTF8.GetBytes(jsonBody)
        Dim reqStream As IO.Stream
        Dim authToken As String
        Dim jSONobj As New WJsonSerializer()

        ' Without the final flag, error -1 is recorded and the method returns before any token
        ' lookup or network call.
        If Not Final
            appendError(-1, "row", "", "")
            Return setResponse()
        End If

        _state.Method = "submitVatReturn"
        _state.Data = jSONobj.SerializeASObject(vals, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        ' Only the write scope is requested here; if State does not already hold it, getOAuthToken
        ' adds it and produces an authorize redirect.
        authToken = getOAuthToken("write:vat")

        Try
            If authToken.Length > 0 Then
                _hasAuthToken = true
                apiRequest.Method = "POST"
                apiRequest.Accept = "application/vnd.hmrc.1.0+json"
                apiRequest.ContentType = "application/json"
                apiRequest.ContentLength = bodyBytes.Length
                apiRequest.Headers.Add("Authorization", "Bearer " & authToken)
                If testScenario.Length > 0 Then apiRequest.Headers.Add("Gov-Test-Scenario", testScenario)
                setFraudPreventionHeaders(apiRequest, ScreenVars)

                ' The body must be written to the request stream before GetResponse, which sends
                ' the request and waits for the reply.
                reqStream = apiRequest.GetRequestStream()
                reqStream.Write(bodyBytes, 0, bodyBytes.Length)
                apiResponse = apiRequest.GetResponse()
                Dim respStream As IO.Stream = apiResponse.GetResponseStream()
                Dim respReader As IO.StreamReader = New IO.StreamReader(respStream)
                Dim respJson As JsonTextReader = New JsonTextReader(respReader)
                data("apiResponse") = jSONobj.DeserializeJSON(respJson)

                reqStream.Close()
                respReader.Close()
                respStream.Close()
                apiResponse.Close()
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            Dim statusCode As Integer = getErrorCode(ex.Message)
            ' A 403 is reported as its own code, -2, so the caller can tell a refused submission
            ' apart from the generic -9999 failure.
            If statusCode = 403 Then
                appendError(-2, "row", "", "")
            Else
                appendError(-9999, "row", "", "")
            End If
            ' As in getVatReturn, a stub return with the submitted periodKey is left in place on
            ' failure.
            data("apiResponse")("return") = New ASObject
            data("apiResponse")("return")("periodKey") = submitted

        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

#End Region

#Region "Test User APIs"

    ''' <summary>
    ''' Get request response from API for Hello World example
    ''' </summary>
    ''' <returns>Response object with the API response in response.data.apiResponse</returns>
    Public Function getHelloWorld() As ASObject
        ' Unauthenticated endpoint; this request carries no Authorization header.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/hello/world")
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        Dim jSON As New WJsonSerializer()

        Try
            apiRequest.Method = "GET"
            apiRequest.Accept = "application/vnd.hmrc.1.0+json"

            apiResponse = apiRequest.GetResponse()
            apiResponseStream = apiResponse.GetResponseStream()
            apiStreamReader = New IO.StreamReader(apiResponseStream)
            apiJsonReader = New JsonTextReader(apiStreamReader)
            data("apiResponse") = jSON.DeserializeJSON(apiJsonReader)

            apiStreamReader.Close()
            apiResponseStream.Close()
            apiResponse.Close()
        Catch ex As Exception
            closeErrorResponse(ex)
            ' The exception message itself is passed to appendError here, instead of a numeric
            ' code.
            appendError(ex.Message, "row", "", "")
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Get request response from API for Hello Application example
    ''' </summary>
    ''' <returns>Response object with the API response in response.data.apiResponse</returns>
    Public Function getHelloApplication() As ASObject
        ' Authenticated with the server token, so it needs no user authorization and works before
        ' any OAuth redirect.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/hello/application")
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        Dim jSON As New WJsonSerializer()

        Try
            apiRequest.Method = "GET"
            apiRequest.Accept = "application/vnd.hmrc.1.0+json"
            apiRequest.Headers.Add("Authorization", "Bearer " & _serverToken) 'Type, Token

            apiResponse = apiRequest.GetResponse()
            apiResponseStream = apiResponse.GetResponseStream()
            apiStreamReader = New IO.StreamReader(apiResponseStream)
            apiJsonReader = New JsonTextReader(apiStreamReader)
            data("apiResponse") = jSON.DeserializeJSON(apiJsonReader)

            apiStreamReader.Close()
            apiResponseStream.Close()
            apiResponse.Close()
        Catch ex As Exception
            closeErrorResponse(ex)
            appendError(ex.Message, "row", "", "")
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Get request response from API for Hello User example
    ''' </summary>
    ''' <returns>Response object with the API response in response.data.apiResponse</returns>
    Public Function getHelloUser() As ASObject
        ' Method is recorded before getOAuthToken so that an authorize redirect carries it in the
        ' serialized State.
        _state.Method = "HelloUser"
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/hello/user")
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        Dim jSON As New WJsonSerializer()
        ' The scope "hello" is separate from the VAT scopes; if State lacks it, getOAuthToken adds
        ' it, clears the tokens and returns empty, so the first call yields a redirect.
        Dim AssistToken As String = getOAuthToken("hello")

        Try
            ' An empty token skips the request and leaves the redirect or error from getOAuthToken
            ' as the result.
            If AssistToken.Length > 0 Then
                apiRequest.Method = "GET"
                apiRequest.Accept = "application/vnd.hmrc.1.0+json"
                apiRequest.Headers.Add("Authorization", "Bearer " & AssistToken) 'Type, Token

                apiResponse = apiRequest.GetResponse()
                apiResponseStream = apiResponse.GetResponseStream()
                apiStreamReader = New IO.StreamReader(apiResponseStream)
                apiJsonReader = New JsonTextReader(apiStreamReader)
                data("apiResponse") = jSON.DeserializeJSON(apiJsonReader)

                apiStreamReader.Close()
                apiResponseStream.Close()
                apiResponse.Close()
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            appendError(ex.Message, "row", "", "")
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Create a new test user in the sandbox
    ''' </summary>
    ''' <returns>Response object with the new test user in response.data.apiResponse</returns>
    Public Function createUser() As ASObject
        ' Posts to the sandbox test-user endpoint with the server token; no user token is
        ' involved.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/create-test-user/individuals")
        Dim apiResponse As WebResponse
        ' Fixed body asking for a test individual enrolled for the mtd-vat service.
        Dim jsonBody As String = "{ ""serviceNames"": [""mtd-vat""] }"
        Dim bodyBytes() As Byte = Encoding.UTF8.GetBytes(jsonBody)
        Dim reqStream As IO.Stream
        Dim respStream As IO.Stream
        Dim respReader As IO.StreamReader
        Dim respJson As JsonTextReader
        Dim jSON As New WJsonSerializer()

        Try
            apiRequest.Method = "POST"
            apiRequest.Accept = "application/vnd.hmrc.1.0+json"
            apiRequest.ContentType = "application/json"
            apiRequest.ContentLength = bodyBytes.Length
            apiRequest.Headers.Add("Authorization", "Bearer " & _serverToken) 'Type, Token

            'Add the JSON body.
            reqStream = apiRequest.GetRequestStream()
            reqStream.Write(bodyBytes, 0, bodyBytes.Length)

            apiResponse = apiRequest.GetResponse()
            respStream = apiResponse.GetResponseStream()
            respReader = New IO.StreamReader(respStream)
            respJson = New JsonTextReader(respReader)
            data("apiResponse") = jSON.DeserializeJSON(respJson)
            ' A message field is added to the parsed response after deserialization, so it sits
            ' alongside the fields the API returned.
            data("apiResponse")("message") = "Hello New User"

            reqStream.Close()
            respReader.Close()
            respStream.Close()
            apiResponse.Close()
        Catch ex As Exception
            closeErrorResponse(ex)
            ' The caller sees only this fixed message; the exception text is not passed on.
            appendError("There was a problem contacting the service. Please try again later.", "row", "", "")
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Test Fraud Prevention Headers
    ''' </summary>
    ''' <param name="request">A set of parameters required for making the request</param>
    ''' <returns>Response object with the validation result in response.data.apiResponse</returns>
    Public Function getFraudHeaderValidation(request As ASObject) As ASObject
        ' Sends the same fraud-prevention headers that VAT calls use to the validation endpoint,
        ' authorized with the server token.
        _state.Method = "getFraudHeaderValidation"
        Dim screenVars As ASObject = request("screenVars")
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(_apiBaseURI & "/test/fraud-prevention-headers/validate")
        Dim apiResponse As WebResponse
        Dim apiResponseStream As IO.Stream
        Dim apiStreamReader As IO.StreamReader
        Dim apiJsonReader As JsonTextReader
        Dim jSON As New WJsonSerializer()

        Try
            apiRequest.Method = "GET"
            apiRequest.Accept = "application/vnd.hmrc.1.0+json"
            apiRequest.Headers.Add("Authorization", "Bearer " & _serverToken) 'Type, Token
            ' Must run inside a web request, because the headers read HttpContext.Current.
            setFraudPreventionHeaders(apiRequest, screenVars)

            apiResponse = apiRequest.GetResponse()
            apiResponseStream = apiResponse.GetResponseStream()
            apiStreamReader = New IO.StreamReader(apiResponseStream)
            apiJsonReader = New JsonTextReader(apiStreamReader)
            data("apiResponse") = jSON.DeserializeJSON(apiJsonReader)

            apiStreamReader.Close()
            apiResponseStream.Close()
            apiResponse.Close()
        Catch ex As Exception
            closeErrorResponse(ex)
            appendError(ex.Message, "row", "", "")
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return setResponse()
    End Function

#End Region

#Region "OAUTH2 request methods"

    ''' <summary>
    ''' Refresh the old access token
    ''' </summary>
    ''' <returns>Access Token string</returns>
    Private Function refreshAuthToken() As String
        ' Exchanges _refreshToken for a new access token at the token endpoint. It returns the
        ' resulting _authToken, which is cleared on failure and left unchanged when there is no
        ' refresh token.
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(OauthGetTokenURI)
        Dim apiResponse As WebResponse
        Dim jsonBody As String
        Dim bodyBytes() As Byte
        Dim reqStream As IO.Stream
        Dim respStream As IO.Stream
        Dim respReader As IO.StreamReader
        Dim respJson As JsonTextReader
        Dim jSON As New WJsonSerializer()
        Dim authToken As New ASObject

        Try
            ' With no refresh token nothing is sent and the current _authToken is returned
            ' unchanged.
            If _refreshToken.Length > 0 Then
                _hasAuthToken = True
                ' The JSON body carries the refresh grant together with the client ID and secret.
                jsonBody = "{ ""grant_type"":""refresh_token"", ""refresh_token"":""" & _refreshToken & """, ""client_id"":""" & _clientID & """, ""client_secret"":""" & _clientSecret & """ }"
                bodyBytes = Encoding.UTF8.GetBytes(jsonBody)

                apiRequest.Method = "POST"
                apiRequest.ContentType = "application/json"
                apiRequest.ContentLength = bodyBytes.Length
                reqStream = apiRequest.GetRequestStream()
                reqStream.Write(bodyBytes, 0, bodyBytes.Length)
                apiResponse = apiRequest.GetResponse()
                respStream = apiResponse.GetResponseStream()
                respReader = New IO.StreamReader(respStream)
                respJson = New JsonTextReader(respReader)
                authToken = jSON.DeserializeJSON(respJson)
                ' The old refresh token is cleared before updateToken stores the one from the
                ' response.
                _refreshToken = ""
                ' Stores the new access token, refresh token, expiry and scope, and persists them
                ' to the AppSession.
                updateToken(authToken)

                reqStream.Close()
                respReader.Close()
                respStream.Close()
                apiResponse.Close()
                respJson.Close()
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            appendError(-9999, "row", "", "")
            ' Clearing the access token on failure makes callers see an empty string and skip
            ' their API request.
            _authToken = ""
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        Return _authToken
    End Function

    ''' <summary>
    ''' Get the authentication access token
    ''' </summary>
    ''' <param name="oauthCode">HMRC authorization code. Optional</param>
    ''' <returns>Access Token string</returns>
    Public Function getOAuthToken(Scope As String, Optional oauthCode As String = "") As String
        ' Returns a bearer token for the requested scope. With an authorization code it exchanges
        ' the code for tokens. Otherwise it returns the cached token if it is fresh and in scope,
        ' refreshes it if a refresh token exists, or leaves an authorize URL under
        ' data("apiResponse")("redirect").
        Dim apiRequest As HttpWebRequest = HttpWebRequest.Create(OauthGetTokenURI)
        Dim apiResponse As WebResponse
        Dim jsonBody As String
        Dim bodyBytes() As Byte
        Dim reqStream As IO.Stream
        Dim respStream As IO.Stream
        Dim respReader As IO.StreamReader
        Dim respJson As JsonTextReader
        Dim jSON As New WJsonSerializer()
        Dim authToken As New ASObject

        Try
            ' A non-empty code comes back from the authorize redirect and is exchanged using the
            ' authorization-code grant.
            If oauthCode.Length > 0 Then
                'Use authorization code to get new access token
                jsonBody = "{ ""grant_type"":""authorization_code"", ""code"":""" & oauthCode & """, ""redirect_uri"":""" & PostBackURI & """, ""client_id"":""" & _clientID & """, ""client_secret"":""" & _clientSecret & """ }"
                ' The redirect_uri sent here is PostBackURI, the same value OAuthAuthorizeURI put
                ' in the authorize URL; OAuth requires the two to match.
                bodyBytes = Encoding.UTF8.GetBytes(jsonBody)

                apiRequest.Method = "POST"
                apiRequest.ContentType = "application/json"
                apiRequest.ContentLength = bodyBytes.Length
                reqStream = apiRequest.GetRequestStream()
                reqStream.Write(bodyBytes, 0, bodyBytes.Length)
                apiResponse = apiRequest.GetResponse()
                respStream = apiResponse.GetResponseStream()
                respReader = New IO.StreamReader(respStream)
                respJson = New JsonTextReader(respReader)
                authToken = jSON.DeserializeJSON(respJson)
                ' Stores the returned tokens in memory and persists them, so later instances start
                ' with them.
                updateToken(authToken)

                reqStream.Close()
                respReader.Close()
                respStream.Close()
                apiResponse.Close()
                respJson.Close()
            Else
                'check if access token has expired
                'If currenttime is 3 minutes before tokenexpiry and Not _state.hasSCope(SCope) Or AuthToken is blank.... then refresh token
                If Now.AddMinutes(3) > _authTokenExp or Not _state.HasScope(Scope) Or _authToken.Length = 0 Then
                    'Call refresh token
                    If Not _state.HasScope(Scope) Then 
                        ' The outer condition refreshes when the token expires within the next
                        ' three minutes, the scope is missing or the token is empty; a token due
                        ' in two minutes, for example, counts as expired. A missing scope is
                        ' added, and both tokens are cleared to force a new authorization with the
                        ' widened scope.
                        _state.AddScope(Scope)
                        _refreshToken = ""
                        _authToken = ""
                    End If
                    ' A refresh token allows silent renewal; without one, an authorize URL is
                    ' placed in data("apiResponse")("redirect") for the caller to follow.
                    If _refreshToken.Length > 0 Then
                        Return refreshAuthToken()
                    Else 
                        'This is the first access, signal the need for redirectURI
                        data("apiResponse")("redirect") = OAuthAuthorizeURI()
                    End If
                Else
                    ' The cached token is still valid for at least three minutes and covers the
                    ' scope, so it is returned without a network call.
                    _hasAuthToken = True
                    Return _authToken
                End If
            End If
        Catch ex As Exception
            closeErrorResponse(ex)
            appendError(-9999, "row", "", "")
        Finally
            If apiResponse IsNot Nothing Then apiResponse.Close()
        End Try

        ' Reached after a code exchange, on the redirect path or after an error; the value is
        ' whatever _authToken holds at that point.
        Return _authToken
    End Function

    ''' <summary>
    ''' Update the retrieved tokens and store in user account
    ''' </summary>
    ''' <param name="token">Hash table object of Access and Refresh tokens</param>
    Private Sub updateToken(token As ASObject)
        ' The expiry is now plus expires_in seconds; for example, 14400 puts it four hours ahead.
        ' It is formatted by getSQLDate before being stored.
        Dim newExp As String = getSQLDate(Now.AddSeconds(OverrideBlank(token("expires_in"), 0L, "")), True)
        Dim savedToken As New ASObject
        Dim appSession As New AppSession(userKey)

        ' Reads the standard OAuth response keys access_token, refresh_token and scope.
        _authToken = OverrideBlank(token("access_token"))
        _refreshToken = OverrideBlank(token("refresh_token"))
        _authTokenExp = OverrideBlank(newExp, "#1/1/1900 12:00:00#")
        ' The scope actually granted replaces the State's scope, and it is what later HasScope
        ' checks compare against.
        _state.Scope = OverrideBlank(token("scope"))

        savedToken("AuthTokenExpiration") = _authTokenExp
        savedToken("RefreshToken") = OverrideBlank(_refreshToken)
        savedToken("AuthToken") = OverrideBlank(_authToken)
        savedToken("Scope") = OverrideBlank(_state.Scope)

        ' Saved under the same key and group that init reads, so a new instance for this user
        ' picks up these tokens.
        appSession.setValue("authToken", savedToken, "hmrc")
        _hasAuthToken = True
    End Sub

    ''' <summary>
    ''' Clear token from user account
    ''' </summary>
    Public Sub removeToken()
        ' Clears only the stored copy; the fields of this instance keep their current values.
        Dim appSession As New AppSession(userKey)

        ' An empty string is stored, and init then deserializes it when the next instance loads.
        appSession.setValue("authToken", "", "hmrc")
        _hasAuthToken = false
    End Sub

#End Region

#Region "Common"

    ''' <summary>
    ''' Get API authorization URI
    ''' </summary>
    ''' <returns>Redirect URI for retrieving code</returns>
    Public Function OAuthAuthorizeURI() As String
        ' Builds the user-facing authorize URL; the whole State, including Method and Data, is
        ' serialized and encrypted into the state parameter.
        Dim jSON As New WJsonSerializer
        ' Dates inside the State are serialized in the same sortable format used for Data
        ' elsewhere in this class.
        Dim state As String = Encrypt(jSON.SerializeASObject(_state, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), True, False, False)

        ' The state parameter is included only when the encrypted string is non-empty; the
        ' redirect URI is URL-encoded and the scope is inserted as stored.
        Return _apiBaseURI & "/oauth/authorize?response_type=code&scope=" & _state.Scope & "&" & IIf(state.Length > 0, "state=" & state & "&", "") & "redirect_uri=" & HttpUtility.UrlEncode(PostBackURI) & "&client_id=" & _clientID
    End Function

    ''' <summary>
    ''' Set Fraud Prevention Headers
    ''' </summary>
    ''' <param name="apiRequest">API Request object</param>
    ''' <param name="screenVars">The screen variables collected by a Javascript function into an ASObject to pass back</param>
    Private sub setFraudPreventionHeaders(ByRef apiRequest As HttpWebRequest, screenVars As ASObject)
        ' The ASObject is enumerated as DictionaryEntry pairs, and each one is added as a request
        ' header.
        For Each header As DictionaryEntry In getFraudPreventionHeaders(screenVars)
            apiRequest.Headers.Add(header.Key, header.Value)

        Next
    End sub

    ''' <summary>
    ''' Get Fraud Prevention Headers
    ''' </summary>
    ''' <returns>Fraud Protection Object for Headers</returns>
    Public Function getFraudPreventionHeaders(screenVars As ASObject) As ASObject
        ' Builds the Gov-Client and Gov-Vendor header values from the current HTTP request and the
        ' browser-supplied screenVars; it needs HttpContext.Current and so only works while a web
        ' request is being handled.
        Dim headers As New ASObject

        headers.Add("Gov-Client-Connection-Method", "WEB_APP_VIA_SERVER")
        ' REMOTE_ADDR is the address of the client connected to this server, URL-encoded for the
        ' header.
        headers.Add("Gov-Client-Public-IP", HttpUtility.UrlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")))
        headers.Add("Gov-Client-Public-Port", HttpContext.Current.Request.ServerVariables("REMOTE_PORT")) 'This may be "6814", it should be numeric
        ' The device ID is passed through as the browser supplied it.
        headers.Add("Gov-Client-Device-ID", screenVars("deviceId"))
        ' The user name and company key are joined by an underscore and URL-encoded; for example,
        ' user u1 in company 42 gives u1_42 after the fixed prefix.
        headers.Add("Gov-Client-User-IDs", "DORLEMEX-UserAcct-CompanyKey=" & HttpUtility.UrlEncode(userName & "_" & companyKey.ToString()))
        ' Formatted by getUTCTimeZone from the user's configured time zone, not from the server
        ' clock.
        headers.Add("Gov-Client-Timezone", getUTCTimeZone()) 'Format is like UTC-05:00
        headers.Add("Gov-Client-Local-IPs", "")
        ' Full screen size, colour depth and scaling come from getScreenVars; the browser window
        ' size is sent separately below.
        headers.Add("Gov-Client-Screens", getScreenVars(screenVars)) 'The whole range is wanted here. Not just what the user can see.
        headers.Add("Gov-Client-Window-Size", getWindowVars(screenVars)) 'What the user actually is using
        headers.Add("Gov-Client-Browser-Plugins", getPlugins(screenVars))
        headers.Add("Gov-Client-Browser-JS-User-Agent", HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT"))
        headers.Add("Gov-Client-Browser-Do-Not-Track", getDoNotTrack(screenVars)) 'Null, or whether browser does or does not allow activity tracking - should obey completely once set
        headers.Add("Gov-Client-Multi-Factor", "") 'Leaving this one empty
        ' The version of the running assembly is reported as the vendor version.
        headers.Add("Gov-Vendor-Version", "DORLEMEX_Version=" & HttpUtility.UrlEncode(Assembly.GetExecutingAssembly().GetName().Version.ToString()))
        headers.Add("Gov-Vendor-License-IDs", "") 'Another empty line
        ' LOCAL_ADDR is this server's own address, reported as the vendor public IP.
        headers.Add("Gov-Vendor-Public-IP", HttpUtility.UrlEncode(HttpContext.Current.Request.ServerVariables("LOCAL_ADDR")))
        'Show the system the call was forwarded by/for
        'Gov-Vendor-Forwarded: by=203.0.113.198&for=192.0.2.321&for=2001:db8:cafe::17
        headers.Add("Gov-Vendor-Forwarded", "by=" & HttpUtility.UrlEncode(HttpContext.Current.Request.ServerVariables("LOCAL_ADDR")) & "&for=" & HttpUtility.UrlEncode(HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")))

        ' Header names are the keys and values are strings, ready for setFraudPreventionHeaders to
        ' copy onto a request.
        Return headers
    End Function

    ''' <summary>
    ''' Takes its argument as Object, so Year, Month and Day are resolved at run time; it zero-pads
    ''' month and day but not the year, so month 3 and day 7 give "03" and "07" in a yyyy-MM-dd
    ''' string.
    ''' </summary>
    Private Function getFormatedDateString(rawDate As Object) As String
        Dim newDateStr As String
        newDateStr = rawDate.Year.ToString() & "-" & IIf(rawDate.Month < 10, "0", "") & rawDate.Month.ToString() & "-" & IIf(rawDate.Day < 10, "0", "") & rawDate.Day.ToString()
        Return newDateStr
    End Function

    ''' <summary>
    ''' Closes the response a failed request carries, so its connection goes back to the pool.
    ''' </summary>
    Private Shared Sub closeErrorResponse(ex As Exception)
        ' Only a WebException can carry a server response; other exception types are ignored.
        If TypeOf ex Is WebException AndAlso CType(ex, WebException).Response IsNot Nothing Then CType(ex, WebException).Response.Close()
    End Sub

    ''' <summary>
    ''' Get status code of error returned from server
    ''' </summary>
    ''' <param name="ErrorMessage">Returned error message from server</param>
    ''' <returns>Error status code number</returns>
    Private Function getErrorCode(ErrorMessage As String) As Integer
        ' Takes the text between the first "(" and the first ")"; for example, "The remote server
        ' returned an error: (404) Not Found." gives 404. With no parentheses, i is 0 and j is -1,
        ' so 0 is returned.
        Dim i As Integer = ErrorMessage.IndexOf("(") + 1, j As Integer = ErrorMessage.IndexOf(")"), code As String
        Dim statusCode As Integer = 0

        If j > i Then
            code = ErrorMessage.Substring(i, j - i)
            ' Non-numeric text inside the parentheses leaves the result at 0, which callers treat
            ' as a generic failure.
            If IsNumeric(code) Then statusCode = CInt(code)
        End If

        Return statusCode
    End Function

    ''' <summary>
    ''' Calculate the UTC format Time Zone
    ''' </summary>
    ''' <returns>Time zone offset string such as UTC+00:00</returns>
    Private function getUTCTimeZone() As String
        Dim utc As String = "UTC"
        ' timeZoneIndex is not declared in this class; with no matching zone the result stays
        ' "UTC+00:00".
        Dim userTimeZone As Win32TimeZone = TimeZones.GetTimeZone(timeZoneIndex)
        Dim t As TimeSpan
        Dim p As String = "+"
        Dim h As String = "00"
        Dim m As String = "00"

        If userTimeZone IsNot Nothing Then
            ' StandardOffset is used, so the daylight-saving shift is not applied.
            t = userTimeZone.StandardOffset
            ' The sign comes from either part; for example, -3 hours -30 minutes gives "-03:30",
            ' and -5 hours gives "UTC-05:00".
            If t.Hours < 0 Or t.Minutes < 0 Then
                p = "-"
            End If
            ' Absolute values are padded to two digits, so 5 becomes "05".
            h = System.Math.Abs(t.Hours).ToString()
            If h.Length = 1 Then
                h = "0" & h
            End If
            m = System.Math.Abs(t.Minutes).ToString()
            If m.Length = 1 Then
                m = "0" & m
            End If
        End If

        Return utc & p & h & ":" & m
    End function

    ''' <summary>
    ''' Get the screen variables needed for headers
    ''' </summary>
    ''' <param name="screenVars">The screen variables collected by a Javascript function into an ASObject to pass back</param>
    ''' <returns>Screen header value string</returns>
    Private Function getScreenVars(screenVars As ASObject) As String
        Dim screen As String
        ' Missing values are read with 0L as the second argument, so absent fields appear as 0 in
        ' the header.
        Dim width As Integer = OverrideBlank(screenVars("width"), 0L, "")
        Dim height As Integer = OverrideBlank(screenVars("height"), 0L, "")
        Dim depth As Integer = OverrideBlank(screenVars("colorDepth"), 0L, "")
        ' The scaling factor is read as a Single with 0.00 and 2 as its extra arguments.
        Dim scale As Single = OverrideBlank(screenVars("scalingFactor"), 0.00, "", 2)

        ' For example, width 1920, height 1080, depth 24 and scale 1 give
        ' "width=1920&height=1080&colour-depth=24&scaling-factor=1".
        screen = "width=" & width.ToString() & "&height=" & height.ToString() & "&colour-depth=" & depth.ToString() & "&scaling-factor=" & scale.ToString()

        Return screen
    End Function

    ''' <summary>
    ''' Get the window size variables needed for headers
    ''' </summary>
    ''' <param name="screenVars">The screen variables collected by a Javascript function into an ASObject to pass back</param>
    ''' <returns>Window size header value string</returns>
    Private Function getWindowVars(screenVars As ASObject) As String
        Dim window As String
        ' innerWidth and innerHeight describe the browser viewport, unlike the screen values used
        ' by getScreenVars.
        Dim width As Integer = OverrideBlank(screenVars("innerWidth"), 0L, "")
        Dim height As Integer = OverrideBlank(screenVars("innerHeight"), 0L, "")

        ' For example, a 1280 by 720 viewport gives "width=1280&height=720".
        window = "width=" & width.ToString() & "&height=" & height.ToString()

        Return window
    End Function

    ''' <summary>
    ''' Get the browser plugins needed for headers
    ''' </summary>
    ''' <param name="screenVars">The screen variables collected by a Javascript function into an ASObject to pass back</param>
    ''' <returns>Comma separated list of URL encoded plugin names</returns>
    Private Function getPlugins(screenVars As ASObject) As String
        ' screenVars("plugins") must convert to an Array of strings.
        Dim plugs As Array = screenVars("plugins")
        Dim plugString As String = ""

        ' Each name is URL-encoded before joining, so ["PDF Viewer","X"] gives "PDF+Viewer,X"; an
        ' empty array gives an empty string.
        For Each plug As String In plugs
            If plugString.Length > 0 Then plugString += ","
            plugString += HttpUtility.UrlEncode(plug)
        Next

        Return plugString
    End Function

    ''' <summary>
    ''' Get the Do Not Track setting needed for headers
    ''' </summary>
    ''' <param name="screenVars">The screen variables collected by a Javascript function into an ASObject to pass back</param>
    ''' <returns>"true", "false" or an empty string</returns>
    Private Function getDoNotTrack(screenVars As ASObject) As String
        ' The browser's doNotTrack value is compared as text.
        Dim DNT As String = "", dntStr As Object = screenVars("doNotTrack")

        ' Only "1" and "0" are mapped; any other value leaves the empty string.
        If dntStr = "1" Then
            DNT = "true"
        ElseIf dntStr = "0" Then
            DNT = "false"
        End If

        Return DNT
    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Return response error information indicating anything about the request that may need to be reported that doesn't fit within the normal response object
    ''' </summary>
    ''' <value>Error object ASObject data type</value>
    ''' <returns>Responses property</returns>
    Public ReadOnly Property Errors() As ArrayList
        Get
            'Error's object yet to be determined and initialized
            If Not response.ContainsKey("errors") Then response("errors") = New ArrayList
            ' The list is created lazily under response("errors") on first access, so reading this
            ' property adds the key to the response.
            Return CType(response("errors"), ArrayList)
        End Get
    End Property

    Public ReadOnly Property PostBackURI As String
        Get
            ' Used both in the authorize URL and in the code exchange, so this address must stay
            ' identical for the two to match.
            Return getAppSetting("PublicSiteAddress") & "/services/HMRC.aspx"
        End Get
    End Property

    Public Property State As State
        Get
            ' Returns the live State object, not a copy.
            Return _state
        End Get
        Set(value As State)
            _state = value
        End Set
    End Property

    Public ReadOnly property OauthGetTokenURI As String
        Get
            ' Follows _apiBaseURI, so switching to test mode in init also switches the token
            ' endpoint.
            Return _apiBaseURI & "/oauth/token"
        End Get
    End property

    Public ReadOnly Property AuthToken As String
        Get
            ' May hold an expired token; only getOAuthToken checks the expiry.
            Return _authToken
        End Get
    End Property

    Public ReadOnly Property HasAuthToken As Boolean
        Get
            ' True after a saved token is loaded or any token is obtained, and false after
            ' removeToken.
            Return _hasAuthToken
        End Get
    End Property

    Public Property VRN As String
        Get
            Return _vrn
        End Get
        Set(value As String)
            ' Setting the VRN also persists it to the AppSession, so the next instance for this
            ' user loads it in init.
            _vrn = value
            Dim appSession As New AppSession(userKey)
            appSession.setValue("vrn", _vrn, "hmrc")
        End Set
    End Property

#End Region
End Class
