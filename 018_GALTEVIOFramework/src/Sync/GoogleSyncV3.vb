' Synchronizes calendar events and contacts between a Google account and an application server.
' The server side is an XML request/response exchange, while the Google side uses OAuth token
' calls, the Calendar v3 JSON API and the Contacts Atom feeds. ping and requestUsers build each
' server request in a fixed order: initRequestXML, the generate* fragment builders, buildRequest,
' then HTTPSend. Reading from Google appends XML fragments to shared string fields that the
' get*XML accessors return, and exceptionList carries the dates of deleted series instances from
' getEvents into appendEvent. Writing back walks the add, update and delete nodes of a server
' response document, and queued contact inserts go out in one Atom batch through
' batchContactsSend.
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports System.IO
Imports System.Web
Imports System.Windows.Forms
Imports DDay
Imports com.TheSilentGroup.Fluorine
Imports System.Net.Mail
Imports System.Xml
Imports log4net

Namespace Sync
''' <summary>
''' Exposes the folder, event and contact operations of GoogleSyncBase through Overrides. Request
''' fragments, Google tokens and the exception list are held in instance fields, so one instance
''' serves one user's sync run at a time.
''' </summary>
Public Class GoogleSyncV3
    Inherits GoogleSyncBase
    Private responseItemsXML As XmlDocument
    Private user As XmlElement
    Private folder As XmlElement
    Private settingsXML As New XmlDocument
    ''' <summary>
    ''' Created by initRequestXML when missing and reloaded by LoadXml on each server reply.
    ''' requestUsers reads the system email and company key from it, and appendExFolder reads the
    ''' user id, password and application user key from it, so those readers depend on the most
    ''' recent reply.
    ''' </summary>
    Private responseXML As XmlDocument
    ''' <summary>
    ''' Holds the full request text that buildRequest assembles from the fragment fields below.
    ''' getRequestXML returns the last request built.
    ''' </summary>
    Private requestXML As String
    Private foldersXML As String
    ''' <summary>
    ''' actionXML, authXML, keysXML and versionXML are appended with &amp;= by the generate*
    ''' helpers. Only initRequestXML clears them, so calling a helper twice without a reset puts its
    ''' element into the next request twice.
    ''' </summary>
    Private actionXML As String
    Private authXML As String
    Private keysXML As String
    Private versionXML As String
    ''' <summary>
    ''' Holds folder elements, appended by getGoogleFolders or written in one piece by
    ''' appendExFolder. buildRequest wraps a non-empty value in folders tags.
    ''' </summary>
    Private folderXML As String
    ''' <summary>
    ''' Receives one element per changed Google event from getEvents and per changed contact from
    ''' getContacts. Both readers append to this one field, and only initRequestXML empties it.
    ''' </summary>
    Private eventsXML As String
    ''' <summary>
    ''' Gets a checkForDelete entry for every non-cancelled event and every matching group contact
    ''' seen, whether or not it changed. This gives the server a full list of Google ids,
    ''' modification times and etags to compare with its own items.
    ''' </summary>
    Private allDSEventsXML As String
    ''' <summary>
    ''' Receives exception elements that pair a series id with its pipe-separated list of deleted
    ''' occurrence dates.
    ''' </summary>
    Private exceptionsXML As String
    Private mbSuccessfulLogin As Boolean
    Private msLoggingKey As String = ""
    ''' <summary>
    ''' Sent as userKey by generateKeys and built into the names of per-item detail log files.
    ''' appendExFolder also uses it to pick the matching folders node in responseXML.
    ''' </summary>
    Private mlUserKey As Long
    Private mlCompanyKey As Long
    ''' <summary>
    ''' Zone index passed to TimeZones.GetTimeZone and u.ToUTCTime whenever Google dates are
    ''' shifted. The constructor sets it and defaults it to 35.
    ''' </summary>
    Private mlTimeZoneIndex As Long
    ''' <summary>
    ''' Selects the tCMFolder row whose GoogleRefreshToken column getGoogleFolders updates.
    ''' generateKeys also sends it as applicationCMFolderKey.
    ''' </summary>
    Private mlCMFolderKey As Long
    ''' <summary>
    ''' With the default False, appendExFolder writes its folder XML to the log with the password
    ''' masked, and appendExceptionEvents and appendCheckForDeletes log their start.
    ''' </summary>
    Private mbDebug As Boolean = False
    ''' <summary>
    ''' The constructor replaces both defaults. msWebURL has its scheme removed and is the endpoint
    ''' passed to HTTPSend, while msWebFullURL keeps the scheme and is sent as the server element.
    ''' </summary>
    Private msWebURL As String = "localhost/dorlemex105"
    Private msWebFullURL As String = "localhost/dorlemex105"
    Private msWebSSL As String = ""
    ''' <summary>
    ''' msWebPort and msWebSSL are passed as strings to HTTPSend, which substitutes port 80 and no
    ''' SSL when either is empty.
    ''' </summary>
    Private msWebPort As String = "80"
    Private msSystemEmail As String = ""
    Private mbExSSL As Boolean = False
    ''' <summary>
    ''' The access code comes from initGoogleCred and is traded for a refresh token when no refresh
    ''' token is stored. getToken then uses the refresh token to obtain a fresh access token, kept
    ''' in msGoogleAccessToken, before each Google call that uses it.
    ''' </summary>
    Private msGoogleAccessCode As String = ""
    Private msGoogleRefreshToken As String = ""
    Private msGoogleAccessToken As String = ""
    Private msDORLEMEXUserID As String = ""
    Private this As Object
    Private txtWatch As TextBox
    ''' <summary>
    ''' logMessage drops any message whose level is above this value. Levels are 0 for errors, 1 for
    ''' generic messages and 2 for detail, so the default of 1 hides all detail tracing.
    ''' </summary>
    Private miLoggingLevel As Integer = 1
    ''' <summary>
    ''' Keyed by Google event id. exDates holds the pipe-separated original start times of cancelled
    ''' series occurrences, filled by createExceptionPipe. exUpdated holds a modification time per
    ''' id; getEvents and appendEvent compare it with Google's updated value.
    ''' </summary>
    Private exceptionList As New EventExceptions
    Private mbInstallSiteDebug As Boolean = False
    Private mbGooglePerformanceLog As Boolean = False
    Private mlLoginAttempts As Integer
    ''' <summary>
    ''' When above 0, requestUsers asks the server for getSingleUser instead of getUsers, and
    ''' buildRequest adds a singleFolderKey element to every request.
    ''' </summary>
    Private mlApplicationFolderKey As Long = 0
    Private gSync As GoogleSyncBase
    ''' <summary>
    ''' Filled by addContacts with batch insert entries and sent by batchContactsSend. The update
    ''' and delete strings take part only in the emptiness test there.
    ''' </summary>
    Private addContactsXML As String = ""
    Private updateContactsXML As String = ""
    Private deleteContactsXML As String = ""
    ''' <summary>
    ''' Set by createAddress whenever an address part has a value, and read by
    ''' createFormattedAddress to decide between rebuilding and removing the formatted address.
    ''' updateContacts clears it after each address block, so the home block does not inherit the
    ''' business result.
    ''' </summary>
    Private updateFormattedAddress As Boolean = False
    Private u As New Utilities

    Private Const MODE_CONTACT As Integer = 1
    Private Const MODE_EVENT As Integer = 2
    ''' <summary>
    ''' Passed through u.Encrypt by generateAuth to form the authentication element of every server
    ''' request.
    ''' </summary>
    Private Const AUTH_KEY As String = "YOUR_AUTH_KEY"

    ''' <summary>
    ''' httpPostXML installs its CheckValidationResult as the ServicePointManager certificate
    ''' callback. That setting is process-wide, so it also governs every other HTTPS request made in
    ''' the process.
    ''' </summary>
    Private certPolicy As New CertAllPolicy
    Sub New(webPublicSiteAddress As String, Optional applicationFolderKey As Long = 0, Optional loggingKey As String = "", Optional loggingLevel As Integer = 1, _
            Optional timezoneIndx As Integer = 35)
        msWebFullURL = webPublicSiteAddress
        msWebURL = webPublicSiteAddress.Replace("http://", "").Replace("https://", "")
        msLoggingKey = loggingKey
        miLoggingLevel = loggingLevel
        mlApplicationFolderKey = applicationFolderKey
        mlTimeZoneIndex = timezoneIndx
    End Sub

