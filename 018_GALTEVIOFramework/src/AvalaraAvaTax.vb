' Wraps the Avalara AvaTax REST v2 service for invoice tax work: resolving addresses, checking tax
' codes and companies, and creating, adjusting, committing, refunding and voiding transactions.
' The parameterized constructor reads credentials, the sandbox choice and the document-recording
' choice from the company row. Most transaction methods first run overrideCompany, which may
' replace the instance's company code with a GL company's ID. Each public method then builds an
' ASObject payload or a query string and passes it to sendAvalaraRequest, which sends it with
' Basic auth and client headers, retries once on failure and hands each exchange to
' insertAvalaraLog. Most failures inside the public methods are caught and returned as
' AvaTaxResponse objects wrapping an error object.
Imports com.TheSilentGroup.Fluorine
Imports System.Net
Imports System.Net.HttpWebRequest
Imports System.Text
Imports System.Web

''' <summary>
''' One instance holds one company's settings. AVATAX_COMPANY_CODE is written again by
''' overrideCompany after construction, so a reused instance keeps any GL company code it switched
''' to for all later calls.
''' </summary>
Public Class AvalaraAvaTax

  ' class-level variables
  Private d As New DAL
  Private u As New Utilities
  Private ReadOnly f As New Functions
  ''' <summary>
  ''' Turns request ASObjects into JSON and parses response text back into ASObjects.
  ''' sendAvalaraRequest always passes a date format with no time-zone suffix when serializing.
  ''' </summary>
  Private jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer
  ''' <summary>
  ''' Sent as the content type on every request, including GETs with no body, and written to each
  ''' log row.
  ''' </summary>
  Private contentType As String = "application/json"
  ''' <summary>
  ''' Set only by the parameterized constructor, so instances from the parameterless one keep 0.
  ''' Both keys go into every log row this instance writes.
  ''' </summary>
  Private companyKey As Integer
  Private userKey As Integer
  Private timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ssZ"

  ' avatax base url
  Private AVATAX_BASE_URL As String

  ' avatax account settings
  Private AVATAX_ACCOUNT_ID As String
  ''' <summary>
  ''' Paired with the account id in getAuthHeader to form the Basic credential.
  ''' </summary>
  Private AVATAX_LICENSE_KEY As String
  ''' <summary>
  ''' Used in company-scoped URL paths and in transaction payloads. overrideCompany may overwrite
  ''' it.
  ''' </summary>
  Private AVATAX_COMPANY_CODE As String

  ' logging
  Private AVATAX_LOGGING_ENABLED As Boolean

  ' document recording
  Private AVATAX_DOC_RECORDING_DISABLED As Boolean

  ' gl company override
  Private AVATAX_GL_COMPANY_KEY As Long

#Region "AvalaraProduction"
  ''' <summary>
  ''' The production values are chosen by the parameterless constructor when AvalaraSite is
  ''' Production. The parameterized constructor uses only this base URL and takes its credentials
  ''' from the company row.
  ''' </summary>
  Private AVATAX_BASE_URL_PRODUCTION As String = "https://rest.avatax.com"
  Private Const AVATAX_ACCOUNT_ID_PRODUCTION As String = "YOUR_PRODUCTION_ACCOUNT_ID"
  Private Const AVATAX_LICENSE_KEY_PRODUCTION As String = "YOUR_PRODUCTION_LICENSE_KEY"
  Private Const AVATAX_COMPANY_CODE_PRODUCTION As String = "MIVINO"
#End Region

#Region "AvalaraSandbox"
  ''' <summary>
  ''' The parameterized constructor uses this base URL only when the company's sandbox flag equals
  ''' 1.
  ''' </summary>
  Private AVATAX_BASE_URL_SANDBOX As String = "https://sandbox-rest.avatax.com"
  Private Const AVATAX_ACCOUNT_ID_SANDBOX As String = "YOUR_SANDBOX_ACCOUNT_ID"
  Private Const AVATAX_LICENSE_KEY_SANDBOX As String = "YOUR_SANDBOX_LICENSE_KEY"
  Private Const AVATAX_COMPANY_CODE_SANDBOX As String = "MIVINO"
#End Region

  'Constructor for AvalaraAvaTax
  Public Sub New()
    ' This is only used from the admin site
    If (u.GetAppSetting("AdminSite") = "1" And u.GetAppSetting("AvalaraSite") = "Production") Then
      ' Both settings must match exactly: AdminSite must be "1" and AvalaraSite must be Production
      ' or Sandbox. Any other combination leaves the URL, credentials and company code unset.
      ' Logging is switched on only by the other constructor, so instances built here write no log
      ' rows.
      AVATAX_BASE_URL = AVATAX_BASE_URL_PRODUCTION
      AVATAX_ACCOUNT_ID = AVATAX_ACCOUNT_ID_PRODUCTION
      AVATAX_LICENSE_KEY = AVATAX_LICENSE_KEY_PRODUCTION
      AVATAX_COMPANY_CODE = AVATAX_COMPANY_CODE_PRODUCTION
    ElseIf (u.GetAppSetting("AdminSite") = "1" And u.GetAppSetting("AvalaraSite") = "Sandbox") Then
      AVATAX_BASE_URL = AVATAX_BASE_URL_SANDBOX
      AVATAX_ACCOUNT_ID = AVATAX_ACCOUNT_ID_SANDBOX
      AVATAX_LICENSE_KEY = AVATAX_LICENSE_KEY_SANDBOX
      AVATAX_COMPANY_CODE = AVATAX_COMPANY_CODE_SANDBOX
    End If
  End Sub

  ' Constructor for AvalaraAvaTax
  Public Sub New(passedCompanyKey As Long, passedUserKey As Long, Optional glCompanyKey As Long = 0, Optional disableDocumentRecording As Boolean = False)
    ' CInt narrows the Long keys. A value outside the Integer range throws OverflowException
    ' before any company settings are read.
    companyKey = CInt(passedCompanyKey)
    userKey = CInt(passedUserKey)

    ' set class variables using company setup table
    Dim dr As DataRow = f.GetCompanyRow(companyKey)

    ' base url
    If (u.OverrideBlank(dr("AvalaraSandboxEnabled"), 0L, "") = 1) Then
      ' Only a sandbox flag value of 1 selects the sandbox. Zero, blank or any other value goes to
      ' production.
      AVATAX_BASE_URL = AVATAX_BASE_URL_SANDBOX
    Else
      AVATAX_BASE_URL = AVATAX_BASE_URL_PRODUCTION
    End If

    ' use the account id and license key from the database- make sure that they match between the database and the config!
    AVATAX_ACCOUNT_ID = u.OverrideBlank(dr("AvalaraAccountID"), "")
    AVATAX_LICENSE_KEY = u.OverrideBlank(dr("AvalaraLicenseKey"), "")
    ' "DEFAULT" is passed to OverrideBlank as the alternative company code for the row value.
    AVATAX_COMPANY_CODE = u.OverrideBlank(dr("AvalaraCompanyCode"), "DEFAULT")
    ' Every instance built here logs. The parameterless constructor leaves this False, so its
    ' instances never write log rows.
    AVATAX_LOGGING_ENABLED = True

    ' An argument of True forces SalesOrder documents whatever the row says. Only an argument of
    ' False lets the row's AvalaraDocRecordingDisabled decide, so a caller can switch recording
    ' off but cannot switch it on against the row.
    AVATAX_DOC_RECORDING_DISABLED = disableDocumentRecording
    If (disableDocumentRecording = False) Then
      AVATAX_DOC_RECORDING_DISABLED = u.OverrideBlank(dr("AvalaraDocRecordingDisabled"), False, "")
    End If

    ' Zero, the default, makes overrideCompany do nothing. A positive key makes every method that
    ' runs overrideCompany look up that GL company before building its request.
    AVATAX_GL_COMPANY_KEY = glCompanyKey
  End Sub

  ' --
  ' getter for account id
  Public ReadOnly Property accountID As String
    Get
      accountID = AVATAX_ACCOUNT_ID
    End Get
  End Property

  ' --
  ' getter for company code
  Public ReadOnly Property companyCode As String
    Get
      ' Reports the code currently in use, which reflects any replacement already made by
      ' overrideCompany.
      companyCode = AVATAX_COMPANY_CODE
    End Get
  End Property

#Region " DAL "
  Private Function getDAL(Optional connectionString As String = "") As DAL
    If (connectionString.Length > 0) Then
      Return New DAL(connectionString)
    Else
      Return New DAL
    End If
  End Function
#End Region

#Region "AvalaraAvaTaxPrivateFunctions"

  ' Gateway for all API hits
  Private Function sendAvalaraRequest(url As String, Optional postData As String = "",
                                      Optional req As ASObject = Nothing,
                                      Optional methodType As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_GET,
                                      Optional encodedContentLength As Boolean = False, Optional entity As String = "", Optional entityKey As Integer = 0) As AvaTaxResponse
    ' Every public wrapper except getAccountConfiguration reaches the service through this method.
    ' It makes at most two attempts: after a first failure it resends the identical request once,
    ' unless a non-GET request had already been sent. After a second failure it returns the
    ' exception text parsed as JSON, or an AVATAXEXCEPTION error object when that text does not
    ' parse. entity and entityKey only feed the log row. Each attempt that gets through hands one
    ' row to insertAvalaraLog before returning.
    Dim ret As New ASObject
    Dim res As ASObject
    Dim requestTime As DateTime = New DateTime
    Dim responseTime As DateTime = New DateTime
    ' Set only after a non-GET send returns. A failure while parsing or logging a POST the service
    ' already received therefore does not resend it. GET requests never set this flag and always
    ' get the second attempt.
    Dim sent As Boolean = False
    Try
      requestTime = DateTime.UtcNow
      If (methodType = HTTPService.HTTPMethod.HTTP_GET) Then
        ' For GET requests postData is appended directly to the url, so callers begin it with '?'.
        ' The auth header and the client header are joined with '^' into one header argument.
        res = jsonSer.DeserializeObject(HTTPService.Send(url & postData, "", methodType, contentType, getAuthHeader() & "^" & getClientHeader(), True, "", "", encodedContentLength, True, True, False, False, ""))
      Else
        ' Non-GET requests send req serialized as JSON with zone-less dates; postData is not sent
        ' here.
        Dim rawResp As String = HTTPService.Send(url, jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), methodType, contentType, getAuthHeader() & "^" & getClientHeader(), True, "", "", encodedContentLength, True, True, False, False, "")
        sent = True
        res = jsonSer.DeserializeObject(rawResp)
      End If
      responseTime = DateTime.UtcNow
      ' The logged header replaces the credential with asterisks. The logged body is the
      ' serialized req when postData is empty and otherwise the query string; for example,
      ' resolveAddress logs its '?line1=...' text. res("id") is passed as the transaction id.
      insertAvalaraLog(companyKey, userKey, entity, entityKey, url, methodType.ToString, contentType, "Authorization:Basic ********" & "^" & getClientHeader(), IIf(postData = "", jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), postData), jsonSer.SerializeASObject(res, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), u.OverrideBlank(res("errorMessage")), requestTime, responseTime, res("id"))
      Return New AvaTaxResponse(res)
    Catch ex As Exception
      ' the request already reached the service; do not send it again
      If sent Then
        ' A parsed response is returned even if the log write or the wrapping failed afterwards.
        ' With no parsed response, the exception message is wrapped with the detail message 'ex'.
        If res IsNot Nothing Then Return New AvaTaxResponse(res)
        ret.Add("error", createAvalaraErrorObject("AVATAXEXCEPTION", "ex", ex.Message))
        Return New AvaTaxResponse(ret)
      End If
      ' second try
      Try

        ' The second and final attempt repeats the same request and takes a fresh request time.
        requestTime = DateTime.UtcNow
        If (methodType = HTTPService.HTTPMethod.HTTP_GET) Then
          res = jsonSer.DeserializeObject(HTTPService.Send(url & postData, "", methodType, contentType, getAuthHeader() & "^" & getClientHeader(), True, "", "", encodedContentLength, True, True, False, False, ""))
        Else
          res = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), methodType, contentType, getAuthHeader() & "^" & getClientHeader(), True, "", "", encodedContentLength, True, True, False, False, ""))
        End If
        responseTime = DateTime.UtcNow
        insertAvalaraLog(companyKey, userKey, entity, entityKey, url, methodType.ToString, contentType.ToString, "Authorization:Basic ********" & "^" & getClientHeader(), IIf(postData = "", jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), postData), jsonSer.SerializeASObject(res, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), u.OverrideBlank(res("errorMessage")), requestTime, responseTime, res("id"))
        Return New AvaTaxResponse(res)
      Catch ex3 As Exception
        Try
          responseTime = DateTime.UtcNow
          ' The exception text is tried as a JSON body, so an error payload carried in the message
          ' comes back as an ordinary response. It is logged first, with an empty response column.
          insertAvalaraLog(companyKey, userKey, "", 0, url, methodType.ToString, contentType.ToString, "Authorization:Basic ********" & "^" & getClientHeader(), IIf(postData = "", jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), postData), "", u.OverrideBlank(ex3.Message), requestTime, responseTime)
          Return New AvaTaxResponse(jsonSer.DeserializeObject(ex3.Message))
        Catch ex4 As Exception
          ' Reached when the text is not JSON or when the log write above failed. The first
          ' attempt's message is wrapped with the detail message 'ex3' and logged again with the
          ' entity details.
          ret.Add("error", createAvalaraErrorObject("AVATAXEXCEPTION", "ex3", ex3.Message))
          insertAvalaraLog(companyKey, userKey, entity, entityKey, url, methodType.ToString, contentType.ToString, "Authorization:Basic ********" & "^" & getClientHeader(), IIf(postData = "", jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), postData), "", u.OverrideBlank(ex3.Message), requestTime, responseTime)
          Return New AvaTaxResponse(ret)
        End Try
      End Try

    End Try
  End Function


  ''' <summary>
  ''' Runs before every transaction call except the older createSalesTaxTransaction and
  ''' adjustTransaction. It checks that the GL company's ID exists as a company code on the service,
  ''' and if it does, switches this instance to that code.
  ''' </summary>
  Private Function overrideCompany() As AvaTaxResponse

    ' Returned unchanged when no GL company key is set. Callers then see no error and keep the
    ' configured code.
    Dim avaTaxResp As New AvaTaxResponse(Nothing)

    If (AVATAX_GL_COMPANY_KEY > 0) Then
      Dim glComp As ASObject = u.getASObjectFromDataRow(f.GetGLCompanyRow(AVATAX_GL_COMPANY_KEY), False)
      Dim newCompID As String = glComp("GLCompanyID")
      avaTaxResp = validateCompany(newCompID)
      ' The code is replaced only when the lookup has no error and reports at least one match. A
      ' lookup with zero matches returns a response without error, so callers go on with the
      ' existing code. The ID is stored as read, while validateCompany searched for its upper-case
      ' form.
      If avaTaxResp.hasError = False And u.OverrideBlank(avaTaxResp.resp("@recordsetCount"), 0L, "") > 0 Then
        AVATAX_COMPANY_CODE = newCompID
      End If
    End If

    Return avaTaxResp

  End Function

