' Synchronizes calendar events between the application's data exchange service and Google Calendar
' through the GData client. Requests to the application server are built as XML fragments (action,
' authentication, keys, version, folders, events) held in string fields. initRequestXML clears
' them, the generate methods append to them, and buildRequest joins them in a fixed order before
' HTTPSend hands the result on. On the Google side, initGoogleCred sets credentials on the shared
' myService. getEvents and getCheckForDeletes read a calendar into eventsXML and allDSEventsXML,
' and addEvents, updateEvents and deleteEvents apply the changes listed in a reply document. The
' DataRow overloads push one calendar row straight to Google and record the outcome through stored
' procedures.
Imports System.Xml
Imports System.Web
Imports System.Data
Imports System.Net
Imports System.IO
Imports GALTEVIO.Framework.Web

Imports DDay.iCal.Serialization.iCalendar
Imports DDay.iCal
Imports Newtonsoft.Json

Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Google.GData.AccessControl
Imports Google.GData.Calendar
Imports Google.GData.Client.Batch
Imports System.Text

Namespace Sync


    ''' <summary>	
    ''' This class handles the version 1 Google calendar sync.
    ''' </summary>	
    ''' <remarks></remarks>	
    Partial Public Class GoogleSyncV1
        Inherits GoogleSyncBase

        Private responseItemsXML As XmlDocument

        Private user As XmlElement
        Private folder As XmlElement
        Private settingsXML As New XmlDocument()
        ''' <summary>
        ''' responseXML starts as Nothing and is only created by initRequestXML, so ping and
        ''' requestUsers can load a reply into it only after that call has run.
        ''' </summary>
        Private responseXML As XmlDocument
        ''' <summary>
        ''' requestXML holds the complete request produced by buildRequest. The fragment fields
        ''' below it are each grown with += by their generate method, by getEvents or by
        ''' getCheckForDeletes, and they return to empty only through initRequestXML.
        ''' </summary>
        Private requestXML As String
        Private foldersXML As String
        Private actionXML As String
        Private authXML As String
        Private keysXML As String
        Private versionXML As String
        Private folderXML As String
        Private eventsXML As String
        Private allDSEventsXML As String
        Private exceptionsXML As String
        ''' <summary>
        ''' Set to False by initGoogleCred when the credential check fails or throws.
        ''' </summary>
        Private mbSuccessfulLogin As Boolean
        Private msLoggingKey As String = ""
        Private mlUserKey As Long
        Private mlCompanyKey As Long
        Private mlTimeZoneIndex As Long
        Private mlCMFolderKey As Long
        Private mbDebug As Boolean = False
        ''' <summary>
        ''' Host and path without a scheme, which HTTPSend receives as its endpoint. The constructor
        ''' overwrites this initial value with the address it is given.
        ''' </summary>
        Private msWebURL As String = "localhost/dorlemex105"
        Private msWebFullURL As String = "localhost/dorlemex105"
        ''' <summary>
        ''' msWebSSL and msWebPort go to HTTPSend as strings. There an empty SSL value becomes
        ''' False, and an empty port becomes 80.
        ''' </summary>
        Private msWebSSL As String = ""
        Private msWebPort As String = "80"
        Private msSystemEmail As String = ""
        Private mbExSSL As Boolean = False
        Private msGoogleUserID As String = ""
        Private msGooglePassword As String = ""
        Private msDORLEMEXUserID As String = ""

        ''' <summary>
        ''' Shared GData service used for every feed read and write except in getGoogleFolders and
        ''' the shared helpers. Most methods set credentials on it only when Credentials is Nothing,
        ''' so initGoogleCred clears them first to switch to another account.
        ''' </summary>
        Private myService As New CalendarService("DORLEMEXGoogleSync")
        ''' <summary>
        ''' getCheckForDeletes compares its mode string with MODE_EVENT. Only a mode that converts
        ''' to 2 fills the list of expanded single events.
        ''' </summary>
        Private Const MODE_CONTACT As Integer = 1
        Private Const MODE_EVENT As Integer = 2
        ''' <summary>
        ''' Passed through u.Encrypt by generateAuth to form the authentication element of each
        ''' request.
        ''' </summary>
        Private Const AUTH_KEY As String = "YOUR_AUTH_KEY"

        Private [this] As Object

        Private txtWatch As System.Windows.Forms.TextBox
        Private miLoggingLevel As Integer = 1
        Private mbInstallSiteDebug As Boolean
        ''' <summary>
        ''' Keyed by series UID. exDates collects the start times of cancelled instances, separated
        ''' by pipes, and exUpdated holds the newest cancellation time. getEvents fills both before
        ''' appendEvent reads them for the same feed.
        ''' </summary>
        Private exceptionList As GoogleSyncBase.EventExceptions = New GoogleSyncBase.EventExceptions
        Private mbGooglePerformanceLog As Boolean = False
        Private mlLoginAttempts As Integer
        Private mlApplicationFolderKey As Long = 0

        Private u As New Utilities
        ''' <summary>
        ''' Set by getEvents from whether the folder has a lastSync value. getCheckForDeletes reads
        ''' it to choose between its wide and narrow query windows.
        ''' </summary>
        Private mbFirstSync As Boolean

        Public Sub New(ByVal webPublicSiteAddress As String, Optional ByVal applicationFolderKey As Long = 0, Optional loggingKey As String = "", Optional ByVal loggingLevel As Integer = 1, Optional ByVal timezoneIndx As Integer = 35)
            ' PUBLIC WEB SITE
            msWebFullURL = webPublicSiteAddress
            msWebURL = webPublicSiteAddress.Replace("http://", "").Replace("https://", "")
            ' End Public Site
            msLoggingKey = loggingKey
            miLoggingLevel = loggingLevel
            mlApplicationFolderKey = applicationFolderKey
            mlTimeZoneIndex = timezoneIndx
        End Sub