#Region "Google Events"
    ''' <summary>
    ''' The three accessors return the fragments left by the last getEvents or getContacts run. The
    ''' fragments stay until the next initRequestXML, so they must be read before another request is
    ''' started.
    ''' </summary>
    Public Overrides Function getEventsXML() As String
        Return eventsXML
    End Function

    Public Overrides Function getAllDSEventsXML() As String
        Return allDSEventsXML
    End Function

    Public Overrides Function getExceptionXML() As String
        Return exceptionsXML
    End Function

    ''' <summary>
    ''' Only "manual", in any letter case, changes state, and it only ever sets manualMode to True;
    ''' any other value leaves the current setting as it was.
    ''' </summary>
    Private Sub initMode(ByVal mode As String)
        Select Case mode.ToLower
            Case "manual"
                manualMode = True
        End Select
    End Sub


    ''' <summary>
    ''' Builds an iCalendar-style stamp: four-digit year, zero-padded month and day, then optionally
    ''' T, hour, minute and a fixed 00 for seconds. With no separators, month 3, day 5 at 09:07
    ''' gives the year followed by 0305T090700. With dateSep "-" and timeSep ":" it gives
    ''' year-03-05T09:07:00.
    ''' </summary>
    Public Function FormatICSDate(ByVal Value As Date, Optional ByVal IncludeTime As Boolean = True, Optional ByVal dateSep As String = "", Optional ByVal timeSep As String = "") As String
        Dim sResult As String = ""

        ' The string "1/1/1900" is converted to a Date for this comparison, and a value equal to
        ' it returns an empty string. generateEventDetails passes that same date as an argument to
        ' u.ToLocalTime.
        If Value <> "1/1/1900" Then
            sResult = Value.Year & dateSep

            ' Month and day below 10 get a leading zero, so the date part has a fixed width of 8
            ' characters without separators.
            If Value.Month < 10 Then
                sResult = sResult & "0" & Value.Month & dateSep
            Else
                sResult = sResult & Value.Month & dateSep
            End If

            If Value.Day < 10 Then
                sResult = sResult & "0" & Value.Day
            Else
                sResult = sResult & Value.Day
            End If

            ' Seconds are always written as 00, so any seconds in Value are dropped. timeSep is
            ' placed after the hour and after the minute only.
            If IncludeTime Then
                sResult = sResult & "T"

                If Value.Hour < 10 Then
                    sResult = sResult & "0" & Value.Hour & timeSep
                Else
                    sResult = sResult & Value.Hour & timeSep
                End If

                If Value.Minute < 10 Then
                    sResult = sResult & "0" & Value.Minute & timeSep
                Else
                    sResult = sResult & Value.Minute & timeSep
                End If

                sResult = sResult & "00"
            End If

        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Returns True only when the server answers with non-empty XML that has no
    ''' response/errors/error node. An empty reply, an error node, unparsable XML and any thrown
    ''' exception (including the one validateConnection raises for a blank URL) all give False after
    ''' logging.
    ''' </summary>
    Public Function ping() As Boolean
        Dim sResponse As String = ""
        Dim oDateValues As New ArrayList
        Dim fields As New Hashtable
        Try
            validateConnection()
            ' initRequestXML must come before the builders, because generateAction, generateAuth
            ' and generateVersion append to fields that buildRequest then concatenates. Without
            ' the reset, fragments left from an earlier request would be sent again.
            initRequestXML()
            generateAction("ping")
            generateAuth()
            generateVersion()
            logMessage("    STARTING - HTTPSend in ping", 2)
            buildRequest()
            ' The shared HTTPSend posts the request text to the googlesync page on msWebURL, using
            ' msWebPort and msWebSSL.
            sResponse = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL, Nothing, "POST")
            logMessage("    COMPLETED - HTTPSend in ping - response: " & sResponse, 2)
            logMessage("    Loading response XML", 2)
            If sResponse = "" Then
                logMessage("ERROR: ping -  the response variable is empty. Cannot proceed. Verify connectivity to server.", 0)
                Return False
            End If
            ' LoadXml replaces the previous reply held in responseXML, so every later reader of
            ' responseXML sees this response.
            responseXML.LoadXml(sResponse)
            logMessage("    Response XML Loaded", 2)
            If responseXML.SelectSingleNode("response/errors/error") IsNot Nothing Then
                logMessage("    WARNING: " & responseXML.SelectSingleNode("response/errors/error").InnerText, 1)
                Return False
            End If
            Return True
        Catch x As XmlException
            logMessage("ERROR XMLException - Method:ping Message: " & x.Message, 0)
            addError(x.Message)
            Return False
        Catch ex As Exception
            logMessage("ERROR Exception - Method:ping Message: " & ex.Message, 0)
            addError(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Asks for one user when mlApplicationFolderKey is set and for all users otherwise, using the
    ''' same request sequence as ping. On success the reply's folders node supplies the system email
    ''' and the company key that generateKeys sends back later.
    ''' </summary>
    Private Function requestUsers() As Boolean
        Dim sResponse As String = ""
        Dim oDateValues As New ArrayList
        Dim fields As New Hashtable
        Try
            validateConnection()
            initRequestXML()
            If mlApplicationFolderKey > 0 Then
                generateAction("getSingleUser")
            Else
                generateAction("getUsers")
            End If

            generateAuth()
            generateVersion()
            logMessage("    STARTING - HTTPSend in requestUsers", 2)
            buildRequest()
            sResponse = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL, Nothing, "POST")
            ' The file name argument holds the tick count, so this detail message goes to its own
            ' file under GoogleDetailLogs for every call.
            logMessage("    COMPLETED - HTTPSend in requestUsers - response length: " & Len(sResponse), 2, "requestUsersXML_" & mlUserKey & "_" & Now.Ticks.ToString)
            logMessage("    Loading response XML", 2)
            If sResponse = "" Then
                logMessage("ERROR: requestUsers -  the response variable is empty. Cannot proceed. Verify connectivity to server.", 0)
                Return False
            End If
            responseXML.LoadXml(sResponse)
            logMessage("    Response XML Loaded", 2)
            If responseXML.SelectSingleNode("response/errors/error") IsNot Nothing Then
                logMessage("    WARNING: " & responseXML.SelectSingleNode("response/errors/error").InnerText, 1)
                Return False
            End If
            ' u.XMLGetAttrValue reads the systemEmail attribute from the response/folders node.
            msSystemEmail = u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "systemEmail")
            ' The companyKey attribute is passed through u.Decrypt and converted with CLng. A
            ' result CLng cannot convert raises an exception, so the method returns False and
            ' mlCompanyKey keeps its earlier value.
            mlCompanyKey = CLng(u.Decrypt(u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "companyKey"), True, False))
            Return True
        Catch x As XmlException
            logMessage("ERROR XMLException - Method:requestUsers Message: " & x.Message, 0)
            addError(x.Message)
            Return False
        Catch ex As Exception
            logMessage("ERROR Exception - Method:requestUsers Message: " & ex.Message, 0)
            addError(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Empties every request and output fragment, including eventsXML, folderXML, allDSEventsXML
    ''' and exceptionsXML that the read methods filled. Any output still needed must be read through
    ''' the accessors before this runs.
    ''' </summary>
    Private Sub initRequestXML()
        logMessage("    STARTED - initRequestXML", 2)
        foldersXML = ""
        eventsXML = ""
        requestXML = ""
        actionXML = ""
        authXML = ""
        keysXML = ""
        versionXML = ""
        folderXML = ""
        allDSEventsXML = ""
        exceptionsXML = ""
        ' settingsXML is already created where it is declared, so this only matters if it has been
        ' set to Nothing since.
        If settingsXML Is Nothing Then
            settingsXML = New XmlDocument
        End If
        If responseXML Is Nothing Then
            responseXML = New XmlDocument
        End If
        logMessage("    COMPLETED - initRequestXML", 2)
    End Sub

    ''' <summary>
    ''' The action name goes into the element without escaping, so it has to be plain text such as
    ''' ping, getUsers or getSingleUser.
    ''' </summary>
    Private Sub generateAction(value As String)
        logMessage("    STARTING - generateAction - action: " & value, 2)
        actionXML &= "<action>" & value & "</action>"
        logMessage("    COMPLETED - generateAction - action: " & value, 2)
    End Sub

    Private Sub generateAuth()
        logMessage("    STARTING - generateAuth ", 2)
        ' The encrypted key forms the authentication element of the request.
        authXML &= "<authentication>" & u.Encrypt(AUTH_KEY, True, False, False) & "</authentication>"
        logMessage("    COMPLETED - generateAuth ", 2)
    End Sub

    ''' <summary>
    ''' The email block (email, applicationCMFolderKey, server and loginAttempts) is added only when
    ''' email is non-empty and mlUserKey is positive. The user key, company key and user id elements
    ''' are written every time.
    ''' </summary>
    Private Sub generateKeys(Optional email As String = "")
        logMessage("    STARTING - generateKeys ", 2)
        keysXML &= "<userKey>" & mlUserKey & "</userKey>"
        keysXML &= "<companyKey>" & mlCompanyKey & "</companyKey>"
        keysXML &= "<dorlemexUserID>" & msDORLEMEXUserID & "</dorlemexUserID>"
        If email.Length > 0 And mlUserKey > 0 Then
            keysXML &= "<email>" & email & "</email>"
            keysXML &= "<applicationCMFolderKey>" & mlCMFolderKey & "</applicationCMFolderKey>"
            keysXML &= "<server>" & msWebFullURL & "</server>"
            keysXML &= "<loginAttempts>" & mlLoginAttempts & "</loginAttempts>"
        End If

        logMessage("    COMPLETED - generateKeys ", 2)
    End Sub

    Private Sub generateVersion()
        logMessage("    STARTING - generateVersion ", 2)
        versionXML &= "<requiredVersion>" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString().Replace(".", "") & "</requiredVersion>"
        logMessage("    COMPLETED - generateVersion ", 2)
    End Sub

    Private Function generateConnection(ByVal msURL As String) As String
        Return msURL & "/dataexchange"
    End Function

    ''' <summary>
    ''' Elements are joined in a fixed order: action, authentication, keys, requiredVersion,
    ''' optional singleFolderKey, folder data, events, checkForDelete entries, exceptions, and
    ''' finally the caller's value.
    ''' </summary>
    Private Sub buildRequest(Optional value As String = "")
        logMessage("    STARTING - buildRequest ", 2)
        requestXML = "<request>"
        requestXML &= actionXML
        requestXML &= authXML
        requestXML &= keysXML
        requestXML &= versionXML
        If mlApplicationFolderKey > 0 Then
            requestXML &= "<singleFolderKey>" & mlApplicationFolderKey & "</singleFolderKey>"
        End If
        ' The folders wrapper is opened only when folderXML has content, and the closing tags
        ' after the event fragments use the same test.
        If folderXML.Length > 0 Then
            requestXML &= "<folders>"
            requestXML &= folderXML
        End If
        requestXML &= eventsXML
        requestXML &= allDSEventsXML
        requestXML &= exceptionsXML

        ' The closing folder tag pairs with the folder element that appendExFolder leaves open in
        ' folderXML. This places the event, checkForDelete and exception fragments inside that
        ' folder.
        If folderXML.Length > 0 Then
            requestXML &= "</folder>"
            requestXML &= "</folders>"
        End If
        requestXML &= value
        requestXML &= "</request>"
        logMessage("    COMPLETED - buildRequest ", 2)
    End Sub

    ''' <summary>
    ''' Only checks that msWebURL is not blank. A failure is logged and then rethrown by the Catch
    ''' as the generic "error validating connection object" message, so callers see that text rather
    ''' than the first exception's.
    ''' </summary>
    Private Function validateConnection() As Boolean
        Try
            logMessage("    STARTING - validateConnection", 2)
            If Len(msWebURL.Trim) < 1 Then
                logMessage("    ERROR: Web Url is required", 0)
                Throw New Exception("COMMUNICATIONS: application url cannot be empty")
            End If
            logMessage("    COMPLETED - validateConnection", 2)
            Return True
        Catch ex As Exception
            logMessage("    ERROR: Exception - " & ex.Message, 0)
            Throw New Exception("COMMUNICATIONS: error validating connection object")
        End Try

    End Function

    ''' <summary>
    ''' An empty value produces an empty element such as &lt;name&gt;&lt;/name&gt;. With useCData
    ''' the value is wrapped in a CDATA section; without it the value is inserted as given.
    ''' Non-string values such as Booleans and Dates are converted to text by VB's culture-dependent
    ''' conversion.
    ''' </summary>
    Private Function generateChildNode(ByVal elementName As String, Optional value As String = "", Optional useCData As Boolean = False) As String
        Dim resultString As String = "<" & elementName & ">"
        If value <> "" Then
            If useCData Then
                resultString = resultString & "<![CDATA["
                resultString = resultString & value
                resultString = resultString & "]]>"
            Else
                resultString = resultString & value
            End If
        End If
        resultString = resultString & "</" & elementName & ">"
        Return resultString
    End Function

    ''' <summary>
    ''' Resolves the value in this order. A missing xNode or missing child gives the override text
    ''' or "". A child with text gives that text. A child with empty text gives the override if one
    ''' is given, otherwise "". For example, an empty a:updated node with override "x" returns "x".
    ''' </summary>
    Public Function getNodeValue(xNode As XmlElement, sNodeName As String, Optional ByVal nsMgr As XmlNamespaceManager = Nothing, _
                       Optional ByVal [override] As Object = Nothing) As String
        Dim sResult As String
        If xNode Is Nothing Then
            If [override] Is Nothing Then
                Return ""
            Else
                Return CStr([override])
            End If
        End If
        Dim node As XmlNode
        If nsMgr Is Nothing Then
            node = xNode.SelectSingleNode(sNodeName)
        Else
            node = xNode.SelectSingleNode(sNodeName, nsMgr)
        End If

        If node Is Nothing Then
            If [override] Is Nothing Then
                Return ""
            Else
                Return CStr([override])
            End If
        Else
            ' The Or also lets an empty child with no override return its own empty InnerText.
            If node.InnerText <> "" Or [override] Is Nothing Then
                sResult = node.InnerText
            Else
                sResult = CStr([override])
            End If
            Return sResult
        End If

    End Function

    Public Function getAttrValue(xNode As XmlElement, sNodeName As String, Optional ByVal nsMgr As XmlNamespaceManager = Nothing) As String
        Dim sResult As String
        If xNode Is Nothing Then
            Return ""
        End If
        Dim node As XmlNode
        If nsMgr Is Nothing Then
            node = xNode.SelectSingleNode(sNodeName)
        Else
            node = xNode.SelectSingleNode(sNodeName, nsMgr)
        End If

        If node Is Nothing Then
            Return ""
        Else
            If node.Value <> "" Then
                sResult = node.Value
            Else
                sResult = ""
            End If
            Return sResult
        End If

    End Function

    Private Sub clearErrors()
    End Sub

    Private Sub addError(ByVal value As String)
    End Sub

    ''' <summary>
    ''' Matches the folder type name without regard to case: tuser gives 1, tcalendar gives 2, and
    ''' any other name gives 0. appendExFolder uses it to send folder types as numbers.
    ''' </summary>
    Private Function dbFolderType(ByVal folderType As String) As Long
        Dim sFolderType As String
        sFolderType = folderType.ToLower
        Select Case sFolderType
            Case "tuser"
                Return 1
            Case "tcalendar"
                Return 2
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Empty input returns the default Date. Any other string is converted by VB's
    ''' culture-dependent implicit conversion, which throws InvalidCastException when the text is
    ''' not a date.
    ''' </summary>
    Private Function formatDate(ByVal inputdate As String) As Date
        Dim formattedDate As Date = Nothing
        If inputdate = "" Then
            formattedDate = Nothing
        Else
            formattedDate = inputdate
        End If
        Return formattedDate
    End Function

    ''' <summary>
    ''' An empty or Nothing newValue keeps currentValue. VB treats Nothing as equal to "", so the
    ''' first test already covers both cases.
    ''' </summary>
    Private Function overrideExistingStr(ByVal newValue As String, ByVal currentValue As String) As String
        If newValue = "" Or newValue Is Nothing Then
            Return currentValue
        Else
            Return newValue
        End If
    End Function

    ''' <summary>
    ''' With a stored refresh token, asks for a new access token. Otherwise it trades the access
    ''' code for a refresh token and keeps that in msGoogleRefreshToken for later calls. A missing
    ''' reply throws with code 100 and a reply without access_token throws with code 101, so the
    ''' caller fails before its Google request is made.
    ''' </summary>
    Private Sub getToken()
        Dim tokens As ASObject
        If msGoogleRefreshToken.Length > 0 Then
            tokens = getAccessToken()
        Else
            tokens = getRefreshToken()
            If tokens IsNot Nothing Then
                ' The refresh token is kept only in this field here. getGoogleFolders is the one
                ' place in this class that also writes a refresh token to the tCMFolder table.
                msGoogleRefreshToken = CStr(CType(tokens, Hashtable)("refresh_token"))
            End If
        End If
        If tokens Is Nothing Then
            Throw New Exception("100 - oauth response is nothing ... can't get access token")
        Else
            If CType(tokens, Hashtable)("access_token") IsNot Nothing Then
                msGoogleAccessToken = CStr(CType(tokens, Hashtable)("access_token"))
            Else
                Throw New Exception("101 - Can't get access token")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posts the authorization-code grant form to Google's OAuth token endpoint over HTTPS on port
    ''' 443. The JSON reply is deserialized into an ASObject; if httpPostXML failed, its empty
    ''' string is passed to the deserializer unchanged.
    ''' </summary>
    Private Function getRefreshToken() As ASObject
        Dim returnString As String
        Dim params As String

        params = "code=" & msGoogleAccessCode & "&"
        params &= "client_id=YOUR_GOOGLE_CLIENT_ID.apps.googleusercontent.com&"
        params &= "client_secret=YOUR_GOOGLE_CLIENT_SECRET&"
        ' In the OAuth flow the redirect_uri sent here must match the one used when the access
        ' code was issued, or the token endpoint refuses the exchange.
        params &= "redirect_uri=urn:ietf:wg:oauth:2.0:oob&"
        params &= "grant_type=authorization_code"

        returnString = MS_HTTPPost("accounts.google.com", params, "/o/oauth2/token", 443, True)
        Dim serializer As New Converters.WJsonSerializer
        Return serializer.DeserializeObject(returnString)
    End Function

    ''' <summary>
    ''' Uses the refresh_token grant. Google returns a new access_token but normally no new
    ''' refresh_token, so the stored refresh token stays in use.
    ''' </summary>
    Private Function getAccessToken() As ASObject
        Dim returnString As String
        Dim params As String

        params = "client_id=YOUR_GOOGLE_CLIENT_ID.apps.googleusercontent.com&"
        params &= "client_secret=YOUR_GOOGLE_CLIENT_SECRET&"
        params &= "refresh_token=" & msGoogleRefreshToken & "&"
        params &= "grant_type=refresh_token"

        returnString = MS_HTTPPost("accounts.google.com", params, "/o/oauth2/token", 443, True)

        Dim serializer As New Converters.WJsonSerializer
        Return serializer.DeserializeObject(returnString)
    End Function

    Private Function MS_HTTPPost(ByVal server As String, ByVal body As String, Optional ByVal page As String = "/services/utilities.aspx", Optional ByVal Port As Short = 80, Optional ByVal UseSSL As Boolean = False) As String
        Dim vurl As String
        Dim sPort As String = ""
        If UseSSL = True Then
            vurl = "https://"
        Else
            vurl = "http://"
        End If
        If Not Port = 80 Then
            sPort = ":" & Port.ToString
        End If
        Return httpPostXML(vurl + server + sPort + page, body)

    End Function

    ''' <summary>
    ''' Sends postData as a UTF-8, form-encoded body and returns the whole reply decoded as UTF-8.
    ''' Any failure, including DNS errors, timeouts and HTTP error statuses raised by GetResponse,
    ''' is logged and returned as an empty string, so callers never get an exception from here.
    ''' timeout is in milliseconds; the default 180000 is three minutes.
    ''' </summary>
    Private Function httpPostXML(endPoint As String, Optional postData As String = "", Optional timeout As Long = 180000, Optional postType As String = "POST") As String
        Dim nvc As New Collections.Specialized.NameValueCollection()
        Dim u As New System.Text.UTF8Encoding()
        Try
            ' ServerCertificateValidationCallback is a static property, so this assignment affects
            ' every HTTPS connection in the process, not just this request.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf certPolicy.CheckValidationResult)
            Dim req As Net.HttpWebRequest = CType(Net.WebRequest.Create(endPoint), Net.HttpWebRequest)
            Dim rData As Byte() = u.GetBytes(postData)
            req.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength is the UTF-8 byte count, not the character count, because non-ASCII
            ' characters take more than one byte.
            req.ContentLength = rData.Length
            req.Method = postType
            req.Timeout = timeout
            Dim reqStream As System.IO.Stream = Nothing
            Dim oResponse As Net.WebResponse = Nothing
            Dim oStreamReader As System.IO.StreamReader = Nothing
            Try
                reqStream = req.GetRequestStream
                reqStream.Write(rData, 0, rData.Length)
                ' The request stream has to be written in full and closed before GetResponse,
                ' because ContentLength was declared and the body must match it.
                reqStream.Close()
                oResponse = req.GetResponse()
                ' The same variable now holds the response stream, so the Finally block closes
                ' whichever stream is current if reading fails part way.
                reqStream = oResponse.GetResponseStream()
                oStreamReader = New System.IO.StreamReader(reqStream, System.Text.Encoding.UTF8)
                Dim sResult As String = oStreamReader.ReadToEnd()
                reqStream.Close()
                oStreamReader.Close()
                req = Nothing
                reqStream = Nothing
                oStreamReader = Nothing
                Return sResult.ToString
            Finally
                ' Calling Close on a stream or response that is already closed has no effect, so
                ' these calls also run harmlessly after the normal path.
                If oStreamReader IsNot Nothing Then oStreamReader.Close()
                If reqStream IsNot Nothing Then reqStream.Close()
                If oResponse IsNot Nothing Then oResponse.Close()
            End Try
        Catch ex As Exception
            logMessage("The remote request could not be processed.  An error occurred. Error = " & ex.Message, 0)
            Return ""
        End Try
    End Function

#End Region
#Region "Google Folders"

    ''' <summary>
    ''' Obtains tokens directly instead of through getToken. With no stored refresh token it
    ''' exchanges the access code and saves the new refresh token on the tCMFolder row for
    ''' mlCMFolderKey; otherwise it refreshes. The tokens stay in locals, and the class token fields
    ''' are not changed. It then lists the user's calendars and appends one folder element per
    ''' calendar to folderXML. Errors are only logged, so folderXML may hold a partial list.
    ''' </summary>
    Public Overrides Sub getGoogleFolders()

        Dim token As String = ""
        Dim refreshToken As String = ""
        Dim access_token As String = ""
        Dim response As String = ""
        Dim returnString As String = ""
        Dim params As String = ""
        Dim contactFeedUrl As String = ""
        Dim eventsResults As ASObject
        Dim ajaxResponse As ASObject = New ASObject

        logMessage("    STARTING - getGoogleFolders", 2)
        Try
            If msGoogleRefreshToken.Length = 0 Then
                ajaxResponse = getRefreshToken()
                If ajaxResponse Is Nothing Then
                    Return
                End If
                refreshToken = CStr(CType(ajaxResponse, Hashtable)("refresh_token"))
                d.RemoveParameters(False)
                ' Single quotes in the token are doubled before the value is placed inside the
                ' quoted SQL literal.
                d.ExecNonQuery(CommandType.Text, "UPDATE tCMFolder SET GoogleRefreshToken = '" & Replace(CStr(CType(ajaxResponse, Hashtable)("refresh_token")), "'", "''") & "' WHERE CMFolderKey = " & mlCMFolderKey, True)
            Else
                ajaxResponse = getAccessToken()
                If ajaxResponse Is Nothing Then
                    Return
                End If
            End If
            Dim keyParam As String = CStr("key=" & CType(ajaxResponse, Hashtable)("access_token"))
            ' The bearer header carries the access token from whichever token reply was received
            ' above.
            Dim auth As String = CStr("Authorization: Bearer " & CType(ajaxResponse, Hashtable)("access_token"))

            Dim str As String
            ' Every HTTPService.Send call in this class passes the same trailing arguments, except
            ' deleteContacts, which passes True as the sixth argument.
            str = HTTPService.Send("https://www.googleapis.com/calendar/v3/users/me/calendarList", "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", auth, False, "", "", False, True, True, True, False, "")

            Dim serializer As New Converters.WJsonSerializer
            eventsResults = serializer.DeserializeObject(str)

            ' An empty items array gives an upper bound of -1, so the loop does not run. A reply
            ' with no items key fails when length is read and ends up in the Catch below.
            For ix As Integer = 0 To CInt(eventsResults("items").length - 1)
                folderXML &= appendFolder(CType(eventsResults("items")(ix), ASObject), mlUserKey)
            Next

        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION (getGoogleFolders): " & ex.Message, 0)
        End Try
        logMessage("    COMPLETED - getGoogleFolders", 2)
    End Sub

    ''' <summary>
    ''' Maps one calendarList entry: summary becomes name, id becomes permanentURL, and type is
    ''' fixed to tCalendar. No CDATA is used, so the values go in as received.
    ''' </summary>
    Private Function appendFolder(ByVal folder As ASObject, ByVal userKey As Integer) As String
        Try
            logMessage("      STARTING - appendFolder", 2)
            Dim thisFolderXML As String
            thisFolderXML = "<folder>"
            thisFolderXML &= generateChildNode("name", folder("summary"))
            thisFolderXML &= generateChildNode("permanentURL", folder("id"))
            thisFolderXML &= generateChildNode("type", "tCalendar")
            thisFolderXML &= "</folder>"
            logMessage("        folderXML: " & thisFolderXML, 2, mlUserKey & "_appendFolderXML_" & Now.Ticks)
            logMessage("      COMPLETED - appendFolder", 2)
            Return thisFolderXML
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION (appendFolder): " & ex.Message, 0)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Overwrites folderXML (with =, not &amp;=) with an open folder element and its details.
    ''' buildRequest writes the closing tag. The user id, password and application user key come
    ''' from the folders node of responseXML whose applicationUserKey equals mlUserKey, so that
    ''' reply must already be loaded. A missing node throws, which is logged and leaves folderXML
    ''' only partly built.
    ''' </summary>
    Private Sub appendExFolder(ByRef folder As XmlNode)
        Try
            logMessage("      STARTED - appendExFolder", 2)
            folderXML = "<folder>"
            folderXML &= "<details>"
            folderXML &= generateChildNode("applicationUserKey", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/@applicationUserKey").InnerText, True)
            folderXML &= generateChildNode("userId", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/folder/@userID").InnerText, True)
            Dim passwordXML As String = generateChildNode("password", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/folder/@password").InnerText, True)
            folderXML &= passwordXML
            ' The folder type name is sent as the number from dbFolderType; for example, tCalendar
            ' becomes 2.
            folderXML &= generateChildNode("folderType", dbFolderType(folder.SelectSingleNode("folderType").InnerText), True)
            folderXML &= generateChildNode("applicationCMFolderKey", folder.SelectSingleNode("applicationCMFolderKey").InnerText, True)
            folderXML &= generateChildNode("folderName", folder.SelectSingleNode("folderName").InnerText, True)
            folderXML &= generateChildNode("folderID", folder.SelectSingleNode("folderID").InnerText, True)
            folderXML &= generateChildNode("syncDirection", folder.SelectSingleNode("syncDirection").InnerText, True)
            folderXML &= generateChildNode("syncFolderKey", folder.SelectSingleNode("syncFolderKey").InnerText, True)
            folderXML &= generateChildNode("lastSync", folder.SelectSingleNode("lastSync").InnerText, True)
            folderXML &= "</details>"
            ' The logged copy has the password element replaced by a masked one, and nothing is
            ' logged when mbDebug is True.
            If Not mbDebug Then
                logMessage("        folderXML: " & folderXML.Replace(passwordXML, generateChildNode("password", "********", True)), 2, mlUserKey & "_appendEXFolderXML_" & Now.Ticks)
            End If
            logMessage("      COMPLETED - appendExFolder", 2)
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION (appendExFolder): " & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the accessCode and refreshToken attributes of the response element. If either
    ''' attribute is missing, the error is logged and mbSuccessfulLogin is set to False; the access
    ''' code may already have been stored at that point.
    ''' </summary>
    Public Overrides Sub initGoogleCred(ByVal responseElement As XmlNode)
        Try
            msGoogleAccessCode = responseElement.SelectSingleNode("@accessCode").InnerText
            msGoogleRefreshToken = responseElement.SelectSingleNode("@refreshToken").InnerText
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: InitExCred " & ex.Message, 0)
            mbSuccessfulLogin = False
        End Try
    End Sub

#End Region
#Region "Google Calendar Events"
    ''' <summary>
    ''' Reads one page of the folder's calendar and calls itself with nextPageToken, so a single
    ''' call appends every page to the same fields. Events updated after cStartDate go to eventsXML,
    ''' every non-cancelled event adds a checkForDelete entry, and series exceptions go to
    ''' exceptionsXML. Errors are logged and rethrown.
    ''' </summary>
    Public Overrides Sub getEvents(ByVal folder As XmlNode, Optional pageToken As String = "")
        Dim cStartDate As Date  'Date to filter on.  Events that have not changed from this date forward will not be returned
        Dim addEvent As Boolean = False
        Dim items As ASObject

        Try
            logMessage("    STARTING - getEvents", 2)
            If folder.SelectSingleNode("lastSync").InnerText = "" Then
                ' With no lastSync the window is three months back from now. For example, an event
                ' last changed four months ago is not sent as an event, but its checkForDelete
                ' entry still is.
                cStartDate = Now.AddMonths(-3)
            Else
                ' The lastSync text is converted to a Date by VB's culture-dependent implicit
                ' conversion.
                cStartDate = folder.SelectSingleNode("lastSync").InnerText
            End If

            ' getEventsSend asks Google for every event of the calendar with no date filter; the
            ' filtering happens in the loops below.
            items = getEventsSend(CType(folder, System.Xml.XmlElement), pageToken)

            System.Diagnostics.Debug.Print("------- Events -------")
            ' First pass: cancelled items that carry originalStartTime are cancelled occurrences
            ' of a recurring series, and their dates are collected into exceptionList. This pass
            ' must finish before the second one, so that appendEvent and appendExceptionEvents see
            ' the full date list for each series.
            For j As Integer = 0 To CInt(items("items").length - 1)
                Dim item As Object
                item = items("items")(j)
                ' Contains is a substring test on the status text, so any status containing
                ' "cancelled" matches.
                If item("status").Contains("cancelled") Then
                    If item("originalStartTime") IsNot Nothing Then
                        createExceptionPipe(item)
                    End If
                End If
            Next

            For i As Integer = 0 To CInt(items("items").length - 1)
                Dim item As Object
                item = items("items")(i)
                If Not item("status").Contains("cancelled") Then
                    ' An event is sent when its UTC updated time is after cStartDate, or when
                    ' exceptionList records a later modification for its id than Google's updated
                    ' time.
                    If CDate(item("updated")).ToUniversalTime > cStartDate Or CDate(exceptionList.exUpdated(item("id"))) > CDate(item("updated")).ToUniversalTime Then
                        logMessage(items("items")(i)("id"), 2)
                        eventsXML &= appendEvent(items("items")(i), folder)
                        addEvent = True
                    End If
                    ' An id containing an underscore is treated as a single instance of a series.
                    ' When its series has no recorded exception entry, the instance's original
                    ' start is added as one and an exception element keyed by the parent series id
                    ' is written.
                    If item("id").ToString.Contains("_") Then
                        If item("recurringEventId") IsNot Nothing Then
                            If exceptionList.exDates(item("recurringEventId")) IsNot Nothing Then
                            Else
                                createExceptionPipe(item)
                                exceptionsXML &= appendExceptionEvents(item, True)
                            End If
                        End If
                    Else
                        ' A series master whose id has recorded exception dates gets an exception
                        ' element listing them.
                        If exceptionList.exDates(item("id")) IsNot Nothing Then
                            exceptionsXML &= appendExceptionEvents(item)
                        End If

                    End If

                    ' Calendar entries carry only the id and the UTC updated time; etag stays
                    ' unset and is written as an empty CDATA section.
                    Dim eVal As New EntityCheck
                    eVal.lastModified = CDate(item("updated")).ToUniversalTime
                    eVal.permanentURL = item("id")

                    allDSEventsXML &= appendCheckForDeletes(eVal)
                End If
            Next

            ' The next page is fetched before this page's count is logged, so counts appear from
            ' the last page back to the first. Each page adds one level of recursion.
            If items("nextPageToken") IsNot Nothing Then
                getEvents(folder, CStr(items("nextPageToken")))
            End If
            logMessage("          - GetEvents ... Number of Records: " & items.Item("items").length, 1)
        Catch ex As Exception
            logMessage("      ERROR - in getEvents ... " & ex.Message, 0)
            ' A nested page's exception is caught and rewrapped by each outer level, so deep
            ' paging produces repeated "ERROR - in getEvents" prefixes in the message.
            Throw New Exception(" ERROR - in getEvents ...  " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The calendar id is URI-escaped because Google calendar ids contain characters such as @. The
    ''' page token is appended as received. The bearer header comes from a getToken call made for
    ''' this page.
    ''' </summary>
    Private Function getEventsSend(ByVal folder As XmlElement, ByVal pageToken As String) As ASObject
        Dim query As String = ""
        Dim response As String = ""
        Dim auth As String = ""
        Dim eventsResults As ASObject
        Dim calendarID As String = ""
        Dim serializer As New Converters.WJsonSerializer


        If pageToken.Length > 0 Then
            query = "?pageToken=" & pageToken
        End If
        'get calendar id
        getToken()
        auth = "Authorization: Bearer " & msGoogleAccessToken
        calendarID = Uri.EscapeDataString(folder.SelectSingleNode("folderID").InnerText)

        response = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & calendarID & "/events" & query, "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", auth, False, "", "", False, True, True, True, False, "")

        eventsResults = serializer.DeserializeObject(response)
        Return eventsResults

    End Function
    ''' <summary>
    ''' Appends one original start time to the pipe-separated exDates entry for the event's
    ''' recurringEventId. An all-day date is shifted by minus the zone offset hours. For example,
    ''' with StandardOffset.Hours of -5 outside daylight time, 5 hours are added, giving 05:00 on
    ''' that day. A timed start goes through u.ToUTCTime.
    ''' </summary>
    Private Sub createExceptionPipe(ByRef gEvent As ASObject)
        ' The pipe is added only when the entry already has text, so the list reads a|b|c with no
        ' leading separator.
        If exceptionList.exDates(gEvent("recurringEventId")) <> "" Then
            exceptionList.exDates(gEvent("recurringEventId")) &= "|"
        End If
        If gEvent("originalStartTime")("date") IsNot Nothing Then 'All Day Event
            If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(CDate(gEvent("originalStartTime")("date"))) Then
                exceptionList.exDates(gEvent("recurringEventId")) &= CDate(gEvent("originalStartTime")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).ToString
            Else
                exceptionList.exDates(gEvent("recurringEventId")) &= CDate(gEvent("originalStartTime")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).ToString
            End If
        Else
            exceptionList.exDates(gEvent("recurringEventId")) &= u.ToUTCTime(CDate(gEvent("originalStartTime")("dateTime")), mlTimeZoneIndex)
        End If
    End Sub

    ''' <summary>
    ''' Builds one event element from a Google event object. allDay is true when start holds date
    ''' instead of dateTime. Single timed events are sent in UTC, while all-day and recurring events
    ''' are shifted by the zone offset. Recurring masters also get their RRULE text. Instance ids
    ''' whose last underscore part has 8 or 16 characters become instanceType 3 with a recurrenceID.
    ''' Any error returns "", which adds nothing to eventsXML.
    ''' </summary>
    Private Function appendEvent(ByVal gEvent As Object, ByVal folder As XmlNode) As String
        Try
            logMessage("      STARTING - appendEvent", 2)
            Dim allDay As Boolean = False
            Dim reccurence As Boolean = False
            Dim seDate As Date
            'Determine if All Day
            Dim thisEventXML As String = "<event>"
            If gEvent("start")("date") Is Nothing Then
            Else
                allDay = True
            End If
            If gEvent("recurrence") Is Nothing Then
                'Non-Reccurring event
                thisEventXML &= generateChildNode("allDayEvent", allDay, True)
                If allDay Then
                    If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(CDate(gEvent("start")("date"))) Then
                        thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                        ' Google's all-day end date is the day after the last day. One minute is
                        ' taken off after the shift, so a one-day event in a zone at -5 runs from
                        ' 05:00 on the day to 04:59 on the next.
                        thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).AddMinutes(-1), True)
                    Else
                        thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                        thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).AddMinutes(-1), True)
                    End If
                Else
                    ' Timed single events are converted with ToUniversalTime and need no zone
                    ' index.
                    thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("dateTime")).ToUniversalTime, True)
                    thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("dateTime")).ToUniversalTime, True)
                End If

            Else
                ' Only the first recurrence line is used. It is wrapped in a minimal VCALENDAR and
                ' VEVENT so the DDay iCal loader can read it. If the fallback load below also
                ' fails, the outer Catch returns "" and the event is left out.
                If gEvent("recurrence").Length > 0 Then
                    Dim iEvent As DDay.iCal.iCalendar
                    Dim sr As New StringReader("BEGIN:VCALENDAR" & vbCrLf & "BEGIN:VEVENT" & vbCrLf & gEvent("recurrence")(0).ToString & vbCrLf & "END:VEVENT" & vbCrLf & "END:VCALENDAR")
                    Try
                        iEvent = iCal.iCalendar.LoadFromStream(sr)
                    Catch ex As Exception
                        'Workaround for date in DTSTART;   Google's occurance sends a DTSTART;TZID along with the VTIMEZONE
                        'See https://code.google.com/p/dday-ical/issues/detail?id=62 for more information
                        Dim sDTSTART As String = gEvent("recurrence")(0).ToString.Substring(0, gEvent("recurrence")(0).ToString.IndexOf("BEGIN:VTIMEZONE"))
                        ' The fallback cuts the line at BEGIN:VTIMEZONE. The part before it stays
                        ' in the VEVENT with any ';' directly before a line break removed, and the
                        ' timezone block is placed after END:VEVENT, where iCalendar expects it.
                        sDTSTART = sDTSTART.Replace(";" & vbCrLf, vbCrLf)
                        Dim sTIMEZONE As String = gEvent("recurrence")(0).ToString.Substring(gEvent("recurrence")(0).ToString.IndexOf("BEGIN:VTIMEZONE"), _
                                                                                             gEvent("recurrence")(0).Length - gEvent("recurrence")(0).ToString.IndexOf("BEGIN:VTIMEZONE"))
                        sr = New StringReader("BEGIN:VCALENDAR" & vbCrLf & "BEGIN:VEVENT" & vbCrLf & sDTSTART & vbCrLf & "END:VEVENT" & vbCrLf & sTIMEZONE & vbCrLf & "END:VCALENDAR")
                        iEvent = iCal.iCalendar.LoadFromStream(sr)
                    End Try
                    thisEventXML &= generateChildNode("allDayEvent", allDay, True)
                    thisEventXML &= generateChildNode("isRecurring", "True", True)
                    If allDay Then
                        If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(CDate(gEvent("start")("date"))) Then
                            thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                            thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).AddMinutes(-1), True)
                        Else
                            thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                            thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("date")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).AddMinutes(-1), True)
                        End If
                    Else
                        ' Timed recurring events are shifted by minus the zone offset hours
                        ' instead of being converted with ToUniversalTime. The daylight or
                        ' standard offset is chosen by the start date.
                        If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(CDate(gEvent("start")("dateTime"))) Then
                            thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("dateTime")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                            thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("dateTime")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                        Else
                            thisEventXML &= generateChildNode("startDate", CDate(gEvent("start")("dateTime")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                            thisEventXML &= generateChildNode("endDate", CDate(gEvent("end")("dateTime")).AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                        End If

                    End If
                    thisEventXML &= "<recurrenceRules>"
                    ' Takes the text after RRULE: to the end of the first recurrence line; for
                    ' example, RRULE:FREQ=WEEKLY;BYDAY=MO gives FREQ=WEEKLY;BYDAY=MO. If RRULE: is
                    ' absent, IndexOf returns -1 and the text is taken from index 5.
                    Dim sRecurrenceRule As String = gEvent("recurrence")(0).Substring(gEvent("recurrence")(0).IndexOf("RRULE:") + 6, gEvent("recurrence")(0).Length - (gEvent("recurrence")(0).IndexOf("RRULE:") + 6))
                    ' When a VTIMEZONE block follows the rule, the cut stops one character before
                    ' it, which drops the separator that precedes the block.
                    If sRecurrenceRule.Contains("BEGIN:VTIMEZONE") Then
                        sRecurrenceRule = sRecurrenceRule.Substring(0, sRecurrenceRule.IndexOf("BEGIN:VTIMEZONE") - 1)
                    End If
                    thisEventXML &= generateChildNode("recurrenceRule", sRecurrenceRule, True)
                    thisEventXML &= "</recurrenceRules>"
                End If
            End If
            ' A Google event without a description gives an empty body element, because
            ' generateChildNode writes no content for an empty value.
            thisEventXML &= generateChildNode("body", gEvent("description"), True)
            thisEventXML &= generateChildNode("dateCreated", CDate(gEvent("created")).ToUniversalTime, True)

            ' lastModified is the later of the exception list's modification time and Google's
            ' updated time, matching the test getEvents used to decide whether to send the event.
            If CDate(exceptionList.exUpdated(gEvent("id"))) > CDate(gEvent("updated")).ToUniversalTime Then
                thisEventXML &= generateChildNode("lastModified", CDate(exceptionList.exUpdated(gEvent("id"))), True)
            Else
                thisEventXML &= generateChildNode("lastModified", CDate(gEvent("updated")).ToUniversalTime, True)
            End If

            thisEventXML &= generateChildNode("location", gEvent("location"), True)
            thisEventXML &= generateChildNode("subject", gEvent("summary"), True)
            thisEventXML &= generateChildNode("uid", gEvent("iCalUID"), True)
            ' The id is split on underscores, and the last part is read as the instance date. For
            ' example, an id of the form series_YYYYMMDD has an 8-character date part, and
            ' series_YYYYMMDDTHHMMSSZ has a 16-character date-time part.
            Dim eventIDArr() As String = gEvent("id").Split("_")
            Dim validRecurInstanceDate As Boolean = False
            If eventIDArr.Length > 1 Then
                ' Any other suffix length leaves validRecurInstanceDate False, so the item is sent
                ' as instanceType 1.
                If eventIDArr(eventIDArr.Length - 1).ToString.Length = 8 Or eventIDArr(eventIDArr.Length - 1).ToString.Length = 16 Then
                    'Need to check length because if custom event is dblclk'd, then you can't please the apis.  
                    Dim instanceDate As Date
                    Try
                        If (allDay) Then
                            ' The first eight characters are read as year, month and day.
                            ' Non-digit text makes CInt throw, which marks the instance date as
                            ' not valid.
                            instanceDate = New Date(CInt(eventIDArr(eventIDArr.Length - 1).Substring(0, 4)), _
                                                    CInt(eventIDArr(eventIDArr.Length - 1).Substring(4, 2)), _
                                                    CInt(eventIDArr(eventIDArr.Length - 1).Substring(6, 2)))
                        Else
                            instanceDate = CDate(gEvent("originalStartTime")("dateTime"))
                            If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(CDate(gEvent("start")("dateTime"))) Then
                                instanceDate = instanceDate.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1)
                            Else
                                instanceDate = instanceDate.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1)
                            End If
                        End If

                        validRecurInstanceDate = True
                    Catch ex As Exception
                        validRecurInstanceDate = False
                    End Try

                End If
            Else
                ' Only a series master (an id with no underscore) carries deletedExceptions: the
                ' pipe list createExceptionPipe built for its id.
                If exceptionList.exDates.Count > 0 Then
                    If exceptionList.exDates.Contains(gEvent("id")) Then
                        thisEventXML &= generateChildNode("deletedExceptions", CStr(exceptionList.exDates(gEvent("id"))), True)
                    End If
                End If
            End If

            ' For an all-day instance the date-only value always has hour and minute 0, so the
            ' first branch runs and sends it through ToUniversalTime, which treats it as
            ' machine-local time. A timed instance's original start goes through u.ToUTCTime with
            ' the configured zone.
            If validRecurInstanceDate Then
                If gEvent("originalStartTime")("date") IsNot Nothing Then
                    seDate = CDate(gEvent("originalStartTime")("date"))
                    Dim bMatch As Boolean = (seDate.Hour = 0)
                    seDate = CDate(gEvent("originalStartTime")("date"))
                    If bMatch And seDate.Minute = 0 Then
                        seDate = CDate(gEvent("originalStartTime")("date"))
                        thisEventXML &= generateChildNode("recurrenceID", seDate.ToUniversalTime.ToString, True)
                    Else
                        thisEventXML &= generateChildNode("recurrenceID", CStr(gEvent("originalStartTime")("date")), True)
                    End If
                Else
                    thisEventXML &= generateChildNode("recurrenceID", u.ToUTCTime(CDate(gEvent("originalStartTime")("dateTime")), mlTimeZoneIndex), True)
                End If
                ' instanceType 3 marks an instance of a series; addEvents uses the same value to
                ' route server adds through addEventExceptions.
                thisEventXML &= generateChildNode("instanceType", 3, True)
            Else
                thisEventXML &= generateChildNode("instanceType", 1, True)
                thisEventXML &= generateChildNode("recurrenceID", "", False)
            End If

            thisEventXML &= generateChildNode("id", gEvent("id").ToString, True)

            Dim isRecurring As Integer
            If gEvent("recurrence") Is Nothing Then
                isRecurring = 0
            Else
                isRecurring = 1
            End If
            thisEventXML &= generateChildNode("isRecurring", isRecurring, True)

            Dim reminderOffset As Long
            If gEvent("reminders")("userDefault") Then
            Else
                reminderOffset = 0
            End If
            thisEventXML &= generateChildNode("reminderOffset", reminderOffset, True)

            ' Google's private visibility maps to isPrivate 1. A transparent event maps to
            ' busyStatus 2, and every other event to 3. generateEventDetails applies the reverse
            ' mapping.
            If gEvent("visibility") = "private" Then
                thisEventXML &= generateChildNode("isPrivate", "1", True)
            Else
                thisEventXML &= generateChildNode("isPrivate", "0", True)
            End If
            If gEvent("transparency") = "transparent" Then
                thisEventXML &= generateChildNode("busyStatus", "2", True)
            Else
                thisEventXML &= generateChildNode("busyStatus", "3", True)
            End If

            thisEventXML &= "</event>"

            logMessage("      COMPLETED - appendEvent", 2)
            Return thisEventXML
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: " & ex.Message, 0)
            Return ""
        End Try
    End Function

#Region "Add Google Events"
    ''' <summary>
    ''' For each add/event in the response, instanceType 3 edits or deletes an instance of an
    ''' existing Google series through addEventExceptions; any other type is created with a POST.
    ''' The new Google id and iCalUID are written back into the event's dataStoreItemID and
    ''' googleUID nodes of the same document. When the result is Nothing, indexing it throws, and
    ''' that event's write-back is logged and skipped. Failures are caught per event, so the loop
    ''' continues.
    ''' </summary>
    Public Overrides Sub addEvents(ByVal responseItemsXML As XmlDocument)
        Dim eventElement As XmlElement
        Dim eventResult As ASObject
        Dim calendarID As String = ""
        Dim eventID As String = ""
        Dim serializer As Converters.WJsonSerializer = Nothing
        Dim oExistingEvent As ASObject = Nothing
        logMessage("    STARTING - addEvents", 2)
        For Each eventElement In responseItemsXML.SelectNodes("response/folder/add/event")
            Try
                logMessage("      eventElement: " & eventElement.OuterXml, 2, mlUserKey & "_addEvents_eventElement_" & Now.Ticks)
                If serializer Is Nothing Then
                    serializer = New Converters.WJsonSerializer
                End If
                ' The calendar id comes from the response's folder details, so every event in one
                ' response goes to the same calendar.
                calendarID = Uri.EscapeDataString(responseItemsXML.SelectSingleNode("response/folder/details/folderID").InnerText)
                If CDbl(eventElement.SelectSingleNode("instanceType").InnerText) = 3 Then
                    'Add Events Exceptions
                    eventResult = addEventExceptions(responseItemsXML, eventElement, calendarID)
                Else
                    eventResult = addEventsSend(eventElement, oExistingEvent, calendarID, eventID)
                End If
                ' The write-back also lets addEventExceptions, later in the same document, find
                ' the Google id of a parent series created earlier in this loop.
                eventElement.SelectSingleNode("dataStoreItemID").InnerText = CType(eventResult, Hashtable)("id")
                eventElement.SelectSingleNode("googleUID").InnerText = CType(eventResult, Hashtable)("iCalUID")
                logMessage("    COMPLETED - addEvents" & vbCrLf, 2)
            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: (addEvents) " & ex.Message, 0)
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Serializes the generated event with dates in yyyy-MM-ddTHH:mm:ss form, posts it to the
    ''' calendar's events collection and returns Google's reply, which is the created event.
    ''' </summary>
    Private Function addEventsSend(ByVal eventElement As XmlElement, ByRef oExistingEvent As ASObject, ByVal calendarID As String, ByVal eventID As String) As ASObject
        Dim data As ASObject
        Dim response As String
        Dim auth As String
        Dim serializer As New Converters.WJsonSerializer

        data = generateEventDetails(eventElement)

        getToken()
        auth = "Authorization: Bearer " & msGoogleAccessToken
        response = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & calendarID & "/events", serializer.SerializeASObject(data, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_POST, "application/json", auth, False, "", "", False, True, True, True, False, "")

        Return serializer.DeserializeObject(response)
    End Function

    ''' <summary>
    ''' Finds the Google instance of the parent series whose original start, converted to UTC,
    ''' equals the event's originalStart value. It deletes that instance when deleted is 1,
    ''' otherwise updates it in place. It returns the updated instance, or Nothing when it deletes,
    ''' finds no match, or hits an error.
    ''' </summary>
    Private Function addEventExceptions(ByVal responseItemsXML As XmlDocument, ByVal eventElement As XmlElement, ByVal calendarID As String) As ASObject
        Dim serializer As Converters.WJsonSerializer = Nothing
        Dim existingEventsResponse As String
        Dim existingEventsResult As ASObject
        Dim auth As String
        ' Google's iCalUID ends in @google.com, while the event API path needs the bare event id,
        ' so the suffix is removed.
        Dim googleParentID As String = eventElement.SelectSingleNode("parentGoogleUID").InnerText.Replace("@google.com", "")
        Dim originalStartTime As Date
        logMessage("    STARTING - addEventsExceptions", 2)
        Try
            If serializer Is Nothing Then
                serializer = New Converters.WJsonSerializer
            End If


            If googleParentID.Length = 0 Then
                ' When parentGoogleUID is empty, the parent's id is taken from the add/event with
                ' the matching applicationItemKey. That only works if addEvents has already
                ' created the parent and written its dataStoreItemID, so the parent must come
                ' earlier in document order.
                If responseItemsXML.SelectSingleNode("response/folder/add/event[applicationItemKey='" & eventElement.SelectSingleNode("parentApplicationItemKey").InnerText & "']") IsNot Nothing Then
                    Dim existingEvent As XmlElement = responseItemsXML.SelectSingleNode("response/folder/add/event[applicationItemKey='" & eventElement.SelectSingleNode("parentApplicationItemKey").InnerText & "']")
                    googleParentID = existingEvent.SelectSingleNode("dataStoreItemID").InnerText
                End If
            End If
            getToken()
            auth = "Authorization: Bearer " & msGoogleAccessToken
            existingEventsResponse = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & calendarID & "/events/" & googleParentID & "/instances", "", HTTPService.HTTPMethod.HTTP_GET, "application/json", auth, False, "", "", False, True, True, True, False, "")

            existingEventsResult = serializer.DeserializeObject(existingEventsResponse)
            For Each instance As ASObject In existingEventsResult("items")
                If instance("originalStartTime")("date") IsNot Nothing Then
                    originalStartTime = CDate(instance("originalStartTime")("date"))
                Else
                    originalStartTime = CDate(instance("originalStartTime")("dateTime"))
                End If
                ' The match needs exact equality to the second between the UTC instance start and
                ' the originalStart text converted with CDate.
                If originalStartTime.ToUniversalTime = CDate(eventElement.SelectSingleNode("originalStart").InnerText) Then
                    If CDbl(eventElement("deleted").InnerText) = 1 Then
                        ' A delete does not return, so the loop keeps checking the remaining
                        ' instances and the method ends up returning Nothing.
                        deleteEvents(responseItemsXML, True, instance("id"))
                    Else
                        Return updateEventsSend(eventElement, instance, calendarID, instance("id"))
                    End If
                End If
            Next
            logMessage("    COMPLETED - addEventsExceptions" & vbCrLf, 2)
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (addEventsExceptions) " & ex.Message, 0)
        End Try
        Return Nothing
    End Function