#End Region

#Region "AvalaraAvaTaxAPI"
  ' 2.1.1
  ' Ping
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Utilities/Ping/
  Public Function ping() As AvaTaxResponse

    ' Sends no query string, so the GET goes to the bare ping path through the retrying gateway.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/utilities/ping"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      ' This Catch, like the matching ones in the other wrappers, runs only when
      ' sendAvalaraRequest throws out of its own handlers. The detail message names the method.
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "ping", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

  ' 6.1.1
  ' Get Account
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Accounts/GetAccount/
  Public Function getAccount() As AvaTaxResponse
    ' The account id fixed at construction forms the path. Values from the company row apply here,
    ' not the class constants.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/accounts/" & AVATAX_ACCOUNT_ID.ToString
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "getAccount", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

  ' 6.1.6
  ' Get Account Configuration
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Accounts/GetAccountConfiguration/

  Public Function getAccountConfiguration() As AvaTaxResponse
    ' Calls HTTPService directly instead of going through sendAvalaraRequest. That means one
    ' attempt with no retry, and a log row with no entity, key or post data.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/accounts/" & AVATAX_ACCOUNT_ID.ToString & "/configuration"
    Dim res As New ASObject 'Hash Table
    Dim res2 As New ASObject
    Dim requestTime As DateTime = New DateTime
    Dim responseTime As DateTime = New DateTime
    Try
      requestTime = DateTime.UtcNow
      res = jsonSer.DeserializeObject(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, getAuthHeader() & "^" & getClientHeader(), True, "", "", False, True, True, False, False, ""))
      responseTime = DateTime.UtcNow
      insertAvalaraLog(companyKey, userKey, , , url, HTTPService.HTTPMethod.HTTP_GET.ToString, contentType, "Authorization:Basic ********" & "^" & getClientHeader(), , jsonSer.SerializeASObject(res, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), u.OverrideBlank(res("errorMessage")), requestTime, responseTime, res("id"))

    Catch ex As Exception
      Try


        ' A failed request is answered by parsing the exception text as JSON. If that also fails,
        ' an AVATAXEXCEPTION error is returned. The reduction below runs only after a successful
        ' first attempt.
        Return New AvaTaxResponse(jsonSer.DeserializeObject(ex.Message))


      Catch ex2 As Exception
        res2("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "getAccountConfiguration", ex2.Message)
        Return New AvaTaxResponse(res2)
      End Try

    End Try
    '-- Create a reduced version of the return object that just includes the service config objects
    Dim ServConfigAddr As New ASObject
    Dim ServConfigTax As New ASObject
    ' Walks the returned array and keeps only the entries named AddressServiceConfig and
    ' TaxServiceConfig, each stored under its own name with its value as text. For example,
    ' entries AddressServiceConfig=A, Foo=B and TaxServiceConfig=C give addressServiceConfig
    ' {AddressServiceConfig: A} and taxServiceConfig {TaxServiceConfig: C}. Foo is dropped.
    For c = 0 To CInt(res("array").length - 1)
      Select Case CStr(res("array")(c)("name").ToString)
        Case "AddressServiceConfig"
          ServConfigAddr.add(CStr(res("array")(c)("name").ToString), CStr(res("array")(c)("value").ToString))
        Case "TaxServiceConfig"
          ServConfigTax.add(CStr(res("array")(c)("name").ToString), CStr(res("array")(c)("value").ToString))
      End Select
    Next
    ' The response wraps only these two objects. Either one stays empty when its entry is absent
    ' from the array.
    Dim Output As New ASObject
    Output("addressServiceConfig") = ServConfigAddr
    Output("taxServiceConfig") = ServConfigTax
    Return New AvaTaxResponse(Output)

  End Function
  ' 6.8.1
  ' List country codes
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Definitions/ListCountries/
  Public Function getCountryCodes() As AvaTaxResponse
    ' Lists all country definitions in one unfiltered GET.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/definitions/countries"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "getCountryCodes", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

  ' 6.8.1
  ' List region codes
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Definitions/ListRegions/
  Public Function getRegionCodes() As AvaTaxResponse
    ' Lists all region definitions in one unfiltered GET.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/definitions/regions"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "getRegionCodes", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

  ' 4.1.1
  ' Resolve address
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Addresses/ResolveAddress/
  ' Hits "/v2/addresses/resolve"
  Public Function resolveAddress(address As ASObject) As AvaTaxResponse

    ' Resolution is a GET whose parameters travel in the query string built below, not in a JSON
    ' body.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/addresses/resolve"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Try
      ' prepare postData string from inputted address object
      Dim postData As String = "?line1=" & HttpUtility.UrlEncode(u.OverrideBlank(address("address1"), u.OverrideBlank(address("Address1"))))
      postData = postData & "&line2=" & HttpUtility.UrlEncode(u.OverrideBlank(address("address2"), u.OverrideBlank(address("Address2"))))
      postData = postData & "&line3=" & HttpUtility.UrlEncode(u.OverrideBlank(address("address3"), u.OverrideBlank(address("Address3"))))
      postData = postData & "&city=" & HttpUtility.UrlEncode(u.OverrideBlank(address("city"), u.OverrideBlank(address("City"))))
      postData = postData & "&region=" & HttpUtility.UrlEncode(u.OverrideBlank(address("state"), u.OverrideBlank(address("State"))))
      postData = postData & "&postalcode=" & HttpUtility.UrlEncode(u.OverrideBlank(address("postalCode"), u.OverrideBlank(address("PostalCode"))))
      postData = postData & "&country=" & HttpUtility.UrlEncode(u.OverrideBlank(address("country"), u.OverrideBlank(address("Country"))))
      ' Asks for the resolved address in mixed case.
      postData = postData & "&textCase=Mixed"

      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "resolveAddress", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

  ' 6.3.3
  ' Get Tax Code
  ' Returns a specified tax code that is within your company.
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/TaxCodes/GetTaxCode/
  Public Function getTaxCode(taxCode As ASObject) As AvaTaxResponse
    ' The path is scoped to the current company code, which overrideCompany may have changed
    ' earlier on this instance.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/taxcodes/"

    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "getTaxCode", ex.Message)
      Return New AvaTaxResponse(res)
    End Try
  End Function

  ' 6.8.1
  ' List tax codes
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Definitions/ListTaxCodes/
  Public Function validateTaxCode(taxCode As String) As AvaTaxResponse
    ' Two lists are tried in order: the system definitions first, then the tax codes defined under
    ' companies. Each request asks for at most one record that matches the code exactly.
    Dim url As String = AVATAX_BASE_URL + "/api/v2/definitions/taxcodes"
    Dim url2 As String = AVATAX_BASE_URL + "/api/v2/taxcodes"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      postData = "?$top=1"
      ' The code goes between single quotes as given, and '+' stands for spaces in the filter. For
      ' example, ABC1 gives ?$top=1&$filter=taxCode+eq+'ABC1'.
      postData = postData & "&$filter=taxCode+eq+'" & taxCode & "'"

      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      If Not at.hasError Then
        ' Only an error-free, empty first result triggers the second lookup. An error from the
        ' first lookup is returned as is, and the second result replaces the first even when it is
        ' also empty.
        If at.resp("@recordsetCount") = 0 Then
          at = sendAvalaraRequest(url2, postData, , HTTPService.HTTPMethod.HTTP_GET)
        End If
      End If
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "validateTaxCode", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function
  ' 6.1.3
  ' Get company
  ' Returns a specified company that is within your account.
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Companies/ListCompanies/
  Public Function validateCompany(companyCode As String) As AvaTaxResponse
    Dim url As String = AVATAX_BASE_URL + "/api/v2/companies"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""
    ' The code is upper-cased before filtering, so 'abc' searches for companyCode eq 'ABC'.
    ' overrideCompany reads @recordsetCount from this result.
    postData = "?$filter=companyCode+eq+'" & companyCode.ToUpper & "'"

    Try
      at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "validateCompany", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

