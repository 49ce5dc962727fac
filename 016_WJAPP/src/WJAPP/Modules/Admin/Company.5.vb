' Handles the admin calls for a company's external connections. These load the connection settings
' screen, clear stored WebDAV tokens, test incoming mail and SMTP credentials, check a DFA login,
' issue a new API access token, and link or read bank-feed items through Plaid. Each public entry
' point first calls initRequest and returns early if it fails. It then reads input from parms,
' writes results into data or reports problems through appendError, and ends with setResponse. All
' queries share the db object, so each one clears parameters with RemoveParameters before adding
' its own. verifyMailSettings passes work to the private verifyLogin or verifySMTPLogin according
' to the action code.
#Region " Imports "
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.FrameworkUtils
Imports GALTEVIO.Database
Imports GALTEVIO.Database.Common
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.DBSession
Imports GALTEVIO.FrameworkUtils.Utilities
Imports GALTEVIO.Database.DBSession
Imports System.Net.Mail
Imports GALTEVIO.AppUtils.AppUtilities
Imports GALTEVIO.Applications.Email
Imports GALTEVIO.FrameworkUtils.EncryptionUtils
Imports GALTEVIO.Framework.Sync
Imports GALTEVIO.Framework.Google
Imports GALTEVIO.Framework.Microsoft
Imports GALTEVIO.Framework.Amazon
Imports GALTEVIO.Framework.DORLEMEXAmazonWebDAV

Imports Google.Api.Ads
Imports Google.Api.Ads.Dfa
Imports Google.Api.Ads.Dfa.v1_19
Imports Google.Api.Ads.Dfa.Util.v1_19
Imports Google.Api.Ads.Dfa.Lib
Imports Google.Api.Ads.Common.Lib
Imports Google.Ads
Imports Google.Ads.Common
Imports Google.Apis
Imports Google.Apis.Util.Store
Imports Google.Apis.Logging
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Auth.OAuth2.Flows
Imports Google.Apis.Auth.OAuth2.Responses


Imports GALTEVIO.Framework.PayPal
Imports AuthorizeNet
Imports WJProgress
Imports nsoftware.InEBank
Imports GALTEVIO.Framework.Yodlee
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports GALTEVIO.Framework.Plaid
#End Region