#End Region

#Region "Update Google Events"
    ''' <summary>
    ''' For each update/event, fetches the current Google event by dataStoreItemID, overlays the
    ''' application fields onto it with generateEventDetails and PUTs it back. Google-only
    ''' properties of the fetched object are therefore kept. The Try encloses the whole loop, so one
    ''' failure stops the remaining updates.
    ''' </summary>
    Public Overrides Sub updateEvents(ByVal responseItemsXML As XmlDocument)
        Dim allDay As Boolean = False
        Dim eventElement As XmlElement
        Dim auth As String
        Dim serializer As Converters.WJsonSerializer = Nothing
        Dim calendarID As String
        Dim eventID As String
        Dim existingEvent As ASObject
        Dim existingEventsResponse As String
        Dim eventResult As ASObject


        Try
            logMessage("    STARTING - updateEvents", 2)
            For Each eventElement In responseItemsXML.SelectNodes("response/folder/update/event")
                If serializer Is Nothing Then
                    serializer = New Converters.WJsonSerializer
                End If
                calendarID = Uri.EscapeDataString(responseItemsXML.SelectSingleNode("response/folder/details/folderID").InnerText)
                eventID = eventElement.SelectSingleNode("dataStoreItemID").InnerText
                'Get Existing Event
                getToken()
                auth = "Authorization: Bearer " & msGoogleAccessToken
                existingEventsResponse = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & calendarID & "/events/" & eventID, "", HTTPService.HTTPMethod.HTTP_GET, "application/json", auth, False, "", "", False, True, True, True, False, "")
                existingEvent = serializer.DeserializeObject(existingEventsResponse)

                eventResult = updateEventsSend(eventElement, existingEvent, calendarID, eventID)
            Next
            logMessage("    COMPLETED - updateEvents" & vbCrLf, 2)

        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (updateEvents) " & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the merged event with a PUT to its own URL and returns the deserialized Google reply.
    ''' </summary>
    Private Function updateEventsSend(ByVal eventElement As XmlElement, ByRef oExistingEvent As ASObject, ByVal calendarID As String, ByVal eventID As String) As ASObject
        Dim data As ASObject
        Dim response As String
        Dim auth As String
        Dim serializer As New Converters.WJsonSerializer

        'generate Google Event
        data = generateEventDetails(eventElement, oExistingEvent)

        getToken()
        auth = "Authorization: Bearer " & msGoogleAccessToken
        response = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & calendarID & "/events/" & eventID, serializer.SerializeASObject(data, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/json", auth, False, "", "", False, True, True, True, False, "")

        Return serializer.DeserializeObject(response)
    End Function
#End Region
#Region "Delete Google Events"
    ''' <summary>
    ''' Works in two modes. With immediateDelete and eventUri it deletes that single event, which is
    ''' how addEventExceptions removes an instance. Otherwise it deletes each delete/event that has
    ''' a non-empty dataStoreItemID. Any other error is rethrown from the inner Catch and logged by
    ''' the outer one, which also ends the batch loop.
    ''' </summary>
    Public Overrides Sub deleteEvents(ByVal responseItemsXML As XmlDocument, Optional ByVal immediateDelete As Boolean = False, Optional ByVal eventUri As String = "")
        Dim eventElement As XmlElement
        Dim response As String
        Dim auth As String
        Dim eventResult As ASObject
        Dim serializer As Converters.WJsonSerializer = Nothing

        Try
            If immediateDelete And eventUri <> "" Then
                logMessage("    STARTING - deleteEvents  [immediateDelete] ", 2)
                Try

                    If serializer Is Nothing Then
                        serializer = New Converters.WJsonSerializer
                    End If
                    getToken()
                    auth = "Authorization: Bearer " & msGoogleAccessToken
                    response = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & Uri.EscapeDataString(responseItemsXML.SelectSingleNode("response/folder/details/folderID").InnerText) & "/events/" & eventUri, "", HTTPService.HTTPMethod.HTTP_DELETE, "application/json", auth, False, "", "", False, True, True, True, False, "")
                    eventResult = serializer.DeserializeObject(response)

                Catch ex As Exception
                    If ex.InnerException Is Nothing Then
                        ' A failure whose message reports a redirect is ignored and the delete
                        ' counts as done.
                        If ex.Message.Contains("Execution resulted in a redirect from http") Then
                        Else
                            logMessage("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message, 0)
                            Throw New Exception("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message)
                        End If
                    Else
                        ' A 404 from the server means the event no longer exists and is treated as
                        ' already deleted.
                        If Not ex.InnerException.Message = "The remote server returned an error: (404) Not Found." Then
                            logMessage("********** ERROR INNER EXCEPTION: (deleteEvents) " & ex.Message, 0)
                            Throw New Exception(ex.Message)
                        End If
                    End If
                End Try
                logMessage("    COMPLETED - deleteEvents  [immediateDelete]" & vbCrLf, 2)

            Else
                logMessage("    STARTING - deleteEvents", 2)
                For Each eventElement In responseItemsXML.SelectNodes("response/folder/delete/event")
                    If eventElement.SelectSingleNode("dataStoreItemID") IsNot Nothing Then
                        If eventElement.SelectSingleNode("dataStoreItemID").InnerText <> "" Then
                            Try
                                If serializer Is Nothing Then
                                    serializer = New Converters.WJsonSerializer
                                End If
                                getToken()
                                auth = "Authorization: Bearer " & msGoogleAccessToken
                                response = HTTPService.Send("https://www.googleapis.com/calendar/v3/calendars/" & Uri.EscapeDataString(responseItemsXML.SelectSingleNode("response/folder/details/folderID").InnerText) & "/events/" & eventElement.SelectSingleNode("dataStoreItemID").InnerText, "", HTTPService.HTTPMethod.HTTP_DELETE, "application/json", auth, False, "", "", False, True, True, True, False, "")
                                eventResult = serializer.DeserializeObject(response)

                            Catch ex As Exception
                                If ex.InnerException Is Nothing Then
                                    ' With no inner exception, the message text is parsed as
                                    ' Google's JSON error body; a "Resource has been deleted"
                                    ' message is accepted. If the text is not JSON, the
                                    ' deserializer's exception leaves this Catch and goes to the
                                    ' outer one.
                                    eventResult = serializer.DeserializeObject(ex.Message)
                                    If Not eventResult("error")("message").Contains("Resource has been deleted") Then
                                        logMessage("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message, 0)
                                        Throw New Exception("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message)
                                    End If
                                Else
                                    If Not ex.InnerException.Message = "The remote server returned an error: (404) Not Found." Then
                                        logMessage("********** ERROR INNER EXCEPTION: (deleteEvents) " & ex.Message, 0)
                                        Throw New Exception(ex.Message)
                                    End If
                                End If
                            End Try
                        End If
                    End If

                Next
                logMessage("    COMPLETED - deleteEvents" & vbCrLf, 2)
            End If
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (deleteEvents) " & ex.Message, 0)
        End Try


    End Sub
#End Region
#End Region
#Region "Event Exceptions"
    ''' <summary>
    ''' With isException True, the item is an instance, so its recurringEventId keys both the id and
    ''' the date lookup; otherwise the item's own id is used. For example, an instance of series S
    ''' with exDates(S) = a|b gives dataStoreItemID S and exceptionDates a|b. Errors return "".
    ''' </summary>
    Private Function appendExceptionEvents(ByVal item As Object, Optional ByVal isException As Boolean = False) As String
        Dim sResult As String = ""
        Dim initCheck As Boolean = False
        Try
            If Not mbDebug Then
                logMessage("      STARTING - appendExceptionEvents", 2)
            End If

            sResult &= "<exception>"
            sResult = sResult & "<dataStoreItemID>" & IIf(isException, item("recurringEventId"), item("id")) & "</dataStoreItemID>"
            sResult = sResult & "<exceptionDates>" & exceptionList.exDates(IIf(isException, item("recurringEventId"), item("id"))) & "</exceptionDates>"
            sResult &= "</exception>"
            Return sResult
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION (appendExceptionEvents) : " & ex.Message, 0)
        End Try
        Return ""
    End Function