#Region "OLD createSalesTaxTransaction"
  ' 3.1.1
  ' Create transaction
  ' Create a single transaction or a compound transaction (such as a basket), including line items and additional parameters, in a single request. Transactions contain all the data necessary to calculate tax, and posting a transaction causes it to be recorded on the Admin Console.
  ' You need to use the Post a batch service to import previously uncommitted transactions in batches.

  ' Two types of transaction:
  '     - SalesInvoice - stores a record for use in reporting and taxes filing. If "Document Recording" in the company's Avalara configuration is disabled, recording is skipped and the result is similar to SalesOrder
  '     - SalesOrder  -  This transaction is estimate-only and is never recorded.

  ' Set Commit to True if you want to record the transaction now.
  ' Alternative is False, which tells you you want to commit it at a later time. In that case, if the DocDate is within the Open Period of the company it will be pulled into forecasts and be counted as revenue.

  ' All internal billing has no tax data associated with it. No tax on internal billing.

  'Request Body:
  '    - A transaction or compound transaction including the transaction header and lines, including custom fields(optional)
  'Response Body:
  '    - 200: Successfully created or adjusted a transaction.
  Public Function createSalesTaxTransaction(invoice As ASObject, Optional commitTransaction As Boolean = False) As AvaTaxResponse
    Dim url As String = AVATAX_BASE_URL + "/api/v2/transactions/create"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    ' template: https://developer.avalara.com/api-reference/avatax/rest/v2/basic/PostTransactions/application.json
    Try
      ' split out variables from query
      Dim invoiceHdr As ASObject = invoice("data")("invoiceHeader")

      Dim transaction As New ASObject
      ' Always sent as a SalesInvoice coded by the invoice number, whatever the document-recording
      ' setting, and without running overrideCompany.
      transaction.Add("type", "SalesInvoice")
      transaction.Add("code", invoiceHdr("InvoiceNumber"))

      transaction.Add("companyCode", AVATAX_COMPANY_CODE)
      ' A committed document is dated by CommissionBatchDate. An uncommitted estimate is dated by
      ' SalesTaxDocDate.
      If commitTransaction Then
        transaction.Add("date", invoiceHdr("CommissionBatchDate"))
      Else
        transaction.Add("date", invoiceHdr("SalesTaxDocDate"))
      End If
      transaction.Add("customerCode", invoiceHdr("Client_ContractID"))
      ' An exemption is sent only when TaxExempt is 1 and either the expiry is still in the future
      ' or the expiry override is 1. VB's And and Or evaluate both sides, so all three fields must
      ' be present and comparable.
      If (invoiceHdr("TaxExempt") = 1 And (invoiceHdr("TaxExemptionExpires") > Date.Now Or invoiceHdr("TaxExemptionExpiresOverride") = 1)) Then
        transaction.Add("entityUseCode", invoiceHdr("TaxExemptionReasonCode"))
      End If

      Dim addressesA As New ASObject
      Dim fromAddr As New ASObject
      ' Every line in this older payload ships from this one fixed origin address.
      fromAddr.Add("line1", "100 Example Street")
      fromAddr.Add("city", "Sampleton")
      fromAddr.Add("region", "NJ")
      fromAddr.Add("country", "US")
      fromAddr.Add("postalCode", "00000-0000")

      Dim toAddr As New ASObject
      toAddr.Add("line1", invoiceHdr("Address1"))
      toAddr.Add("line2", invoiceHdr("Address2"))
      toAddr.Add("line3", invoiceHdr("Address3"))
      toAddr.Add("city", invoiceHdr("City"))
      toAddr.Add("region", invoiceHdr("State"))
      toAddr.Add("country", invoiceHdr("Country"))
      toAddr.Add("postalCode", invoiceHdr("PostalCode"))

      addressesA.Add("shipFrom", fromAddr)
      addressesA.Add("shipTo", toAddr)

      transaction.Add("addresses", addressesA)

      ' The flag is sent as the text True or False produced by Boolean.ToString.
      transaction.Add("commit", commitTransaction.ToString)

      transaction.Add("currencyCode", "USD")
      transaction.Add("description", invoiceHdr("HeaderComment"))

      Dim transLines As New System.Collections.ArrayList

      ' Lines are numbered from 1 in invoice order, each with quantity 1 so that the amount is the
      ' whole line amount. For example, three invoiceLines get numbers 1, 2 and 3.
      For i = 0 To CInt(invoice("data")("invoiceLines").length - 1)

        Dim tempLine As New ASObject
        tempLine.Add("number", (i + 1).ToString)
        tempLine.Add("quantity", "1")
        tempLine.Add("amount", invoice("data")("invoiceLines")(i)("Amount"))
        tempLine.Add("taxCode", invoice("data")("invoiceLines")(i)("ExternalProductCode"))
        tempLine.Add("itemCode", invoice("data")("invoiceLines")(i)("ProductCode"))
        tempLine.Add("description", invoice("data")("invoiceLines")(i)("Subject"))

        transLines.Add(tempLine)

      Next
      transaction.Add("lines", transLines.ToArray)
      ' https://developer.avalara.com/avatax/dev-guide/troubleshooting/date-changes/

      Dim taxDateKeepSeparate As New ASObject
      ' A taxDate override makes tax be figured as of SalesTaxDate while the document date set
      ' above stays as reported.
      taxDateKeepSeparate.Add("type", "taxDate")
      taxDateKeepSeparate.Add("taxDate", invoiceHdr("SalesTaxDate")) ' need to keep tax date separate for resolving tax correctly
      taxDateKeepSeparate.Add("reason", "Keeping tax date separate from doc date for reporting")
      transaction.Add("taxOverride", taxDateKeepSeparate)

      ' send and get back response
      at = sendAvalaraRequest(url, postData, transaction, HTTPService.HTTPMethod.HTTP_POST, True)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "createSalesTaxTransaction", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