#Region " PUBLIC SYNC METHODS "

        ''' <summary>	
        ''' This method is use to get events xml
        ''' </summary>	
        ''' <returns>eventsXML</returns>	
        ''' <remarks></remarks>	
        Public Overrides Function getEventsXML() As String
            ' Returns the event elements that appendEvent produced during getEvents since the last
            ' initRequestXML. It is empty until getEvents has run.
            Return eventsXML
        End Function

        Public Overrides Function getAllDSEventsXML() As String
            ' Returns the checkForDelete elements built by getCheckForDeletes: one per live entry
            ' in the folder.
            Return allDSEventsXML
        End Function

        Public Overrides Function getExceptionXML() As String
            Return exceptionsXML
        End Function

        ''' <summary>	
        ''' This method is used when sync request it is manual base.
        ''' </summary>	
        ''' <param name="mode">mode</param>	
        ''' <remarks></remarks>	
        Private Sub initMode(ByVal mode As String)
            ' The match ignores case. Any value other than manual leaves the inherited manualMode
            ' as it was instead of clearing it.
            Select Case mode.ToLower
                Case "manual"
                    manualMode = True
            End Select
        End Sub

        ''' <summary>	
        ''' This sub manages the conflict encountered in google if duplicate event has been added.
        ''' </summary>	
        ''' <param name="element">element describes the detail on the event</param>	
        ''' <remarks></remarks>	
        Private Sub conflictHandler(ByVal [element] As XmlElement)
            Dim bGoogleEntryExists As Boolean = False
        End Sub

#End Region

#Region " UTILITY - FORMAT FUNCTIONS "


        ''' <summary>
        ''' Writes the year, a zero-padded month and day, then optionally T, the hour, the minute
        ''' and a fixed 00Z. dateSep goes between date parts and timeSep after the hour and after
        ''' the minute. For year 2012, month 3, day 7 at 9:05 with "-" and ":" the result is
        ''' 2012-03-07T09:05:00Z. With no separators it is 20120307T090500Z, and with IncludeTime
        ''' False it is 20120307. The time is written as given, with no zone conversion before the
        ''' Z.
        ''' </summary>
        Function FormatICSDate(ByVal Value As Date, Optional ByVal IncludeTime As Boolean = True, Optional ByVal dateSep As String = "", Optional ByVal timeSep As String = "") As String
            Dim lsRetDate As String
            lsRetDate = ""
            ' The string literal is converted to a Date for the comparison. A value at midnight on
            ' the 1/1/1900 sentinel therefore returns an empty string instead of a formatted date.
            If Value = "1/1/1900" Then Return lsRetDate

            lsRetDate = Value.Year & dateSep
            ' Months, days, hours and minutes below 10 are padded by hand, so each field is always
            ' two characters wide and the output keeps a fixed length.
            If Value.Month < 10 Then lsRetDate = lsRetDate & "0" & Value.Month & dateSep Else lsRetDate = lsRetDate & Value.Month & dateSep
            If Value.Day < 10 Then lsRetDate = lsRetDate & "0" & Value.Day Else lsRetDate = lsRetDate & Value.Day
            If IncludeTime Then
                lsRetDate = lsRetDate & "T"
                If Value.Hour < 10 Then lsRetDate = lsRetDate & "0" & Value.Hour & timeSep Else lsRetDate = lsRetDate & Value.Hour & timeSep
                If Value.Minute < 10 Then lsRetDate = lsRetDate & "0" & Value.Minute & timeSep Else lsRetDate = lsRetDate & Value.Minute & timeSep
                lsRetDate = lsRetDate & "00Z"
            End If
            FormatICSDate = lsRetDate

        End Function


#End Region

#Region " PUBLIC COMMUNICATIONS "


        ''' <summary>	
        ''' This function is used to ping the sync server.
        ''' </summary>	
        ''' <returns><b>True</b> if success, <b>False</b> if has an error.</returns>	
        ''' <remarks></remarks>	
        Public Function ping() As Boolean
            ' Runs the standard request sequence with the ping action and no keys, folders or
            ' events. It returns True only when a reply arrives, parses as XML and has no
            ' response/errors/error node. An empty reply, an error node or any exception gives
            ' False.
            Dim response As String = ""
            Dim responseItems As New ArrayList
            Dim responseMessage As New Hashtable
            Try

                ' step one: validate users objects
                validateConnection()

                ' step two:  intitiate request string and verify users collection
                initRequestXML()

                ' step three:  ping service
                generateAction("ping")
                ' The generate calls append to fragments that initRequestXML has just emptied.
                ' Calling them again without that reset would repeat their elements inside the
                ' request.
                generateAuth()
                generateVersion()
                logMessage("    STARTING - HTTPSend in ping", 2, "")
                ' buildRequest reads every fragment once into requestXML, so it must come after
                ' all the generate calls it should include.
                buildRequest()

                ' step four:  parse response output
                response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)
                logMessage("    COMPLETED - HTTPSend in ping - response: " & response, 2, "")
                logMessage("    Loading response XML", 2, "")

                ' Check if response is empty
                If response = "" Then
                    logMessage("ERROR: ping -  the response variable is empty. Cannot proceed. Verify connectivity to server.", 0, "")
                    Return False
                End If

                ' LoadXml throws XmlException on a malformed reply. The first Catch logs it,
                ' passes the message to addError and returns False.
                responseXML.LoadXml(response)
                logMessage("    Response XML Loaded", 2, "")

                ' Only the first error node is logged, but its presence alone decides failure,
                ' whatever the rest of the reply holds.
                If Not responseXML.SelectSingleNode("response/errors/error") Is Nothing Then
                    logMessage("    WARNING: " & responseXML.SelectSingleNode("response/errors/error").InnerText, 1, "")
                    Return False
                Else
                    Return True
                End If
            Catch xmlEx As XmlException
                logMessage("ERROR XMLException - Method:ping Message: " & xmlEx.Message, 0, "")
                addError(xmlEx.Message)
                Return False
            Catch ex As Exception
                logMessage("ERROR Exception - Method:ping Message: " & ex.Message, 0, "")
                addError(ex.Message)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Follows the same sequence as ping. The action is getSingleUser when a single application
        ''' folder key was given, and getUsers otherwise. On success it stores the systemEmail
        ''' attribute and the companyKey attribute, passed through u.Decrypt, from the
        ''' response/folders node. A missing folders node makes the attribute reads fail, and the
        ''' general Catch returns False.
        ''' </summary>
        Private Function requestUsers() As Boolean
            Dim response As String = ""
            Dim responseItems As New ArrayList
            Dim responseMessage As New Hashtable
            Try
                ' step one: validate users objects
                validateConnection()

                ' step two:  intitiate request string and verify users collection
                initRequestXML()

                ' step three:  ping service
                If mlApplicationFolderKey > 0 Then
                    generateAction("getSingleUser")
                Else
                    generateAction("getUsers")
                End If

                generateAuth()
                generateVersion()
                logMessage("    STARTING - HTTPSend in requestUsers", 2, "")
                buildRequest()

                ' step four:  parse response output
                response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)
                ' The log entry gets a key from the user key and the current ticks, so every reply
                ' is logged under its own name.
                logMessage("    COMPLETED - HTTPSend in requestUsers - response: " & response, 2, "requestUsersXML_" & mlUserKey & "_" & Now.Ticks.ToString)
                logMessage("    Loading response XML", 2, "")

                ' Check if response is empty
                If response = "" Then
                    logMessage("ERROR: requestUsers -  the response variable is empty. Cannot proceed. Verify connectivity to server.", 0, "")
                    Return False
                End If

                responseXML.LoadXml(response)
                logMessage("    Response XML Loaded", 2, "")

                If Not responseXML.SelectSingleNode("response/errors/error") Is Nothing Then
                    logMessage("    WARNING: " & responseXML.SelectSingleNode("response/errors/error").InnerText, 1, "")
                    Return False
                Else
                    ' These two fields are shared with generateKeys, which sends mlCompanyKey in
                    ' every later request that includes keys.
                    msSystemEmail = u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "systemEmail")
                    mlCompanyKey = u.Decrypt(u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "companyKey"), True, False)
                    Return True
                End If
            Catch xmlEx As XmlException
                logMessage("ERROR XMLException - Method:requestUsers Message: " & xmlEx.Message, 0, "")
                addError(xmlEx.Message)
                Return False
            Catch ex As Exception
                logMessage("ERROR Exception - Method:requestUsers Message: " & ex.Message, 0, "")
                addError(ex.Message)
                Return False
            End Try

        End Function

#End Region

#Region " XML OBJECTS "

        ''' <summary>
        ''' Clears every fragment that the generate methods and the folder and event readers append
        ''' to. It also creates the two XML documents if they are missing. It must run before each
        ''' new request, or elements from the previous request carry over, and responseXML would
        ''' still be Nothing on first use.
        ''' </summary>
        Private Sub initRequestXML()

            logMessage("    STARTED - initRequestXML", 2, "")

            foldersXML = ""
            eventsXML = ""
            requestXML = ""
            actionXML = ""
            authXML = ""
            keysXML = ""
            versionXML = ""
            folderXML = ""
            allDSEventsXML = ""

            If settingsXML Is Nothing Then
                settingsXML = New XmlDocument()
            End If
            If responseXML Is Nothing Then
                responseXML = New XmlDocument()
            End If
            logMessage("    COMPLETED - initRequestXML", 2, "")
        End Sub

        ''' <summary>
        ''' value is inserted without escaping, so it must be plain text such as ping or getUsers.
        ''' </summary>
        Private Sub generateAction(ByVal value As String)
            logMessage("    STARTING - generateAction - action: " & value, 2, "")
            actionXML += "<action>" & value & "</action>"
            logMessage("    COMPLETED - generateAction - action: " & value, 2, "")
        End Sub

        Private Sub generateAuth()
            logMessage("    STARTING - generateAuth ", 2, "")
            ' Each call appends another authentication element, so calling it twice between resets
            ' sends two of them.
            authXML += "<authentication>" & u.Encrypt(AUTH_KEY, True, False, False) & "</authentication>"
            logMessage("    COMPLETED - generateAuth ", 2, "")
        End Sub

        ''' <summary>
        ''' Always writes the user key, the company key and the user ID, even when they are zero or
        ''' empty. The email block adds the CM folder key, the full server address and the login
        ''' attempt count. It is written only when email is non-empty and mlUserKey is above zero.
        ''' </summary>
        Private Sub generateKeys(Optional ByVal email As String = "")
            logMessage("    STARTING - generateKeys ", 2, "")
            keysXML += "<userKey>" & mlUserKey & "</userKey>"
            keysXML += "<companyKey>" & mlCompanyKey & "</companyKey>"
            keysXML += "<dorlemexUserID>" & msDORLEMEXUserID & "</dorlemexUserID>"
            If email.Length > 0 And mlUserKey > 0 Then
                keysXML += "<email>" & email & "</email>"
                keysXML += "<applicationCMFolderKey>" & mlCMFolderKey & "</applicationCMFolderKey>"
                keysXML += "<server>" & msWebFullURL & "</server>"
                keysXML += "<loginAttempts>" & mlLoginAttempts & "</loginAttempts>"
            End If
            logMessage("    COMPLETED - generateKeys ", 2, "")
        End Sub


        Private Sub generateVersion()
            logMessage("    STARTING - generateVersion ", 2, "")
            versionXML += "<requiredVersion>" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString.Replace(".", "") & "</requiredVersion>"
            logMessage("    COMPLETED - generateVersion ", 2, "")
        End Sub

        Private Function generateConnection(ByVal msURL As String) As String
            ' Appends the fixed dataexchange segment, so an address of host/app gives
            ' host/app/dataexchange.
            Return msURL & "/dataexchange"
        End Function

        ''' <summary>	
        ''' Builds the final request XML string from all <br/>
        ''' of the other sub elements
        ''' </summary>	
        ''' <param name="value"></param>	
        ''' <remarks></remarks>	
        Private Sub buildRequest(Optional ByVal value As String = "")
            ' Elements are joined in this order: action, authentication, keys, version, the
            ' optional singleFolderKey, the optional folders wrapper, events, the data store event
            ' list, then value. The wrapper opens with <folders> before folderXML and closes with
            ' </folder></folders>. This matches the open folder element that appendExFolder leaves
            ' behind.
            logMessage("    STARTING - buildRequest ", 2, "")

            requestXML = "<request>"
            requestXML += actionXML
            requestXML += authXML
            requestXML += keysXML
            requestXML += versionXML

            ' Added whenever a single application folder key was given to the constructor, so both
            ' ping and the user requests carry it.
            If mlApplicationFolderKey > 0 Then requestXML += "<singleFolderKey>" & mlApplicationFolderKey & "</singleFolderKey>"

            ' Only appened folder file if it has data. Otherwise just end the folder element and return xml
            If folderXML.Length > 0 Then
                requestXML += "<folders>"
                requestXML += folderXML
            End If

            requestXML += eventsXML
            requestXML += allDSEventsXML

            ' Same test as the opening one, so the closing tags appear only when the opening tag
            ' was written.
            If folderXML.Length > 0 Then
                requestXML += "</folder>"
                requestXML += "</folders>"
            End If

            ' value lets a caller add raw XML just before the closing request tag. The default
            ' empty string adds nothing.
            requestXML += value
            requestXML += "</request>"

            logMessage("    COMPLETED - buildRequest ", 2, "")
        End Sub

#End Region

#Region " MESSAGE CONTROLS "

        ''' <summary>	
        ''' This function is use to validate the connection of the google sevice.
        ''' </summary>	
        ''' <remarks></remarks>	
        Private Function validateConnection() As Boolean
            ' Checks only that msWebURL is not blank after trimming. The inner exception is caught
            ' and replaced with a generic connection message. The specific reason therefore
            ' reaches only the log, and callers always see the same text.
            Try

                logMessage("    STARTING - validateConnection", 2, "")
                If Len(msWebURL.Trim) < 1 Then
                    logMessage("    ERROR: Web Url is required", 0, "")
                    Throw New Exception("COMMUNICATIONS: application url cannot be empty")
                End If
                logMessage("    COMPLETED - validateConnection", 2, "")
                Return True
            Catch ex As Exception
                logMessage("    ERROR: Exception - " & ex.Message, 0, "")
                Throw New Exception("COMMUNICATIONS: error validating connection object")
            End Try
        End Function


#End Region

#Region " UTILITY FUNCTIONS "

        ''' <summary>	
        ''' This function is used to generate child xml element
        ''' </summary>	
        ''' <param name="elementName">element name</param>	
        ''' <param name="value">value</param>	
        ''' <param name="useCData">cdata</param>	
        ''' <returns> result of element then return the value</returns>	
        ''' <remarks></remarks>	
        Private Function generateChildNode(ByVal elementName As String, Optional ByVal value As String = "", Optional ByVal useCData As Boolean = False) As String
            ' Produces one element as text. For example, subject with value A & B and useCData
            ' True gives <subject><![CDATA[A & B]]></subject>. Without CDATA the value is inserted
            ' raw, so callers pass only text without markup characters in that mode.
            Dim result As String
            result = "<" & elementName & ">"
            ' An empty value gives an empty element such as <location></location>, with no CDATA
            ' section even when useCData is True.
            If value <> "" Then
                If useCData Then
                    result += "<![CDATA["
                    result += value
                    result += "]]>"
                Else
                    result += value
                End If
            End If
            result += "</" & elementName & ">"
            Return result
        End Function

        Private Sub clearErrors()
        End Sub
        Private Sub addError(ByVal value As String)
        End Sub


        ''' <summary>	
        ''' This function is use to convert the folder type into another type of database.
        ''' </summary>	
        ''' <param name="folderType">local database type</param>	
        ''' <returns> google db type</returns>	
        ''' <remarks></remarks>	
        Private Function dbFolderType(ByVal folderType As String) As Long
            ' The match ignores case: tUser maps to 1 and tCalendar to 2. Any other type falls
            ' through without a Return, so the function gives the default Long value 0.
            Select Case folderType.ToLower
                Case "tuser" : Return 1
                Case "tcalendar" : Return 2
            End Select
        End Function

        ''' <summary>	
        ''' This function is use to set the value of date into a format.
        ''' </summary>	
        ''' <param name="inputdate">system date</param>	
        ''' <returns>inputdate or minimum date</returns>	
        ''' <remarks></remarks>	
        Private Function formatDate(ByVal inputdate As String) As Date
            ' An empty string gives DateTime.MinValue. Any other text is converted with CType
            ' under the current culture and throws InvalidCastException if it cannot be read as a
            ' date.
            formatDate = System.DateTime.MinValue
            If inputdate = "" Then formatDate = System.DateTime.MinValue Else formatDate = CType(inputdate, Date)
        End Function
        Private Function overrideExistingStr(ByVal newValue As String, ByVal currentValue As String) As String
            ' VB treats Nothing as equal to an empty string, so both tests return currentValue.
            ' Only a non-empty newValue replaces it.
            If newValue = "" Or newValue Is Nothing Then
                Return currentValue
            Else
                Return newValue
            End If
        End Function

#End Region

#Region " GOOGLE FUNCTIONS "

        ''' <summary>	
        ''' This function is use to get all google folder in the system.
        ''' </summary>	
        ''' <remarks></remarks>	
        Public Overrides Sub getGoogleFolders()

            ' Uses its own CalendarService instead of myService. It checks the stored Google
            ' credentials with a ClientLogin post, then appends one folder element per calendar
            ' the account owns to folderXML. All errors, including a failed login, are only
            ' logged. A caller sees no exception, and folderXML keeps whatever was appended before
            ' the failure.
            Dim hCalFeed As CalendarFeed
            Dim oQuery As CalendarQuery
            Dim gService As New Google.GData.Calendar.CalendarService("Evrebex-syncApp-1")
            Dim oResponse As String
            Dim sPostData As String

            Try
                gService.setUserCredentials(msGoogleUserID, msGooglePassword)

                ' Email and password are URL-encoded, so characters such as & or + in them do not
                ' split the form body into extra fields.
                sPostData = "accountType=HOSTED_OR_GOOGLE&" & _
                "Email=" & HttpUtility.UrlEncode(msGoogleUserID) & "&" & _
                "Passwd=" & HttpUtility.UrlEncode(msGooglePassword) & "&" & _
                "source=Evrebex-syncApp-1&service=cl"

                ' An empty reply from this post is treated as a failed login, and the code goes
                ' straight to the catch before any feed is queried.
                oResponse = u.MS_HTTPPost("www.google.com", sPostData, "/accounts/ClientLogin", 443, True)

                ' Check for a valid user
                If oResponse = "" Then
                    Throw New Exception("Evrebex can't log into Google with the current credentials. Please verify your credentials")
                End If

                oQuery = New CalendarQuery()
                ' The owncalendars feed lists only calendars the account owns, not ones it merely
                ' subscribes to.
                oQuery.Uri = New System.Uri("https://www.google.com/calendar/feeds/default/owncalendars/full")
                hCalFeed = gService.Query(oQuery)

                logMessage("    STARTING - getGoogleFolders", 2, "")
                ' folderXML is appended to, not replaced, so initRequestXML must run first to
                ' avoid repeating folders from an earlier call.
                For Each entry As CalendarEntry In hCalFeed.Entries
                    folderXML += appendFolder(entry, mlUserKey)
                Next

                logMessage("    COMPLETED - getGoogleFolders", 2, "")

            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION (getGoogleFolders): " & ex.Message, 0, "")
            End Try

        End Sub
        ''' <summary>	
        ''' This function is use to append google foler which get from the address of google url.
        ''' </summary>	
        ''' <param name="folder">current folder of google</param>	
        ''' <param name="userKey">current userKey</param>	
        ''' <returns>
        ''' Return folder xml
        ''' </returns>	
        ''' <remarks></remarks>	
        Private Function appendFolder(ByVal folder As CalendarEntry, ByVal userKey As Integer) As String

            Dim sFolder As String

            Try
                ' Produces a closed folder element with the calendar title, its content URI as
                ' permanentURL and the fixed type tCalendar. Any exception returns an empty
                ' string, so the loop in getGoogleFolders goes on with the next calendar.
                logMessage("      STARTING - appendFolder", 2, "")

                sFolder = "<folder>"
                sFolder += generateChildNode("name", folder.Title.Text, False)
                sFolder += generateChildNode("permanentURL", folder.Content.AbsoluteUri.ToString, False)
                sFolder += generateChildNode("type", "tCalendar", False)
                sFolder += "</folder>"

                logMessage("        folderXML: " & sFolder, 2, mlUserKey & "_appendFolderXML_" & Now.Ticks)
                logMessage("      COMPLETED - appendFolder", 2, "")
                Return sFolder

            Catch ex As System.Exception
                logMessage("********** ERROR EXCEPTION (appendFolder): " & ex.Message, 0, "")
            End Try
            Return ""

        End Function

        Private Sub appendExFolder(ByRef folder As XmlNode)

            Try
                ' Replaces folderXML instead of appending to it, and leaves the folder element
                ' open after details; buildRequest adds the closing tag. The user key, user ID and
                ' password come from the folders node in responseXML whose applicationUserKey
                ' equals mlUserKey. A reply for that user must therefore already be loaded there.
                logMessage("      STARTED - appendExFolder", 2, "")
                folderXML = "<folder>"
                folderXML += "<details>"
                ' With no folders node for mlUserKey, SelectSingleNode returns Nothing and reading
                ' InnerText throws. The catch logs this and leaves folderXML partly built.
                folderXML += generateChildNode("applicationUserKey", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/@applicationUserKey").InnerText, True)
                folderXML += generateChildNode("userId", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/folder/@userID").InnerText, True)
                folderXML += generateChildNode("password", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/folder/@password").InnerText, True)
                ' The numeric result of dbFolderType is converted to text when passed as the
                ' element value, so tCalendar is sent as 2.
                folderXML += generateChildNode("folderType", dbFolderType(folder.SelectSingleNode("folderType").InnerText), True)

                folderXML += generateChildNode("applicationCMFolderKey", folder.SelectSingleNode("applicationCMFolderKey").InnerText, True)
                folderXML += generateChildNode("folderName", folder.SelectSingleNode("folderName").InnerText, True)
                folderXML += generateChildNode("folderID", folder.SelectSingleNode("folderID").InnerText, True)
                folderXML += generateChildNode("syncDirection", folder.SelectSingleNode("syncDirection").InnerText, True)
                folderXML += generateChildNode("syncFolderKey", folder.SelectSingleNode("syncFolderKey").InnerText, True)
                folderXML += generateChildNode("lastSync", folder.SelectSingleNode("lastSync").InnerText, True)
                folderXML += "</details>"

                If Not mbDebug Then logMessage("        folderXML: " & folderXML, 2, mlUserKey & "_appendEXFolderXML_" & Now.Ticks)
                logMessage("      COMPLETED - appendExFolder", 2, "")
            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION (appendExFolder): " & ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>	
        ''' This function is use to initialized the google credentials.
        ''' </summary>	
        ''' <param name="responseElement">response of user </param>	
        ''' <remarks></remarks>	
        Public Overrides Sub initGoogleCred(ByVal responseElement As XmlNode)

            ' Reads the userID attribute and the password attribute, passed through u.Decrypt, and
            ' makes them the credentials of myService. Clearing Credentials first matters because
            ' later methods only set credentials when they are Nothing. A ClientLogin post then
            ' checks the pair. An empty reply or any exception is logged and sets
            ' mbSuccessfulLogin to False. Credentials already set on myService stay there.
            Try

                Dim sResponse As String = ""
                Dim sGoogleBaseUrl As String = "http://"

                msGoogleUserID = responseElement.SelectSingleNode("@userID").InnerText
                msGooglePassword = u.Decrypt(responseElement.SelectSingleNode("@password").InnerText, True, False)

                myService.Credentials = Nothing
                myService.setUserCredentials(msGoogleUserID, msGooglePassword)

                ' Add a check for the login. If it is successful then we can allow the user to not have to login to
                ' google on a regular basis.
                Dim sPostData As String = "accountType=HOSTED_OR_GOOGLE&" & _
                "Email=" + HttpUtility.UrlEncode(msGoogleUserID) + "&" & _
                "Passwd=" + HttpUtility.UrlEncode(msGooglePassword) + "&" & _
                "source=Evrebex-syncApp-1&service=cl"

                Dim sResp As String = u.MS_HTTPPost("www.google.com", sPostData, "/accounts/ClientLogin", 443, True)

                ' Check for a valid user
                If sResp = "" Then
                    Throw New Exception("Evrebex can't log into Google with the current credentials. Please verify your credentials")
                End If

            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: InitExCred " & ex.Message, 0, "")
                mbSuccessfulLogin = False
            End Try

        End Sub
        ''' <summary>	
        ''' This function is use to get the events and assign into the query.
        ''' </summary>	
        ''' <param name="folder">folder</param>	
        ''' <param name="pageToken">page token</param>	
        ''' <remarks></remarks>	
        Public Overrides Sub getEvents(ByVal folder As XmlNode, Optional ByVal pageToken As String = "")

            ' Reads the folder's calendar for entries updated since lastSync, newest first, and
            ' makes two passes over the feed. The first records cancelled instances of recurring
            ' series in exceptionList. The second turns every entry that is not cancelled into an
            ' event element appended to eventsXML. The first pass must finish first, so
            ' appendEvent can attach deletedExceptions and a later lastModified to each series.
            ' Any failure is logged and rethrown with its message prefixed.
            Dim feedGoogle As EventFeed

            Dim sQuery As String
            Dim query As EventQuery
            Dim lastSync As Date
            Dim hasEvents As Boolean = False

            ' Force update events
            Try
                logMessage("    STARTING - getEvents", 2, "")

                ' An empty lastSync marks a first sync. The window then starts 24 months back, and
                ' mbFirstSync also widens the window that getCheckForDeletes uses later.
                If folder.SelectSingleNode("lastSync").InnerText = "" Then
                    mbFirstSync = True
                    lastSync = Now.AddMonths(-24)
                Else
                    mbFirstSync = False
                    ' The lastSync text is converted to a Date implicitly under the current
                    ' culture, so an unreadable value throws and is rethrown by the catch.
                    lastSync = folder.SelectSingleNode("lastSync").InnerText
                End If

                ' We add a five minutes to the last sync date/time so we have a small overlap to catch as many events as 
                ' possible. 
                sQuery = folder.SelectSingleNode("folderID").InnerText & "?updated-min=" & FormatICSDate(lastSync.AddMinutes(-5), True, "-", ":")
                ' For a lastSync of 9:05 on 2012-03-07 the query ends with
                ' updated-min=2012-03-07T09:00:00Z. FormatICSDate writes the Z without converting
                ' the local time.
                query = New EventQuery(sQuery)

                ' One query returns at most 5000 entries.
                query.NumberToRetrieve = 5000

                ' Credentials are set here only if none are present, so an earlier initGoogleCred
                ' decides which account is read.
                If myService.Credentials Is Nothing Then
                    myService.setUserCredentials(msGoogleUserID, msGooglePassword)
                End If

                query.SortOrder = CalendarSortOrder.descending

                feedGoogle = myService.Query(query)

                logMessage("          - Bulding Exception Hash", 2, "")
                logMessage("          - Exception Hash Count = " & feedGoogle.Entries.Count, 1, "")
                For r As Integer = 0 To feedGoogle.Entries.Count - 1
                    Dim gEvent As EventEntry = feedGoogle.Entries(r)

                    ' Only cancelled entries that carry an OriginalEvent are recorded, meaning
                    ' cancelled single instances of a series. A cancelled entry without one is
                    ' skipped here and in the second pass.
                    If gEvent.Status.Value.Contains("canceled") Then
                        If Not gEvent.OriginalEvent Is Nothing Then
                            ' When this UID's entry is non-empty, a pipe is added before the next
                            ' time. Three cancelled instances therefore give time1|time2|time3 in
                            ' one string.
                            If exceptionList.exDates(gEvent.Uid.Value) <> "" Then exceptionList.exDates(gEvent.Uid.Value) &= "|"
                            If exceptionList.exDates.ContainsKey(gEvent.Uid.Value) Then

                                ' Both branches of the ContainsKey test append in the same way. An
                                ' all-day instance shifts its start by the negated daylight or
                                ' standard offset hours, chosen by whether the start falls in
                                ' daylight time, and stores it with ToString. For an offset of -5
                                ' hours, a midnight all-day start is stored as 05:00. A timed
                                ' instance stores its start converted to UTC.
                                If gEvent.Times(0).AllDay Then
                                    If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(gEvent.Times(0).StartTime) Then
                                        exceptionList.exDates(gEvent.Uid.Value) &= gEvent.Times(0).StartTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).ToString
                                    Else
                                        exceptionList.exDates(gEvent.Uid.Value) &= gEvent.Times(0).StartTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).ToString
                                    End If

                                Else
                                    exceptionList.exDates(gEvent.Uid.Value) &= gEvent.Times(0).StartTime.ToUniversalTime

                                End If

                            Else
                                If gEvent.Times(0).AllDay Then
                                    If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(gEvent.Times(0).StartTime) Then
                                        exceptionList.exDates(gEvent.Uid.Value) &= gEvent.Times(0).StartTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).ToString
                                    Else
                                        exceptionList.exDates(gEvent.Uid.Value) &= gEvent.Times(0).StartTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).ToString
                                    End If
                                Else
                                    exceptionList.exDates(gEvent.Uid.Value) &= gEvent.Times(0).StartTime.ToUniversalTime
                                End If

                            End If

                            ' exceptionList.exUpdated holds the newest update time of the cancelled
                            ' instances of each series, keyed by series UID.
                            If CDate(gEvent.Updated.ToUniversalTime) > CDate(exceptionList.exUpdated(gEvent.Uid.Value)) Then exceptionList.exUpdated(gEvent.Uid.Value) = CDate(gEvent.Updated.ToUniversalTime)
                        End If

                    End If
                Next

                ' Second pass over the same feed. By now exceptionList holds every cancelled
                ' instance the feed contains.
                logMessage("          - GetEvents ... Number of Records: " & feedGoogle.Entries.Count, 1, "")
                For j As Integer = 0 To feedGoogle.Entries.Count - 1
                    Dim googleEvent As EventEntry = feedGoogle.Entries(j)

                    ' Cancelled entries are not sent as events. They reach the application only
                    ' through the deletedExceptions value of their series.
                    If Not googleEvent.Status.Value.Contains("canceled") Then
                        logMessage(feedGoogle.Entries(j).SelfUri.ToString, 2, "")
                        ' appendEvent returns an empty string on failure, so one bad entry is
                        ' dropped from eventsXML without stopping the loop.
                        eventsXML += appendEvent(feedGoogle.Entries(j), folder)
                        hasEvents = True
                    End If
                Next

            Catch ex As Exception
                logMessage("      ERROR - in getEvents ... " & ex.Message, 0, "")
                ' Rethrown so the caller can skip this folder. eventsXML keeps whatever was
                ' appended before the failure.
                Throw New Exception(" ERROR - in getEvents ...  " & ex.Message)
            End Try

        End Sub

        ''' <summary>	
        ''' This function is use to append event and assign each user for the particular event
        ''' </summary>	
        ''' <param name="gEvent">event</param>	
        ''' <param name="folder">folder</param>	
        ''' <returns>
        ''' eXML, otherwise we will return the folder xml.
        ''' </returns>	
        ''' <remarks></remarks>	
        Private Function appendEvent(ByVal gEvent As EventEntry, ByVal folder As XmlNode) As String

            ' Builds one event element from a feed entry, with each value as a child element,
            ' mostly in CDATA. Timed single events carry UTC start and end. All-day events and
            ' recurring series are shifted by the negated offset of mlTimeZoneIndex instead. An
            ' entry with no Times is treated as a series, and its start, end and RRULE are read
            ' from its iCalendar recurrence text. Any exception is logged and an empty string is
            ' returned.
            Try
                logMessage("      STARTING - appendEvent", 2, "")

                Dim eXML As String
                Dim hasEventInfo As Boolean = False
                Dim allDayEvent As Boolean = False

                eXML = "<event>"

                If gEvent.Times.Count > 0 Then
                    eXML += generateChildNode("allDayEvent", CStr(gEvent.Times(0).AllDay), True)

                    ' For an offset of -5 hours, an all-day entry from midnight on the 7th to
                    ' midnight on the 8th is written as 05:00 on the 7th to 04:59 on the 8th.
                    ' Removing one minute from the exclusive end puts the end at 23:59 of the last
                    ' day before the shift.
                    If gEvent.Times(0).AllDay Then
                        allDayEvent = True

                        If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(gEvent.Times(0).StartTime) Then
                            eXML += generateChildNode("startDate", gEvent.Times(0).StartTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                            eXML += generateChildNode("endDate", gEvent.Times(0).EndTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).AddMinutes(-1), True)
                        Else
                            eXML += generateChildNode("startDate", gEvent.Times(0).StartTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                            eXML += generateChildNode("endDate", gEvent.Times(0).EndTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).AddMinutes(-1), True)
                        End If

                    Else
                        ' Timed single events are written in UTC, without the time zone index
                        ' being used.
                        eXML += generateChildNode("startDate", gEvent.Times(0).StartTime.ToUniversalTime, True)
                        eXML += generateChildNode("endDate", gEvent.Times(0).EndTime.ToUniversalTime, True)
                    End If
                Else
                    ' Handle the recurring deletes.
                    If gEvent.Recurrence.Value.Length > 0 Then
                        Dim strReader As System.IO.StringReader
                        Dim iCalFromFeed As DDay.iCal.iCalendar

                        ' DDAY will error in the string creation if google adds additional attributes
                        ' that they could tie into the event at some point. Trying to future proof
                        ' this part of the process.
                        strReader = New System.IO.StringReader("BEGIN:VCALENDAR" & vbNewLine & "BEGIN:VEVENT" & vbNewLine & gEvent.Recurrence.Value.ToString & vbNewLine & "END:VEVENT" & vbNewLine & "END:VCALENDAR")
                        ' First attempt: the recurrence text is wrapped as a single VEVENT inside
                        ' a VCALENDAR and parsed as it is.
                        Try
                            iCalFromFeed = DDay.iCal.iCalendar.LoadFromStream(strReader)
                        Catch exr As Exception
                            ' We had an error reading in the string, so try to fix it
                            Dim recurStr1 As String = gEvent.Recurrence.Value.ToString.Substring(0, gEvent.Recurrence.Value.ToString.IndexOf("BEGIN:VTIMEZONE"))
                            ' The fallback cuts the text at BEGIN:VTIMEZONE and drops any
                            ' semicolon that ends a line in the part before it. Text without a
                            ' VTIMEZONE block gives -1 from IndexOf, Substring throws, and
                            ' appendEvent returns an empty string.
                            recurStr1 = recurStr1.Replace(";" & vbNewLine, vbNewLine)
                            ' recurStr2 is everything from BEGIN:VTIMEZONE to the end of the
                            ' recurrence text.
                            Dim recurStr2 As String = gEvent.Recurrence.Value.ToString.Substring(gEvent.Recurrence.Value.ToString.IndexOf("BEGIN:VTIMEZONE"), gEvent.Recurrence.Value.Length - gEvent.Recurrence.Value.ToString.IndexOf("BEGIN:VTIMEZONE"))


                            ' The time zone block is placed after END:VEVENT, as a sibling of the
                            ' event inside the calendar, instead of inside the event.
                            strReader = New System.IO.StringReader("BEGIN:VCALENDAR" & vbNewLine & "BEGIN:VEVENT" & vbNewLine & recurStr1 & vbNewLine & "END:VEVENT" & vbNewLine & recurStr2 & vbNewLine & "END:VCALENDAR")
                            iCalFromFeed = DDay.iCal.iCalendar.LoadFromStream(strReader)
                        End Try


                        ' Only the first event of the parsed calendar is used for the all-day flag
                        ' and the dates.
                        eXML += generateChildNode("allDayEvent", iCalFromFeed.Events(0).IsAllDay, True)
                        eXML += generateChildNode("isRecurring", "True", True)

                        ' Daylight or standard offset is chosen from DTSTART alone and applied to
                        ' both start and end. Unlike timed single events, timed series are shifted
                        ' by the offset rather than converted to UTC. All-day series also lose one
                        ' minute from the end.
                        If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(iCalFromFeed.Events(0).DTStart.Value) Then

                            If iCalFromFeed.Events(0).IsAllDay Then
                                eXML += generateChildNode("startDate", iCalFromFeed.Events(0).DTStart.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                                eXML += generateChildNode("endDate", iCalFromFeed.Events(0).DTEnd.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1).AddMinutes(-1), True)
                            Else
                                eXML += generateChildNode("startDate", iCalFromFeed.Events(0).DTStart.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                                eXML += generateChildNode("endDate", iCalFromFeed.Events(0).DTEnd.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1), True)
                            End If

                        Else
                            If iCalFromFeed.Events(0).IsAllDay Then
                                eXML += generateChildNode("startDate", iCalFromFeed.Events(0).DTStart.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                                eXML += generateChildNode("endDate", iCalFromFeed.Events(0).DTEnd.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1).AddMinutes(-1), True)
                            Else
                                eXML += generateChildNode("startDate", iCalFromFeed.Events(0).DTStart.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                                eXML += generateChildNode("endDate", iCalFromFeed.Events(0).DTEnd.Value.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1), True)
                            End If

                        End If

                        eXML += "<recurrenceRules>"
                        Dim recurrence As String
                        ' Takes everything after the first RRULE:. A text such as
                        ' ...RRULE:FREQ=DAILY;UNTIL=20120309 gives FREQ=DAILY;UNTIL=20120309.
                        recurrence = gEvent.Recurrence.Value.Substring(gEvent.Recurrence.Value.IndexOf("RRULE:") + 6, gEvent.Recurrence.Value.Length - (gEvent.Recurrence.Value.IndexOf("RRULE:") + 6))
                        If recurrence.Contains("BEGIN:VTIMEZONE") Then
                            ' The -1 also drops the single character just before BEGIN:VTIMEZONE,
                            ' usually the line break that ended the rule.
                            recurrence = recurrence.Substring(0, recurrence.IndexOf("BEGIN:VTIMEZONE") - 1)
                        End If
                        eXML += generateChildNode("recurrenceRule", recurrence, True)
                        eXML += "</recurrenceRules>"
                    End If

                End If

                eXML += generateChildNode("body", gEvent.Content.Content, True)
                ' Creation time is sent in UTC, like lastModified below.
                eXML += generateChildNode("dateCreated", gEvent.Published.ToUniversalTime, True)
                ' Reports the newer of two times: the entry's own update time, or the newest
                ' cancelled-instance time gathered in getEvents for its own UID. A series whose only
                ' change was a cancelled instance still gets a later lastModified.
                If CDate(exceptionList.exUpdated(gEvent.Uid.Value)) > CDate(gEvent.Updated.ToUniversalTime) Then
                    eXML += generateChildNode("lastModified", CDate(exceptionList.exUpdated(gEvent.Uid.Value)), True)
                Else
                    eXML += generateChildNode("lastModified", gEvent.Updated.ToUniversalTime, True)
                End If
                eXML += generateChildNode("location", gEvent.Locations(0).ValueString, True)
                eXML += generateChildNode("subject", gEvent.Title.Text, True)
                ' The Google UID is what exceptionList is keyed by and what addEvents writes back
                ' as googleUID.
                eXML += generateChildNode("uid", gEvent.Uid.Value, True)

                ' Only the participant whose email equals msGoogleUserID sets a status: declined
                ' gives 3, accepted 2, and anything else or no status gives 1. If none matches,
                ' the last iteration writes 1 without CDATA. With no participants at all, no
                ' attendeeStatus element is written.
                For x As Integer = 0 To gEvent.Participants.Count - 1
                    If gEvent.Participants(x).Email = msGoogleUserID Then
                        Dim iAttendeeStatus As Integer = 1

                        If gEvent.Participants.Count > 0 Then
                            If Not gEvent.Participants(x).Attendee_Status Is Nothing Then
                                Select Case gEvent.Participants(x).Attendee_Status.Value
                                    Case "http://schemas.google.com/g/2005#event.declined"
                                        iAttendeeStatus = 3
                                    Case "http://schemas.google.com/g/2005#event.accepted"
                                        iAttendeeStatus = 2
                                    Case Else
                                        iAttendeeStatus = 1
                                End Select
                            End If
                        End If

                        eXML += generateChildNode("attendeeStatus", iAttendeeStatus, True)
                        hasEventInfo = True
                    ElseIf Not hasEventInfo AndAlso x = gEvent.Participants.Count - 1 Then
                        eXML += generateChildNode("attendeeStatus", 1, False)
                        hasEventInfo = True
                    End If
                Next

                ' Exception instances have an event ID ending in an underscore and a stamp of 8 or
                ' 16 characters. For example, an ID ending in _20120307 gives a recurrenceID on
                ' the 7th of March 2012 for an all-day instance.
                Dim eventIDArray() As String = gEvent.EventId.Split("_"c)
                Dim isRecurrence As Boolean = False
                Dim Recurrence_DateTime As Date

                If eventIDArray.Length > 1 Then
                    If eventIDArray(eventIDArray.Length - 1).ToString.Length = 8 Or eventIDArray(eventIDArray.Length - 1).ToString.Length = 16 Then
                        Try

                            ' All-day instances read year, month and day from the first eight
                            ' characters of the stamp. Timed instances use the OriginalEvent
                            ' start, shifted by the negated offset chosen from the instance's own
                            ' start.
                            If allDayEvent Then
                                Recurrence_DateTime = New DateTime(eventIDArray(eventIDArray.Length - 1).Substring(0, 4), eventIDArray(eventIDArray.Length - 1).Substring(4, 2), eventIDArray(eventIDArray.Length - 1).Substring(6, 2))
                            Else
                                Recurrence_DateTime = gEvent.OriginalEvent.OriginalStartTime.StartTime
                                If TimeZones.GetTimeZone(mlTimeZoneIndex).IsDaylightSavingTime(gEvent.Times(0).StartTime) Then
                                    Recurrence_DateTime = Recurrence_DateTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).DaylightOffset.Hours * -1)
                                Else
                                    Recurrence_DateTime = Recurrence_DateTime.AddHours(TimeZones.GetTimeZone(mlTimeZoneIndex).StandardOffset.Hours * -1)
                                End If
                            End If

                            isRecurrence = True
                        Catch exp As Exception
                            ' A stamp that does not parse, or a timed instance without
                            ' OriginalEvent, ends up here, and the event is written as a plain
                            ' single instance.
                            isRecurrence = False
                        End Try
                    End If
                Else
                    ' Only IDs without an underscore, that is series and plain events, carry the
                    ' cancelled-instance list gathered in getEvents.
                    If exceptionList.exDates.Count > 0 Then
                        If exceptionList.exDates.ContainsKey(gEvent.Uid.Value) Then
                            eXML += generateChildNode("deletedExceptions", exceptionList.exDates(gEvent.Uid.Value), True)
                        End If
                    End If

                End If

                ' instanceType 3 marks an exception instance with its original time as
                ' recurrenceID. Instance type 1 gets an empty recurrenceID element.
                If isRecurrence Then
                    eXML += generateChildNode("recurrenceID", Recurrence_DateTime.ToString, True)
                    eXML += generateChildNode("instanceType", 3, True)
                Else
                    eXML += generateChildNode("instanceType", 1, True)
                    eXML += generateChildNode("recurrenceID", "", False)
                End If

                eXML += generateChildNode("id", gEvent.SelfUri.ToString(), True)
                Dim isRecurring As Integer
                ' 1 when the entry has any Recurrence object, so a series is reported as recurring
                ' even though the recurrence branch above already wrote isRecurring True.
                If gEvent.Recurrence Is Nothing Then
                    isRecurring = 0
                Else
                    isRecurring = 1
                End If

                ' Opaque transparency, meaning the time shows as busy, gives 3. Any other value
                ' gives 1 in this element.
                If gEvent.EventTransparency.Value = "http://schemas.google.com/g/2005#event.opaque" Then
                    eXML += generateChildNode("busyStatus", 3, True)
                Else
                    eXML += generateChildNode("busyStatus", 1, True)
                End If

                eXML += generateChildNode("isRecurring", isRecurring, True)

                Dim reminderOffset As Long
                ' Only the single Reminder property is read. With none the offset is 0 minutes.
                If gEvent.Reminder Is Nothing Then
                    reminderOffset = 0
                Else
                    reminderOffset = gEvent.Reminder.Minutes
                End If

                eXML += generateChildNode("reminderOffset", reminderOffset, True)

                ' Private visibility gives 1; every other visibility, default included, gives 0.
                If gEvent.EventVisibility.Value = "http://schemas.google.com/g/2005#event.private" Then
                    eXML += generateChildNode("isPrivate", "1", True)
                Else
                    eXML += generateChildNode("isPrivate", "0", True)
                End If

                ' A second busyStatus element follows, with 3 for opaque and 2 otherwise.
                If gEvent.EventTransparency.Value = "http://schemas.google.com/g/2005#event.opaque" Then
                    eXML += generateChildNode("busyStatus", "3", True)
                Else
                    eXML += generateChildNode("busyStatus", "2", True)
                End If

                eXML += "</event>"


                logMessage("      COMPLETED - appendEvent", 2, "")

                Return eXML
            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: " & ex.Message, 0, "")
            End Try

            Return ""
        End Function
        ''' <summary>	
        ''' This function is use to add events in google calendar.
        ''' </summary>	
        ''' <param name="responseItemsXML">response of xml item</param>	
        ''' <remarks></remarks>	
        Public Overrides Sub addEvents(ByVal responseItemsXML As XmlDocument)
            ' Inserts into Google each event listed under response/folder/add in the application's
            ' reply. Each event has its own Try, so a failure skips only that event. Recurring
            ' events get an iCalendar recurrence built from the element's recurrence fields.
            ' Single events get one When, and exception instances also get an OriginalEvent
            ' pointing at their series. After each insert, the new entry's URI and UID are written
            ' back into the same element, so the caller can read them from responseItemsXML.
            Dim gEvent As EventEntry
            Dim allDayEvent As Boolean = False

            logMessage("    STARTING - addEvents", 2, "")
            ' allDayEvent is declared outside the loop, but it is set again for every recurring
            ' element before use.
            For Each eventElement As XmlElement In responseItemsXML.SelectNodes("response/folder/add/event")
                Try
                    logMessage("      eventElement: " & eventElement.OuterXml, 2, mlUserKey & "_addEvents_eventElement_" & Now.Ticks)
                    gEvent = New EventEntry()
                    gEvent.Title.Text = eventElement.SelectSingleNode("subject").InnerText
                    gEvent.Content.Content = eventElement.SelectSingleNode("body").InnerText
                    Dim loc As Where = New Where()
                    loc.ValueString = eventElement.SelectSingleNode("location").InnerText
                    gEvent.Locations.Add(loc)
                    Dim newEntry As EventEntry
                    Dim insertUri As Uri
                    Dim reminder As Reminder
                    Dim eventTransparency As EventEntry.Transparency
                    Dim eventVisibility As EventEntry.Visibility


                    ' The text is converted with CBool, so True, False or a number are accepted.
                    ' Other text throws and only this event is skipped.
                    If CBool(eventElement.SelectSingleNode("isRecurring").InnerText) Then

                        Dim startDate As Date
                        Dim endDate As Date
                        startDate = eventElement.SelectSingleNode("startDateTime").InnerText
                        endDate = eventElement.SelectSingleNode("endDateTime").InnerText


                        ' Recurring dates use the element's own timeZoneIndex. Single all-day
                        ' events below use mlTimeZoneIndex instead.
                        startDate = u.ToLocalTime(startDate, eventElement.SelectSingleNode("timeZoneIndex").InnerText, -1, #1/1/1900#, False)
                        endDate = u.ToLocalTime(endDate, eventElement.SelectSingleNode("timeZoneIndex").InnerText, -1, #1/1/1900#, False)


                        ' allDayEvent ends up as the opposite of the element's flag and is passed
                        ' to FormatICSDate as IncludeTime. An all-day series therefore gets
                        ' date-only DTSTART and DTEND, and a timed one gets date and time.
                        If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
                            allDayEvent = False
                        Else
                            allDayEvent = True
                        End If

                        Dim recur_groupedTimeZoneInfo As New XmlDocument
                        ' timeZoneInfo holds an XML document as text. Its timeZone/tzid value
                        ' becomes the TZID of both DTSTART and DTEND.
                        recur_groupedTimeZoneInfo.LoadXml(eventElement.SelectSingleNode("timeZoneInfo").InnerText)

                        Dim recur_DTSTART As String = "DTSTART;TZID=" & recur_groupedTimeZoneInfo.SelectSingleNode("timeZone/tzid").InnerText & ":" & FormatICSDate(startDate, allDayEvent)
                        Dim recur_DTEND As String = "DTEND;TZID=" & recur_groupedTimeZoneInfo.SelectSingleNode("timeZone/tzid").InnerText & ":" & FormatICSDate(endDate, allDayEvent)
                        Dim recur_RRULE_FREQ As String = "FREQ=" & eventElement.SelectSingleNode("recurFrequency").InnerText.ToString.ToUpper & ";"
                        Dim recur_RRULE_RANGEEND As String = ""

                        ' The end type must be occurence, as spelled here, for COUNT, or date for
                        ' UNTIL. Anything else leaves the rule without an end. UNTIL is the range
                        ' end plus one day, written without a time, so a range end of 2012-03-07
                        ' gives UNTIL=20120308.
                        Select Case eventElement.SelectSingleNode("recurEndType").InnerText.ToString.ToLower
                            Case "occurence"
                                recur_RRULE_RANGEEND = "COUNT=" & eventElement.SelectSingleNode("recurCount").InnerText
                            Case "date"
                                recur_RRULE_RANGEEND = "UNTIL=" & FormatICSDate(CDate(eventElement.SelectSingleNode("recurrenceRangeEnd").InnerText).AddDays(1), False)
                        End Select

                        Dim recur_RRULE_INTERVAL As String = ""
                        ' An empty or zero interval is left out. And evaluates both operands, so
                        ' an empty recurInterval still reaches CDbl, which throws, and this event
                        ' is skipped.
                        If eventElement.SelectSingleNode("recurInterval").InnerText.Length > 0 And CDbl(eventElement.SelectSingleNode("recurInterval").InnerText) <> 0 Then
                            recur_RRULE_INTERVAL = "INTERVAL=" & eventElement.SelectSingleNode("recurInterval").InnerText & ";"
                        End If

                        Dim recur_RRULE_POS As String = ""
                        Dim recur_RRULE_BYDAY As String = ""
                        ' Days are checked in the order SU, MO, TU, WE, TH, FR, SA. The first
                        ' selected day starts BYDAY= and later ones add a comma. With
                        ' recurBySetPos 0 the bare code is used, and a positive position is put in
                        ' front of it, so MO and WE with position 2 give BYDAY=2MO,2WE. A negative
                        ' position adds no code for that day.
                        If CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "SU"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "SU"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "MO"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "MO"
                            End If

                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "TU"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "TU"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "WE"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "WE"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "TH"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "TH"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "FR"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "FR"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "SA"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "SA"
                            End If
                        End If

                        ' The semicolon ends the BYDAY part, so INTERVAL, BYSETPOS or the range
                        ' end can follow directly.
                        If recur_RRULE_BYDAY <> "" Then
                            recur_RRULE_BYDAY += ";"
                        End If

                        ' Two monthly patterns are rewritten. All five weekdays with a set
                        ' position become BYDAY=MO,TU,WE,TH,FR plus BYSETPOS, and only Saturday
                        ' and Sunday with a positive position become BYDAY=SU,SA plus BYSETPOS.
                        ' recurFrequency must be exactly MONTHLY in capitals to match. With
                        ' position 1 the first case replaces 1MO,1TU,... with
                        ' BYDAY=MO,TU,WE,TH,FR;BYSETPOS=1;.
                        If CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 1 And _
                        eventElement.SelectSingleNode("recurFrequency").InnerText = "MONTHLY" And _
                        eventElement.SelectSingleNode("recurBySetPos").InnerText <> "" Then
                            recur_RRULE_BYDAY = "BYDAY=MO,TU,WE,TH,FR;"
                            recur_RRULE_POS = "BYSETPOS=" & eventElement.SelectSingleNode("recurBySetPos").InnerText & ";"
                        ElseIf CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 0 And _
                        eventElement.SelectSingleNode("recurFrequency").InnerText = "MONTHLY" And _
                        CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                            recur_RRULE_BYDAY = "BYDAY=SU,SA;"
                            recur_RRULE_POS = "BYSETPOS=" & eventElement.SelectSingleNode("recurBySetPos").InnerText & ";"
                        End If

                        ' Parts follow the order FREQ, BYDAY, INTERVAL, BYSETPOS, end. Weekly on
                        ' MO and WE every 2 weeks for 5 occurrences gives
                        ' RRULE:FREQ=WEEKLY;BYDAY=MO,WE;INTERVAL=2;COUNT=5.
                        Dim recur_RRULE As String = "RRULE:" & recur_RRULE_FREQ & recur_RRULE_BYDAY & recur_RRULE_INTERVAL & recur_RRULE_POS & recur_RRULE_RANGEEND
                        Dim gRecurrence As String = recur_DTSTART & vbNewLine & recur_DTEND & vbNewLine & recur_RRULE & vbNewLine

                        Dim recur As New Google.GData.Extensions.Recurrence
                        ' The whole text, TZID included, is upper-cased before it is set on the
                        ' entry.
                        recur.Value = gRecurrence.ToUpper
                        gEvent.Recurrence = recur

                    Else

                        If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
                            Dim startDate As DateTime = u.ToLocalTime(eventElement.SelectSingleNode("startDateTime").InnerText, mlTimeZoneIndex, -1, #1/1/1900#, False)
                            Dim endDate As DateTime = u.ToLocalTime(eventElement.SelectSingleNode("endDateTime").InnerText, mlTimeZoneIndex, -1, #1/1/1900#, False)

                            ' Only the calendar dates are kept, and the time of day is dropped. An
                            ' event starting and ending on the same date is sent with equal start
                            ' and end dates.
                            If startDate.ToShortDateString = endDate.ToShortDateString Then

                                Dim gWhen As New [When](New DateTime(startDate.Year, startDate.Month, startDate.Day), New DateTime(endDate.Year, endDate.Month, endDate.Day), True)
                                gEvent.Times.Add(gWhen)
                            Else

                                ' Google requests that the end date goes out one more day for all day events. This will force the day to be correct.
                                Dim gWhen As New [When](New DateTime(startDate.Year, startDate.Month, startDate.Day), New DateTime(endDate.AddDays(1).Year, endDate.AddDays(1).Month, endDate.AddDays(1).Day), True)
                                gEvent.Times.Add(gWhen)
                            End If
                        Else 'not all day event
                            ' Start and end are converted from UTC to the server's local zone
                            ' through System.TimeZone, not to the user's time zone index.
                            Dim startDate As Date = CDate(eventElement.SelectSingleNode("startDateTime").InnerText)
                            startDate = System.TimeZone.CurrentTimeZone.ToLocalTime(startDate)

                            Dim endDate As Date = CDate(eventElement.SelectSingleNode("endDateTime").InnerText)
                            endDate = System.TimeZone.CurrentTimeZone.ToLocalTime(endDate)

                            Dim gWhen As New [When](startDate, endDate, False)
                            gEvent.Times.Add(gWhen)
                        End If
                    End If

                    ' The target calendar is the folderID in the details of the folder holding the
                    ' first add event in the document. Every element in this loop is inserted
                    ' there.
                    insertUri = New Uri(responseItemsXML.SelectSingleNode("response/folder/add/event").ParentNode.ParentNode.SelectSingleNode("details/folderID").InnerText)

                    If myService.Credentials Is Nothing Then
                        myService.setUserCredentials(msGoogleUserID, msGooglePassword)
                    End If

                    ' An element becomes an exception instance of a series when its parent key is
                    ' above zero and either its organizer is the current user or
                    ' isAttendeeOnOriginal is 1. The text values are compared with numbers through
                    ' implicit conversion.
                    If eventElement.SelectSingleNode("parentApplicationItemKey").InnerText > 0 And _
                       (eventElement.SelectSingleNode("organizerKey").InnerText = mlUserKey Or eventElement.SelectSingleNode("isAttendeeOnOriginal").InnerText = 1) Then

                        ' The parent is looked up by applicationItemKey among the add events of
                        ' the same reply. Each successful insert writes its new googleUID back
                        ' into its element, so a parent added earlier in this loop supplies its
                        ' new UID here. That UID wins over parentGoogleUID when the two differ.
                        ' The @google.com suffix is removed in every case.
                        Dim eventOriginal As XmlElement = responseItemsXML.SelectSingleNode("response/folder/add/event[applicationItemKey=" & eventElement.SelectSingleNode("parentApplicationItemKey").InnerText & "]")
                        Dim original As Google.GData.Extensions.OriginalEvent = New Google.GData.Extensions.OriginalEvent()
                        If Not eventOriginal Is Nothing Then
                            If eventOriginal.SelectSingleNode("googleUID").InnerText <> eventElement.SelectSingleNode("parentGoogleUID").InnerText Then
                                original.IdOriginal = eventOriginal.SelectSingleNode("googleUID").InnerText.ToString.Replace("@google.com", "")
                            Else
                                original.IdOriginal = eventElement.SelectSingleNode("parentGoogleUID").InnerText.ToString.Replace("@google.com", "")
                            End If
                        Else
                            original.IdOriginal = eventElement.SelectSingleNode("parentGoogleUID").InnerText.ToString.Replace("@google.com", "")
                        End If

                        Dim gWhen As [When]
                        ' All-day original times are parsed as they stand. Timed ones are
                        ' converted to server local time and then passed through
                        ' u.calOriginalDaylightOffset with the parent's start or end and the
                        ' element's timeZoneIndex.
                        If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
                            gWhen = New [When](DateTime.Parse(eventElement.SelectSingleNode("originalStart").InnerText), DateTime.Parse(eventElement.SelectSingleNode("originalEnd").InnerText), True)
                        Else
                            Dim originalStartDate As Date = CDate(eventElement.SelectSingleNode("originalStart").InnerText)
                            originalStartDate = System.TimeZone.CurrentTimeZone.ToLocalTime(originalStartDate)
                            Dim originalEndDate As Date = CDate(eventElement.SelectSingleNode("originalEnd").InnerText)
                            originalEndDate = System.TimeZone.CurrentTimeZone.ToLocalTime(originalEndDate)

                            originalStartDate = u.calOriginalDaylightOffset(originalStartDate, eventElement.SelectSingleNode("parentStartTime").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, False)
                            originalEndDate = u.calOriginalDaylightOffset(originalEndDate, eventElement.SelectSingleNode("parentEndTime").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, False)

                            gWhen = New [When](originalStartDate, originalEndDate, False)
                        End If
                        original.OriginalStartTime = gWhen
                        gEvent.OriginalEvent = original
                    End If

                    ' Each insert carries exactly one reminder, whose minutes come from the
                    ' reminder text through implicit conversion.
                    reminder = New Reminder()
                    reminder.Minutes = eventElement.SelectSingleNode("reminder").InnerText
                    gEvent.Reminders.Add(reminder)

                    eventTransparency = New EventEntry.Transparency()
                    ' showTimeAs 3 or 4 marks the time as busy (opaque); every other value is
                    ' transparent. appendEvent maps opaque back to busyStatus 3.
                    If CDbl(eventElement.SelectSingleNode("showTimeAs").InnerText) = 3 Or _
                    CDbl(eventElement.SelectSingleNode("showTimeAs").InnerText) = 4 Then
                        eventTransparency.Value = "http://schemas.google.com/g/2005#event.opaque"
                    Else
                        eventTransparency.Value = "http://schemas.google.com/g/2005#event.transparent"
                    End If
                    gEvent.EventTransparency = eventTransparency

                    eventVisibility = New EventEntry.Visibility()
                    ' The isPrivate text is read through u.DBBool. A true result makes the entry
                    ' private, and anything else uses default visibility.
                    If u.DBBool(eventElement.SelectSingleNode("isPrivate").InnerText) Then
                        eventVisibility.Value = "http://schemas.google.com/g/2005#event.private"
                    Else
                        eventVisibility.Value = "http://schemas.google.com/g/2005#event.default"
                    End If
                    gEvent.EventVisibility = eventVisibility

                    ' On success the returned entry is the only source of the new URI and UID. A
                    ' failed insert goes to the catch before anything is written back.
                    newEntry = myService.Insert(insertUri, gEvent)

                    'Return new event uid
                    eventElement.SelectSingleNode("dataStoreItemID").InnerText = newEntry.SelfUri.ToString
                    ' googleUID is written back too. The parent lookup above relies on this for
                    ' exception instances later in the same reply.
                    eventElement.SelectSingleNode("googleUID").InnerText = newEntry.Uid.Value
                    ' An element flagged deleted is created and then removed at once through
                    ' deleteEvents in immediate mode. Its new URI is still recorded in the
                    ' element.
                    If CDbl(eventElement.SelectSingleNode("deleted").InnerText) = 1 Then
                        deleteEvents(responseItemsXML, True, newEntry.SelfUri.ToString)
                    End If

                    logMessage("    COMPLETED - addEvents" & vbNewLine, 2, "")
                Catch ex As Exception
                    ' A 409 conflict is recognised by its exact message text and passed to
                    ' conflictHandler. Every other failure is only logged, and the loop moves to
                    ' the next element.
                    If ex.Message = "The remote server returned an error: (409) Conflict." Then
                        conflictHandler(eventElement)
                    Else
                        logMessage("********** ERROR EXCEPTION: (addEvents) " & ex.Message, 0, "")
                    End If
                End Try
            Next
        End Sub

        ''' <summary>	
        ''' This function is used to update the available google event
        ''' </summary>	
        ''' <param name="responseItemsXML">responseIteamXML</param>	
        ''' <remarks></remarks>	
        Public Overrides Sub updateEvents(ByVal responseItemsXML As XmlDocument)
            ' Applies each element under response/folder/update to the Google entry fetched by its
            ' dataStoreItemID. It overwrites subject, body, transparency, location, times or
            ' recurrence, reminder and visibility, then sends the entry back with Update.
            ' Recurring elements get the same recurrence text as in addEvents. Single events
            ' replace the whole Times collection.
            Dim folderID As Uri
            Dim gEvent As EventEntry
            Dim allDayEvent As Boolean = False

            Try
                logMessage("    STARTING - updateEvents", 2, "")

                ' Each event has its own Try, so one failed update does not stop the remaining
                ' updates.
                For Each eventElement As XmlElement In responseItemsXML.SelectNodes("response/folder/update/event")
                    Try
                    ' dataStoreItemID must be an absolute URI. New Uri throws otherwise, and the
                    ' inner catch skips this element.
                    folderID = New Uri(eventElement.SelectSingleNode("dataStoreItemID").InnerText)
                    gEvent = myService.Get(folderID.ToString)
                    gEvent.Title.Text = eventElement.SelectSingleNode("subject").InnerText
                    gEvent.Content.Content = eventElement.SelectSingleNode("body").InnerText

                    If CDbl(eventElement.SelectSingleNode("showTimeAs").InnerText) = 3 Or _
                    CDbl(eventElement.SelectSingleNode("showTimeAs").InnerText) = 4 Then
                        gEvent.EventTransparency.Value = "http://schemas.google.com/g/2005#event.opaque"
                    Else
                        gEvent.EventTransparency.Value = "http://schemas.google.com/g/2005#event.transparent"
                    End If


                    Dim loc As Where = New Where()
                    loc.ValueString = eventElement.SelectSingleNode("location").InnerText
                    ' The location list is emptied first, so the entry ends up with exactly the
                    ' one location from the element.
                    If gEvent.Locations.Count > 0 Then gEvent.Locations.Clear()
                    gEvent.Locations.Add(loc)

                    Dim startDate As Date
                    Dim endDate As Date

                    ' Identical to the recurrence build in addEvents, including allDayEvent acting
                    ' as the include-time flag, the BYDAY order and the two MONTHLY rewrites.
                    If CBool(eventElement.SelectSingleNode("isRecurring").InnerText) Then

                        startDate = u.ToLocalTime(eventElement.SelectSingleNode("startDateTime").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, -1, #1/1/1900#, False)
                        endDate = u.ToLocalTime(eventElement.SelectSingleNode("endDateTime").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, -1, #1/1/1900#, False)

                        If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
                            allDayEvent = False
                        Else
                            allDayEvent = True
                        End If


                        Dim recur_groupedTimeZoneInfo As New XmlDocument
                        recur_groupedTimeZoneInfo.LoadXml(eventElement.SelectSingleNode("timeZoneInfo").InnerText)

                        Dim recur_DTSTART As String = "DTSTART;TZID=" & recur_groupedTimeZoneInfo.SelectSingleNode("timeZone/tzid").InnerText & ":" & FormatICSDate(startDate, allDayEvent)
                        Dim recur_DTEND As String = "DTEND;TZID=" & recur_groupedTimeZoneInfo.SelectSingleNode("timeZone/tzid").InnerText & ":" & FormatICSDate(endDate, allDayEvent)
                        Dim recur_RRULE_FREQ As String = "FREQ=" & eventElement.SelectSingleNode("recurFrequency").InnerText.ToString.ToUpper & ";"
                        Dim recur_RRULE_RANGEEND As String = ""

                        Select Case eventElement.SelectSingleNode("recurEndType").InnerText.ToString.ToLower
                            Case "occurence"
                                recur_RRULE_RANGEEND = "COUNT=" & eventElement.SelectSingleNode("recurCount").InnerText
                            Case "date"
                                recur_RRULE_RANGEEND = "UNTIL=" & FormatICSDate(CDate(eventElement.SelectSingleNode("recurrenceRangeEnd").InnerText).AddDays(1), False)
                        End Select

                        Dim recur_RRULE_INTERVAL As String = ""
                        If eventElement.SelectSingleNode("recurInterval").InnerText.Length > 0 And CDbl(eventElement.SelectSingleNode("recurInterval").InnerText) <> 0 Then
                            recur_RRULE_INTERVAL = "INTERVAL=" & eventElement.SelectSingleNode("recurInterval").InnerText & ";"
                        End If

                        Dim recur_RRULE_POS As String = ""
                        Dim recur_RRULE_BYDAY As String = ""
                        If CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "SU"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "SU"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "MO"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "MO"
                            End If

                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "TU"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "TU"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "WE"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "WE"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "TH"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "TH"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "FR"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "FR"
                            End If
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) = 0 Then
                                recur_RRULE_BYDAY += "SA"
                            ElseIf CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                                recur_RRULE_BYDAY += eventElement.SelectSingleNode("recurBySetPos").InnerText & "SA"
                            End If
                        End If

                        If recur_RRULE_BYDAY <> "" Then
                            recur_RRULE_BYDAY += ";"
                        End If

                        If CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 1 And _
                        eventElement.SelectSingleNode("recurFrequency").InnerText = "MONTHLY" And _
                        eventElement.SelectSingleNode("recurBySetPos").InnerText <> "" Then
                            recur_RRULE_BYDAY = "BYDAY=MO,TU,WE,TH,FR;"
                            recur_RRULE_POS = "BYSETPOS=" & eventElement.SelectSingleNode("recurBySetPos").InnerText & ";"
                        ElseIf CDbl(eventElement.SelectSingleNode("recur_SA").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_SU").InnerText) = 1 And _
                        CDbl(eventElement.SelectSingleNode("recur_MO").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_TU").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_WE").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_TH").InnerText) = 0 And _
                        CDbl(eventElement.SelectSingleNode("recur_FR").InnerText) = 0 And _
                        eventElement.SelectSingleNode("recurFrequency").InnerText = "MONTHLY" And _
                        CDbl(eventElement.SelectSingleNode("recurBySetPos").InnerText) > 0 Then
                            recur_RRULE_BYDAY = "BYDAY=SU,SA;"
                            recur_RRULE_POS = "BYSETPOS=" & eventElement.SelectSingleNode("recurBySetPos").InnerText & ";"
                        End If


                        Dim recur_RRULE As String = "RRULE:" & recur_RRULE_FREQ & recur_RRULE_BYDAY & recur_RRULE_INTERVAL & recur_RRULE_POS & recur_RRULE_RANGEEND
                        Dim gRecurrence As String = recur_DTSTART & vbNewLine & recur_DTEND & vbNewLine & recur_RRULE & vbNewLine

                        Dim recur As New Google.GData.Extensions.Recurrence
                        recur.Value = gRecurrence.ToUpper
                        gEvent.Recurrence = recur

                    Else
                        ' Start and end text are converted to dates implicitly under the current
                        ' culture, before any time zone handling.
                        startDate = eventElement.SelectSingleNode("startDateTime").InnerText
                        endDate = eventElement.SelectSingleNode("endDateTime").InnerText

                        Dim gWhen As [When]
                        If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
                            ' All-day events keep only the date. A range over several days gets
                            ' one extra day, so the 7th to the 9th is sent as the 7th to the 10th,
                            ' while a same-day event keeps equal dates.
                            If startDate.ToShortDateString <> endDate.ToShortDateString Then endDate = endDate.AddDays(1)
                            gWhen = New [When](New DateTime(startDate.Year, startDate.Month, startDate.Day), New DateTime(endDate.Year, endDate.Month, endDate.Day), True)
                        Else
                            ' A timed event with a parent key is sent as an exception instance of
                            ' the series named by parentGoogleUID, without @google.com. Its
                            ' original times go through u.ToLocalTime and then
                            ' u.calOriginalDaylightOffset with the element's timeZoneIndex.
                            If CDbl(eventElement.SelectSingleNode("parentApplicationItemKey").InnerText) > 0 Then
                                Dim original As Google.GData.Extensions.OriginalEvent = New Google.GData.Extensions.OriginalEvent()
                                original.IdOriginal = eventElement.SelectSingleNode("parentGoogleUID").InnerText.ToString.Replace("@google.com", "")

                                Dim gOriginalWhen As [When]
                                If CBool(eventElement.SelectSingleNode("allDayEvent").InnerText) Then
                                    gOriginalWhen = New [When](DateTime.Parse(eventElement.SelectSingleNode("originalStart").InnerText).ToShortDateString, DateTime.Parse(eventElement.SelectSingleNode("originalEnd").InnerText).ToShortDateString, True)
                                Else
                                    Dim originalStartDate As Date = u.ToLocalTime(eventElement.SelectSingleNode("originalStart").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, -1, #1/1/1900#, False)
                                    Dim originalEndDate As Date = u.ToLocalTime(eventElement.SelectSingleNode("originalEnd").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, -1, #1/1/1900#, False)

                                    originalStartDate = u.calOriginalDaylightOffset(originalStartDate, eventElement.SelectSingleNode("parentStartTime").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, False)
                                    originalEndDate = u.calOriginalDaylightOffset(originalEndDate, eventElement.SelectSingleNode("parentEndTime").InnerText, eventElement.SelectSingleNode("timeZoneIndex").InnerText, False)

                                    gOriginalWhen = New [When](originalStartDate, originalEndDate, False)
                                End If
                                original.OriginalStartTime = gOriginalWhen
                                gEvent.OriginalEvent = original
                            End If
                            ' The event's own start and end are converted from UTC to the server's
                            ' local zone through System.TimeZone.
                            startDate = System.TimeZone.CurrentTimeZone.ToLocalTime(startDate)
                            endDate = System.TimeZone.CurrentTimeZone.ToLocalTime(endDate)
                            gWhen = New [When](startDate, endDate, False)
                        End If
                        ' Times is emptied first so the previous time span does not stay on the
                        ' entry next to the new one.
                        gEvent.Times.Clear()
                        gEvent.Times.Add(gWhen)
                    End If

                    Dim reminder As Reminder = New Reminder()
                    reminder.Minutes = eventElement.SelectSingleNode("reminder").InnerText
                    ' The reminder list is replaced, so after the update the entry has exactly one
                    ' reminder.
                    gEvent.Reminders.Clear()
                    gEvent.Reminders.Add(reminder)

                    If u.DBBool(eventElement.SelectSingleNode("isPrivate").InnerText) Then
                        gEvent.EventVisibility.Value = "http://schemas.google.com/g/2005#event.private"
                    Else
                        gEvent.EventVisibility.Value = "http://schemas.google.com/g/2005#event.default"
                    End If

                    ' Credentials are filled only if none are set, as in the other Google calls.
                    If myService.Credentials Is Nothing Then
                        myService.setUserCredentials(msGoogleUserID, msGooglePassword)
                    End If

                    Dim resultEvent As AtomEntry = myService.Update(gEvent)

                    Catch ex As Exception
                        logMessage("********** ERROR EXCEPTION: (updateEvents) " & ex.Message, 0, "")
                    End Try
                Next
                logMessage("    COMPLETED - updateEvents" & vbNewLine, 2, "")

            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: (updateEvents) " & ex.Message, 0, "")
            End Try

        End Sub

        ''' <summary>	
        ''' This function is used to update the event 
        ''' </summary>	
        ''' <param name="dr">datarow </param>	
        ''' <param name="folder">folder </param>	
        ''' <remarks></remarks>	
        Public Overloads Sub updateEvents(ByVal dr As DataRow, ByVal folder As DataRow)
            ' Pushes one calendar row to Google outside the XML exchange. It reads the calendar
            ' row for its time zone, finds the Google folder through the sync folder key, and
            ' looks for an existing sync item for this calendar key. With a sync item, the Google
            ' entry is fetched and updated; otherwise a new entry is inserted into the folder.
            ' After either path, sptSyncItemUpdate records the entry URI, folder and UID with both
            ' deletion flags cleared, and tCalendar.GoogleUID is set.
            Dim gEvent As New EventEntry
            Dim folderId As String = ""
            Dim DataStoreId As String = ""
            Dim newRecord As Boolean

            logMessage("    STARTING - updateEvents(dataRow)", 2, "")

            Try
                ' Get the folder ID from the sync folders
                d.RemoveParameters(False)
                d.AddParameter("CalendarKey", dr("calendarKey"), 0, 0)

                Dim eventItem As DataRow = d.ExecuteDataRow("sptCalendarGet")

                ' Nothing is sent when sptCalendarGet returns no rows. mlTimeZoneIndex is replaced
                ' by the row's own index for this call and for later calls on this instance.
                If eventItem.Table.Rows.Count > 0 Then
                    mlTimeZoneIndex = eventItem("TimeZoneIndex")

                    d.RemoveParameters(False)
                    d.AddParameter("@SyncFolderKey", folder("GoogleSyncFolderKey"), 0, 0)

                    Dim syncItem As DataRow = d.ExecuteDataRow("sptSyncFolderGetSingle")
                    If Not syncItem Is Nothing Then
                        ' The sync folder row's FolderID is the calendar feed URI that a new entry
                        ' is inserted into.
                        folderId = syncItem("FolderID")

                        ' Check to see if the record has already been synced and update or add as necessary
                        ' We will only add a new event at this time (not handling an exception event)
                        d.RemoveParameters(False)
                        d.AddParameter("@CompanyKey", dr("companyKey"), 0, 0)
                        d.AddParameter("@CalendarKey", dr("calendarKey"), 0, 0)
                        d.AddParameter("@ApplicationFolderKey", folder("CMFolderKey"), 0, 0)

                        Dim syncItemStore As DataRow = d.ExecuteDataRow("sptSyncItemGetCalendarEvent")

                        ' A sync item means this event was synced before. Its DataStoreItemID,
                        ' with any @google.com removed, is fetched as the entry to update.
                        ' Credentials come from the folder row's GoogleUserID and GooglePassword,
                        ' passed through u.Decrypt, only when myService has none.
                        If Not syncItemStore Is Nothing Then
                            DataStoreId = syncItemStore("DataStoreItemID")
                            newRecord = False

                            Dim eventUri As New Uri(DataStoreId)
                            If myService.Credentials Is Nothing Then
                                myService.setUserCredentials(folder("GoogleUserID"), u.Decrypt(folder("GooglePassword"), True, False))
                            End If

                            gEvent = myService.Get(eventUri.ToString.Replace("@google.com", ""))
                        Else
                            ' No sync item yet, so a new empty entry is filled and later inserted
                            ' into the folder's feed.
                            DataStoreId = syncItem("FolderID")
                            newRecord = True
                            gEvent = New EventEntry
                        End If

                    End If


                    ' Append the data
                    Dim changeLocation As Boolean = False

                    gEvent.Title.Text = dr("Subject")
                    gEvent.Content.Content = dr("Description")

                    Dim loc As Where = New Where()
                    loc.ValueString = dr("Location")
                    If gEvent.Locations.Count > 0 Then gEvent.Locations.Clear()
                    gEvent.Locations.Add(loc)

                    Dim eventTransparency As EventEntry.Transparency = New EventEntry.Transparency()

                    ' Same mapping as the XML paths: ShowTimeAs 3 or 4 is opaque, anything else
                    ' transparent.
                    If dr("ShowTimeAs") = 3 Or dr("ShowTimeAs") = 4 Then
                        eventTransparency.Value = "http://schemas.google.com/g/2005#event.opaque"
                    Else
                        eventTransparency.Value = "http://schemas.google.com/g/2005#event.transparent"
                    End If

                    gEvent.EventTransparency = eventTransparency

                    Dim eventVisibility As EventEntry.Visibility = New EventEntry.Visibility()

                    If dr("Private") = 1 Then
                        eventVisibility.Value = "http://schemas.google.com/g/2005#event.private"
                    Else
                        eventVisibility.Value = "http://schemas.google.com/g/2005#event.default"
                    End If

                    gEvent.EventVisibility = eventVisibility

                    Dim startDate As Date = dr("EventStart")
                    Dim endDate As Date = dr("EventEnd")

                    ' Recurring rows get a full recurrence text with its own VTIMEZONE block.
                    ' Non-recurring rows get one When and, for a child row, an OriginalEvent.
                    If dr("Recurring") = 1 Then
                        startDate = u.ToLocalTime(startDate, mlTimeZoneIndex, -1, #1/1/1900#, False)
                        endDate = u.ToLocalTime(endDate, mlTimeZoneIndex, -1, #1/1/1900#, False)

                        ' If no time zone node is found, reading its tzid throws. The outer catch
                        ' logs this and nothing is sent.
                        Dim timeZoneNode As Xml.XmlElement = getTimeZone(mlTimeZoneIndex)

                        Dim allDayEvent As Boolean
                        Dim adjustedEndDate As DateTime

                        ' AllDayEvent 1 sets allDayEvent to False, which acts as the include-time
                        ' flag, and moves the end one day later. An all-day series ending on the
                        ' 7th of March 2012 therefore gets DTEND date 20120308 with no time part.
                        If dr("AllDayEvent") = 1 Then
                            allDayEvent = False
                            adjustedEndDate = endDate.AddDays(1)
                        Else
                            allDayEvent = True
                            adjustedEndDate = endDate
                        End If

                        Dim recur_DTSTART As String = "DTSTART;TZID=" & timeZoneNode.SelectSingleNode("tzid").InnerText & ":" & FormatICSDate(startDate, allDayEvent)
                        Dim recur_DTEND As String = "DTEND;TZID=" & timeZoneNode.SelectSingleNode("tzid").InnerText & ":" & FormatICSDate(adjustedEndDate, allDayEvent)
                        Dim recur_RRULE_FREQ As String = ""
                        ' FREQ is added only when the row has a non-blank frequency. The value is
                        ' not upper-cased here, but the whole text is upper-cased later.
                        If u.OverrideBlank(dr("Freq")).Length > 0 Then recur_RRULE_FREQ = "FREQ=" & dr("Freq") & ";"
                        Dim recur_RRULE_RANGEEND As String = ""

                        Select Case u.OverrideBlank(dr("RecurringEndType")).ToLower
                            Case "occurence"
                                ' Unlike the XML paths, COUNT and UNTIL carry a trailing semicolon
                                ' here. It is removed below when it ends the rule.
                                recur_RRULE_RANGEEND = "COUNT=" & u.OverrideBlank(dr("RecurringCount"), 0, "") & ";"
                            Case "date"
                                recur_RRULE_RANGEEND = "UNTIL=" & FormatICSDate(CDate(dr("RecurringEndDate")).AddDays(1), False) & ";"
                        End Select

                        Dim recur_RRULE_INTERVAL As String = ""
                        ' The interval is added only when it is above zero, so blank or zero
                        ' intervals leave INTERVAL out.
                        If u.OverrideBlank(dr("Interval"), 0, "") > 0 Then
                            recur_RRULE_INTERVAL = "INTERVAL=" & dr("Interval") & ";"
                        End If

                        Dim recur_RRULE_POS As String = ""
                        Dim recur_RRULE_BYDAY As String = ""
                        ' Same BYDAY build as the XML paths. The day flags are read through
                        ' u.OverrideBlank, while BySetPos is read from the row directly.
                        If u.OverrideBlank(dr("Su"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "SU"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "SU"
                            End If
                        End If

                        If u.OverrideBlank(dr("Mo"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "MO"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "MO"
                            End If

                        End If

                        If u.OverrideBlank(dr("Tu"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "TU"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "TU"
                            End If
                        End If

                        If u.OverrideBlank(dr("We"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "WE"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "WE"
                            End If
                        End If

                        If u.OverrideBlank(dr("Th"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "TH"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "TH"
                            End If
                        End If

                        If u.OverrideBlank(dr("Fr"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "FR"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "FR"
                            End If
                        End If

                        If u.OverrideBlank(dr("Sa"), 0, "") = 1 Then
                            If recur_RRULE_BYDAY <> "" Then
                                recur_RRULE_BYDAY += ","
                            ElseIf recur_RRULE_BYDAY = "" Then
                                recur_RRULE_BYDAY = "BYDAY="
                            End If

                            If dr("BySetPos") = 0 Then
                                recur_RRULE_BYDAY += "SA"
                            ElseIf dr("BySetPos") > 0 Then
                                recur_RRULE_BYDAY &= dr("BySetPos") & "SA"
                            End If
                        End If

                        If recur_RRULE_BYDAY <> "" Then
                            recur_RRULE_BYDAY += ";"
                        End If

                        ' The same two MONTHLY rewrites as the XML paths. The row's Freq must be
                        ' exactly MONTHLY, and BySetPos must be above zero in both cases.
                        If dr("Sa") = 0 And dr("Su") = 0 And dr("Mo") = 1 And dr("Tu") = 1 _
                    And dr("We") = 1 And dr("Th") = 1 And dr("Fr") = 1 And dr("Freq") = "MONTHLY" _
                    And u.OverrideBlank(dr("BySetPos"), 0, "") > 0 Then
                            recur_RRULE_BYDAY = "BYDAY=MO,TU,WE,TH,FR;"
                            recur_RRULE_POS = "BYSETPOS=" & dr("BySetPos") & ";"
                        ElseIf dr("Sa") = 1 And dr("Su") = 1 And dr("Mo") = 0 And dr("Tu") = 0 _
                    And dr("We") = 0 And dr("Th") = 0 And dr("Fr") = 0 And dr("Freq") = "MONTHLY" _
                    And u.OverrideBlank(dr("BySetPos"), 0, "") > 0 Then
                            recur_RRULE_BYDAY = "BYDAY=SU,SA;"
                            recur_RRULE_POS = "BYSETPOS=" & dr("BySetPos") & ";"
                        End If

                        Dim recur_RRULE As String = "RRULE:" & recur_RRULE_FREQ & recur_RRULE_BYDAY & recur_RRULE_INTERVAL & recur_RRULE_POS & recur_RRULE_RANGEEND
                        ' A trailing semicolon is trimmed, so a rule ending in COUNT=5; becomes
                        ' one ending in COUNT=5.
                        If Right(recur_RRULE, 1) = ";" Then recur_RRULE = recur_RRULE.Remove(recur_RRULE.Length - 1)
                        Dim gRecurrence As String = recur_DTSTART & vbNewLine & recur_DTEND & vbNewLine & recur_RRULE & vbNewLine

                        ' This recurrence carries its own VTIMEZONE block, built from the time
                        ' zone node. TZID and X-LIC-LOCATION both come from tzid, followed by an
                        ' optional DAYLIGHT part and a STANDARD part whose stored inner text is
                        ' inserted as it is.
                        gRecurrence += "BEGIN:VTIMEZONE" & vbNewLine
                        gRecurrence += "TZID:" & timeZoneNode.SelectSingleNode("tzid").InnerText & vbNewLine
                        gRecurrence += "X-LIC-LOCATION:" & timeZoneNode.SelectSingleNode("tzid").InnerText & vbNewLine

                        If Not timeZoneNode.SelectSingleNode("daylight") Is Nothing Then
                            gRecurrence += "BEGIN:DAYLIGHT"
                            gRecurrence += timeZoneNode.SelectSingleNode("daylight").InnerText
                            ' The mixed-case End: markers become END: when the text is upper-cased
                            ' below.
                            gRecurrence += "End:DAYLIGHT" & vbNewLine
                        End If

                        gRecurrence += "BEGIN:STANDARD"
                        gRecurrence += timeZoneNode.SelectSingleNode("standard").InnerText
                        gRecurrence += "End:STANDARD" & vbNewLine

                        gRecurrence += "End:VTIMEZONE" & vbNewLine

                        ' Every space in the text is removed, including any inside tzid or the
                        ' stored daylight and standard parts, before the text is upper-cased.
                        gRecurrence = gRecurrence.Replace(" ", "")

                        Dim recur As New Google.GData.Extensions.Recurrence
                        recur.Value = gRecurrence.ToUpper
                        gEvent.Recurrence = recur
                    Else
                        Dim gWhen As Google.GData.Extensions.When
                        ' All-day rows always get one extra day on the end, even single-day ones,
                        ' so an event on the 7th is sent as the 7th to the 8th.
                        If dr("AllDayEvent") = 1 Then
                            startDate = u.ToLocalTime(startDate, mlTimeZoneIndex, -1, #1/1/1900#, False)
                            endDate = u.ToLocalTime(endDate, mlTimeZoneIndex, -1, #1/1/1900#, False)
                            gWhen = New Google.GData.Extensions.When(New Date(startDate.Year, startDate.Month, startDate.Day), New Date(endDate.AddDays(1).Year, endDate.AddDays(1).Month, endDate.AddDays(1).Day), True)
                        Else
                            ' Timed rows are converted from UTC to the server's local zone through
                            ' System.TimeZone, not through the row's time zone index.
                            startDate = System.TimeZone.CurrentTimeZone.ToLocalTime(startDate)
                            endDate = System.TimeZone.CurrentTimeZone.ToLocalTime(endDate)

                            gWhen = New Google.GData.Extensions.When(startDate, endDate, False)
                        End If

                        gEvent.Times.Clear()
                        gEvent.Times.Add(gWhen)

                        ' Check for a parent key
                        If u.OverrideBlank(dr("ParentKey"), 0, "") > 0 Then
                            Dim original As Google.GData.Extensions.OriginalEvent = New Google.GData.Extensions.OriginalEvent()

                            d.RemoveParameters(False)
                            d.AddParameter("CalendarKey", dr("parentKey"), 0, 0)

                            Dim eventItemParent As DataRow = d.ExecuteDataRow("sptCalendarGet")

                            d.RemoveParameters(False)
                            d.AddParameter("@CompanyKey", dr("companyKey"), 0, 0)
                            d.AddParameter("@CalendarKey", dr("parentKey"), 0, 0)
                            d.AddParameter("@ApplicationFolderKey", folder("CMFolderKey"), 0, 0)

                            Dim syncItemStoreParent As DataRow = d.ExecuteDataRow("sptSyncItemGetCalendarEvent")

                            ' The series UID is chosen in this order: the parent sync item's UID
                            ' when non-empty; else the parent calendar row's GoogleUID when it
                            ' differs from this row's; else this row's own GoogleUID. The
                            ' @google.com suffix is removed in every case.
                            If Not syncItemStoreParent Is Nothing Then

                                ' We already have the UID in the sync folder, so only get the UID from the calendar if the UID is not populated
                                ' at the time of creation of this record
                                If u.OverrideNull(syncItemStoreParent("UID")) > "" Then
                                    original.IdOriginal = syncItemStoreParent("UID").ToString.Replace("@google.com", "")
                                Else
                                    If Not eventItemParent Is Nothing Then
                                        If u.OverrideNull(eventItemParent("GoogleUID"), "") <> u.OverrideNull(dr("GoogleUID"), "") Then
                                            original.IdOriginal = eventItemParent("GoogleUID").ToString.Replace("@google.com", "")
                                        Else
                                            original.IdOriginal = dr("GoogleUID").ToString.Replace("@google.com", "")
                                        End If
                                    Else
                                        original.IdOriginal = dr("GoogleUID").ToString.Replace("@google.com", "")
                                    End If
                                End If
                            Else
                                original.IdOriginal = dr("GoogleUID").ToString.Replace("@google.com", "")
                            End If

                            Dim gOriginalWhen As Google.GData.Extensions.When
                            ' All-day original times are parsed as stored. Timed ones go to server
                            ' local time and then through u.calOriginalDaylightOffset with the
                            ' parent row's EventStart and EventEnd, so the parent row must exist
                            ' here.
                            If dr("AllDayEvent") = 1 Then
                                gOriginalWhen = New Google.GData.Extensions.When(Date.Parse(dr("OriginalStart")), Date.Parse(dr("OriginalEnd")), True)
                            Else
                                Dim originalStartDate As Date = System.TimeZone.CurrentTimeZone.ToLocalTime(dr("OriginalStart"))
                                Dim originalEndDate As Date = System.TimeZone.CurrentTimeZone.ToLocalTime(dr("OriginalEnd"))

                                originalStartDate = u.calOriginalDaylightOffset(originalStartDate, eventItemParent("EventStart"), mlTimeZoneIndex, False)
                                originalEndDate = u.calOriginalDaylightOffset(originalEndDate, eventItemParent("EventEnd"), mlTimeZoneIndex, False)

                                gOriginalWhen = New Google.GData.Extensions.When(originalStartDate, originalEndDate, False)
                            End If

                            original.OriginalStartTime = gOriginalWhen
                            gEvent.OriginalEvent = original
                        End If
                    End If

                    ' Add the reminders
                    Dim reminder As Google.GData.Extensions.Reminder = New Google.GData.Extensions.Reminder()
                    ' A positive ReminderTime leaves exactly one reminder with those minutes. Zero
                    ' or less removes every reminder from the entry.
                    If dr("ReminderTime") > 0 Then
                        reminder.Minutes = dr("ReminderTime")

                        If Not gEvent.Reminders Is Nothing Then
                            If gEvent.Reminders.Count > 0 Then
                                gEvent.Reminders.Clear()
                            End If
                        End If

                        gEvent.Reminders.Add(reminder)
                    Else
                        If Not gEvent.Reminders Is Nothing Then
                            If gEvent.Reminders.Count > 0 Then
                                gEvent.Reminders.Clear()
                            End If
                        End If

                    End If

                    If myService.Credentials Is Nothing Then
                        myService.setUserCredentials(folder("GoogleUserID"), u.Decrypt(folder("GooglePassword"), True, False))
                    End If

                    ' A new entry is inserted into the folder's feed. Its sync record and
                    ' GoogleUID are written only when the insert returns an entry.
                    If newRecord Then
                        Dim insertUri As New Uri(folderId)
                        Dim resultEvent As EventEntry = myService.Insert(insertUri, gEvent)

                        If Not resultEvent Is Nothing Then
                            d.RemoveParameters(False)

                            d.AddParameter("companyKey", dr("companyKey"), 0, 0)
                            d.AddParameter("applicationItemKey", dr("calendarKey"), 0, 0)
                            d.AddParameter("applicationFolderKey", folder("CMFolderKey"), 0, 0)
                            d.AddParameter("dataStoreItemID", resultEvent.SelfUri.ToString, 0, 0)
                            d.AddParameter("dataStoreFolderID", folderId, 0, 0)
                            ' Both deletion flags are stored as 0, marking the item live on both
                            ' sides.
                            d.AddParameter("dataStoreDeletion", 0L, 0, 0)
                            d.AddParameter("applicationDeletion", 0L, 0, 0)
                            d.AddParameter("lastSync", DateTime.UtcNow, 0, 0)
                            d.AddParameter("uid", resultEvent.Uid.Value.ToString, 0, 0)


                            d.ExecNonQuery("sptSyncItemUpdate")

                            d.RemoveParameters(False)
                            d.AddParameter("@GoogleUID", resultEvent.Uid.Value.ToString, 0, 0)
                            d.AddParameter("@CompanyKey", dr("CompanyKey"), 0, 0)
                            d.AddParameter("@CalendarKey", dr("CalendarKey"), 0, 0)
                            ' The row's GoogleUID is set to the new UID. The parent lookup above
                            ' reads this value when syncing exception rows of this event.
                            d.ExecNonQuery(CommandType.Text, "update tCalendar set GoogleUID = @GoogleUID where CompanyKey = @CompanyKey and CalendarKey = @CalendarKey", True)

                        End If

                    Else
                        ' An existing entry is updated in place. The sync record is then refreshed
                        ' with the URI and UID returned by the service.
                        Dim resultEvent As EventEntry = myService.Update(gEvent)

                        If Not resultEvent Is Nothing Then
                            d.RemoveParameters(False)

                            d.AddParameter("companyKey", dr("companyKey"), 0, 0)
                            d.AddParameter("applicationItemKey", dr("calendarKey"), 0, 0)
                            d.AddParameter("applicationFolderKey", folder("CMFolderKey"), 0, 0)
                            d.AddParameter("dataStoreItemID", resultEvent.SelfUri.ToString, 0, 0)
                            d.AddParameter("dataStoreFolderID", folderId, 0, 0)
                            d.AddParameter("dataStoreDeletion", 0L, 0, 0)
                            d.AddParameter("applicationDeletion", 0L, 0, 0)
                            d.AddParameter("lastSync", DateTime.UtcNow, 0, 0)
                            d.AddParameter("UID", resultEvent.Uid.Value.ToString, 0, 0)

                            d.ExecNonQuery("sptSyncItemUpdate")

                            d.RemoveParameters(False)
                            d.AddParameter("@GoogleUID", resultEvent.Uid.Value.ToString, 0, 0)
                            d.AddParameter("@CompanyKey", dr("CompanyKey"), 0, 0)
                            d.AddParameter("@CalendarKey", dr("CalendarKey"), 0, 0)
                            d.ExecNonQuery(CommandType.Text, "update tCalendar set GoogleUID = @GoogleUID where CompanyKey = @CompanyKey and CalendarKey = @CalendarKey", True)

                        End If

                    End If

                End If
                logMessage("    COMPLETED - updateEvents(dataRow)" & vbNewLine, 2, "")
            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: (updateEvents(DataRow)) " & ex.Message, 0, "")
            End Try
        End Sub

        ''' <summary>	
        ''' This function is use to get time zone.
        ''' </summary>	
        ''' <param name="timeZoneIndex">time zone index</param>	
        ''' <returns> timezone node of the application time zone list.</returns>	
        ''' <remarks></remarks>	
        Private Function getTimeZone(ByVal timeZoneIndex As String) As Xml.XmlElement

            ' Looks up the timeZone element whose index child equals timeZoneIndex, in the
            ' document cached under xmlTimeZones in the ASP.NET application state. Index 35, for
            ' example, selects timeZone[index='35']. It returns Nothing when no document is cached
            ' or when anything throws, including when there is no current HTTP context.
            Try
                Dim tzDoc As Xml.XmlDocument = HttpContext.Current.Application("xmlTimeZones")
                If tzDoc Is Nothing Then Return Nothing

                Return tzDoc.DocumentElement.SelectSingleNode("timeZone[index='" & timeZoneIndex & "']")
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Works in two modes. With immediateDelete and a non-empty eventUri, only that entry is
        ''' fetched and deleted. Otherwise, each response/folder/delete/event with a non-empty
        ''' dataStoreItemID is deleted. A 404 Not Found inner exception counts as already deleted
        ''' and is ignored. Any other failure is rethrown into the outer catch, which only logs it,
        ''' so nothing reaches the caller.
        ''' </summary>
        Public Overrides Sub deleteEvents(ByVal responseItemsXML As XmlDocument, Optional ByVal immediateDelete As Boolean = False, Optional ByVal eventUri As String = "")
            Dim folderID As Uri
            Dim gEvent As EventEntry

            Try
                If immediateDelete And eventUri <> "" Then
                    logMessage("    STARTING - deleteEvents  [immediateDelete] ", 2, "")

                    If myService.Credentials Is Nothing Then
                        myService.setUserCredentials(msGoogleUserID, msGooglePassword)
                    End If

                    folderID = New Uri(eventUri)

                    Try
                        gEvent = myService.Get(folderID.ToString)
                        gEvent.Delete()
                    Catch ex As Exception
                        ' Only a 404 carried as the inner exception is treated as success. Any
                        ' other error, or one without an inner exception, is logged and rethrown.
                        If ex.InnerException Is Nothing OrElse ex.InnerException.Message <> "The remote server returned an error: (404) Not Found." Then
                            logMessage("********** ERROR INNER EXCEPTION: (deleteEvents [immediateDelete] ) " & ex.Message, 0, "")
                            Throw New Exception(ex.Message)
                        End If

                    End Try
                    logMessage("    COMPLETED - deleteEvents  [immediateDelete]" & vbNewLine, 2, "")
                Else
                    logMessage("    STARTING - deleteEvents", 2, "")
                    For Each eventElement As XmlElement In responseItemsXML.SelectNodes("response/folder/delete/event")
                        If myService.Credentials Is Nothing Then
                            myService.setUserCredentials(msGoogleUserID, msGooglePassword)
                        End If

                        ' Elements with no dataStoreItemID or an empty one were never synced to
                        ' Google and are skipped.
                        If Not eventElement.SelectSingleNode("dataStoreItemID") Is Nothing Then
                            If eventElement.SelectSingleNode("dataStoreItemID").InnerText <> "" Then
                                Try
                                    folderID = New Uri(eventElement.SelectSingleNode("dataStoreItemID").InnerText)
                                    gEvent = myService.Get(folderID.ToString)
                                    gEvent.Delete()

                                Catch ex As Exception

                                    ' Without an inner exception, a redirect message is also
                                    ' ignored. Other errors are rethrown, and the outer catch then
                                    ' ends the loop, so the remaining deletes are not attempted.
                                    If ex.InnerException Is Nothing Then
                                        If Not ex.Message.Contains("Execution resulted in a redirect from http") Then
                                            logMessage("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message, 0, "")
                                            Throw New Exception("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message)
                                        End If
                                    Else
                                        If ex.InnerException.Message <> "The remote server returned an error: (404) Not Found." Then
                                            logMessage("********** ERROR INNER EXCEPTION: (deleteEvents) " & ex.Message, 0, "")
                                            Throw New Exception(ex.Message)
                                        End If
                                    End If
                                End Try
                            End If
                        End If
                    Next
                    logMessage("    COMPLETED - deleteEvents" & vbNewLine, 2, "")
                End If
            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION: (deleteEvents) " & ex.Message, 0, "")
            End Try
        End Sub


        ''' <summary>
        ''' Deletes the Google entry recorded for this calendar row in this folder, then marks its
        ''' tSyncItem row with both deletion flags and the current UTC time. The update runs only
        ''' after Get and Delete succeed, so a failed delete leaves the sync row unchanged. 404 and
        ''' redirect failures are then ignored quietly, other failures are logged, and none are
        ''' rethrown.
        ''' </summary>
        Public Overloads Sub deleteEvents(ByVal dr As DataRow, ByVal folder As DataRow)

            Try
                logMessage("    STARTING - deleteEvents(dataRow)", 2, "")

                d.RemoveParameters(False)
                d.AddParameter("@SyncFolderKey", folder("GoogleSyncFolderKey"), 0, 0)

                Dim syncItem As DataRow = d.ExecuteDataRow("sptSyncFolderGetSingle")
                If Not syncItem Is Nothing Then
                    ' Check to see if the record has already been synced and update or add as necessary
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", dr("companyKey"), 0, 0)
                    d.AddParameter("@CalendarKey", dr("calendarKey"), 0, 0)
                    d.AddParameter("@ApplicationFolderKey", folder("CMFolderKey"), 0, 0)

                    Dim syncItemStore As DataRow = d.ExecuteDataRow("sptSyncItemGetCalendarEvent")

                    If Not syncItemStore Is Nothing Then
                        ' Append the data
                        Dim DataStoreId As String = syncItemStore("DataStoreItemID")
                        Dim eventUri As Uri

                        ' Credentials come from the folder row, passed through u.Decrypt, and are
                        ' set only when myService has none.
                        If myService.Credentials Is Nothing Then
                            myService.setUserCredentials(folder("GoogleUserID"), u.Decrypt(folder("GooglePassword"), True, False))
                        End If

                        eventUri = New Uri(DataStoreId)

                        Dim gEvent As EventEntry = myService.Get(eventUri.ToString)
                        gEvent.Delete()

                        ' Update the sync directory to show deleted
                        Dim strSQL As String = "update tSyncItem set ApplicationDeletion = 1, DataStoreDeletion = 1, LastSync = @LastSync where " & _
                            "ApplicationFolderKey = @ApplicationFolderKey and ApplicationItemKey = @ApplicationItemKey" & _
                            " and DataStoreItemID = @DataStoreItemID and CompanyKey = @CompanyKey"

                        d.RemoveParameters(False)
                        d.AddParameter("@LastSync", DateTime.UtcNow, 0, 0)
                        d.AddParameter("@ApplicationFolderKey", syncItemStore("ApplicationFolderKey"), 0, 0)
                        d.AddParameter("@ApplicationItemKey", syncItemStore("ApplicationItemKey"), 0, 0)
                        d.AddParameter("@DataStoreItemID", syncItemStore("DataStoreItemID"), 0, 0)
                        d.AddParameter("@CompanyKey", syncItemStore("CompanyKey"), 0, 0)
                        ' The row is matched on folder key, item key, data store URI and company
                        ' key, all taken from the sync item just read.
                        d.ExecNonQuery(CommandType.Text, strSQL, True)

                    Else
                        logMessage("    No items in tSyncItme - deleteEvents(dataRow)" & vbNewLine, 2, "")

                    End If

                Else
                    logMessage("    No item to delete - deleteEvents(dataRow)" & vbNewLine, 2, "")

                End If

                logMessage("    COMPLETED - deleteEvents(dataRow)" & vbNewLine, 2, "")

            Catch ex As Exception
                If ex.InnerException Is Nothing Then
                    If Not ex.Message.Contains("Execution resulted in a redirect from http") Then
                        logMessage("********** ERROR INNER EXCEPTION NOTHING: (deleteEvents) " & ex.Message, 0, "")
                    End If
                Else
                    If ex.InnerException.Message <> "The remote server returned an error: (404) Not Found." Then
                        logMessage("********** ERROR INNER EXCEPTION: (deleteEvents(DataRow)) " & ex.Message, 0, "")
                    End If
                End If
            End Try
        End Sub

        ''' <summary>	
        ''' This function is use to check if the deletion of each item.
        ''' </summary>	
        ''' <param name="folder">folder</param>	
        ''' <remarks></remarks>	
        Public Overrides Sub getCheckForDeletes(ByVal folder As XmlNode, ByVal mode As String)
            ' Lists every live entry of the folder in allDSEventsXML as a checkForDelete element
            ' with its URI and UTC update time. The first query expands recurring series into
            ' single instances within a window that depends on mbFirstSync, so getEvents must have
            ' run before. The second lists unexpanded entries so series masters are included,
            ' skipping URIs already listed. Any failure calls addError and throws a generic
            ' exception.
            Dim entityCheck As New EntityCheck
            Dim uniqueList As Hashtable = New Hashtable
            Try
                logMessage("    STARTING - getEventsDelete", 2, "")

                Dim query As EventQuery = New EventQuery(folder.SelectSingleNode("folderID").InnerText)
                Dim recurQuery As EventQuery
                Dim events As EventEntry
                Dim feedGoogle As EventFeed
                Dim xmlStr As New Text.StringBuilder
                ' First sync covers 24 months back to 2 years ahead, with up to 5000 entries.
                ' Later syncs cover 3 months back to 1 year ahead, with up to 2500.
                If mbFirstSync Then
                    query.StartTime = Now.AddMonths(-24)
                    query.EndTime = Now.AddYears(2)
                    query.SingleEvents = True
                    query.NumberToRetrieve = 5000
                Else
                    query.StartTime = Now.AddMonths(-3)
                    query.EndTime = Now.AddYears(1)
                    query.SingleEvents = True
                    query.NumberToRetrieve = 2500
                End If
                If myService.Credentials Is Nothing Then
                    myService.setUserCredentials(msGoogleUserID, msGooglePassword)
                End If

                feedGoogle = myService.Query(query)

                ' mode is a string compared with the integer MODE_EVENT. Any other mode skips this
                ' loop, and only the unexpanded entries below are listed.
                Select Case mode
                    Case MODE_EVENT
                        logMessage("    Check for delete count = " & feedGoogle.Entries.Count, 1, "")
                        For i As Integer = 0 To feedGoogle.Entries.Count - 1
                            logMessage("    " & i.ToString & " of " & (feedGoogle.Entries.Count - 1), 2, "")
                            events = feedGoogle.Entries(i)

                            If Not events.Status.Value.Contains("canceled") Then

                                ' entityCheck is reused for every entry. This works because
                                ' appendCheckForDeletes turns it into text immediately.
                                entityCheck.permanentURL = events.SelfUri.ToString
                                entityCheck.lastModified = CDate(events.Updated.ToString)
                                xmlStr.Append(appendCheckForDeletes(entityCheck))
                                ' uniqueList records each listed URI so the second query does not
                                ' list it again.
                                uniqueList.Add(entityCheck.permanentURL, entityCheck.permanentURL)
                            End If
                            events = Nothing
                        Next

                End Select
                ' allDSEventsXML is replaced here, not appended to, so earlier content is dropped
                ' before the second query adds to it.
                allDSEventsXML = xmlStr.ToString

                ' Second call for recurring events (found earlier calls did not get the recurring events
                ' (original idea did not work)
                recurQuery = New EventQuery(folder.SelectSingleNode("folderID").InnerText)
                ' No time window or count is set on this query, and SingleEvents False returns
                ' series as single entries.
                recurQuery.SingleEvents = False

                feedGoogle = myService.Query(recurQuery)
                logMessage("    Check for delete count (Add Recurring Events) = " & feedGoogle.Entries.Count, 1, "")
                For i As Integer = 0 To feedGoogle.Entries.Count - 1
                    logMessage("    " & i.ToString & " of " & (feedGoogle.Entries.Count - 1), 2, "")
                    events = feedGoogle.Entries(i)

                    If Not events.Status.Value.Contains("canceled") Then

                        If Not uniqueList.ContainsKey(events.SelfUri.ToString) Then
                            entityCheck.permanentURL = events.SelfUri.ToString
                            entityCheck.lastModified = CDate(events.Updated.ToString)
                            ' Appended directly to the field, after the expanded list written
                            ' above.
                            allDSEventsXML += appendCheckForDeletes(entityCheck)
                            uniqueList.Add(entityCheck.permanentURL, entityCheck.permanentURL)
                        End If

                    End If
                    events = Nothing
                Next

                recurQuery = Nothing
                feedGoogle = Nothing

                logMessage("    COMPLETED - getEventsDelete", 2, "")

            Catch ex As Exception
                logMessage("      EXCEPTION ERROR - in getEventsDelete", 2, "")
                addError("ERROR - trying to get getEventsDelete")
                ' The rethrown message replaces the original one, which only reaches the log as
                ' the generic entry above.
                Throw New Exception("Error Trying to getEventsDelete - process should skip current userkey")
            End Try

        End Sub

        ''' <summary>
        ''' item is late-bound, and VB resolves member names without regard to case, so PermanentUrl
        ''' and LastModified reach the EntityCheck properties. An entry gives
        ''' &lt;checkForDelete&gt;&lt;dataStoreItemID&gt;&lt;![CDATA[uri]]&gt;&lt;/dataStoreItemID&gt;&lt;lastModified&gt;&lt;![CDATA[time]]&gt;&lt;/lastModified&gt;&lt;/checkForDelete&gt;.
        ''' The time is converted to UTC and written with the current culture's default date format.
        ''' </summary>
        Private Function appendCheckForDeletes(ByVal item As Object) As String
            Try
                If Not mbDebug Then logMessage("      STARTING - appendCheckForDeletes", 2, "")
                Return "<checkForDelete><dataStoreItemID><![CDATA[" & item.PermanentUrl & "]]></dataStoreItemID><lastModified><![CDATA[" & item.LastModified.ToUniversalTime & "]]></lastModified></checkForDelete>"

            Catch ex As Exception
                logMessage("********** ERROR EXCEPTION (appendCheckForDeletes) : " & ex.Message, 0, "")
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns folderXML as left by getGoogleFolders or appendExFolder, which is the same text
        ''' buildRequest inserts.
        ''' </summary>
        Public Function getFoldersXML() As String
            Return folderXML
        End Function

        ''' <summary>
        ''' Returns the text from the last buildRequest, which makes it possible to inspect exactly
        ''' what HTTPSend was given.
        ''' </summary>
        Public Function getRequestXML() As String
            Return requestXML
        End Function

        ''' <summary>	
        ''' This function is use to set all the data and send to the address that has been set.
        ''' </summary>	
        ''' <param name="strEndPoint">string end point of address url </param>	
        ''' <param name="strPostData">post data </param>	
        ''' <param name="strPort">port number</param>	
        ''' <param name="strUseSSL">set if used a ssl address</param>	
        ''' <param name="oSendHeaders">header </param>	
        ''' <param name="strMethod">type of method </param>	
        ''' <param name="strUID">username</param>	
        ''' <param name="strPWD">password</param>	
        ''' <returns>result</returns>	
        ''' <remarks></remarks>	
        Public Shared Function HTTPSend(ByVal strEndPoint As String, Optional ByVal strPostData As String = "", Optional ByVal strPort As String = "", Optional ByVal strUseSSL As String = "", Optional ByVal oSendHeaders As WebHeaderCollection = Nothing, Optional ByVal strMethod As String = "POST", Optional ByVal strUID As String = "", Optional ByVal strPWD As String = "") As String
            ' Hands strEndPoint, strPostData, the fixed path /dataExchange/googlesync.aspx, the
            ' port and the SSL flag to a new Utilities instance's MS_HTTPPost, and returns its
            ' result. An empty port becomes 80 and an empty SSL value becomes False. Otherwise
            ' strUseSSL must convert with CBool, such as True or 1, and strPort with CInt. Any
            ' failure is rethrown with a COMMUNICATIONS prefix.
            Try
                If strPort = "" Then
                    strPort = "80"
                End If
                If strUseSSL = "" Then strUseSSL = False

                Dim u As New Utilities
                Return u.MS_HTTPPost(strEndPoint, strPostData, "/dataExchange/googlesync.aspx", CInt(strPort), CBool(strUseSSL))
            Catch ex As Exception
                Throw New Exception("COMMUNICATIONS: " & ex.Message & " " & Erl)
            End Try
        End Function


        ''' <summary>	
        ''' This function is used to create exceptionEvent
        ''' </summary>	
        ''' <param name="uid">uid</param>	
        ''' <param name="pwd">pwd</param>	
        ''' <param name="calendar">calendar</param>	
        ''' <param name="originalID">originalid</param>	
        ''' <remarks></remarks>	
        Public Shared Sub createExceptionEvent(ByVal uid As String, ByVal pwd As String, ByVal calendar As String, ByVal originalID As String)
            ' Inserts a fixed half-hour timed event with constant title, body and location as an
            ' exception instance of originalID, into the calendar feed URI given. It uses a new
            ' service and the supplied credentials. The OriginalEvent time names the series
            ' occurrence being replaced, and the When gives its new time. A failed insert is shown
            ' with MsgBox.
            Dim gEvent As EventEntry = New EventEntry()
            Dim service As CalendarService = New Google.GData.Calendar.CalendarService("example1")

            gEvent.Title.Text = "Tester Recurring Modified Event"
            gEvent.Content.Content = "Body"
            Dim loc As Where = New Where()
            loc.ValueString = "My Place"
            gEvent.Locations.Add(loc)

            Dim startDate As DateTime
            Dim endDate As DateTime

            startDate = New DateTime(2010, 1, 29)
            endDate = New DateTime(2010, 1, 30)

            Dim gWhen As New Google.GData.Extensions.When(New DateTime(2010, 1, 29, 8, 0, 0), New DateTime(2010, 1, 29, 8, 30, 0), False)

            gEvent.Times.Add(gWhen)

            Dim insertUri As Uri = New Uri(calendar)

            If service.Credentials Is Nothing Then
                service.setUserCredentials(uid, pwd)
            End If

            Dim original As Google.GData.Extensions.OriginalEvent = New Google.GData.Extensions.OriginalEvent()
            original.IdOriginal = originalID
            Dim whens As Google.GData.Extensions.When = New Google.GData.Extensions.When()
            whens = New Google.GData.Extensions.When(New DateTime(2010, 1, 26, 8, 0, 0), New DateTime(2010, 1, 26, 8, 30, 0), False)


            original.OriginalStartTime = whens
            gEvent.OriginalEvent = original

            Try
                Dim newEntry As AtomEntry = service.Insert(insertUri, gEvent)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


        End Sub

        ''' <summary>	
        ''' This function is use to create reccurring event
        ''' </summary>	
        ''' <param name="uid">uid</param>	
        ''' <param name="pwd">pwd</param>	
        ''' <param name="calendar">calendar</param>	
        ''' <remarks></remarks>	
        Public Shared Sub createRecurringEvent(ByVal uid As String, ByVal pwd As String, ByVal calendar As String)
            Dim gEvent As EventEntry = New EventEntry()
            Dim service As CalendarService = New Google.GData.Calendar.CalendarService("example1")

            ' A GoogleSyncV1 with an empty address is created only to reach the instance method
            ' FormatICSDate.
            Dim u As GoogleSyncV1 = New GoogleSyncV1("")

            gEvent.Title.Text = "Tester Recurring"
            gEvent.Content.Content = "Body"
            Dim loc As Where = New Where()
            loc.ValueString = "My Place"
            gEvent.Locations.Add(loc)

            Dim startDate As DateTime
            Dim endDate As DateTime

            startDate = New DateTime(2010, 1, 26, 8, 0, 0)
            endDate = New DateTime(2010, 1, 26, 8, 30, 0)

            Dim RECUR_DTSTART As String
            Dim RECUR_DTEND As String
            RECUR_DTSTART = "DTSTART;VALUE=DATE:" & u.FormatICSDate(startDate, False) & vbNewLine
            RECUR_DTEND = "DTEND;VALUE=DATE:" & u.FormatICSDate(endDate, False) & vbNewLine

            Dim RECUR_RRULE_FREQ As String = "FREQ=DAILY"

            Dim RECUR_RRULE_RANGEEND As String = ""

            RECUR_RRULE_RANGEEND = "UNTIL=" & u.FormatICSDate(New DateTime(2010, 1, 29), False) & ""

            Dim gRecurrence As String = "DTSTART;VALUE=DATE:20100126\r\nDTEND;VALUE=DATE:20100127\r\nRRULE:FREQ=DAILY;UNTIL=20100129;WKST=Su\r\n"

            Dim gRecurrence3 As String = "DTSTART:20100311T130000" & vbNewLine & _
            "DTEND:20100311T133000" & vbNewLine & _
            "RRULE:FREQ=DAILY;WKST=SU;UNTIL=20100319"

            Dim gRecurrence4 As String = "DTSTART;TZID=America/Chicago:20100311T100000Z" & vbNewLine & "DTEND;TZID=America/Chicago:20100311T110000Z" & vbNewLine & _
                "RRULE:FREQ=WEEKLY;WKST=SU;UNTIL=20100326;BYDAY=TH"

            Dim RECUR_RRULE As String = "RRULE:" & RECUR_RRULE_FREQ & ";" & RECUR_RRULE_RANGEEND & vbNewLine

            gRecurrence = RECUR_DTSTART & RECUR_DTEND & RECUR_RRULE


            Dim recur As New Google.GData.Extensions.Recurrence
            ' The event's recurrence is gRecurrence4: a weekly rule on Thursdays with
            ' TZID-qualified DTSTART and DTEND and an UNTIL date. It is inserted into the calendar
            ' URI given, and errors go to MsgBox.
            recur.Value = gRecurrence4
            gEvent.Recurrence = recur

            Dim insertUri As Uri = New Uri(calendar)

            If service.Credentials Is Nothing Then
                service.setUserCredentials(uid, pwd)
            End If

            Try
                Dim newEntry As AtomEntry = service.Insert(insertUri, gEvent)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try


        End Sub
        ''' <summary>	
        ''' This function is use to get event details which consists of created date, updated date, and the uid.
        ''' </summary>	
        ''' <param name="uid">uid</param>	
        ''' <param name="pwd">pwd</param>	
        ''' <param name="datastore">datastore</param>	
        ''' <returns>eventDetails</returns>	
        ''' <remarks></remarks>	
        Public Shared Function getEventDetails(ByVal uid As String, ByVal pwd As String, ByVal datastore As String) As EventDetails
            ' Fetches one entry by its URI with a new service and copies its fields as strings.
            ' Without Times, allDay and both dates stay empty. updatedDate is converted to UTC,
            ' while createdDate and the times are the entry's own values. A missing recurrence
            ' gives an empty string.
            Dim gEvent As EventEntry
            Dim service As CalendarService = New Google.GData.Calendar.CalendarService("example1")

            If service.Credentials Is Nothing Then
                service.setUserCredentials(uid, pwd)
            End If

            Dim eventDetails As New EventDetails
            Dim folderID As Uri
            folderID = New Uri(datastore)
            gEvent = service.Get(folderID.ToString)


            If gEvent.Times.Count > 0 Then
                eventDetails.allDay = gEvent.Times(0).AllDay
                eventDetails.startDate = gEvent.Times(0).StartTime.ToString
                eventDetails.endDate = gEvent.Times(0).EndTime.ToString
            Else
                eventDetails.allDay = ""
                eventDetails.startDate = ""
                eventDetails.endDate = ""
            End If

            eventDetails.createdDate = gEvent.Published.ToString
            eventDetails.location = gEvent.Locations(0).ValueString
            eventDetails.subject = gEvent.Title.Text
            eventDetails.updatedDate = gEvent.Updated.ToUniversalTime.ToString
            eventDetails.uid = gEvent.Uid.Value.ToString

            If gEvent.Recurrence Is Nothing Then
                eventDetails.recurrence = ""
            Else
                eventDetails.recurrence = gEvent.Recurrence.Value
            End If

            eventDetails.visibility = gEvent.EventVisibility.Value
            eventDetails.status = gEvent.EventTransparency.Value

            Return eventDetails

        End Function


        ''' <summary>	
        ''' Temporary Class for object testing
        ''' </summary>	
        ''' <remarks></remarks>	
        Private Class EntityCheck
            ''' <summary>
            ''' Holds an entry's URI and update time while getCheckForDeletes turns it into a
            ''' checkForDelete element.
            ''' </summary>
            Private _permUrl As String
            Private _lastMod As Date
            Public Property permanentURL() As String
                Get
                    Return _permUrl
                End Get
                Set(ByVal value As String)
                    _permUrl = value
                End Set
            End Property
            Public Property lastModified() As Date
                Get
                    Return _lastMod
                End Get
                Set(ByVal value As Date)
                    _lastMod = value
                End Set
            End Property
        End Class

#End Region

        ''' <summary>
        ''' Plain string holder filled by getEventDetails. The constructor sets each of its fields
        ''' to an empty string, so fields left unfilled read as empty text.
        ''' </summary>
        Public Class EventDetails
            Public allDay As String
            Public startDate As String
            Public endDate As String
            Public createdDate As String
            Public location As String
            Public subject As String
            Public updatedDate As String
            Public uid As String
            Public recurrence As String
            Public visibility As String
            Public status As String

            Public Sub New()
                allDay = ""
                startDate = ""
                endDate = ""
                createdDate = ""
                location = ""
                subject = ""
                updatedDate = ""
                uid = ""
                recurrence = ""
                visibility = ""
                status = ""
            End Sub

        End Class

    End Class
End Namespace