#End Region
#Region "Generate Event JSON"
    ''' <summary>
    ''' Adds the key when its current value is Nothing and assigns it otherwise, so the same call
    ''' works on a new ASObject and on a fetched Google event.
    ''' </summary>
    Private Sub generateEventProperty(ByRef eventObj As ASObject, ByVal field As String, ByVal value As Object)
        If eventObj(field) Is Nothing Then
            eventObj.Add(field, value)
        Else
            eventObj(field) = value
        End If
    End Sub

    ''' <summary>
    ''' Converts an application event element into the JSON object Google's Calendar API expects.
    ''' startDateTime and endDateTime go through u.ToLocalTime with the element's timeZoneIndex.
    ''' They are written with FormatICSDate and labelled with the tzid taken from the timeZoneInfo
    ''' XML string. Recurrence, reminders, transparency and visibility are added after that. The
    ''' timeZoneInfo node must hold loadable XML, or LoadXml throws before anything is built.
    ''' </summary>
    Private Function generateEventDetails(ByVal eventElement As XmlElement, Optional ByVal existingEvent As ASObject = Nothing) As ASObject
        Dim reccurence As Boolean
        Dim startDate As Date
        Dim endDate As Date
        Dim eventObj As New ASObject
        Dim endObj As New ASObject
        Dim startObj As New ASObject
        Dim timezoneNode As New XmlDocument

        'Convert XML String to XML Document for parsing
        timezoneNode.LoadXml(eventElement.SelectSingleNode("timeZoneInfo").InnerText)

        'If an existing event is passed in, set the eventObj to the existingEvent object, else leave empty
        If existingEvent IsNot Nothing Then
            ' Starting from the fetched event keeps its other Google fields; the properties set
            ' below replace only their own keys.
            eventObj = existingEvent
        End If
        'Event summary
        generateEventProperty(eventObj, "summary", eventElement.SelectSingleNode("subject").InnerText)

        'Event Description
        generateEventProperty(eventObj, "description", eventElement.SelectSingleNode("body").InnerText)

        'Event Location
        generateEventProperty(eventObj, "location", eventElement.SelectSingleNode("location").InnerText)

        'Event Start Date and End Date
        If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
            startDate = u.ToLocalTime(eventElement.SelectSingleNode("startDateTime").InnerText, CInt(eventElement.SelectSingleNode("timeZoneIndex").InnerText), -1, #1/1/1900#, False)
            endDate = u.ToLocalTime(eventElement.SelectSingleNode("endDateTime").InnerText, CInt(eventElement.SelectSingleNode("timeZoneIndex").InnerText), -1, #1/1/1900#, False)
            ' All-day events send date only; for example, month 3, day 5 becomes year-03-05. Timed
            ' events send year-03-05T09:07:00 with the seconds forced to 00.
            startObj.Add("date", FormatICSDate(startDate, False, "-"))
            startObj.Add("timeZone", timezoneNode.SelectSingleNode("timeZone/tzid").InnerText)
            endObj.Add("date", FormatICSDate(endDate, False, "-"))
            endObj.Add("timeZone", timezoneNode.SelectSingleNode("timeZone/tzid").InnerText)
        Else
            startDate = u.ToLocalTime(eventElement.SelectSingleNode("startDateTime").InnerText, CInt(eventElement.SelectSingleNode("timeZoneIndex").InnerText), -1, #1/1/1900#, False)
            endDate = u.ToLocalTime(eventElement.SelectSingleNode("endDateTime").InnerText, CInt(eventElement.SelectSingleNode("timeZoneIndex").InnerText), -1, #1/1/1900#, False)
            startObj.Add("dateTime", FormatICSDate(startDate, True, "-", ":"))
            startObj.Add("timeZone", timezoneNode.SelectSingleNode("timeZone/tzid").InnerText)
            endObj.Add("dateTime", FormatICSDate(endDate, True, "-", ":"))
            endObj.Add("timeZone", timezoneNode.SelectSingleNode("timeZone/tzid").InnerText)
        End If

        ' New start and end objects replace the existing ones whole, so a date key and a dateTime
        ' key never remain together from the old event.
        generateEventProperty(eventObj, "start", startObj)
        generateEventProperty(eventObj, "end", endObj)

        If CBool(eventElement.SelectSingleNode("isRecurring").InnerText) Then
            If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) = False Then
                reccurence = True
            Else
                reccurence = False
            End If

            ' The rule is assembled as FREQ, BYDAY, INTERVAL, BYSETPOS and then COUNT or UNTIL.
            ' Each part except the last ends in ';', so the limit part must stay last.
            Dim RRULEFREQ As String = "FREQ=" & eventElement.SelectSingleNode("recurFrequency").InnerText.ToString.ToUpper & ";"
            Dim RRULEUNTIL As String = ""
            ' Only the "occurence" (spelled this way) and "date" end types add a limit; any other
            ' value leaves the rule without an end. UNTIL is the day after recurrenceRangeEnd,
            ' written as a bare yyyyMMdd date, so the last day is still included.
            Select Case eventElement.SelectSingleNode("recurEndType").InnerText.ToString.ToLower
                Case "occurence"
                    RRULEUNTIL = "COUNT=" & eventElement.SelectSingleNode("recurCount").InnerText
                Case "date"
                    RRULEUNTIL = "UNTIL=" & FormatICSDate(CDate(eventElement.SelectSingleNode("recurrenceRangeEnd").InnerText).AddDays(1), False, "", "")
            End Select
            Dim RRULEINT As String = ""
            ' An empty or zero interval adds no INTERVAL part, which leaves the RRULE at its
            ' implied interval of 1.
            If eventElement.SelectSingleNode("recurInterval").InnerText.Length > 0 AndAlso Not CDbl(eventElement.SelectSingleNode("recurInterval").InnerText) = 0 Then
                RRULEINT = "INTERVAL=" & eventElement.SelectSingleNode("recurInterval").InnerText & ";"
            End If

            Dim BYSETPOSSTR As String = ""
            Dim RRULEBYDAY As String = ""
            'BYDAY Logic
            If CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "SU"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "SU"
                End If
            End If
            If CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "MO"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "MO"
                End If
            End If
            If CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "TU"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "TU"
                End If
            End If
            If CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "WE"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "WE"
                End If
            End If
            If CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "TH"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "TH"
                End If
            End If
            If CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "FR"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "FR"
                End If
            End If
            If CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 1 Then
                If RRULEBYDAY <> "" Then
                    RRULEBYDAY &= ","
                ElseIf RRULEBYDAY = "" Then
                    RRULEBYDAY = "BYDAY="
                End If
                If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                    RRULEBYDAY &= "SA"
                ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                    RRULEBYDAY &= eventElement.SelectSingleNode("recurBySetPos").InnerText & "SA"
                End If
            End If

            If RRULEBYDAY <> "" Then
                RRULEBYDAY &= ";"
            End If

            ' Monday to Friday set, weekend clear, MONTHLY frequency and a position given: the
            ' prefixed list built above, such as 1MO,1TU, is replaced by the plain weekday list
            ' plus BYSETPOS. For example, position 1 gives BYDAY=MO,TU,WE,TH,FR;BYSETPOS=1; which
            ' is the first weekday of the month. The second branch does the same for Saturday and
            ' Sunday when the position is greater than 0.
            If CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 0 And CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 0 And _
               CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 1 And CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 1 And _
               CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 1 And CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 1 And _
               CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 1 And eventElement.SelectSingleNode("recurFrequency").InnerText = "MONTHLY" And _
               Not eventElement.SelectSingleNode("recurBySetPos").InnerText = "" Then
                RRULEBYDAY = "BYDAY=MO,TU,WE,TH,FR;"
                BYSETPOSSTR = "BYSETPOS=" & eventElement.SelectSingleNode("recurBySetPos").InnerText & ";"
            ElseIf CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 1 And CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 1 And _
               CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 0 And CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 0 And _
               CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 0 And CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 0 And _
               CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 0 And eventElement.SelectSingleNode("recurFrequency").InnerText = "MONTHLY" And _
               CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                RRULEBYDAY = "BYDAY=SU,SA;"
                BYSETPOSSTR = "BYSETPOS=" & eventElement.SelectSingleNode("recurBySetPos").InnerText & ";"
            End If
            ' For example, weekly on Monday and Wednesday, every 2 weeks, for 5 occurrences gives
            ' RRULE:FREQ=WEEKLY;BYDAY=MO,WE;INTERVAL=2;COUNT=5.
            Dim recurrenceRule As String = "RRULE:" & RRULEFREQ & RRULEBYDAY & RRULEINT & BYSETPOSSTR & RRULEUNTIL
            generateEventProperty(eventObj, "recurrence", New String() {recurrenceRule})
        End If

        'Reminder Information
        Dim overridesObj As New ASObject
        Dim remindersObj As New ASObject
        ' VB array bounds are inclusive, so overridesArr(1) holds two slots: an email reminder
        ' fixed at 10 minutes and a popup using the element's reminder minutes.
        Dim overridesArr(1) As ASObject

        overridesObj = New ASObject
        overridesObj.Add("method", "email")
        overridesObj.Add("minutes", "10")
        overridesArr.SetValue(overridesObj, 0)
        overridesObj = New ASObject
        overridesObj.Add("method", "popup")
        overridesObj.Add("minutes", eventElement.SelectSingleNode("reminder").InnerText)
        overridesArr.SetValue(overridesObj, 1)


        remindersObj.Add("overrides", overridesArr)
        ' useDefault is set to the string "false" so Google uses the two overrides instead of the
        ' calendar's default reminders.
        remindersObj.Add("useDefault", "false")
        generateEventProperty(eventObj, "reminders", remindersObj)

        'busyStatus Logic
        If Not CDbl(eventElement.SelectSingleNode("showTimeAs").InnerText) = 3 And Not CDbl(eventElement.SelectSingleNode("showTimeAs").InnerText) = 4 Then
            'Transparent = Free
            generateEventProperty(eventObj, "transparency", "transparent")
        End If

        'isPrivate Logic
        If u.DBBool(eventElement.SelectSingleNode("isPrivate").InnerText) Then
            ' Only a private flag writes visibility; a non-private event leaves any visibility
            ' already on a fetched event unchanged.
            generateEventProperty(eventObj, "visibility", "private")
        End If

        Return eventObj

    End Function

    ''' <summary>
    ''' Plain holder of string fields for an event's main properties.
    ''' </summary>
    Public Class EventDetails
        Public allDay As String = ""
        Public startDate As String = ""
        Public endDate As String = ""
        Public createdDate As String = ""
        Public location As String = ""
        Public subject As String = ""
        Public updatedDate As String = ""
        Public uid As String = ""
        Public recurrence As String = ""
        Public visibility As String = ""
        Public status As String = ""
    End Class