#End Region

  ''' <summary>
  ''' Builds a transaction from the invoice header, the from and to addresses, and the expense,
  ''' labor and manual line groups, then posts it to the create endpoint. It first runs
  ''' overrideCompany and returns that response untouched if it reports an error. Each line amount
  ''' is scaled by the invoice's percentage split, and lines that carry a tax address get their own
  ''' address block.
  ''' </summary>
  Public Function createSalesTaxTransactionDORLEMEX(invoice As ASObject, Optional entity As String = "tInvoice", Optional entityKey As Integer = 0) As AvaTaxResponse
    Dim url As String = AVATAX_BASE_URL + "/api/v2/transactions/create"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then
      Try
        ' split out variables from query
        Dim invoiceHdr As ASObject = invoice("data")("invoiceHeader")
        Dim invoiceFromAddr As ASObject = invoice("data")("fromAddress")
        Dim invoiceToAddr As ASObject = invoice("data")("toAddress")

        ' A zero entityKey makes the log entity tInvoice with the header's InvoiceKey, whatever
        ' entity was passed. Only a nonzero key keeps the caller's pair.
        If (entityKey = 0) Then
          entity = "tInvoice"
          entityKey = CInt(invoiceHdr("InvoiceKey"))
        End If

        ' IAT. Only affects Revenue Sharing. Line amounts are multiplied by the invoice's percentage split.
        Dim rate As Double = percentageSplitRate(invoiceHdr)

        '  create transaction structure
        Dim transaction As New ASObject
        ' With recording disabled, the document goes as a SalesOrder with no code. Otherwise it
        ' goes as a SalesInvoice coded by the trimmed invoice number, with the InvoiceKey text
        ' passed to OverrideBlank as its alternative.
        If (AVATAX_DOC_RECORDING_DISABLED = True) Then
          transaction.Add("type", "SalesOrder")
        Else
          transaction.Add("type", "SalesInvoice")
          transaction.Add("code", u.OverrideBlank(invoiceHdr("InvoiceNumber"), invoiceHdr("InvoiceKey").ToString()).Trim())
        End If

        transaction.Add("companyCode", AVATAX_COMPANY_CODE)
        transaction.Add("date", invoiceHdr("InvoiceDate"))
        transaction.Add("customerCode", invoiceHdr("ClientID"))
        ' "USD" is passed to OverrideBlank as the alternative to the header's CurrencyID.
        transaction.Add("currencyCode", u.OverrideBlank(invoiceHdr("CurrencyID"), "USD"))
        'tax exemption
        If (u.OverrideBlank(invoiceHdr("AvalaraTaxExempt"), 0L, "") = 1 And u.OverrideBlank(invoiceHdr("AvalaraTaxExemptReason"), "").Length >= 1) Then
          ' Only the first character of the reason is sent; for example, a reason of XY sends X.
          ' The Length check above keeps Substring from throwing on an empty reason.
          transaction.Add("entityUseCode", invoiceHdr("AvalaraTaxExemptReason").ToString.Substring(0, 1))
        End If

        ' "ship from" address from the invoice's from address, "ship to" address from the invoice's to address
        Dim addressesA As New ASObject
        ' This object is reused later as shipFrom on every line that has its own address, so it
        ' must exist before that loop runs.
        Dim fromAddr As New ASObject
        fromAddr.Add("line1", invoiceFromAddr("Address1"))
        fromAddr.Add("line2", invoiceFromAddr("Address2"))
        fromAddr.Add("line3", invoiceFromAddr("Address3"))
        fromAddr.Add("city", invoiceFromAddr("City"))
        fromAddr.Add("region", invoiceFromAddr("State"))
        fromAddr.Add("country", invoiceFromAddr("Country"))
        fromAddr.Add("postalCode", invoiceFromAddr("PostalCode"))
        Dim toAddr As New ASObject
        toAddr.Add("line1", invoiceToAddr("Address1"))
        toAddr.Add("line2", invoiceToAddr("Address2"))
        toAddr.Add("line3", invoiceToAddr("Address3"))
        toAddr.Add("city", invoiceToAddr("City"))
        toAddr.Add("region", invoiceToAddr("State"))
        toAddr.Add("country", invoiceToAddr("Country"))
        toAddr.Add("postalCode", invoiceToAddr("PostalCode"))
        addressesA.Add("shipFrom", fromAddr)
        addressesA.Add("shipTo", toAddr)
        transaction.Add("addresses", addressesA)

        transaction.Add("description", invoiceHdr("HeaderComment"))


        Dim transLines As New ArrayList

        'Add Expense Lines
        For i = 0 To CInt(invoice("data")("expenses").length - 1)

          ' The expense and labor groups are read without a Nothing check. An invoice missing
          ' either group raises an exception that the Catch returns as an AVATAXEXCEPTION
          ' response.
          Dim tempLine As New ASObject
          tempLine.Add("number", invoice("data")("expenses")(i)("Key"))
          tempLine.Add("quantity", invoice("data")("expenses")(i)("Quantity"))
          ' Amounts are scaled by the split rate. For example, AmountBilled 200 with
          ' PercentageSplit 25 gives 200 * 0.25 = 50. With no split the rate is 1 and the amount
          ' is unchanged.
          tempLine.Add("amount", invoice("data")("expenses")(i)("AmountBilled") * rate)
          tempLine.Add("taxCode", invoice("data")("expenses")(i)("AvalaraTaxCode"))
          ' itemCode joins Entity and EntityKey with '|', for example X|42. The line number
          ' carries the source row's Key.
          tempLine.Add("itemCode", invoice("data")("expenses")(i)("Entity") & "|" & invoice("data")("expenses")(i)("EntityKey"))
          tempLine.Add("description", invoice("data")("expenses")(i)("BilledItemID") & "-" & invoice("data")("expenses")(i)("BilledItemName"))
          ' The raw TaxAddress stays on the line as lineAddress. The loop further down turns each
          ' non-empty one into a per-line address block.
          If (invoice("data")("expenses")(i)("TaxAddress")) IsNot Nothing Then
            tempLine.Add("lineAddress", invoice("data")("expenses")(i)("TaxAddress"))
          End If
          tempLine.Add("ref1", invoice("data")("expenses")(i)("Ref1"))
          tempLine.Add("ref2", invoice("data")("expenses")(i)("Ref2"))

          transLines.Add(tempLine)
        Next

        'Add Labor Lines
        For i = 0 To CInt(invoice("data")("labor").length - 1)

          Dim tempLine As New ASObject
          tempLine.Add("number", invoice("data")("labor")(i)("Key"))
          ' Labor lines send billed hours as the quantity and the billed amount, times the same
          ' rate, as the amount.
          tempLine.Add("quantity", invoice("data")("labor")(i)("BilledHours"))
          tempLine.Add("amount", invoice("data")("labor")(i)("BilledAmount") * rate)
          tempLine.Add("taxCode", invoice("data")("labor")(i)("AvalaraTaxCode"))
          tempLine.Add("itemCode", invoice("data")("labor")(i)("Entity") & "|" & invoice("data")("labor")(i)("EntityKey"))
          tempLine.Add("description", invoice("data")("labor")(i)("BilledServiceCode") & "-" & invoice("data")("labor")(i)("BilledServiceDescription"))
          If (invoice("data")("labor")(i)("TaxAddress")) IsNot Nothing Then
            tempLine.Add("lineAddress", invoice("data")("labor")(i)("TaxAddress"))
          End If
          tempLine.Add("ref1", invoice("data")("labor")(i)("Ref1"))
          tempLine.Add("ref2", invoice("data")("labor")(i)("Ref2"))
          transLines.Add(tempLine)
        Next

        'Add Manual Lines
        If invoice("data")("manualLines") IsNot Nothing Then
          For i = 0 To CInt(invoice("data")("manualLines").length - 1)
            'Only lines of type 2 are sent
            If invoice("data")("manualLines")(i)("LineType") = 2 Then
              ' Only manual lines of type 2 get here. Their itemCode and description are built
              ' from alternatives passed to OverrideBlank: Entity or MN, EntityKey or LineNumber
              ' or 0, ItemID or MN, and ItemName or LineSubject or 0.
              Dim tempLine As New ASObject
              tempLine.Add("number", invoice("data")("manualLines")(i)("Key"))
              tempLine.Add("quantity", invoice("data")("manualLines")(i)("Quantity"))
              tempLine.Add("amount", invoice("data")("manualLines")(i)("TotalAmount") * rate)
              tempLine.Add("taxCode", invoice("data")("manualLines")(i)("AvalaraTaxCode"))
              tempLine.Add("itemCode", u.OverrideBlank(invoice("data")("manualLines")(i)("Entity"), "MN") & "|" & u.OverrideBlank(invoice("data")("manualLines")(i)("EntityKey"), u.OverrideBlank(invoice("data")("manualLines")(i)("LineNumber"), "0")))
              tempLine.Add("description", u.OverrideBlank(invoice("data")("manualLines")(i)("ItemID"), "MN") & "-" & u.OverrideBlank(invoice("data")("manualLines")(i)("ItemName"), u.OverrideBlank(invoice("data")("manualLines")(i)("LineSubject"), "0")))
              If (invoice("data")("manualLines")(i)("TaxAddress")) IsNot Nothing Then
                tempLine.Add("lineAddress", invoice("data")("manualLines")(i)("TaxAddress"))
              End If
              tempLine.Add("ref1", invoice("data")("manualLines")(i)("Ref1"))
              tempLine.Add("ref2", invoice("data")("manualLines")(i)("Ref2"))
              transLines.Add(tempLine)
            End If
          Next
        End If

        ' copy each line's tax address into its own shipTo so that the line is taxed at that address
        For Each l As ASObject In transLines
          ' Lines with no lineAddress, or an empty one, keep the header addresses. Each other line
          ' gets a shipTo built from its own address and the shared header shipFrom, so it is
          ' taxed at that address.
          If l("lineAddress") IsNot Nothing Then
            If l("lineAddress").Count > 0 Then
              Dim tempShipTo As New ASObject
              Dim tempAddress As New ASObject
              tempShipTo.Add("line1", l("lineAddress")("Address1"))
              tempShipTo.Add("line2", l("lineAddress")("Address2"))
              tempShipTo.Add("line3", l("lineAddress")("Address3"))
              tempShipTo.Add("city", l("lineAddress")("City"))
              tempShipTo.Add("region", l("lineAddress")("State"))
              tempShipTo.Add("country", l("lineAddress")("Country"))
              tempShipTo.Add("postalCode", l("lineAddress")("PostalCode"))
              tempAddress.Add("shipTo", tempShipTo)
              tempAddress.Add("shipFrom", fromAddr)
              l.Add("addresses", tempAddress)
            End If
          End If
        Next
        ' Lines are ordered expenses first, then labor, then type-2 manual lines.
        transaction.Add("lines", transLines.ToArray)
        ' https://developer.avalara.com/avatax/dev-guide/troubleshooting/date-changes/

        ' send and get back response
        at = sendAvalaraRequest(url, postData, transaction, HTTPService.HTTPMethod.HTTP_POST, True, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "createSalesTaxTransactionDORLEMEX", ex.Message)
        Return New AvaTaxResponse(res)
      End Try
    End If
    ' Reached only when overrideCompany reported an error; that response is returned.
    Return at

  End Function

  ''' <summary>
  ''' The lines are passed through exactly as invoiceLines holds them, so the caller must already
  ''' shape them in the service's line format. The header supplies only the document type, the
  ''' company code and the transaction code.
  ''' </summary>
  Public Function addTransactionLines(invoice As ASObject) As AvaTaxResponse 'With AvalaraTransactionGetLines
    Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/transactions/lines/add"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject
    Dim postData As String = "" '
    at = overrideCompany()
    If Not at.hasError Then
      Try
        ' split out variables from query
        Dim invoiceHdr As ASObject = CType(invoice("data")("invoiceHeader"), ASObject)
        Dim entity As String = "tInvoice"
        ' InvoiceKey is converted to Integer for the log row. A missing or non-numeric key throws
        ' inside the Try and is returned as an error object.
        Dim entityKey As Integer = invoiceHdr("InvoiceKey")
        Dim transaction As New ASObject
        If (AVATAX_DOC_RECORDING_DISABLED = True) Then
          transaction.Add("documentType", "SalesOrder")
        Else
          transaction.Add("documentType", "SalesInvoice")
        End If

        transaction.Add("companyCode", AVATAX_COMPANY_CODE)
        transaction.Add("transactionCode", u.OverrideBlank(invoiceHdr("InvoiceNumber"), invoiceHdr("InvoiceKey").ToString()).Trim())
        'translines
        transaction.Add("lines", invoice("data")("invoiceLines").ToArray)
        at = sendAvalaraRequest(url, postData, transaction, HTTPService.HTTPMethod.HTTP_POST, True, entity, entityKey)

        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "addTransactionLines", ex.Message)
        Return New AvaTaxResponse(res)
      End Try
    End If
    Return at
  End Function

  ''' <summary>
  ''' Here invoice is a flat header holding InvoiceKey and InvoiceNumber at the top level.
  ''' addTransactionLines instead reads data/invoiceHeader.
  ''' </summary>
  Public Function deleteTransactionLines(avalaraLineKeys As String, invoice As ASObject) As AvaTaxResponse 'With AvalaraTransactionGetLines
    Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/transactions/lines/delete"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject
    Dim postData As String = "" '
    at = overrideCompany()
    If Not at.hasError Then
      Try
        Dim transaction As New ASObject
        Dim entity As String = "tInvoice"
        Dim entityKey As Integer = invoice("InvoiceKey")
        If (AVATAX_DOC_RECORDING_DISABLED = True) Then
          transaction.Add("documentType", "SalesOrder")
        Else
          transaction.Add("documentType", "SalesInvoice")
        End If

        transaction.Add("companyCode", AVATAX_COMPANY_CODE)
        ' The comma-separated keys are split without trimming. For example, '3,7' becomes
        ' ['3','7'], while '3, 7' keeps a leading space in ' 7'.
        transaction.Add("transactionCode", u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString()).Trim())
        'translines
        transaction.Add("lines", avalaraLineKeys.Split(","c))

        at = sendAvalaraRequest(url, postData, transaction, HTTPService.HTTPMethod.HTTP_POST, True, entity, entityKey)

        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "deleteTransactionLines", ex.Message)
        Return New AvaTaxResponse(res)
      End Try
    End If
    Return at
  End Function

  ' an "adjust and commit transaction."
  ' note: you may commit a transaction without re-sending everything back the second time if you want to change the commitment status of a transaction.
  Public Function adjustTransaction(invoice As ASObject) As AvaTaxResponse
    ' Builds the same payload as the older createSalesTaxTransaction, but always committed and
    ' always dated by SalesTaxDocDate. It then wraps that payload in an adjustment request to
    ' createoradjust and does not run overrideCompany.
    Dim invoiceHdr As ASObject = invoice("data")("invoiceHeader")
    Dim url As String = AVATAX_BASE_URL + "/api/v2/transactions/createoradjust"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    Try
      Dim transaction As New ASObject
      transaction.Add("type", "SalesInvoice")
      transaction.Add("code", invoiceHdr("InvoiceNumber"))

      transaction.Add("companyCode", AVATAX_COMPANY_CODE)
      transaction.Add("date", invoiceHdr("SalesTaxDocDate"))
      transaction.Add("customerCode", invoiceHdr("Client_ContractID"))
      If (invoiceHdr("TaxExempt") = 1 And (invoiceHdr("TaxExemptionExpires") > Date.Now Or invoiceHdr("TaxExemptionExpiresOverride") = 1)) Then
        transaction.Add("entityUseCode", invoiceHdr("TaxExemptionReasonCode"))
      End If

      Dim addressesA As New ASObject
      Dim fromAddr As New ASObject
      fromAddr.Add("line1", "100 Example Street")
      fromAddr.Add("city", "Sampleton")
      fromAddr.Add("region", "NJ")
      fromAddr.Add("country", "US")
      fromAddr.Add("postalCode", "00000-0000")

      Dim toAddr As New ASObject
      toAddr.Add("line1", invoiceHdr("Address1"))
      toAddr.Add("line2", invoiceHdr("Address2"))
      toAddr.Add("line3", invoiceHdr("Address3"))
      toAddr.Add("city", invoiceHdr("City"))
      toAddr.Add("region", invoiceHdr("State"))
      toAddr.Add("country", invoiceHdr("Country"))
      toAddr.Add("postalCode", invoiceHdr("PostalCode"))

      addressesA.Add("shipFrom", fromAddr)
      addressesA.Add("shipTo", toAddr)

      transaction.Add("addresses", addressesA)

      ' Sent as the text True, so the resulting document is committed.
      transaction.Add("commit", "True")

      transaction.Add("currencyCode", "USD")
      transaction.Add("description", invoiceHdr("HeaderComment"))

      Dim transLines As New System.Collections.ArrayList

      For i = 0 To CInt(invoice("data")("invoiceLines").length - 1)

        Dim tempLine As New ASObject
        tempLine.Add("number", (i + 1).ToString)
        tempLine.Add("quantity", "1")
        tempLine.Add("amount", invoice("data")("invoiceLines")(i)("Amount"))
        tempLine.Add("taxCode", invoice("data")("invoiceLines")(i)("ExternalProductCode"))
        tempLine.Add("itemCode", invoice("data")("invoiceLines")(i)("ProductCode"))
        tempLine.Add("description", invoice("data")("invoiceLines")(i)("Subject"))

        transLines.Add(tempLine)

      Next
      transaction.Add("lines", transLines.ToArray)
      ' https://developer.avalara.com/avatax/dev-guide/troubleshooting/date-changes/

      Dim taxDateKeepSeparate As New ASObject
      taxDateKeepSeparate.Add("type", "taxDate")
      taxDateKeepSeparate.Add("taxDate", invoiceHdr("SalesTaxDate")) ' need to keep tax date separate for resolving tax correctly
      taxDateKeepSeparate.Add("reason", "Keeping tax date separate from doc date for reporting")
      transaction.Add("taxOverride", taxDateKeepSeparate)

      ' then, adjust and commit the transaction, to get a new set of lines with exactly one from each... better for auditing...
      Dim adjustCommitRec As New ASObject
      ' The createoradjust body nests the transaction under createTransactionModel, next to a
      ' reason and a description.
      adjustCommitRec.Add("adjustmentReason", "Other")
      adjustCommitRec.Add("adjustmentDescription", "Transaction was adjusted to get pulled into Avalara reporting")
      adjustCommitRec.Add("createTransactionModel", transaction)

      ' send and get back response
      at = sendAvalaraRequest(url, postData, adjustCommitRec, HTTPService.HTTPMethod.HTTP_POST, True)
      Return at
    Catch ex As Exception
      res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "adjustTransaction", ex.Message)
      Return New AvaTaxResponse(res)
    End Try

  End Function

  ''' <summary>
  ''' Builds its lines like createSalesTaxTransactionDORLEMEX but posts them inside an adjustment
  ''' request to createoradjust, uncommitted. The code is sent even for a SalesOrder, and the log
  ''' entity is always tInvoice with the header's InvoiceKey.
  ''' </summary>
  Public Function adjustTransactionDORLEMEX(invoice As ASObject) As AvaTaxResponse
    ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Transactions/CreateOrAdjustTransactions/
    ' https://developer.avalara.com/avatax/dev-guide/troubleshooting/date-changes/

    Dim url As String = AVATAX_BASE_URL + "/api/v2/transactions/createoradjust"
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)
    Dim res As New ASObject

    Dim postData As String = ""

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then
      Try
        ' split out variables from query
        Dim invoiceHdr As ASObject = invoice("data")("invoiceHeader")
        Dim invoiceFromAddr As ASObject = invoice("data")("fromAddress")
        Dim invoiceToAddr As ASObject = invoice("data")("toAddress")
        Dim entity As String = "tInvoice"
        Dim entityKey As Integer = invoiceHdr("InvoiceKey")

        ' IAT. Only affects Revenue Sharing. Line amounts are multiplied by the invoice's percentage split.
        Dim rate As Double = percentageSplitRate(invoiceHdr)

        '  create transaction structure
        Dim transaction As New ASObject
        If (AVATAX_DOC_RECORDING_DISABLED = True) Then
          transaction.Add("type", "SalesOrder")
        Else
          transaction.Add("type", "SalesInvoice")
        End If

        ' The code is set for both document types, unlike the create method, which omits it for
        ' SalesOrder.
        transaction.Add("code", u.OverrideBlank(invoiceHdr("InvoiceNumber"), invoiceHdr("InvoiceKey").ToString()).Trim())
        transaction.Add("companyCode", AVATAX_COMPANY_CODE)
        transaction.Add("date", invoiceHdr("InvoiceDate"))
        transaction.Add("customerCode", invoiceHdr("ClientID"))

        If (u.OverrideBlank(invoiceHdr("AvalaraTaxExempt"), 0L, "") = 1 And u.OverrideBlank(invoiceHdr("AvalaraTaxExemptReason"), "").Length >= 1) Then
          transaction.Add("entityUseCode", invoiceHdr("AvalaraTaxExemptReason").ToString.Substring(0, 1))
        End If

        ' "ship from" address from the invoice's from address, "ship to" address from the invoice's to address
        Dim addressesA As New ASObject
        Dim fromAddr As New ASObject
        fromAddr.Add("line1", invoiceFromAddr("Address1"))
        fromAddr.Add("line2", invoiceFromAddr("Address2"))
        fromAddr.Add("line3", invoiceFromAddr("Address3"))
        fromAddr.Add("city", invoiceFromAddr("City"))
        fromAddr.Add("region", invoiceFromAddr("State"))
        fromAddr.Add("country", invoiceFromAddr("Country"))
        fromAddr.Add("postalCode", invoiceFromAddr("PostalCode"))

        Dim toAddr As New ASObject
        toAddr.Add("line1", invoiceToAddr("Address1"))
        toAddr.Add("line2", invoiceToAddr("Address2"))
        toAddr.Add("line3", invoiceToAddr("Address3"))
        toAddr.Add("city", invoiceToAddr("City"))
        toAddr.Add("region", invoiceToAddr("State"))
        toAddr.Add("country", invoiceToAddr("Country"))
        toAddr.Add("postalCode", invoiceToAddr("PostalCode"))

        addressesA.Add("shipFrom", fromAddr)
        addressesA.Add("shipTo", toAddr)
        transaction.Add("addresses", addressesA)

        ' just create sales order here, and then commit transaction later on as appropriate
        transaction.Add("commit", False)

        ' Currency is fixed at USD here, whereas createSalesTaxTransactionDORLEMEX takes the
        ' header's CurrencyID.
        transaction.Add("currencyCode", "USD")
        transaction.Add("description", invoiceHdr("HeaderComment"))

        ' Build transaction lines object
        Dim transLines As New System.Collections.ArrayList

        'Add Expense Lines
        If invoice("data")("expenses") IsNot Nothing Then
          ' Unlike in the create method, each line group here may be absent; a group that is
          ' Nothing is skipped.
          For i = 0 To CInt(invoice("data")("expenses").length - 1)

            Dim tempLine As New ASObject
            tempLine.Add("number", invoice("data")("expenses")(i)("Key"))
            tempLine.Add("quantity", invoice("data")("expenses")(i)("Quantity"))
            tempLine.Add("amount", invoice("data")("expenses")(i)("AmountBilled") * rate)
            tempLine.Add("taxCode", invoice("data")("expenses")(i)("AvalaraTaxCode"))
            tempLine.Add("itemCode", invoice("data")("expenses")(i)("Entity") & "|" & invoice("data")("expenses")(i)("EntityKey"))
            tempLine.Add("description", invoice("data")("expenses")(i)("BilledItemID") & "-" & invoice("data")("expenses")(i)("BilledItemName"))
            If (invoice("data")("expenses")(i)("TaxAddress")) IsNot Nothing Then
              tempLine.Add("lineAddress", invoice("data")("expenses")(i)("TaxAddress"))
            End If
            tempLine.Add("ref1", invoice("data")("expenses")(i)("Ref1"))
            tempLine.Add("ref2", invoice("data")("expenses")(i)("Ref2"))
            transLines.Add(tempLine)
          Next
        End If

        'Add Labor Lines
        If invoice("data")("labor") IsNot Nothing Then
          For i = 0 To CInt(invoice("data")("labor").length - 1)

            Dim tempLine As New ASObject
            tempLine.Add("number", invoice("data")("labor")(i)("Key"))
            tempLine.Add("quantity", invoice("data")("labor")(i)("BilledHours"))
            tempLine.Add("amount", invoice("data")("labor")(i)("BilledAmount") * rate)
            tempLine.Add("taxCode", invoice("data")("labor")(i)("AvalaraTaxCode"))
            tempLine.Add("itemCode", invoice("data")("labor")(i)("Entity") & "|" & invoice("data")("labor")(i)("EntityKey"))
            tempLine.Add("description", invoice("data")("labor")(i)("BilledServiceCode") & "-" & invoice("data")("labor")(i)("BilledServiceDescription"))
            If (invoice("data")("labor")(i)("TaxAddress")) IsNot Nothing Then
              tempLine.Add("lineAddress", invoice("data")("labor")(i)("TaxAddress"))
            End If
            tempLine.Add("ref1", invoice("data")("labor")(i)("Ref1"))
            tempLine.Add("ref2", invoice("data")("labor")(i)("Ref2"))
            transLines.Add(tempLine)
          Next
        End If
        'Add Manual Lines
        If invoice("data")("manualLines") IsNot Nothing Then
          For i = 0 To CInt(invoice("data")("manualLines").length - 1)
            'Only lines of type 2 are sent
            If invoice("data")("manualLines")(i)("LineType") = 2 Then
              Dim tempLine As New ASObject
              tempLine.Add("number", invoice("data")("manualLines")(i)("Key"))
              tempLine.Add("quantity", invoice("data")("manualLines")(i)("Quantity"))
              tempLine.Add("amount", invoice("data")("manualLines")(i)("TotalAmount") * rate)
              tempLine.Add("taxCode", invoice("data")("manualLines")(i)("AvalaraTaxCode"))
              ' The manual itemCode here joins Entity and EntityKey with no alternatives, unlike
              ' the MN and LineNumber substitutes in the create method.
              tempLine.Add("itemCode", invoice("data")("manualLines")(i)("Entity") & "|" & invoice("data")("manualLines")(i)("EntityKey"))
              tempLine.Add("description", u.OverrideBlank(invoice("data")("manualLines")(i)("ItemID"), "MN") & "-" & u.OverrideBlank(invoice("data")("manualLines")(i)("ItemName"), u.OverrideBlank(invoice("data")("manualLines")(i)("LineSubject"), "0")))
              If (invoice("data")("manualLines")(i)("TaxAddress")) IsNot Nothing Then
                tempLine.Add("lineAddress", invoice("data")("manualLines")(i)("TaxAddress"))
              End If
              tempLine.Add("ref1", invoice("data")("manualLines")(i)("Ref1"))
              tempLine.Add("ref2", invoice("data")("manualLines")(i)("Ref2"))
              transLines.Add(tempLine)
            End If
          Next
        End If

        ' copy each line's tax address into its own shipTo so that the line is taxed at that address
        For Each l As ASObject In transLines
          If l("lineAddress") IsNot Nothing Then
            If l("lineAddress").Count > 0 Then
              Dim tempShipTo As New ASObject
              Dim tempAddress As New ASObject
              tempShipTo.Add("line1", l("lineAddress")("Address1"))
              tempShipTo.Add("line2", l("lineAddress")("Address2"))
              tempShipTo.Add("line3", l("lineAddress")("Address3"))
              tempShipTo.Add("city", l("lineAddress")("City"))
              tempShipTo.Add("region", l("lineAddress")("State"))
              tempShipTo.Add("country", l("lineAddress")("Country"))
              tempShipTo.Add("postalCode", l("lineAddress")("PostalCode"))
              tempAddress.Add("shipTo", tempShipTo)
              tempAddress.Add("shipFrom", fromAddr)
              l.Add("addresses", tempAddress)
            End If
          End If
        Next

        transaction.Add("lines", transLines.ToArray)


        ' then, adjust and commit the transaction, to get a new set of lines with exactly one from each... better for auditing...
        Dim adjustCommitRec As New ASObject
        ' The reason and description come from the invoice data when supplied, with Other and a
        ' fixed description passed to OverrideBlank as the alternatives.
        adjustCommitRec.Add("adjustmentReason", u.OverrideBlank(invoice("data")("adjustmentReason"), "Other"))
        adjustCommitRec.Add("adjustmentDescription", u.OverrideBlank(invoice("data")("adjustmentDescription"), "Transaction was adjusted to get pulled into Avalara reporting"))
        adjustCommitRec.Add("createTransactionModel", transaction)
        ' send and get back response
        at = sendAvalaraRequest(url, postData, adjustCommitRec, HTTPService.HTTPMethod.HTTP_POST, True, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "adjustTransactionDORLEMEX", ex.Message)
        Return New AvaTaxResponse(res)
      End Try
    End If
    Return at

  End Function

  ' 3.1.3
  ' Commits a transaction.
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Transactions/CommitTransaction/1/
  Public Function commitTransaction(invoice As ASObject) As AvaTaxResponse
    ' Returns the overrideCompany response when it reports an error. Otherwise the result of the
    ' commit request replaces it.
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then

      ' https://sandbox-rest.avatax.com/api/v2/companies/{companycode}/transactions/{transactioncode}/commit
      Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/transactions/" & HttpUtility.UrlEncode(u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString).Trim()) & "/commit"
      Dim res As New ASObject
      Dim postData As String = ""

      Dim entity As String = "tInvoice"
      Dim entityKey As Integer = invoice("InvoiceKey")

      Try
        Dim commitObj As New ASObject
        commitObj.Add("commit", "true")
        ' Sent with encodedContentLength set to False, unlike the create and adjust calls.
        at = sendAvalaraRequest(url, postData, commitObj, HTTPService.HTTPMethod.HTTP_POST, False, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "commitTransaction", ex.Message)
        Return New AvaTaxResponse(res)
      End Try

    End If
    Return at
  End Function

  ' 3.1.5
  ' Uncommit transaction
  ' Removes committed status from a transaction and indicates it's no longer recorded.
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Transactions/UncommitTransaction/
  Public Function uncommitTransaction(invoice As ASObject) As AvaTaxResponse
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then

      ' https://sandbox-rest.avatax.com/api/v2/companies/{companycode}/transactions/{transactioncode}/uncommit
      Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/transactions/" & HttpUtility.UrlEncode(u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString).Trim()) & "/uncommit"
      Dim res As New ASObject
      Dim postData As String = ""

      Dim entity As String = "tInvoice"
      Dim entityKey As Integer = invoice("InvoiceKey")

      Try
        Dim commitObj As New ASObject
        commitObj.Add("commit", "true")
        at = sendAvalaraRequest(url, postData, commitObj, HTTPService.HTTPMethod.HTTP_POST, False, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "uncommitTransaction", ex.Message)
        Return New AvaTaxResponse(res)
      End Try

    End If
    Return at
  End Function

  ' 3.1.7
  ' Get transaction by transaction code
  ' returns a transaction that is within your company, specified by a transaction code. The transaction must have been created using the Create transaction(s) function, not the deprecated POST /tax/get function.
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Transactions/GetTransactionByCode/
  Public Function getTransactionByCode(newCode As String, invoiceKey As Integer) As AvaTaxResponse
    ' Runs overrideCompany itself. When called from refundTransaction or voidTransaction, the
    ' company lookup therefore happens twice.
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then

      ' https://sandbox-rest.avatax.com/api/v2/companies/{companycode}/transactions/{transactioncode}
      Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/transactions/" & HttpUtility.UrlEncode(newCode)
      Dim res As New ASObject
      Dim postData As String = ""

      Dim entity As String = "tInvoice"
      Dim entityKey As Integer = invoiceKey
      Try
        at = sendAvalaraRequest(url, postData, , HTTPService.HTTPMethod.HTTP_GET, False, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "getTransactionByCode", ex.Message)
        Return New AvaTaxResponse(res)
      End Try
    End If
    Return at
  End Function

  ' 3.1.3
  ' Change transaction code
  ' Changes the code of a specified transaction to another value.
  ' after adjust-commit, the transaction is re-created and made active again, so it may need a new code

  Public Function changeTransactionCode(oldCode As String, newCode As String) As AvaTaxResponse
    ' Log rows from this call carry no entity or key, because none are passed to the gateway.
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then
      Dim res As New ASObject
      Dim postData As String = ""

      ' https://sandbox-rest.avatax.com/api/v2/companies/{companycode}/transactions/{transactioncode}/changecode
      Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/transactions/" & HttpUtility.UrlEncode(oldCode) & "/changecode"

      Dim obj As New ASObject
      obj.Add("newCode", newCode)

      Try
        ' The body holds only newCode, and the old code travels in the path.
        at = sendAvalaraRequest(url, postData, obj, HTTPService.HTTPMethod.HTTP_POST, True)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "changeTransactionCode", ex.Message)
        Return New AvaTaxResponse(res)
      End Try

    End If
    Return at
  End Function
  ' 3.1.9
  ' Refund transaction
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Transactions/RefundTransaction/
  Public Function refundTransaction(invoice As ASObject) As AvaTaxResponse
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then
      Dim res As New ASObject
      Dim postData As String = ""

      Dim entity As String = "tInvoice"
      Dim entityKey As Integer = invoice("InvoiceKey")

      ' POST https://sandbox-rest.avatax.com/api/v2/companies/{companycode}/transactions/{transactioncode}/refund

      Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/transactions/" & HttpUtility.UrlEncode(u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString).Trim()) & "/refund"

      ' added for safety
      Dim trans As AvaTaxResponse = New AvaTaxResponse(Nothing)
      ' Any error from the lookup, not only a missing document, stops the refund with an
      ' AVATAXERROR before anything is posted.
      trans = getTransactionByCode(u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString).Trim(), invoice("InvoiceKey"))

      ' if doc is not present on avalara side, return an error
      If (trans.hasError) Then
        res("error") = createAvalaraErrorObject("AVATAXERROR", "refundTransaction", "This invoice does not exist on the Avalara side.")
        Return New AvaTaxResponse(res)
      End If

      Dim obj As New ASObject
      ' refundDate is the current UTC time, serialized by the gateway without a time-zone suffix.
      ' The refund type is always Full.
      obj.Add("refundDate", DateTime.UtcNow)
      obj.Add("refundType", "Full") ' have to disallow partial refunds for now, since there is no way to match which transaction line relates to which expense/labor/manual line... They are strictly forcibly one-to-one.
      obj.Add("referenceCode", "Refund for a committed transaction")
      Try
        at = sendAvalaraRequest(url, postData, obj, HTTPService.HTTPMethod.HTTP_POST, True, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "refundTransaction", ex.Message)
        Return New AvaTaxResponse(res)
      End Try

    End If
    Return at
  End Function

  ' 3.1.8
  ' Void Transaction
  ' deletes a transaction that is within your company, specified by a transaction code.
  ' You can only use Void if you have not already committed the transaction.
  ' https://developer.avalara.com/api-reference/avatax/rest/v2/methods/Transactions/VoidTransaction/
  Public Function voidTransaction(invoice As ASObject) As AvaTaxResponse
    Dim at As AvaTaxResponse = New AvaTaxResponse(Nothing)

    ' Override Company if necessary
    at = overrideCompany()
    If Not at.hasError Then
      Dim res As New ASObject
      Dim postData As String = ""

      Dim entity As String = "tInvoice"
      Dim entityKey As Integer = invoice("InvoiceKey")

      ' https://sandbox-rest.avatax.com/api/v2/companies/{companycode}/transactions/{transactioncode}/void
      Dim url As String = AVATAX_BASE_URL + "/api/v2/companies/" & AVATAX_COMPANY_CODE & "/transactions/" & HttpUtility.UrlEncode(u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString).Trim()) & "/void"
      ' added for safety
      Dim trans As AvaTaxResponse = New AvaTaxResponse(Nothing)
      ' The same existence check as in refundTransaction: any lookup error returns AVATAXERROR and
      ' nothing is posted.
      trans = getTransactionByCode(u.OverrideBlank(invoice("InvoiceNumber"), invoice("InvoiceKey").ToString).Trim(), invoice("InvoiceKey"))

      ' if doc is not present on avalara side, return an error
      If (trans.hasError) Then
        res("error") = createAvalaraErrorObject("AVATAXERROR", "voidTransaction", "This invoice does not exist on the Avalara side.")
        Return New AvaTaxResponse(res)
      End If

      Dim obj As New ASObject
      ' DocVoided is the void reason code sent in the body.
      obj.Add("code", "DocVoided")
      Try
        at = sendAvalaraRequest(url, postData, obj, HTTPService.HTTPMethod.HTTP_POST, True, entity, entityKey)
        Return at
      Catch ex As Exception
        res("error") = createAvalaraErrorObject("AVATAXEXCEPTION", "voidTransaction", ex.Message)
        Return New AvaTaxResponse(res)
      End Try

    End If
    Return at
  End Function

#End Region

#Region "AvalaraAvaTaxLogging"
  ''' <summary>
  ''' Writes one row through sptAvalaraLogInsert, but only when AVATAX_LOGGING_ENABLED is True, so
  ''' instances from the parameterless constructor log nothing. Every parameter after companyKey is
  ''' optional, so direct callers such as getAccountConfiguration can leave out the entity and the
  ''' post data.
  ''' </summary>
  Public Sub insertAvalaraLog(companyKey As Long, Optional userKey As Long = 0,
                           Optional entity As String = "",
                           Optional entityKey As Long = 0,
                           Optional url As String = "",
                           Optional methodType As String = "",
                           Optional contentType As String = "",
                           Optional authHeaders As String = "",
                           Optional postData As String = "",
                           Optional response As String = "",
                           Optional errorMessage As String = "",
                           Optional requestTime As DateTime = Nothing,
                           Optional responseTime As DateTime = Nothing, Optional avalaraTransactionID As String = Nothing)

    'log if enabled
    If AVATAX_LOGGING_ENABLED Then

      ' default application id to name of calling module to make logs traceable
      Dim st As New Diagnostics.StackTrace
      ' Frame 0 is this method, frame 1 is sendAvalaraRequest and frame 2 is the public wrapper,
      ' so frame 3 names whatever called the wrapper. For example, refundTransaction calling
      ' getTransactionByCode records AvalaraAvaTax.refundTransaction. When getAccountConfiguration
      ' logs directly, frame 3 is one level further out.
      Dim callingApp As String = st.GetFrame(3).GetMethod.DeclaringType.Name & "." & st.GetFrame(3).GetMethod.Name

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      d.AddParameter("@Entity", entity, 0, 0)
      d.AddParameter("@EntityKey", entityKey, 0, 0)
      d.AddParameter("@URL", url, 0, 0)
      d.AddParameter("@MethodType", methodType, 0, 0)
      d.AddParameter("@ContentType", contentType, 0, 0)
      d.AddParameter("@AuthHeaders", authHeaders, 0, 0)
      d.AddParameter("@PostData", postData, 0, 0)
      d.AddParameter("@Response", response, 0, 0)
      d.AddParameter("@ErrorMessage", errorMessage, 0, 0)
      ' Omitted times arrive as Nothing, which for DateTime is DateTime.MinValue.
      d.AddParameter("@RequestTime", requestTime, 0, 0)
      d.AddParameter("@ResponseTime", responseTime, 0, 0)
      d.AddParameter("@AvalaraTransactionID", avalaraTransactionID, 0, 0)
      d.AddParameter("@CallingApplicationID", callingApp, 0, 0)

      d.ExecNonQuery("sptAvalaraLogInsert")

    End If
  End Sub

#End Region

#Region "AvalaraHelperFunctions"
  ''' <summary>
  ''' Turns the header percentage into a line-amount multiplier. A value of 0, which is also the
  ''' alternative passed to OverrideBlank, gives 1, so unsplit invoices keep their full amounts. A
  ''' value of 40 gives 0.4, and 100 gives 1.
  ''' </summary>
  Private Function percentageSplitRate(invoiceHdr As ASObject) As Double
    If (u.OverrideBlank(invoiceHdr("PercentageSplit"), 0.0, "", 2) = 0) Then
      Return 1
    End If
    Return u.OverrideBlank(invoiceHdr("PercentageSplit"), 0.0, "", 2) / 100
  End Function

  Private Function getAuthHeader() As String
    ' Joins the credentials as accountId:licenseKey, then ASCII-encodes and Base64-encodes them
    ' for HTTP Basic authentication. For example, id a and key b give 'a:b', which encodes to
    ' YTpi.
    Dim userPass As String = AVATAX_ACCOUNT_ID & ":" & AVATAX_LICENSE_KEY

    Dim encUserPass As String
    Dim byt As Byte() = Encoding.ASCII.GetBytes(userPass)
    encUserPass = Convert.ToBase64String(byt)

    ' Returned as Name:Value text for HTTPService.Send. Log rows get a masked copy instead.
    Return "Authorization:Basic " & encUserPass
  End Function

  Private Function getClientHeader() As String
    Dim strClientHeader As String
    ' Admin-site instances identify as DORLEMEX_Admin_Billing version 1.0 with two empty fields.
    ' All other instances send the Evrebex identity with REST and V2. Both end with the machine
    ' name.
    If u.GetAppSetting("AdminSite") = "1" Then
      strClientHeader = String.Format("{0}; {1}; {2}; {3}; {4}",
                "DORLEMEX_Admin_Billing",
                "1.0", "", "", Environment.MachineName)
    Else
      strClientHeader = String.Format("{0}; {1}; {2}; {3}; {4}",
                        "Evrebex",
                        "YOUR_AVALARA_CLIENT_ID", "REST", "V2",
                        System.Environment.MachineName)
    End If
    ' The five fields are joined by '; ' and wrapped in single quotes, for example 'App; 1.0; ; ;
    ' HOST'.
    Return "X-Avalara-Client:'" & strClientHeader & "'"
  End Function

  ''' <summary>
  ''' Builds the error shape that every wrapper returns on failure. For example, code
  ''' AVATAXEXCEPTION, message ping and description timeout give code AVATAXEXCEPTION, message
  ''' timeout, and a single details entry with message ping and description timeout. The top-level
  ''' message is the description, not the message argument.
  ''' </summary>
  Private Function createAvalaraErrorObject(code As String, message As String, description As String) As ASObject
    Dim res As New ASObject

    Dim listDetails As New System.Collections.ArrayList
    Dim det As ASObject = New ASObject()
    ' error object base
    res("code") = code
    res("message") = description

    det("message") = message
    det("description") = description
    listDetails.Add(det)
    res("details") = listDetails.ToArray()
    Return res
  End Function

#End Region

End Class