Namespace WJAPP.Modules.Admin
Partial Public Class Company
  Inherits RemoteObjectHandler

  'Function: loadCompanyConnections
  'Description: loads relevant options
  Public Function loadCompanyConnections(request As ASObject) As ASObject
    'tabName: activityconnecttab
    If initRequest(request, True, False) = False Then Return response
    ' Only users with the global options right get past here, since the response below carries
    ' decrypted credentials.
    If hasRight("adminsetup_globaloptions", True) = False Then Return setResponseAccessDenied()

    ' Section setup runs only while the client has not yet flagged the screen as loaded, so repeat
    ' calls skip the template and option package work.
    If loaded("loaded") = False Then 'sectionName, rightName, packageName, templateName
      packageSetup(data, "", "adminsetup_templates", "UseBillingTitles,Customizations,UsingWebDav,AvalaraEnabled,MultiCurrency", "adminCompanyConnections", "")
    End If

    'get preferences
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    ' The company's preference row comes back as an ASObject, and the steps below overwrite its
    ' fields in place before it is sent.
    data("preferences") = db.ExecuteASObject("sptPreferenceGetApp")
    ' Each reminder time below gets the same treatment: a database null becomes an empty string,
    ' and any other value is converted into the user's zone through timeZoneIndex.
    data("preferences")("MissingTime") = If(IsDBNull(data("preferences")("MissingTime")), "", ToLocalTime(CDate(data("preferences")("MissingTime")), timeZoneIndex))
    data("preferences")("MissingTimeSheet") = If(IsDBNull(data("preferences")("MissingTimeSheet")), "", ToLocalTime(CDate(data("preferences")("MissingTimeSheet")), timeZoneIndex))
    data("preferences")("UnsubmittedTimeSheet") = If(IsDBNull(data("preferences")("UnsubmittedTimeSheet")), "", ToLocalTime(CDate(data("preferences")("UnsubmittedTimeSheet")), timeZoneIndex))
    data("preferences")("BudgetUpdate") = If(IsDBNull(data("preferences")("BudgetUpdate")), "", ToLocalTime(CDate(data("preferences")("BudgetUpdate")), timeZoneIndex))
    data("preferences")("MissingApproval") = If(IsDBNull(data("preferences")("MissingApproval")), "", ToLocalTime(CDate(data("preferences")("MissingApproval")), timeZoneIndex))
    data("preferences")("DeliverableStatus") = If(IsDBNull(data("preferences")("DeliverableStatus")), "", ToLocalTime(CDate(data("preferences")("DeliverableStatus")), timeZoneIndex))
    data("preferences")("TaskReminder") = If(IsDBNull(data("preferences")("TaskReminder")), "", ToLocalTime(CDate(data("preferences")("TaskReminder")), timeZoneIndex))
    data("requiredVersion") = "1.0.4.8"

    ' Credential columns are stored encrypted and are replaced here by their decrypted values, so
    ' the settings screen can show and edit them.
    data("preferences")("SMTPPassword") = Decrypt(OverrideNull(data("preferences")("SMTPPassword")))
    data("preferences")("StrataOrderAPISubscriptionKey") = Decrypt(OverrideNull(data("preferences")("StrataOrderAPISubscriptionKey")))
    data("preferences")("StrataInvoiceAPISubscriptionKey") = Decrypt(OverrideNull(data("preferences")("StrataInvoiceAPISubscriptionKey")))
    data("preferences")("StrataAPIApplicationKey") = Decrypt(OverrideNull(data("preferences")("StrataAPIApplicationKey")))
    data("preferences")("SlackBotUserOAuthToken") = Decrypt(OverrideNull(data("preferences")("SlackBotUserOAuthToken")))

    Dim userRow As DataRow = GetUserRow(userKey)
    ' The public user token comes from the current user's row, not from the preference row, and
    ' travels with the preferences.
    data("preferences")("UserToken") = OverrideBlank(userRow("PublicUserToken"))

    'email settings last mailcehck date
    Dim companyRow As DataRow = GetCompanyRow(companyKey)
    ' The row's date is shifted to the user's zone first, so the formatted string reflects both
    ' the zone and the session culture.
    RowToLocalTime(companyRow, "DiaryLastMailCheckDate", timeZoneIndex)
    data("preferences")("DiaryLastMailCheckDate") = FormatDateTime(OverrideBlank(companyRow("DiaryLastMailCheckDate")), s.Culture)
    data("preferences")("DiaryLastMailCount") = OverrideBlank(companyRow("DiaryLastMailCount"))
    data("preferences")("DiaryLastMailError") = OverrideBlank(companyRow("DiaryLastMailError"))

    'load webdav servers
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    ' WebDAV servers configured for the company go to the client as the "servers" table.
    addTable(db.ExecuteDataTable("sptWebDavServerGetList"), "servers")
    ' The bucket list is added only when an Amazon server ID is set and either the install
    ' location is DEVELOPMENT (compared case-insensitively through ToUpper) or the company has the
    ' wmjamazon customization. And/Or do not short-circuit, so every operand is evaluated.
    If (amazonServerID.Length > 0 And (GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Or hasCustomization("wmjamazon"))) Then
      data("DORLEMEXAmazonBuckets") = DORLEMEXBucketList
    End If

    Dim csPublicSiteAddress As String = GetAppSetting("PublicSiteAddress")
    data.Add("PublicSiteAddress", EndsWith(csPublicSiteAddress, "/"))

    'Create API Help Link
    Dim sURL, a, ek As String
    Dim dtLogExp As DateTime
    dtLogExp = DateTime.Now

    ' The help link carries an auth token for this company, with user key 0 and an expiry string
    ' five days from now in server local time. The encrypted action query is joined to that token
    ' and placed after the app URL as the QS parameter.
    dtLogExp = dtLogExp.AddDays(5)
    ek = dtLogExp.ToString()
    a = "&a=" & getEncryptedAuthToken(0, companyKey, ek.ToString(), "", "session")
    sURL = Encrypt("aid=common.apidocs", True) & a
    data.Add("apiHelpLink", AppUrl() & "?QS=" & sURL)

    Dim slackConnect As SlackConnect = New SlackConnect
    Dim slakResp As SlackResponse = New SlackResponse
    ' Slack client ID, scope and handler URL are read from the resp dictionary of slackGetKeys,
    ' while the state URL is built locally from AppUrl.
    slakResp = slackConnect.slackGetKeys()
    data("preferences")("slackClientID") = slakResp.resp.Item("client_id")
    data("preferences")("slackScope") = slakResp.resp.Item("scope")
    data("preferences")("slackAdminHandlerURL") = slakResp.resp.Item("slackAdminHandlerURL")
    data("preferences")("slackStateURL") = AppUrl() + "/services/slackadminhandler.aspx"

    'Load avalara GL Tax Accounts
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    ' GL tax account options are returned with their ActionDate values shifted into the user's
    ' zone.
    data("avalaraGLTaxAccounts") = ASObjectToLocalTime(db.ExecuteASObject("sptPreferenceGetGLOptionsApp"), "ActionDate", timeZoneIndex)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Removes the pre-token key, auth token and refresh token of one WebDAV server, so that server
  ''' has to be authorized again.
  ''' </summary>
  Public Function clearAuth(request As ASObject) As ASObject
    ' TabName: webdavservertab
    If initRequest(request, True, False) = False Then Return response

    ' A missing key becomes 0, and the UPDATE runs only after checkAccess passes for that
    ' tWebDavServer row.
    Dim webDavServerKey As String = OverrideBlank(parms("webDavServerKey"), 0, "")
    If checkAccess("tWebDavServer", CLng(webDavServerKey)) = False Then Return setResponseAccessDenied()

    db.RemoveParameters()
    db.AddParameter("@webDavServerKey", OverrideBlank(parms("webDavServerKey"), 0, ""))
    db.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET PreTokenKey = NULL, AuthToken = NULL, RefreshToken = NULL WHERE WebDavServerKey = @webDavServerKey")

    Return setResponse()

  End Function
  Public Function verifyMailSettings(request As ASObject) As ASObject
    'Account Section
    If initRequest(request, True, False) = False Then Return response

    ' Action 102 tests incoming mail and 103 tests SMTP. A blank action defaults to 101, and 101
    ' or any other code does nothing but return the plain response.
    Select Case CShort(OverrideBlank(parms("action"), 101, ""))
      Case 102
        verifyLogin()
      Case 103
        verifySMTPLogin()
    End Select

    Return setResponse()
  End Function

  ''' <summary>
  ''' Tests the incoming mail settings sent in parms("data") without saving them. It picks a POP or
  ''' IMAP client and an optional OAuth token by protocol, then connects, logs in and reports the
  ''' message count.
  ''' </summary>
  Private Sub verifyLogin()
    Dim data As ASObject = parms("data")

    Dim cEmail As Pop3
    Dim office365EmailToken As Sync.Office365EmailToken = Nothing
    Dim googleEmailToken As Sync.GoogleEmailToken = Nothing
    Dim connectTypeDesc As String

    ' Protocols 0, 2 and 4 use the POP client and 1, 3 and 5 the IMAP client. Codes 2 and 3 also
    ' create an Office 365 token for the company, and 4 and 5 a Google token. Any other value
    ' falls back to plain POP.
    Select Case data("EmailProtocol")
      Case 0 'POP Plaintext
        cEmail = New GALTEVIO.Framework.Pop3Core
        connectTypeDesc = "POP"

      Case 1 'IMAP Plaintext
        cEmail = New GALTEVIO.Framework.Pop3Imap
        connectTypeDesc = "IMAP"

      Case 2 '365 OAUTH POP
        cEmail = New GALTEVIO.Framework.Pop3Core
        connectTypeDesc = "365 OAuth"
        office365EmailToken = New Sync.Office365EmailToken(companyKey)


      Case 3 '365 OAUTH Imap
        cEmail = New GALTEVIO.Framework.Pop3Imap
        connectTypeDesc = "365 OAuth"
        office365EmailToken = New Sync.Office365EmailToken(companyKey)


      Case 4 'Google OAUTH POP
        cEmail = New GALTEVIO.Framework.Pop3Core
        connectTypeDesc = "Google Pop OAuth"
        googleEmailToken = New Sync.GoogleEmailToken(companyKey)


      Case 5 'Google OAUTH Imap
        cEmail = New GALTEVIO.Framework.Pop3Imap
        connectTypeDesc = "Google Imap OAuth"
        googleEmailToken = New Sync.GoogleEmailToken(companyKey)


      Case Else 'unknown, shouldn't happen
        cEmail = New GALTEVIO.Framework.Pop3Core
        connectTypeDesc = "POP"

    End Select

    cEmail.Server = OverrideBlank(data("PopServer"), "")
    cEmail.UserID = OverrideBlank(data("PopUserID"), "")
    cEmail.Password = OverrideBlank(data("PopPassword"), "")

    ' When a token object exists, OAuth is switched on with its token, and a null token becomes an
    ' empty string. The user ID and password set above remain on the client.
    If Not office365EmailToken Is Nothing Then
      cEmail.UseOauth = True
      cEmail.OAuthAccessToken = OverrideNull(office365EmailToken.authToken, "")
    End If


    If Not googleEmailToken Is Nothing Then
      cEmail.UseOauth = True
      cEmail.OAuthAccessToken = OverrideNull(googleEmailToken.authToken, "")
    End If


    ' SSL is on only when PopUseSSL equals 1, and a blank value counts as 0.
    cEmail.UseSSL = OverrideBlank(data("PopUseSSL"), 0, "") = 1
    Dim csPort As String = OverrideBlank(data("PopPort"))
    ' A port is applied only when it is non-blank and numeric. For example, "995" sets Port to
    ' 995, while "abc" or "" leaves Port unchanged.
    If csPort.Length > 0 Then
      If IsNumeric(csPort) Then
        cEmail.Port = CLng(csPort)
      End If
    End If

    ' Connect and login failures append different codes, -15 and -16, ahead of the readable
    ' message, so the client can tell which step failed. Both messages include the client's
    ' ErrorString.
    If cEmail.CanConnect() Then
      If cEmail.CanLogin Then
        response("status") = "The login to the " & connectTypeDesc & " Server was successful."
        Dim numMessages As Long = cEmail.GetMessageCount()
        response("emailCount") = numMessages
      Else
        appendError("-16", "row")
        appendError("The login to the " & connectTypeDesc & " Server failed " & _
            "<br><br>Technical Details:<br>" & cEmail.ErrorString, "row")
      End If
    Else
      appendError("-15", "row")
      appendError("The login to the " & connectTypeDesc & " Server failed " & _
          "<br><br>Technical Details:<br>" & cEmail.ErrorString, "row")
    End If

  End Sub

  ''' <summary>
  ''' Tests the SMTP settings sent in parms("data") the same way, filling a company SMTP object. For
  ''' the OFFICE 365 OAUTH or GOOGLE OAUTH method it attaches a company token before trying to
  ''' connect and log in.
  ''' </summary>
  Private Sub verifySMTPLogin()
    Dim data As ASObject = parms("data")

    Dim oSMTP As New GALTEVIO.Framework.SMTP(companyKey)
    oSMTP.SMTPServer = OverrideBlank(data("SMTPServer"), "")
    oSMTP.SMTPPort = OverrideBlank(data("SMTPPort"), "")
    oSMTP.SMTPUserID = OverrideBlank(data("SMTPUserID"), "")
    oSMTP.SMTPPassword = OverrideBlank(data("SMTPPassword"), "")
    oSMTP.SMTPSSL = OverrideBlank(data("SMTPSSL"), 0, "")
    oSMTP.SMTPAuthMethod = OverrideBlank(data("SMTPAuthMethod"), "")

    If data("SMTPAuthMethod") = "OFFICE 365 OAUTH" Then
      Dim office365SMTPToken As Sync.Office365SMTPToken = New Sync.Office365SMTPToken(companyKey)
      If Not office365SMTPToken Is Nothing Then
        oSMTP.UseOAuth = True
        oSMTP.OAuthAccessToken = OverrideNull(office365SMTPToken.authToken, "")
      End If
    End If

    If data("SMTPAuthMethod") = "GOOGLE OAUTH" Then
      Dim googleSMTPToken As Sync.GoogleSMTPToken = New Sync.GoogleSMTPToken(companyKey)
      If Not googleSMTPToken Is Nothing Then
        oSMTP.UseOAuth = True
        oSMTP.OAuthAccessToken = OverrideNull(googleSMTPToken.authToken, "")
      End If
    End If

    ' Only full success sets status. Either failure appends a row error that names the server the
    ' client sent.
    If oSMTP.CanConnect Then
      If oSMTP.CanLogin Then
        response("status") = "The login to the Server was successful"
      Else
        appendError("Cannot login to the SMTP Server " & OverrideBlank(data("SMTPServer"), "") & " with these credentials", "row")
      End If
    Else
      appendError("Cannot connect to SMTP Server " & OverrideBlank(data("SMTPServer"), ""), "row")
    End If
  End Sub

  ''' <summary>
  ''' Returns in Login whether the DFA user ID and password authenticate, and any failure text is
  ''' appended by LoginToDFA.
  ''' </summary>
  Public Function TestConnectionSettings(request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return setResponse()

    data.Add("Login", LoginToDFA(OverrideBlank(parms("DFAUserID")), OverrideBlank(parms("DFAPassword"))))

    Return setResponse()
  End Function

  ''' <summary>
  ''' Authenticates through the login service obtained from the current mDFAUser. On success,
  ''' mDFAUser is replaced by a user built from the user name and the returned token, so later DFA
  ''' calls use that session. Any exception is appended as a row error and the result becomes False.
  ''' </summary>
  Private Function LoginToDFA(ByVal DFAUserID As String, ByVal DFAPassword As String) As Boolean
    Dim retVal As Boolean = True

    Dim dfaLoginUserGoogle = New LoginRemoteService
    Dim _billboardCredentials As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Dim user As UserProfile

    Try
      dfaLoginUserGoogle = mDFAUser.GetService(DfaService.v1_19.LoginRemoteService)
      user = dfaLoginUserGoogle.authenticate(DFAUserID, DFAPassword)

      _billboardCredentials.Add("userName", DFAUserID)
      _billboardCredentials.Add("authToken", user.token)
      mDFAUser = New DfaUser(_billboardCredentials)

    Catch ex As Exception
      appendError(ex.Message, "row")
      retVal = False
      Exit Try
    End Try

    Return retVal

  End Function

  'Function: generateAccessToken
  'Description: update access token for a user
  Public Function generateAccessToken(request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    ' The hash input combines the current tick count with the company key, so repeated calls for
    ' one company still give different tokens. For example, "123|45" and "124|45" hash
    ' differently.
    Dim csHash As String = ComputeHash(Encrypt(Now.Ticks & "|" & companyKey, True), "")
    data.Add("APIAccessToken", csHash)

    'update user token
    db.RemoveParameters()
    db.AddParameter("@companyKey", companyKey)
    db.AddParameter("@accessToken", csHash)
    ' Overwrites the company's stored API token with the new one; the same value is also returned
    ' to the client.
    db.ExecNonQuery(CommandType.Text, "UPDATE tPreference SET APIAccessToken = @accessToken WHERE CompanyKey = @companyKey")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Links a bank item through PlaidConnect, using the public token, institution and accounts array
  ''' sent by the client. On success the created item is returned; otherwise the service's error
  ''' message becomes a row error.
  ''' </summary>
  Public Function createPlaidItem(request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response
    If hasRight("adminsetup_GLSettings", True) = False Then Return setResponseAccessDenied()

    Dim publicToken As String = OverrideBlank(parms("public_token"))
    Dim institution As String = OverrideBlank(parms("institution"))
    Dim accounts As Array = parms("accounts")

    Dim plConnect As PlaidConnect = New PlaidConnect

    Dim plResp As PlaidResponse
    plResp = plConnect.createPlaidItem(companyKey, publicToken, institution, accounts)

    If plResp.hasError = True Then
      appendError(plResp.errorMessage, "row")
    Else
      data.Add("item", plResp.item)
    End If

    Return setResponse()
  End Function

  Public Function retrievePlaidItemTransactions(request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response
    If hasRight("adminsetup_GLSettings", True) = False Then Return setResponseAccessDenied()

    ' A missing plaidItemKey becomes 0 and a missing goBackDays becomes 30, so a call without
    ' goBackDays asks for 30.
    Dim plaidItemKey As String = OverrideBlank(parms("plaidItemKey"), 0, "")
    Dim goBackDays As String = OverrideBlank(parms("goBackDays"), 30, "")

    ' The item row must pass checkAccess before any Plaid request is made.
    If checkAccess("tPlaidItem", CLng(plaidItemKey)) = False Then Return setResponseAccessDenied()

    Dim plConnect As PlaidConnect = New PlaidConnect

    Dim plResp As PlaidResponse
    plResp = plConnect.retrievePlaidItemTransactions(CLng(plaidItemKey), CLng(goBackDays))

    If plResp.hasError = True Then
      appendError(plResp.errorMessage, "row")
    Else
      data.Add("transactions", plResp.transactions)
      data.Add("requestID", plResp.requestID)
      ' accessToken is always sent as an empty string alongside the transactions.
      data.Add("accessToken", "")
    End If

    Return setResponse()
  End Function
End Class
End Namespace