#End Region
#Region "GoogleContacts"

#Region "Google Contact Folders"
    ''' <summary>
    ''' Fetches the contact groups feed and writes each group title to the debug output only; it
    ''' builds no XML for the server. The access token is sent in the query string and in the header
    ''' string, which also packs Host and GData-Version after commas.
    ''' </summary>
    Public Overrides Sub getContactFolders()
        Dim response As String
        Dim query As String
        Dim auth As String = ""
        Dim url As String = ""
        Dim feedUrl As String = ""

        getToken()
        query = "access_token=" & msGoogleAccessToken
        Dim authHeader As String = "Authorization: Bearer " & msGoogleAccessToken & ",Host: googleapis.com,GData-Version:3"
        response = HTTPService.Send("https://www.google.com/m8/feeds/groups/default/full?" & query, "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", authHeader, False, "", "", False, True, True, True, False, "")

        Dim oData As New XmlDocument
        oData.LoadXml(response)
        Dim nsMgr As New XmlNamespaceManager(oData.NameTable)
        ' The prefixes are local aliases used in XPath and need not match those in the feed; only
        ' s is used below.
        nsMgr.AddNamespace("s", "http://www.w3.org/2005/Atom")
        nsMgr.AddNamespace("s1", "http://a9.com/-/spec/opensearchrss/1.0/")
        nsMgr.AddNamespace("s2", "http://schemas.google.com/contact/2008")
        nsMgr.AddNamespace("s3", "http://schemas.google.com/gdata/batch")
        nsMgr.AddNamespace("s4", "http://schemas.google.com/g/2005")

        For Each folder In oData.SelectNodes("s:feed/s:entry", nsMgr)
            Debug.WriteLine(folder.SelectSingleNode("s:title", nsMgr).InnerText)
        Next
    End Sub

#End Region
#Region "Get Google Contacts"
    ''' <summary>
    ''' Follows the feed's rel=next link until there is none, reading the contacts of the folder's
    ''' group. For each entry whose group membership href contains the folder id, it appends the
    ''' contact to eventsXML when updated after lastSync, or within ten years when lastSync is
    ''' empty. It also adds a checkForDelete entry with id, updated time and etag. Errors are logged
    ''' and end the paging.
    ''' </summary>
    Public Overrides Sub getContacts(ByVal folder As XmlNode)
        Dim query As String
        Dim response As String
        Dim auth As String
        Dim updatedDate As Date
        Dim cStartDate As Date

        Try
            getToken()
            'Get Changes
            auth = "Authorization: Bearer " & msGoogleAccessToken & ", GData-Version: 3.0"
            If folder.SelectSingleNode("lastSync").InnerText = "" Then
                cStartDate = Now.Date.AddYears(-10)
            Else
                cStartDate = CDate(folder.SelectSingleNode("lastSync").InnerText)
            End If

            ' The group id is a URL and has to be URL-encoded to travel as a query value.
            query = "?v=3.0&group=" & HttpUtility.UrlEncode(folder.SelectSingleNode("folderID").InnerText)
            Dim nextUrl As String = "https://www.google.com/m8/feeds/contacts/default/full" & query
            Do While nextUrl.Length > 0
                response = HTTPService.Send(nextUrl, "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", auth, False, "", "", False, True, True, True, False, "")

                Dim oData As New XmlDocument
                oData.LoadXml(response)
                Dim nsMgr As New XmlNamespaceManager(oData.NameTable)
                nsMgr.AddNamespace("a", "http://www.w3.org/2005/Atom")
                nsMgr.AddNamespace("gContact", "http://schemas.google.com/contact/2008")
                nsMgr.AddNamespace("batch", "http://schemas.google.com/gdata/batch")
                nsMgr.AddNamespace("gd", "http://schemas.google.com/g/2005")

                For Each contact As XmlElement In oData.SelectNodes("a:feed/a:entry", nsMgr)
                    Dim addContact As Boolean = False
                    For Each contactGroup As XmlElement In contact.SelectNodes("gContact:groupMembershipInfo", nsMgr)
                        ' The href test is a substring match, and each matching membership entry
                        ' appends the contact again.
                        If contactGroup.SelectSingleNode("@href").Value.Contains(folder.SelectSingleNode("folderID").InnerText) Then
                            updatedDate = contact.SelectSingleNode("a:updated", nsMgr).InnerText
                            If updatedDate.ToUniversalTime > cStartDate Then
                                eventsXML &= appendContact(oData, nsMgr, contact)
                            End If
                            Dim eVal As New EntityCheck
                            ' The updated text is assigned to a Date property and converted by
                            ' VB's culture-dependent implicit conversion.
                            eVal.lastModified = getNodeValue(contact, "a:updated", nsMgr, Nothing)
                            eVal.permanentURL = getNodeValue(contact, "a:id", nsMgr, Nothing)
                            eVal.etag = getNodeValue(contact, "@gd:etag", nsMgr, Nothing)
                            allDSEventsXML &= appendCheckForDeletes(eVal)
                        End If
                    Next

                Next
                logMessage("          - GetEvents ... Number of Records: " & oData.SelectNodes("a:feed/a:entry", nsMgr).Count, 1)
                nextUrl = ""
                If oData.SelectSingleNode("a:feed/a:link[@rel='next']/@href", nsMgr) IsNot Nothing Then
                    nextUrl = oData.SelectSingleNode("a:feed/a:link[@rel='next']/@href", nsMgr).Value
                End If
            Loop
        Catch ex As Exception
            logMessage("      ERROR - in getContats ... " & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Maps one Atom contact entry to an application contact element. Body, notes and title are
    ''' wrapped in CDATA, and the other fields are inserted as read. Work and home structured
    ''' addresses and known phone rels are mapped, and other rels are ignored. The complete Google
    ''' entry is embedded as googleData so updateContacts can edit it later without fetching it
    ''' again. Errors return "".
    ''' </summary>
    Private Function appendContact(ByRef oResponse As XmlDocument, ByRef nsMgr As XmlNamespaceManager, ByVal contact As XmlElement, Optional ByVal folder As XmlNode = Nothing) As String
        Try
            logMessage("      STARTING - appendContact", 2)
            Dim sResult As String = "<contact>"
            sResult &= generateChildNode("dataStoreItemID", getNodeValue(contact, "a:id", nsMgr, Nothing))
            sResult &= generateChildNode("birthday", getAttrValue(contact, "gContact:birthday/@when", nsMgr))
            sResult &= generateChildNode("body", getNodeValue(contact, "BodyPlainText", Nothing, Nothing), True)
            sResult &= generateChildNode("businessHomepage", getNodeValue(contact, "BusinessHomePage", nsMgr, Nothing))
            sResult &= generateChildNode("notes", getNodeValue(contact, "a:content", nsMgr, Nothing), True)
            sResult &= generateChildNode("company", getNodeValue(contact, "gd:organization/gd:orgName", nsMgr, Nothing))
            ' Only the email flagged primary is read; other addresses on the contact are not
            ' exported.
            sResult &= generateChildNode("email", getAttrValue(contact, "gd:email[@primary='true']/@address", nsMgr))
            sResult &= generateChildNode("givenName", getNodeValue(contact, "gd:name/gd:givenName", nsMgr, Nothing))
            sResult &= generateChildNode("surname", getNodeValue(contact, "gd:name/gd:familyName", nsMgr, Nothing))
            sResult &= generateChildNode("title", getNodeValue(contact, "gd:organization/gd:orgTitle", nsMgr, Nothing), True)
            sResult &= generateChildNode("lastModified", getNodeValue(contact, "a:updated", nsMgr, Nothing))

            '::::::::::: STRUCTURED ADDRESS :::::::::

            For Each addressItem As XmlElement In contact.SelectNodes("gd:structuredPostalAddress", nsMgr)
                ' Addresses without a rel attribute are skipped here. Phone numbers below get no
                ' such check, so one without rel makes Value throw and the whole contact comes
                ' back as "".
                If Not addressItem.SelectSingleNode("@rel") Is Nothing Then
                    Select Case addressItem.SelectSingleNode("@rel").Value
                        Case "http://schemas.google.com/g/2005#work"
                            sResult &= generateChildNode("businessCity", getNodeValue(addressItem, "gd:city", nsMgr, Nothing))
                            sResult &= generateChildNode("businessCountry", getNodeValue(addressItem, "gd:country", nsMgr, Nothing))
                            sResult &= generateChildNode("businessPostalCode", getNodeValue(addressItem, "gd:postcode", nsMgr, Nothing))
                            sResult &= generateChildNode("businessState", getNodeValue(addressItem, "gd:region", nsMgr, Nothing))
                            sResult &= generateChildNode("businessStreet", getNodeValue(addressItem, "gd:street", nsMgr, Nothing))
                            sResult &= generateChildNode("businessStreet2", getNodeValue(addressItem, "gd:pobox", nsMgr, Nothing))
                            sResult &= generateChildNode("businessStreet3", getNodeValue(addressItem, "gd:neighborhood", nsMgr, Nothing))
                        Case "http://schemas.google.com/g/2005#home"
                            sResult &= generateChildNode("homeCity", getNodeValue(addressItem, "gd:city", nsMgr, Nothing))
                            sResult &= generateChildNode("homeCountry", getNodeValue(addressItem, "gd:country", nsMgr, Nothing))
                            sResult &= generateChildNode("homePostalCode", getNodeValue(addressItem, "gd:postcode", nsMgr, Nothing))
                            sResult &= generateChildNode("homeState", getNodeValue(addressItem, "gd:region", nsMgr, Nothing))
                            sResult &= generateChildNode("homeStreet", getNodeValue(addressItem, "gd:street", nsMgr, Nothing))
                            sResult &= generateChildNode("homeStreet2", getNodeValue(addressItem, "gd:pobox", nsMgr, Nothing))
                            sResult &= generateChildNode("homeStreet3", getNodeValue(addressItem, "gd:neighborhood", nsMgr, Nothing))
                    End Select
                End If
            Next

            '::::::::::::::: PHONE NUMBERS :::::::::::::::::::

            For Each phoneNumberItem As XmlElement In contact.SelectNodes("gd:phoneNumber", nsMgr)
                Select Case phoneNumberItem.SelectSingleNode("@rel").Value
                    Case "http://schemas.google.com/g/2005#work"
                        sResult &= generateChildNode("businessPhone", phoneNumberItem.SelectSingleNode(".").InnerText)
                    Case "http://schemas.google.com/g/2005#home"
                        sResult &= generateChildNode("homePhone", phoneNumberItem.SelectSingleNode(".").InnerText)
                    Case "http://schemas.google.com/g/2005#other"
                        sResult &= generateChildNode("otherPhone", phoneNumberItem.SelectSingleNode(".").InnerText)
                    Case "http://schemas.google.com/g/2005#home_fax"
                        sResult &= generateChildNode("homeFax", phoneNumberItem.SelectSingleNode(".").InnerText)
                    Case "http://schemas.google.com/g/2005#work_fax"
                        sResult &= generateChildNode("businessFax", phoneNumberItem.SelectSingleNode(".").InnerText)
                    Case "http://schemas.google.com/g/2005#mobile"
                        sResult &= generateChildNode("cell", phoneNumberItem.SelectSingleNode(".").InnerText)
                    Case "http://schemas.google.com/g/2005#pager"
                        sResult &= generateChildNode("pager", phoneNumberItem.SelectSingleNode(".").InnerText)
                End Select
            Next

            ' The raw entry is kept in a CDATA section so its own markup passes through the server
            ' XML unparsed.
            sResult &= "<googleData><![CDATA[" & contact.OuterXml & "]]></googleData>"
            sResult &= "</contact>"

            logMessage("      COMPLETED - appendContact", 2)
            Return sResult
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: " & ex.Message, 0)
            Return ""
        End Try
    End Function
#End Region

#Region "Add Google Contact"
    ''' <summary>
    ''' Queues one batch insert entry per add/contact; nothing is sent until batchContactsSend.
    ''' Every entry uses batch:id create, and the folder id becomes the group membership of the new
    ''' contact. A failure in one contact is logged and the others are still queued.
    ''' </summary>
    Public Overrides Sub addContacts(ByVal responseItemsXML As XmlDocument)
        Dim contactElement As XmlElement

        For Each contactElement In responseItemsXML.SelectNodes("response/folder/add/contact")
            Try
                Dim addContact As String = ""
                addContact &= "<entry>"
                addContact &= "<batch:id>create</batch:id>"
                addContact &= "<batch:operation type='insert'/>"
                addContact &= generateContactDetails(contactElement, responseItemsXML.SelectSingleNode("response/folder/details/folderID").InnerText)
                addContact &= "</entry>"
                addContactsXML &= addContact
            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: (addContacts) " & ex.Message, 0)
            End Try
        Next
    End Sub
#End Region
#Region "Update Google Contact"
    ''' <summary>
    ''' For each update/contact, loads the stored Google entry from googleData, or fetches it when
    ''' none was stored. It edits the entry field by field and PUTs it back whole, so fields this
    ''' code does not manage are kept. An empty application field removes the matching Google
    ''' element. Any failure is rethrown and stops the remaining contacts.
    ''' </summary>
    Public Overrides Sub updateContacts(ByVal responseItemsXML As XmlDocument)
        Dim contactElement As XmlElement
        Try
            For Each contactElement In responseItemsXML.SelectNodes("response/folder/update/contact")
                Dim contactGUID As String = u.XMLGetNodeValue(contactElement, "dataStoreItemID", Nothing)
                Dim googleContactsUrl As String = contactGUID

                Dim contactID As String = contactGUID
                Dim contactETag As String = ""
                ' The Google contact id is the text after the last '/'; for example,
                ' .../full/abc123 gives abc123.
                contactID = contactID.Substring(contactID.LastIndexOf("/") + 1, (contactID.Length - (contactID.LastIndexOf("/") + 1)))
                googleContactsUrl = googleContactsUrl.Replace("http://www.google.com/m8/feeds/contacts/", "")
                googleContactsUrl = googleContactsUrl.Substring(0, googleContactsUrl.IndexOf("/"))

                Dim tempDOM As New XmlDocument
                Dim auth As String
                Dim response As String

                ' getNodeValue returns the CDATA text, the Atom entry that appendContact stored,
                ' and LoadXml parses it back into a document.
                If getNodeValue(contactElement, "googleData").Length > 0 Then
                    tempDOM.LoadXml(getNodeValue(contactElement, "googleData"))
                Else
                    'ReadContact
                    getToken()
                    auth = "Authorization: Bearer " & msGoogleAccessToken & ", GData-Version: 3.0 "
                    response = HTTPService.Send("https://www.google.com/m8/feeds/contacts/default/full/" & contactID & "?v=3.0", "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", auth, False, "", "", False, True, True, True, False, "")
                    tempDOM.LoadXml(response)
                End If

                Dim nsMgr As New XmlNamespaceManager(tempDOM.NameTable)
                nsMgr.AddNamespace("a", "http://www.w3.org/2005/Atom")
                nsMgr.AddNamespace("os", "http://a9.com/-/spec/opensearchrss/1.0/")
                nsMgr.AddNamespace("gContact", "http://schemas.google.com/contact/2008")
                nsMgr.AddNamespace("batch", "http://schemas.google.com/gdata/batch")
                nsMgr.AddNamespace("gd", "http://schemas.google.com/g/2005")


                'BIRTHDAY=========================================================================
                createBirthday(contactElement, tempDOM, nsMgr)

                'NOTES============================================================================
                updateContactElement(tempDOM, contactElement, "notes", "a:entry", "a:content", nsMgr)

                'COMPANY NAME======================================================================
                updateContactElement(tempDOM, contactElement, "company", "a:entry", "gd:organization/gd:orgName", nsMgr)

                'JOB NAME=========================================================================
                updateContactElement(tempDOM, contactElement, "jobTitle", "a:entry", "gd:organization/gd:orgTitle", nsMgr)

                'FIRST NAME==========================================================================
                updateContactElement(tempDOM, contactElement, "firstName", "a:entry", "gd:name/gd:givenName", nsMgr)

                'LAST NAME==========================================================================
                updateContactElement(tempDOM, contactElement, "lastName", "a:entry", "gd:name/gd:familyName", nsMgr)

                'EMAIL
                createEmail(contactElement, tempDOM, nsMgr)


                'FULL NAME =======================================================================================
                If tempDOM.SelectSingleNode("a:entry/gd:name/gd:fullName", nsMgr) IsNot Nothing Then
                    ' fullName is rebuilt only if the entry already has one. With first name F and
                    ' last name L it becomes "F L"; with no first name it becomes "L" alone.
                    If tempDOM.SelectSingleNode("a:entry/gd:name/gd:givenName", nsMgr) IsNot Nothing Then
                        tempDOM.SelectSingleNode("a:entry/gd:name/gd:fullName", nsMgr).InnerText = u.XMLGetNodeValue(contactElement, "firstName", Nothing)
                    End If
                    If tempDOM.SelectSingleNode("a:entry/gd:name/gd:familyName", nsMgr) IsNot Nothing Then
                        If u.XMLGetNodeValue(contactElement, "firstName", Nothing).Length > 0 Then
                            tempDOM.SelectSingleNode("a:entry/gd:name/gd:fullName", nsMgr).InnerText &= " " & u.XMLGetNodeValue(contactElement, "lastName", Nothing)
                        Else
                            tempDOM.SelectSingleNode("a:entry/gd:name/gd:fullName", nsMgr).InnerText = u.XMLGetNodeValue(contactElement, "lastName", Nothing)
                        End If
                    End If
                End If

                '---------------- BUSINESS ADDRESS ------------------
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "street", "businessAddressStreet")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "pobox", "businessAddressStreet2")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "neighborhood", "businessAddressStreet3")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "city", "businessAddressCity")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "region", "businessAddressState")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "postcode", "businessAddressPostalCode")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.business, "country", "businessAddressCountry")
                ' createFormattedAddress uses the flag that the business createAddress calls set,
                ' then the flag is cleared before the home calls run.
                createFormattedAddress(tempDOM, nsMgr, AddressType.business, contactElement, "business")
                updateFormattedAddress = False

                '---------------- HOME ADDRESS ------------------
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "street", "homeAddressStreet")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "pobox", "homeAddressStreet2")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "neighborhood", "homeAddressStreet3")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "city", "homeAddressCity")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "region", "homeAddressState")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "postcode", "homeAddressPostalCode")
                createAddress(contactElement, tempDOM, nsMgr, AddressType.home, "country", "homeAddressCountry")
                createFormattedAddress(tempDOM, nsMgr, AddressType.home, contactElement, "home")
                updateFormattedAddress = False

                'PHONE NUMBERS

                createPhoneNumber(contactElement, tempDOM, nsMgr, "businessPhone")
                createPhoneNumber(contactElement, tempDOM, nsMgr, "homePhone")
                createPhoneNumber(contactElement, tempDOM, nsMgr, "homeFax")  'home fax
                createPhoneNumber(contactElement, tempDOM, nsMgr, "businessFax") 'work fax
                createPhoneNumber(contactElement, tempDOM, nsMgr, "mobilePhone")  'cell
                createPhoneNumber(contactElement, tempDOM, nsMgr, "pager") 'pager

                'assemble the Atom file
                getToken()
                auth = "Authorization: Bearer " & msGoogleAccessToken
                ' The edited entry is sent as atom+xml with a PUT, and the reply is written only
                ' to the debug output.
                response = HTTPService.Send("https://www.google.com/m8/feeds/contacts/default/full/" & contactID & "?v=3.0", tempDOM.OuterXml, HTTPService.HTTPMethod.HTTP_PUT, "application/atom+xml", auth, False, "", "", False, True, True, True, False, "")
                System.Diagnostics.Debug.Print(response)
            Next
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' gElement is a path below gRoot, such as gd:name/gd:givenName. A non-empty application value
    ''' overwrites the existing element or builds the missing path through createElement and then
    ''' sets its text. An empty value removes the element but leaves a now-empty parent, such as
    ''' gd:name, in place.
    ''' </summary>
    Private Sub updateContactElement(ByRef contactDoc As XmlDocument, ByRef contactElement As XmlElement, ByVal dorlemexElement As String, _
                                     ByVal gRoot As String, ByVal gElement As String, ByRef nsMgr As XmlNamespaceManager)
        If u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing).Length > 0 Then
            If contactDoc.SelectSingleNode(gRoot & "/" & gElement, nsMgr) IsNot Nothing Then
                contactDoc.SelectSingleNode(gRoot & "/" & gElement, nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
            Else
                'Add Element
                Dim sParentStr As Boolean = False
                Dim sElement() As String
                Dim oParentElement As XmlElement = Nothing
                ' Each step of the path goes to createElement, and only the last step gets fini
                ' True, which attaches the built chain to the document.
                sElement = gElement.Split("/")
                For x As Integer = 0 To sElement.Length - 1
                    If x = sElement.Length - 1 Then
                        sParentStr = True
                    Else
                        sParentStr = False
                    End If
                    createElement(sElement(x), contactDoc, oParentElement, nsMgr, sParentStr, dorlemexElement)
                Next
                contactDoc.SelectSingleNode(gRoot & "/" & gElement, nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
            End If
        Else
            If contactDoc.SelectSingleNode(gRoot & "/" & gElement, nsMgr) IsNot Nothing Then
                Dim removeElement As XmlNode
                removeElement = contactDoc.SelectSingleNode(gRoot & "/" & gElement, nsMgr).ParentNode
                removeElement.RemoveChild(contactDoc.SelectSingleNode(gRoot & "/" & gElement, nsMgr))
            End If
        End If


    End Sub

    ''' <summary>
    ''' Creates or finds one step of a path under the document element; unparsedElement is
    ''' prefix:name, with the prefix resolved through nsMgr. Non-final steps are kept in parent. The
    ''' final step is appended to parent, and parent is appended to the root. Example for
    ''' gd:name/gd:givenName with neither present: the name element is created and held, then
    ''' givenName is created inside it, and name is added to the entry.
    ''' </summary>
    Private Sub createElement(ByVal unparsedElement As String, ByRef contactDoc As XmlDocument, ByRef parent As XmlElement, _
                              ByRef nsMgr As XmlNamespaceManager, ByVal fini As Boolean, dorlemexElement As String)
        Dim nsElement() As String
        Dim oElement As XmlElement
        nsElement = unparsedElement.Split(":")
        Dim currentNode As XmlNode
        currentNode = contactDoc.DocumentElement

        ' The lookup is relative to the document element, so a nested step such as gd:givenName is
        ' searched for only among top-level children.
        If currentNode.SelectSingleNode(unparsedElement, nsMgr) Is Nothing Then
            oElement = contactDoc.CreateElement(nsElement(0), nsElement(1), nsMgr.LookupNamespace(nsElement(0)))
            Select Case nsElement(1)
                Case "organization"
                    ' A newly created organization element gets the work rel, matching the one
                    ' generateContactDetails writes.
                    oElement.SetAttribute("rel", "http://schemas.google.com/g/2005#work")
            End Select
        Else
            oElement = currentNode.SelectSingleNode(unparsedElement, nsMgr)
        End If

        If fini Then
            If parent Is Nothing Then
                currentNode.AppendChild(oElement)
            Else
                parent.AppendChild(oElement)
                ' AppendChild on a node that is already in the document moves it, so an existing
                ' parent such as gd:name ends up as the last child of the entry.
                currentNode.AppendChild(parent)
            End If
        Else
            If parent Is Nothing Then
                parent = oElement
            Else
                parent.AppendChild(oElement)
                ' For deeper paths, parent moves down to the child just appended, so the next step
                ' is added inside it.
                parent = parent.SelectSingleNode(unparsedElement, nsMgr)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Maps the application field name to a Google phone rel. A non-empty value sets or adds the
    ''' phone number with that rel; an empty value removes it. Only direct children of the entry are
    ''' examined.
    ''' </summary>
    Private Sub createPhoneNumber(ByRef contactElement As XmlElement, ByRef rootDoc As XmlDocument, _
                              ByRef nsMgr As XmlNamespaceManager, ByVal dorlemexElement As String)

        Dim root As XmlNode
        Dim xElement As XmlElement
        Dim type As String = ""
        root = rootDoc.DocumentElement

        Select Case dorlemexElement
            Case "businessFax"
                type = "http://schemas.google.com/g/2005#work_fax"
            Case "businessPhone"
                type = "http://schemas.google.com/g/2005#work"
            Case "homePhone"
                type = "http://schemas.google.com/g/2005#home"
            Case "mobilePhone"
                type = "http://schemas.google.com/g/2005#mobile"
            Case "pager"
                type = "http://schemas.google.com/g/2005#pager"
            Case "homeFax"
                type = "http://schemas.google.com/g/2005#home_fax"
        End Select

        If u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing).Length > 0 Then
            If root.SelectSingleNode("gd:phoneNumber[@rel='" & type & "']", nsMgr) IsNot Nothing Then
                root.SelectSingleNode("gd:phoneNumber[@rel='" & type & "']", nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
            Else
                xElement = rootDoc.CreateElement("gd", "phoneNumber", nsMgr.LookupNamespace("gd"))
                xElement.SetAttribute("rel", type)
                xElement.InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
                root.AppendChild(xElement)
            End If
        Else
            If root.SelectSingleNode("gd:phoneNumber[@rel='" & type & "']", nsMgr) IsNot Nothing Then
                root.RemoveChild(root.SelectSingleNode("gd:phoneNumber[@rel='" & type & "']", nsMgr))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes gContact:birthday when as year-MM-dd; for example, month 3, day 7 gives year-03-07
    ''' with the year unpadded. An empty birthday removes the element. A value CDate cannot read
    ''' throws, and the error is rethrown with a createBirthday prefix.
    ''' </summary>
    Private Sub createBirthday(ByRef contactElement As XmlElement, ByRef rootDoc As XmlDocument, _
                                 ByRef nsMgr As XmlNamespaceManager)
        Dim root As XmlNode
        Dim xElement As XmlElement
        root = rootDoc.DocumentElement
        Try


            If u.XMLGetNodeValue(contactElement, "birthday", Nothing).Length > 0 Then
                Dim birthdate As Date = CDate(u.XMLGetNodeValue(contactElement, "birthday", Nothing))
                Dim sMonth As String = ""
                Dim sDate As String = ""
                If birthdate.Month.ToString.Length = 1 Then
                    sMonth = "0" & birthdate.Month
                Else
                    sMonth = birthdate.Month
                End If

                sDate = birthdate.Year & "-" & sMonth & "-" & birthdate.Day.ToString("00")
                If root.SelectSingleNode("gContact:birthday/@when", nsMgr) IsNot Nothing Then
                    root.SelectSingleNode("gContact:birthday/@when", nsMgr).Value = sDate
                Else
                    xElement = rootDoc.CreateElement("gContact", "birthday", nsMgr.LookupNamespace("gContact"))
                    xElement.SetAttribute("when", sDate)
                    root.AppendChild(xElement)
                End If
            Else
                If root.SelectSingleNode("gContact:birthday/@when", nsMgr) IsNot Nothing Then
                    root.RemoveChild(root.SelectSingleNode("gContact:birthday", nsMgr))
                End If
            End If
        Catch ex As Exception
            Throw New Exception("createBirthday: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets one part, such as street or city, of the work, home or other structuredPostalAddress. A
    ''' missing part is added to the existing address, or a new address with the rel is created. A
    ''' non-empty value also sets updateFormattedAddress True. An empty value removes only that part
    ''' and leaves the flag unchanged.
    ''' </summary>
    Private Sub createAddress(ByRef contactElement As XmlElement, ByRef rootDoc As XmlDocument, _
                              ByRef nsMgr As XmlNamespaceManager, type As AddressType, _
                              ByVal gooAddElement As String, ByVal dorlemexElement As String)
        Dim addressTypeRel As String = ""
        Dim root As XmlNode
        root = rootDoc.DocumentElement
        Dim element As XmlElement
        Dim sAttr As XmlElement
        Try
            logMessage("    STARTING - createAddress", 2)
            Select Case type
                Case AddressType.business
                    addressTypeRel = "http://schemas.google.com/g/2005#work"
                Case AddressType.home
                    addressTypeRel = "http://schemas.google.com/g/2005#home"
                Case AddressType.other
                    addressTypeRel = "http://schemas.google.com/g/2005#other"
            End Select

            If u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing).Length > 0 Then
                If root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:" & gooAddElement, nsMgr) IsNot Nothing Then
                    root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:" & gooAddElement, nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
                Else
                    If root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']", nsMgr) IsNot Nothing Then
                        element = root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']", nsMgr)
                        sAttr = rootDoc.CreateElement("gd", gooAddElement, nsMgr.LookupNamespace("gd"))
                        sAttr.InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
                        element.AppendChild(sAttr)
                    Else
                        'Create Desination Element
                        If type = AddressType.other And root.SelectSingleNode("gd:structuredPostalAddress/@label", nsMgr) IsNot Nothing Then
                            Dim label As XmlNode = root.SelectSingleNode("gd:structuredPostalAddress/@label", nsMgr)
                            root.SelectSingleNode("gd:structuredPostalAddress[@label='" & label.Value & "']/gd:" & gooAddElement, nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
                        Else
                            element = rootDoc.CreateElement("gd", "structuredPostalAddress", nsMgr.LookupNamespace("gd"))
                            element.SetAttribute("rel", addressTypeRel)
                            sAttr = rootDoc.CreateElement("gd", gooAddElement, nsMgr.LookupNamespace("gd"))
                            sAttr.InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement, Nothing)
                            element.AppendChild(sAttr)
                            root.AppendChild(element)
                        End If
                    End If
                End If
                updateFormattedAddress = True
            Else
                If root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:" & gooAddElement, nsMgr) IsNot Nothing Then
                    Dim removeElement As XmlNode
                    removeElement = root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:" & gooAddElement, nsMgr).ParentNode
                    removeElement.RemoveChild(root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:" & gooAddElement, nsMgr))
                End If
            End If

            logMessage("    COMPLETED - createAddress" & vbCrLf, 2)
        Catch ex As Exception
            Throw New Exception("createAddress: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' With the flag set, rewrites gd:formattedAddress as lines joined by CRLF: street, street2,
    ''' street3, "city state postcode", then country. Empty optional lines are skipped. For example,
    ''' street S, city C, state T and postcode P give "S", CRLF, "C T P". With the flag clear, any
    ''' formattedAddress is removed. dorlemexElement is the prefix, business or home, of the field
    ''' names read.
    ''' </summary>
    Private Sub createFormattedAddress(ByRef rootDoc As XmlDocument, ByRef nsMgr As XmlNamespaceManager, _
                                       type As AddressType, ByRef contactElement As XmlElement, ByVal dorlemexElement As String)
        Dim addressTypeRel As String = ""
        Dim root As XmlNode
        root = rootDoc.DocumentElement
        Dim element As XmlElement
        Dim sAttr As XmlElement
        Try
            logMessage("    STARTING - createFormattedAddress", 2)
            Select Case type
                Case AddressType.business
                    addressTypeRel = "http://schemas.google.com/g/2005#work"
                Case AddressType.home
                    addressTypeRel = "http://schemas.google.com/g/2005#home"
                Case AddressType.other
                    addressTypeRel = "http://schemas.google.com/g/2005#other"
            End Select
            If updateFormattedAddress Then

                If root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr) IsNot Nothing Then
                    ' The first assignment replaces the old text, and each later line is appended
                    ' with &=.
                    root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet", Nothing)
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet2", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet2", Nothing))
                    End If
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet3", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet3", Nothing))
                    End If
                    ' City, state and postcode form one line whenever any of them is present, so
                    ' missing parts leave extra spaces, as in "C  P".
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCity", Nothing).Length > 0 Or u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressState", Nothing).Length > 0 Or u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressPostalCode", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCity", Nothing))
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (" " & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressState", Nothing))
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (" " & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressPostalCode", Nothing))
                    End If
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCountry", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCountry", Nothing))
                    End If
                Else
                    ' When no formattedAddress exists, it is created inside the existing address
                    ' of that type, or inside a new one, and then filled exactly as in the branch
                    ' above.
                    If root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']", nsMgr) IsNot Nothing Then
                        element = root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']", nsMgr)
                        sAttr = rootDoc.CreateElement("gd", "formattedAddress", nsMgr.LookupNamespace("gd"))
                        element.AppendChild(sAttr)
                    Else
                        'Create Desination Element
                        element = rootDoc.CreateElement("gd", "structuredPostalAddress", nsMgr.LookupNamespace("gd"))
                        element.SetAttribute("rel", addressTypeRel)
                        sAttr = rootDoc.CreateElement("gd", "formattedAddress", nsMgr.LookupNamespace("gd"))
                        element.AppendChild(sAttr)
                        root.AppendChild(element)
                    End If

                    root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText = u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet", Nothing)
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet2", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet2", Nothing))
                    End If
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet3", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressStreet3", Nothing))
                    End If
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCity", Nothing).Length > 0 Or u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressState", Nothing).Length > 0 Or u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressPostalCode", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCity", Nothing))
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (" " & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressState", Nothing))
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (" " & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressPostalCode", Nothing))
                    End If
                    If u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCountry", Nothing).Length > 0 Then
                        root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr).InnerText &= (vbCrLf & u.XMLGetNodeValue(contactElement, dorlemexElement & "AddressCountry", Nothing))
                    End If
                End If
            Else
                If root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr) IsNot Nothing Then
                    root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']", nsMgr).RemoveChild(root.SelectSingleNode("gd:structuredPostalAddress[@rel='" & addressTypeRel & "']/gd:formattedAddress", nsMgr))
                End If


            End If
            logMessage("    COMPLETED - createFormattedAddress" & vbCrLf, 2)
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (createFormattedAddress) " & ex.Message, 0)
            Throw New Exception("createFormattedAddress: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sets, adds or removes only the email whose rel is #work. appendContact reads the primary
    ''' email instead, so the two touch the same element only when that address is both.
    ''' </summary>
    Private Sub createEmail(ByRef contactElement As XmlElement, ByRef rootDoc As XmlDocument, _
                            ByRef nsMgr As XmlNamespaceManager)
        Dim root As XmlNode
        root = rootDoc.DocumentElement
        Dim element As XmlElement
        Try
            logMessage("    STARTING - createEmail", 2)
            If u.XMLGetNodeValue(contactElement, "email", Nothing).Length > 0 Then
                If root.SelectSingleNode("gd:email[@rel='http://schemas.google.com/g/2005#work']/@address", nsMgr) IsNot Nothing Then
                    root.SelectSingleNode("gd:email[@rel='http://schemas.google.com/g/2005#work']/@address", nsMgr).Value = u.XMLGetNodeValue(contactElement, "email", Nothing)
                Else
                    element = rootDoc.CreateElement("gd", "email", nsMgr.LookupNamespace("gd"))
                    element.SetAttribute("address", u.XMLGetNodeValue(contactElement, "email", Nothing))
                    element.SetAttribute("rel", "http://schemas.google.com/g/2005#work")
                    root.AppendChild(element)
                End If
            Else
                If root.SelectSingleNode("gd:email[@rel='http://schemas.google.com/g/2005#work']", nsMgr) IsNot Nothing Then
                    root.RemoveChild(root.SelectSingleNode("gd:email[@rel='http://schemas.google.com/g/2005#work']", nsMgr))
                End If
            End If
            logMessage("    COMPLETED - createEmail" & vbCrLf, 2)
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (createEmail) " & ex.Message, 0)
            Throw New Exception("createEmail: " & ex.Message)
        End Try
    End Sub

#End Region
#Region "Delete Google Contact"
    ''' <summary>
    ''' Deletes each delete/contact using the id after the last '/' of its dataStoreItemID. The
    ''' stored etag is sent as If-Match, joined to the bearer token with '^', and this is the only
    ''' Send call passing True as the sixth argument. A failure is rethrown after logging and stops
    ''' the loop.
    ''' </summary>
    Public Overrides Sub deleteContacts(ByVal responseItemsXML As XmlDocument)
        Dim contactElement As XmlElement
        Dim tokens As String = ""
        Dim query As String = ""
        Dim response As String = ""

        Try
            logMessage("    STARTING - deleteContacts", 2)
            For Each contactElement In responseItemsXML.SelectNodes("response/folder/delete/contact")
                If contactElement.SelectSingleNode("dataStoreItemID") IsNot Nothing Then
                    If contactElement.SelectSingleNode("dataStoreItemID").InnerText <> "" Then

                        Dim googleContactsUrl As String = contactElement.SelectSingleNode("dataStoreItemID").InnerText
                        googleContactsUrl = googleContactsUrl.Substring(googleContactsUrl.LastIndexOf("/") + 1, (googleContactsUrl.Length - (googleContactsUrl.LastIndexOf("/") + 1)))

                        getToken()

                        Dim auth As String = "Authorization: Bearer " & msGoogleAccessToken & "^If-Match: " & contactElement.SelectSingleNode("etag").InnerText
                        response = HTTPService.Send("https://www.google.com/m8/feeds/contacts/default/full/" & googleContactsUrl & "?v=3.0", "", HTTPService.HTTPMethod.HTTP_DELETE, "application/atom+xml", auth, True, "", "", False, True, True, True, False, "")

                    End If
                End If
            Next
            logMessage("    COMPLETED - deleteContacts" & vbCrLf, 2)
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (deleteContacts) " & ex.Message, 0)
            Throw New Exception("deleteContacts: " & ex.Message)
        End Try

    End Sub

#End Region
#Region "Google Contacts HTTPPost Functions"
    ''' <summary>
    ''' Builds the inner elements of an Atom contact entry. The gd and gContact prefixes are
    ''' declared only on batchContactsSend's feed element, so the fragment is valid only inside that
    ''' feed. SecurityElement.Escape is applied to the title, notes, names and company name. The
    ''' title is always "first last" with a space, even when one of them is empty.
    ''' </summary>
    Private Function generateContactDetails(ByVal contactElement As XmlElement, Optional folderID As String = "") As String
        Dim sRequestXML As String = ""
        Dim sMonth As String = ""
        sRequestXML &= "<category scheme='http://schemas.google.com/g/2005#kind' term='http://schemas.google.com/contact/2008#contact'/>"
        sRequestXML &= "<title>" & System.Security.SecurityElement.Escape(u.XMLGetNodeValue(contactElement, "firstName", Nothing) & " " & u.XMLGetNodeValue(contactElement, "lastName", Nothing)) & "</title>"

        If u.XMLGetNodeValue(contactElement, "notes", Nothing).Length > 0 Then
            sRequestXML &= "<content>" & System.Security.SecurityElement.Escape(u.XMLGetNodeValue(contactElement, "notes", Nothing)) & "</content>"
        End If
        If u.XMLGetNodeValue(contactElement, "firstName", Nothing).Length > 0 Or u.XMLGetNodeValue(contactElement, "lastName", Nothing).Length > 0 Then
            sRequestXML &= "<gd:name>"
            If u.XMLGetNodeValue(contactElement, "firstName", Nothing).Length > 0 Then
                sRequestXML &= "<gd:givenName>" & System.Security.SecurityElement.Escape(u.XMLGetNodeValue(contactElement, "firstName", Nothing)) & "</gd:givenName>"

            End If
            If u.XMLGetNodeValue(contactElement, "lastName", Nothing).Length > 0 Then
                sRequestXML &= "<gd:familyName>" & System.Security.SecurityElement.Escape(u.XMLGetNodeValue(contactElement, "lastName", Nothing)) & "</gd:familyName>"
            End If
            sRequestXML &= "</gd:name>"
        End If

        If u.XMLGetNodeValue(contactElement, "birthday", Nothing).Length > 0 Then
            Dim birthdate As Date = CDate(u.XMLGetNodeValue(contactElement, "birthday", Nothing))
            If birthdate.Month.ToString.Length = 1 Then
                sMonth = "0" & birthdate.Month
            Else
                sMonth = birthdate.Month
            End If
            ' The birthday uses the same year-MM-dd form as createBirthday.
            sRequestXML &= "<gContact:birthday when='" & birthdate.Year & "-" & sMonth & "-" & birthdate.Day.ToString("00") & "'/>"
        End If

        ' An organization element is written when either the company or the job title is present,
        ' and it contains only the parts that have values.
        If u.XMLGetNodeValue(contactElement, "company", Nothing).Length > 0 Or u.XMLGetNodeValue(contactElement, "jobTitle", Nothing).Length > 0 Then
            sRequestXML &= "<gd:organization rel='http://schemas.google.com/g/2005#work'>"
            If u.XMLGetNodeValue(contactElement, "company", Nothing).Length > 0 Then
                sRequestXML &= "<gd:orgName>" & System.Security.SecurityElement.Escape(u.XMLGetNodeValue(contactElement, "company", Nothing)) & "</gd:orgName>"
            End If
            If u.XMLGetNodeValue(contactElement, "jobTitle", Nothing).Length > 0 Then
                sRequestXML &= "<gd:orgTitle>" & u.XMLGetNodeValue(contactElement, "jobTitle", Nothing) & "</gd:orgTitle>"
            End If
            sRequestXML &= "</gd:organization>"
        End If

        ' A new contact's email is written as both the work address and the primary one, so
        ' appendContact reads it back on the next sync.
        If u.XMLGetNodeValue(contactElement, "email", Nothing).Length > 0 Then
            sRequestXML &= "<gd:email rel='http://schemas.google.com/g/2005#work' address='" & u.XMLGetNodeValue(contactElement, "email", Nothing) & "' primary='true'/>"
        End If

        If u.XMLGetNodeValue(contactElement, "businessPhone", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#work'>" & u.XMLGetNodeValue(contactElement, "businessPhone", Nothing) & "</gd:phoneNumber>"
        End If
        If u.XMLGetNodeValue(contactElement, "mobilePhone", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#mobile'>" & u.XMLGetNodeValue(contactElement, "mobilePhone", Nothing) & "</gd:phoneNumber>"
        End If
        If u.XMLGetNodeValue(contactElement, "homePhone", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#home'>" & u.XMLGetNodeValue(contactElement, "homePhone", Nothing) & "</gd:phoneNumber>"
        End If
        If u.XMLGetNodeValue(contactElement, "pager", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#pager'>" & u.XMLGetNodeValue(contactElement, "pager", Nothing) & "</gd:phoneNumber>"
        End If
        If u.XMLGetNodeValue(contactElement, "otherPhone", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#other'>" & u.XMLGetNodeValue(contactElement, "otherPhone", Nothing) & "</gd:phoneNumber>"
        End If
        If u.XMLGetNodeValue(contactElement, "homeFax", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#home_fax'>" & u.XMLGetNodeValue(contactElement, "homeFax", Nothing) & "</gd:phoneNumber>"
        End If
        If u.XMLGetNodeValue(contactElement, "businessFax", Nothing).Length > 0 Then
            sRequestXML &= "<gd:phoneNumber rel='http://schemas.google.com/g/2005#work_fax'>" & u.XMLGetNodeValue(contactElement, "businessFax", Nothing) & "</gd:phoneNumber>"
        End If

        sRequestXML &= generateAddress("http://schemas.google.com/g/2005#work", u.XMLGetNodeValue(contactElement, "businessAddressStreet", Nothing), u.XMLGetNodeValue(contactElement, "businessAddressCity", Nothing), u.XMLGetNodeValue(contactElement, "businessAddressState", Nothing), u.XMLGetNodeValue(contactElement, "businessAddressPostalCode", Nothing), u.XMLGetNodeValue(contactElement, "businessAddressCountry", Nothing))
        sRequestXML &= generateAddress("http://schemas.google.com/g/2005#home", u.XMLGetNodeValue(contactElement, "homeAddressStreet", Nothing), u.XMLGetNodeValue(contactElement, "homeAddressCity", Nothing), u.XMLGetNodeValue(contactElement, "homeAddressState", Nothing), u.XMLGetNodeValue(contactElement, "homeAddressPostalCode", Nothing), u.XMLGetNodeValue(contactElement, "homeAddressCountry", Nothing))
        If folderID.Length > 0 Then
            sRequestXML &= "<gContact:groupMembershipInfo deleted="" false"" href=""" & folderID & """/>"
        End If
        Return sRequestXML
    End Function

    ''' <summary>
    ''' Returns "" when every part is empty. Otherwise it returns one structuredPostalAddress with
    ''' the non-empty parts in the order street, city, region, country and postcode. The val flag
    ''' starts True and turns False as soon as any part has a value.
    ''' </summary>
    Private Function generateAddress(ByVal type As String, ByVal street As String, ByVal city As String, ByVal state As String, ByVal postalCode As String, ByVal country As String) As String
        Dim resultString As String = ""
        Dim xStreet As String = ""
        Dim xPostalCode As String = ""
        Dim xCity As String = ""
        Dim xState As String = ""
        Dim xCountry As String = ""
        Dim val As Boolean = True
        If street.Length > 0 Then
            xStreet = "<gd:street>" & street & "</gd:street>"
            val = False
        End If
        If postalCode.Length > 0 Then
            xPostalCode = "<gd:postcode>" & postalCode & "</gd:postcode>"
            val = False
        End If
        If city.Length > 0 Then
            xCity = "<gd:city>" & city & "</gd:city>"
            val = False
        End If
        If state.Length > 0 Then
            xState = "<gd:region>" & state & "</gd:region>"
            val = False
        End If
        If country.Length > 0 Then
            xCountry = "<gd:country>" & country & "</gd:country>"
            val = False
        End If
        If Not val Then
            resultString = "<gd:structuredPostalAddress rel='" & type & "'>" & xStreet & xCity & xState & xCountry & xPostalCode & "</gd:structuredPostalAddress>"
        End If
        Return resultString
    End Function

    ''' <summary>
    ''' Wraps the queued insert entries in a feed that declares the Atom, gContact, gd and batch
    ''' namespaces, and posts it to the contacts batch endpoint. Any failure, including getToken's,
    ''' is logged here and not rethrown.
    ''' </summary>
    Public Overrides Sub batchContactsSend()
        Dim batchXML As String = ""
        Dim query As String = ""
        Dim auth As String = ""
        Try
            If addContactsXML.Length > 0 Or updateContactsXML.Length > 0 Or deleteContactsXML.Length > 0 Then
                logMessage("    STARTING - batchContactsSend", 2)
                batchXML &= "<feed xmlns='http://www.w3.org/2005/Atom'"
                batchXML &= " xmlns:gContact='http://schemas.google.com/contact/2008'"
                batchXML &= " xmlns:gd='http://schemas.google.com/g/2005'"
                batchXML &= " xmlns:batch='http://schemas.google.com/gdata/batch'>"
                batchXML &= addContactsXML
                batchXML &= "</feed>"

                getToken()
                auth = "Authorization: Bearer " & msGoogleAccessToken & ", GData-Version: 3.0"
                query = "?v=3.0"
                Dim response As String = HTTPService.Send("https://www.google.com/m8/feeds/contacts/default/full/batch" & query, batchXML, HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded", auth, False, "", "", False, True, True, True, False, "")
                logMessage("    COMPLETED - batchContactsSend" & vbCrLf, 2)
            End If
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION: (batchContactsSend) " & ex.Message, 0)
        End Try

    End Sub
#End Region

#End Region
#Region "Check for Google Deletes"
    Public Overrides Sub getCheckForDeletes(ByVal folder As XmlNode, ByVal mode As String)

    End Sub

    ''' <summary>
    ''' item is late-bound, so any object with PermanentUrl, LastModified and etag members works.
    ''' VB's late binding ignores case when it matches those names to EntityCheck's permanentURL and
    ''' lastModified. The lastModified text uses the current culture's date format. Errors return
    ''' "".
    ''' </summary>
    Private Function appendCheckForDeletes(ByVal item As Object) As String
        Dim sResult As String = ""
        Try
            If Not mbDebug Then
                logMessage("      STARTING - appendCheckForDeletes", 2)
            End If

            sResult = "<checkForDelete>" & _
                        "<dataStoreItemID><![CDATA[" & item.PermanentUrl & "]]></dataStoreItemID>" & _
                        "<lastModified><![CDATA[" & item.LastModified.ToUniversalTime & "]]></lastModified>" & _
                        "<etag><![CDATA[" & item.etag & "]]></etag>" & _
                      "</checkForDelete>"

            Return sResult
        Catch ex As Exception
            logMessage("********** ERROR EXCEPTION (appendCheckForDeletes) : " & ex.Message, 0)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Carries the Google id, modification time and etag for one checkForDelete entry. For calendar
    ''' events the etag stays Nothing, which concatenates as an empty string.
    ''' </summary>
    Private Class EntityCheck
        Private _permUrl As String
        Private _lastMod As Date
        Private _etag As String

        Public Property permanentURL As String
            Get
                Return _permUrl
            End Get
            Set(value As String)
                _permUrl = value
            End Set
        End Property

        Public Property lastModified As Date
            Get
                Return _lastMod
            End Get
            Set(value As Date)
                _lastMod = value
            End Set
        End Property

        Public Property etag As String
            Get
                Return _etag
            End Get
            Set(value As String)
                _etag = value
            End Set
        End Property
    End Class

#End Region

    Private Sub sendErrorMessage(ByVal sbody As String)

    End Sub

    ''' <summary>
    ''' Messages above miLoggingLevel are dropped. Errors (0) go only to the file. Generic messages
    ''' (1) also go to the screen in manual mode. Detail messages (2) go to the screen only when no
    ''' fileName is given, and a fileName sends them to their own detail file. If writing fails, the
    ''' message is appended to ErrorsGoogleSync.wjlog in the application base folder.
    ''' </summary>
    Sub logMessage(ByVal message As String, ByVal level As Integer, Optional ByVal fileName As String = "")
        If level <= miLoggingLevel Then
            Try
                Select Case level
                    Case 0 'Error
                        If manualMode Then
                        End If
                        writeToFile(message)
                    Case 2 'Detail
                        If manualMode And fileName = "" Then
                            writeToScreen(message)
                        End If
                        writeToFile(message, False, fileName)
                    Case 1 'Generic
                        If manualMode Then
                            writeToScreen(message)
                        End If
                        writeToFile(message)
                End Select
            Catch ex As Exception
                Dim writer As System.IO.StreamWriter
                writer = New System.IO.StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "ErrorsGoogleSync.wjlog", True)
                writer.WriteLine("Unable to write to GoogleSync Log file.  " & message)
                writer.Close()
                writer = Nothing
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Nothing is written unless LogMessages.txt exists in the application base folder or
    ''' ForceWrite is set, so that file acts as an on/off switch and is never written to itself.
    ''' Messages with a name go to GoogleDetailLogs\name.wjlog, which creates the folder if needed;
    ''' all others go to MessagesGoogleSync.wjlog.
    ''' </summary>
    Private Sub writeToFile(ByVal ms As String, Optional ByVal ForceWrite As Boolean = False, Optional ByVal fName As String = "")
        If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase() & "LogMessages.txt") = True Or ForceWrite Then
            'Open the file
            Dim writer As System.IO.StreamWriter
            'Writes the message to the file
            If fName.Length > 0 Then
                If Not u.FolderExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase() & "\GoogleDetailLogs") Then
                    IO.Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase() & "\GoogleDetailLogs")
                End If
                writer = New System.IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase() & "\GoogleDetailLogs\" & fName & ".wjlog", True)
                writer.WriteLine(ms)
                writer.Close()
                writer = Nothing
            Else
                writer = New System.IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase() & "MessagesGoogleSync.wjlog", True)
                writer.WriteLine(ms)
                writer.Close()
                writer = Nothing

            End If
        End If
    End Sub

    Private Sub writeToScreen(ByVal message As String)
        ' The message is appended to the watch box's text with a line break, and DoEvents is
        ' called so the screen refreshes during long runs.
        txtWatch.Text = u.OverrideBlank(txtWatch.Text) & message & vbCrLf
        this.DoEvents()
    End Sub

    ''' <summary>
    ''' Returns the folder fragments still held after the last read, until initRequestXML clears
    ''' them.
    ''' </summary>
    Public Function getFoldersXML() As String
        Return folderXML
    End Function

    Public Function getRequestXML() As String
        Return requestXML
    End Function

    ''' <summary>
    ''' Selects the rel URI that createAddress and createFormattedAddress use: work, home or other.
    ''' </summary>
    Private Enum AddressType
        business = 1
        home = 2
        other = 3
    End Enum

    ''' <summary>
    ''' Shared helper used by ping and requestUsers. It substitutes port 80 and SSL False for empty
    ''' strings, then posts strPostData to /dataExchange/googlesync.aspx on strEndPoint through
    ''' Utilities.MS_HTTPPost. strUseSSL must be empty or text CBool accepts, and strPort must be
    ''' numeric. Any failure is rethrown with a COMMUNICATIONS prefix.
    ''' </summary>
    Public Shared Function HTTPSend(ByVal strEndPoint As String, Optional ByVal strPostData As String = "", Optional ByVal strPort As String = "", _
                                    Optional ByVal strUseSSL As String = "", Optional ByVal oSendHeaders As System.Net.WebHeaderCollection = Nothing, _
                                    Optional ByVal strMethod As String = "POST", Optional ByVal strUID As String = "", _
                                    Optional ByVal strPWD As String = "") As String
        Try
            If strPort = "" Then
                strPort = "80"
            End If
            If strUseSSL = "" Then
                strUseSSL = False
            End If
            Dim u As New Utilities
            Return u.MS_HTTPPost(strEndPoint, strPostData, "/dataExchange/googlesync.aspx", CInt(strPort), CBool(strUseSSL))

        Catch Ex As Exception
            Throw New Exception("COMMUNICATIONS: " & Ex.Message & " " & Erl())
        End Try

    End Function


    ''' <summary>
    ''' Whatever its name suggests, the callback accepts a certificate only when no SSL policy
    ''' errors were reported, and refuses any certificate with a name mismatch, chain problem or
    ''' missing certificate.
    ''' </summary>
    Public Class CertAllPolicy
        Public Function CheckValidationResult(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
                                              ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End Function

    End Class

End Class
End Namespace
