' Synchronizes each user's mapped folders between a web site and Google, with two posts to the
' site per folder. synchronize asks the site for users and their folders, then picks a
' GoogleSyncV1 or GoogleSyncV3 helper for each folder based on its apiVersion. The helper gathers
' Google data, which is posted as a "Sync" request. The site's reply is applied back through the
' helper, and a "Commit" request that echoes that reply is posted. Each request is assembled from
' string fragments: initRequestXML clears them, the generate* methods append to them, and
' buildRequest concatenates them, so that order must be kept for every request. Folders with more
' than five login attempts get an "email" request, sent at most once per calendar day, instead of
' a sync.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Windows.Forms
Imports Google
Imports Google.GData
Imports Google.GData.Extensions
Imports Google.GData.Calendar
Imports EWSoftware.PDI
Imports System.DirectoryServices
Imports EWSoftware.PDI.Data
Imports GALTEVIO.Framework.Activation
Imports System.Text.RegularExpressions

Namespace Sync
''' <summary>
'''     GoogleSync functionality for syncing Calendar Events from Web into Google Calendars
''' </summary>
'''
Public Class GoogleSyncEngine

#Region "Enumerations"
    ''' <summary>
    ''' Levels are ordered: logMessage writes a message only when its level is not greater than
    ''' miLoggingLevel. With miLoggingLevel = detail (2), errors, abbreviated and detail messages
    ''' are all written. logMessage only has cases for errors, abbreviated and detail, so an extreme
    ''' message passes the filter but matches no branch.
    ''' </summary>
    Public Enum loggingLevel
        errors = 0
        abbreviated = 1
        detail = 2
        extreme = 3
    End Enum
#End Region

#Region "Constants"

    Private Const MODE_CONTACT As Integer = 1
    ''' <summary>
    ''' Passed to the helper's getCheckForDeletes for calendar folders; matches the value
    ''' dbFolderType returns for "tcalendar".
    ''' </summary>
    Private Const MODE_EVENT As Integer = 2
    ''' <summary>
    ''' generateAuth encrypts this value into the &lt;authentication&gt; element of every request
    ''' sent to the site.
    ''' </summary>
    Private Const AUTH_KEY As String = "YOUR_AUTH_KEY"
#End Region

#Region "Properties"
    ''' <summary>
    ''' Holds the site's reply to the Sync request. The children of its response element are copied
    ''' into the Commit request.
    ''' </summary>
    Private responseItemsXML As XmlDocument
    ''' <summary>
    ''' Used as the For Each variables of synchronize, so the current user and folder nodes stay
    ''' visible to the rest of the class while the loops run.
    ''' </summary>
    Private user As XmlElement
    Private folder As XmlElement
    Private settingsXML As XmlDocument = New XmlDocument
    ''' <summary>
    ''' Holds the users-and-folders reply from requestUsers; ping also loads into it. It is the
    ''' owner document for the fragments built in synchronize, and appendExFolder looks up
    ''' credentials in it.
    ''' </summary>
    Private responseXML As XmlDocument
    ''' <summary>
    ''' Fragments cleared by initRequestXML and concatenated by buildRequest. folderXML is left with
    ''' an open &lt;folder&gt; element that buildRequest closes.
    ''' </summary>
    Private requestXML, foldersXML, eventsXML, actionXML, authXML, keysXML, versionXML, folderXML, allDSEventsXML As String
    Private manualMode As Boolean = False
    Private mbSuccessfulLogin As Boolean
    ''' <summary>
    ''' When non-empty, synchronize processes only the user whose applicationUserKey attribute
    ''' equals this text. When empty, every user is processed.
    ''' </summary>
    Private msLoggingKey As String = ""
    ''' <summary>
    ''' mlUserKey and mlTimeZoneIndex come from the current user node. mlCompanyKey is decrypted
    ''' from the companyKey attribute of response/folders. All of them are written into the key
    ''' block by generateKeys.
    ''' </summary>
    Private mlUserKey, mlCompanyKey, mlTimeZoneIndex As Long
    ''' <summary>
    ''' Taken from the current folder node; generateKeys sends it only with an email.
    ''' </summary>
    Private mlCMFolderKey As Long
    Private u As Utilities = New Utilities
    Private mbDebug As Boolean = False
    ''' <summary>
    ''' Host and path with the scheme stripped; every HTTPSend call receives this as its endpoint.
    ''' msWebFullURL keeps the scheme and is passed to the helpers and to the &lt;server&gt;
    ''' element.
    ''' </summary>
    Private msWebURL As String = "localhost/dorlemex105"
    Private msWebFullURL As String = "localhost/dorlemex105"
    ''' <summary>
    ''' Kept as a string because HTTPSend converts it with CBool. loadSettings stores Boolean True
    ''' here, which becomes "True". An empty value is read as False by HTTPSend.
    ''' </summary>
    Private msWebSSL As String = ""
    Private msWebPort As String = "80"
    Private msSystemEmail As String = ""
    Private mbExSSL As Boolean = False
    Private msGoogleUserID As String = ""
    Private msGooglePassword As String = ""
    Private msDORLEMEXUserID As String = ""
    Private myService As CalendarService = New CalendarService("DORLEMEXGoogleSync")
    Private [this] As Object
    Private txtWatch As TextBox
    Private miLoggingLevel As Integer = loggingLevel.abbreviated
    ''' <summary>
    ''' When true, synchronize reads the users reply from requestUsers.xml in the base directory
    ''' instead of asking the site, and skips every Sync and Commit post.
    ''' </summary>
    Private mbInstallSiteDebug As Boolean = False
    Private exceptionList As New EventExceptions
    Private mbGooglePerformanceLog As Boolean = False
    ''' <summary>
    ''' Compared against 5 in synchronize: 0 to 5 attempts sync normally, 6 or more take the email
    ''' path.
    ''' </summary>
    Private mlLoginAttempts As Integer
    ''' <summary>
    ''' Above zero, requestUsers asks for "getSingleUser" instead of "getUsers", and buildRequest
    ''' adds a &lt;singleFolderKey&gt; element to every request.
    ''' </summary>
    Private mlApplicationFolderKey As Long = 0
    ''' <summary>
    ''' Replaced for each folder. Once set, buildRequest appends its events, all-events and
    ''' exception XML to every later request, including Commit, unauthorized and email requests.
    ''' </summary>
    Private gSync As GoogleSyncBase
    ''' <summary>
    ''' Set only by the constructor that calls loadSettings. The constructor that takes the URL
    ''' directly leaves it False.
    ''' </summary>
    Public settingsLoaded As Boolean = False

#End Region

    ''' <summary>
    ''' Set True when loadSettings starts and cleared in synchronize's Finally or on a loadSettings
    ''' failure. After a successful load it stays True until a synchronize call finishes.
    ''' </summary>
    Public inProcess As Boolean = False

#Region "Settings"

    ''' <summary>
    ''' load syncSettings
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function loadSettings(obSettings As Object) As Boolean
        ' Declared outside the Try so the Catch can close the reader if parsing fails partway.
        Dim fReader As System.IO.StreamReader = Nothing
        Try

            inProcess = True
            Dim fileData As String
            Dim fName As System.IO.FileInfo
            ' If this file does not exist, the method returns True without reading obSettings at
            ' all, so the URL, SSL and port keep their defaults.
            Dim fPath As String = AppDomain.CurrentDomain.BaseDirectory.ToString & "TaskManagerConfig.xml"

            fName = New System.IO.FileInfo(fPath)
            If fName.Exists() Then
                fReader = New System.IO.StreamReader(fPath)
                fileData = fReader.ReadToEnd()

                If fileData IsNot Nothing Then
                    settingsXML = New XmlDocument
                    settingsXML.LoadXml(fileData)
                    ' Elements in the config file are in this namespace, so every XPath below must
                    ' use the "s" prefix; unprefixed names would match nothing.
                    Dim ns As New XmlNamespaceManager(settingsXML.NameTable)
                    ns.AddNamespace("s", "http://tempuri.org/Data.xsd")
                    ' obSettings is late-bound. When it is Nothing, as with the default
                    ' constructor, this line throws and the method returns False, provided the
                    ' config file exists.
                    msWebFullURL = obSettings.WebPublicSiteAddress
                    msWebURL = obSettings.WebPublicSiteAddress.Replace("http://", "").Replace("https://", "")
                    If obSettings.WebPublicSiteAddress.Contains("https://") Then
                        msWebSSL = True
                        msWebPort = 443
                    End If
                    ' Each setting is read from the SiteSetting whose SiteID matches
                    ' obSettings.SiteID; a missing node leaves the field's default. The InnerText
                    ' is converted implicitly to Integer, so non-numeric text throws and makes the
                    ' method return False.
                    If settingsXML.SelectSingleNode("s:Data/s:SiteSetting[s:SiteID='" & obSettings.SiteID & "']/s:GoogleLoggingLevel", ns) IsNot Nothing Then
                        miLoggingLevel = settingsXML.SelectSingleNode("s:Data/s:SiteSetting[s:SiteID='" & obSettings.SiteID & "']/s:GoogleLoggingLevel", ns).InnerText
                    End If
                    If settingsXML.SelectSingleNode("s:Data/s:SiteSetting[s:SiteID='" & obSettings.SiteID & "']/s:GoogleLoggingKey", ns) IsNot Nothing Then
                        msLoggingKey = settingsXML.SelectSingleNode("s:Data/s:SiteSetting[s:SiteID='" & obSettings.SiteID & "']/s:GoogleLoggingKey", ns).InnerText
                    End If

                    If settingsXML.SelectSingleNode("s:Data/s:SiteSetting[s:SiteID='" & obSettings.SiteID & "']/s:GoogleInstallSiteDebug", ns) IsNot Nothing Then
                        ' Convert.ToBoolean accepts only "True" or "False", in any case; any other
                        ' text throws, and the method returns False.
                        mbInstallSiteDebug = Convert.ToBoolean(settingsXML.SelectSingleNode("s:Data/s:SiteSetting[s:SiteID='" & obSettings.SiteID & "']/s:GoogleInstallSiteDebug", ns).InnerText)
                    End If
                End If
                fReader.Close()
            End If

            fReader = Nothing
            fName = Nothing
        Catch ex As Exception
            If fReader IsNot Nothing Then fReader.Close()
            ' Logged at level 0 so the message passes the logging-level filter whatever
            ' miLoggingLevel is.
            logMessage("LoadSettings" + ex.Message, 0, "")
            inProcess = False
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Reads settings from the config file and obSettings; the outcome is kept in settingsLoaded.
    ''' </summary>
    Public Sub New(Optional obSettings As Object = Nothing)
        settingsLoaded = loadSettings(obSettings)
    End Sub

    ''' <summary>
    ''' Sets fields directly without reading the config file. msWebSSL and msWebPort keep their
    ''' defaults here even for an https address, and settingsLoaded stays False.
    ''' </summary>
    Public Sub New(webPublicSiteAddress As String, Optional applicationFolderKey As Long = 0, Optional loggingKey As String = "", Optional loggingLevel As Integer = loggingLevel.abbreviated)
        msWebFullURL = webPublicSiteAddress
        msWebURL = webPublicSiteAddress.Replace("http://", "").Replace("https://", "")
        msLoggingKey = loggingKey
        miLoggingLevel = loggingLevel
        mlApplicationFolderKey = applicationFolderKey
    End Sub

#End Region

    ''' <summary>
    '''     Starts the sync process
    ''' </summary>
    '''<example>
    '''     Dim gSync As New GoogleSyncEngine
    '''     gSync.synchronize()
    '''</example>
    ''' 

    Public Sub synchronize(Optional mode As String = "", Optional ByRef functionPtr As Object = Nothing, Optional level As Integer = GoogleSyncEngine.loggingLevel.abbreviated)
        Try

            ' Only "manual" changes anything. Nothing in the class sets manualMode back to False,
            ' so screen output stays on for the instance's lifetime.
            initMode(mode)
            logMessage("* STARTING Validating Connection Info", loggingLevel.abbreviated, "")
            ' validateConnection either returns True or throws. A throw reaches the outer Catch,
            ' which logs it and rethrows.
            If validateConnection() Then
                logMessage("* COMPLETED Validating Connection Info" + vbCrLf, loggingLevel.abbreviated, "")
                logMessage("* STARTING requestUsers function", loggingLevel.abbreviated, "")
                If mbInstallSiteDebug Then
                    ' The users reply is read from a local file. initRequestXML runs first because
                    ' it creates responseXML, which LoadXml needs.
                    Dim fReaderRequestUsers As New System.IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory.ToString & "requestUsers.xml")
                    Dim responseRequestUsers As String = fReaderRequestUsers.ReadToEnd()
                    fReaderRequestUsers.Close()
                    initRequestXML()
                    responseXML.LoadXml(responseRequestUsers)
                    msSystemEmail = u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "systemEmail")
                    mlCompanyKey = CLng(u.Decrypt(u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "companyKey"), True))
                Else
                    ' On failure the method exits; the Finally block still clears inProcess.
                    If Not requestUsers() Then
                        logMessage(" ERROR: Cannot retrieve users from the web site.  No folder mappings.", loggingLevel.errors, "")
                        Exit Sub
                    End If
                End If
                If responseXML IsNot Nothing Then
                    If Len(responseXML.OuterXml) > 0 Then

                        logMessage("* COMPLETED requestUsers function" + vbCrLf, loggingLevel.abbreviated, "")

                        ' Each response/folders element is one user. Its attributes supply the
                        ' keys, and its folder children are the mapped folders.
                        For Each user In responseXML.SelectNodes("response/folders")

                            Try
                                ' Or evaluates both sides, so the applicationUserKey attribute
                                ' must exist even when msLoggingKey is empty. A missing attribute
                                ' raises an exception that the Catch below does not tolerate,
                                ' which ends the whole run.
                                If user.SelectSingleNode("@applicationUserKey").Value = msLoggingKey Or msLoggingKey.Length = 0 Then

                                    ' The attribute is decrypted and converted implicitly to Long.
                                    ' appendExFolder later matches this value against
                                    ' applicationUserKey attributes.
                                    mlUserKey = u.Decrypt((u.XMLGetAttrValue(user, "userKey")), True)

                                    msDORLEMEXUserID = u.XMLGetAttrValue(user, "dorlemexID")


                                    ' Passed to the helper's constructor for the folders of this
                                    ' user.
                                    mlTimeZoneIndex = CLng(u.XMLGetAttrValue(user, "timeZoneIndex"))

                                    logMessage("START~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~" & mlUserKey.ToString, loggingLevel.abbreviated, "")

                                    If user.SelectSingleNode("folder") IsNot Nothing Then

                                        logMessage("   STARTING - Folder Loop ( " & user.SelectNodes("folder").Count.ToString & " Folders )", loggingLevel.abbreviated, "")

                                        For Each folder In user.SelectNodes("folder")

                                            mlCMFolderKey = u.XMLGetNodeValue(folder.SelectSingleNode("."), "applicationCMFolderKey")
                                            ' loginAttempts is read with 0 as the fallback value
                                            ' given to OverrideBlank.
                                            mlLoginAttempts = u.OverrideBlank(u.XMLGetAttrValue(folder.SelectSingleNode("."), "loginAttempts"), 0)

                                            ' Example: loginAttempts 5 still syncs; 6 skips the
                                            ' sync and goes to the email branch below.
                                            If mlLoginAttempts <= 5 Then
                                                mbSuccessfulLogin = True
                                                logMessage("======= Current Folder: " & u.XMLGetNodeValue(folder.SelectSingleNode("."), "folderName") & " =======", loggingLevel.abbreviated, "")

                                                ' An apiVersion of 0 selects GoogleSyncV1. Any other
                                                ' number, such as 2 or 3, selects GoogleSyncV3.
                                                If u.OverrideBlank(u.XMLGetAttrValue(folder.SelectSingleNode("."), "apiVersion"), 0) = 0 Then
                                                    gSync = New GoogleSyncV1(msWebFullURL, 0, "", 1, mlTimeZoneIndex)

                                                Else
                                                    gSync = New GoogleSyncV3(msWebFullURL, 0, "", 1, mlTimeZoneIndex)

                                                End If
                                                logMessage("* Initialize Google Credentials", loggingLevel.abbreviated, "")
                                                gSync.initGoogleCred(folder)

                                                If mbSuccessfulLogin Then
                                                    logMessage("* STARTING sync", loggingLevel.abbreviated, "")
                                                    ' Start of the Sync request. The fragments are
                                                    ' cleared, then filled in the order buildRequest
                                                    ' expects. appendExFolder must run before
                                                    ' buildRequest so the helper's XML is wrapped in
                                                    ' <folders><folder>.
                                                    initRequestXML()
                                                    generateAction("Sync")
                                                    generateAuth()
                                                    generateKeys()
                                                    generateVersion()
                                                    appendExFolder(folder)
                                                    logMessage("   Current Folder Type: " & u.XMLGetNodeValue(folder.SelectSingleNode("."), "folderType", "MISSING - folderType node"), loggingLevel.abbreviated, "")
                                                    ' The type is compared in lower case: "tuser"
                                                    ' gathers contacts; "tcalendar" gathers events and
                                                    ' checks for deletes. Any other type gathers
                                                    ' nothing, but a Sync request is still built.
                                                    Select Case folder.SelectSingleNode("folderType").InnerText.ToString.ToLower

                                                        Case "tuser"

                                                            gSync.getContacts(folder)

                                                        Case "tcalendar"

                                                            gSync.getEvents(folder, "")
                                                            gSync.getCheckForDeletes(folder, MODE_EVENT)
                                                    End Select
                                                    logMessage("   COMPLETED - Folder Loop" & vbCrLf, loggingLevel.abbreviated, "")

                                                    buildRequest()
                                                    ' ++++++++++++++++++++
                                                    ' OTHER SYNC METHODS
                                                    ' ++++++++++++++++++++


                                                    If Not mbInstallSiteDebug Then

                                                        ' B --> REQUEST

                                                        logMessage("    B --> REQUEST: " & maskSecrets(requestXML), loggingLevel.detail, mlUserKey & "_B_Request_" & Now.Ticks)

                                                        logMessage("    STARTING - HTTPSend in sync", loggingLevel.abbreviated, "")

                                                        ' An empty reply makes LoadXml below throw "Root
                                                        ' element is missing." That message is tolerated by
                                                        ' the Catch, which skips the remaining folders of
                                                        ' this user and moves to the next user.
                                                        Dim response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)

                                                        logMessage("    COMPLETED - HTTPSend in sync" & vbCrLf, loggingLevel.abbreviated, "")

                                                        ' B --> RESPONSE

                                                        logMessage("    B --> RESPONSE: " & response, loggingLevel.detail, mlUserKey & "_B_Response_" & Now.Ticks)
                                                        responseItemsXML = New XmlDocument()
                                                        responseItemsXML.LoadXml(response)

                                                        ' ++++++++++++++++++++++++++++++++++++++++++++
                                                        'REQUEST A portion of processing
                                                        '++++++++++++++++++++++++++++++++++++++++++++
                                                        Select Case folder.SelectSingleNode("folderType").InnerText.ToString.ToLower

                                                            Case "tuser"

                                                                ' Contact changes from the reply are applied only
                                                                ' through GoogleSyncV3. A V1 contact folder still
                                                                ' receives the reply and sends the Commit, but
                                                                ' applies nothing.
                                                                If gSync.GetType Is GetType(GoogleSyncV3) Then
                                                                    gSync.addContacts(responseItemsXML)
                                                                    gSync.updateContacts(responseItemsXML)
                                                                    gSync.deleteContacts(responseItemsXML)
                                                                    gSync.batchContactsSend()
                                                                End If

                                                            Case "tcalendar"

                                                                ' Adds, updates and deletes are applied in this
                                                                ' order from the same reply document.
                                                                gSync.addEvents(responseItemsXML)
                                                                gSync.updateEvents(responseItemsXML)
                                                                gSync.deleteEvents(responseItemsXML, False)

                                                        End Select

                                                        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                                                        ' REQUEST C (commit) build and send.
                                                        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                                                        initRequestXML()
                                                        ' The Commit request reuses the user and company
                                                        ' keys from the Sync request. initRequestXML has
                                                        ' cleared folderXML, so buildRequest adds no
                                                        ' <folders> wrapper, but it still appends the
                                                        ' helper's XML.
                                                        generateAction("Commit")
                                                        generateAuth()
                                                        generateKeys()
                                                        generateVersion()

                                                        ' The fragment needs an owner document, so it is
                                                        ' created from responseXML. It takes the inner XML
                                                        ' of the Sync reply's response element, so the
                                                        ' Commit carries that reply's children without the
                                                        ' outer element.
                                                        Dim response_docfragment As XmlDocumentFragment = responseXML.CreateDocumentFragment()
                                                        response_docfragment.InnerXml = responseItemsXML.SelectSingleNode("response").InnerXml
                                                        buildRequest(response_docfragment.OuterXml)

                                                        ' ++++++++++++++++++
                                                        ' SEND POST VALUES
                                                        ' ++++++++++++++++++

                                                        logMessage("    STARTING - HTTPSend in sync for commit", loggingLevel.abbreviated, "")
                                                        logMessage("       C --> REQUEST: " & requestXML, loggingLevel.detail, mlUserKey & "_C_Request_" & Now.Ticks)

                                                        response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)

                                                        logMessage("       C --> RESPONSE: " & response, loggingLevel.detail, mlUserKey & "_C_Response_" & Now.Ticks)
                                                        logMessage("    COMPLETED - HTTPSend in sync for commit" & vbCrLf, loggingLevel.abbreviated, "")

                                                        logMessage("* COMPLETED sync" & vbCrLf, loggingLevel.abbreviated, "")
                                                    End If

                                                Else

                                                    ' Passing the user's email makes generateKeys add
                                                    ' email, folder key, server and login attempts, as
                                                    ' long as mlUserKey is above zero. The empty
                                                    ' fragment adds nothing after the folders.
                                                    initRequestXML()
                                                    generateAction("unauthorized")
                                                    generateAuth()
                                                    generateKeys(u.XMLGetAttrValue(user, "email"))
                                                    generateVersion()
                                                    Dim response_docfragment As XmlDocumentFragment = responseXML.CreateDocumentFragment()
                                                    buildRequest(response_docfragment.OuterXml)

                                                    logMessage("       D --> REQUEST: " & requestXML, loggingLevel.detail, mlUserKey & "_D_Request_" & Now.Ticks)

                                                    Dim response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)

                                                    logMessage("       D --> RESPONSE: " & response, loggingLevel.detail, mlUserKey & "_D_Response_" & Now.Ticks)
                                                    logMessage(" --- WARNING: Authentication Failed ... user being notified via email of login failure", loggingLevel.abbreviated, "")

                                                End If
                                            Else
                                                ' lastEmailSent is parsed with CDate, so a blank or
                                                ' missing attribute throws. A day difference above
                                                ' zero means the last email was sent on an earlier
                                                ' calendar day: sent yesterday at 23:00 and checked
                                                ' today at 08:00 gives 1, so an email request is
                                                ' sent.
                                                If DateDiff(DateInterval.Day, CDate(u.XMLGetAttrValue(folder.SelectSingleNode("."), "lastEmailSent")), Now) > 0 Then
                                                    ' The request goes out only when the user has an
                                                    ' email address; the warning is logged either way.
                                                    If u.XMLGetAttrValue(user, "email").Length > 0 Then
                                                        initRequestXML()
                                                        generateAction("email")
                                                        generateAuth()
                                                        generateKeys(u.XMLGetAttrValue(user, "email"))
                                                        generateVersion()
                                                        Dim response_docfragment As XmlDocumentFragment = responseXML.CreateDocumentFragment()
                                                        buildRequest(response_docfragment.OuterXml)
                                                        logMessage("       E --> REQUEST: " & requestXML, loggingLevel.detail, mlUserKey & "_D_Request_" & Now.Ticks)
                                                        Dim response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)
                                                        logMessage("       E --> RESPONSE: " & response, loggingLevel.detail, mlUserKey & "_D_Response_" & Now.Ticks)

                                                    End If
                                                    logMessage(" --- WARNING: Authentication Failed ... user being notified via email of login failure", loggingLevel.abbreviated, "")
                                                Else
                                                    logMessage(" --- WARNING: Authentication Failed ... user has already been sent an email today", loggingLevel.abbreviated, "")
                                                End If
                                            End If
                                        Next
                                    Else
                                        logMessage(" --- NO FOLDERS MAPPED TO SYNC", loggingLevel.abbreviated, "")
                                    End If

                                    logMessage("END  ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~" & mlUserKey.ToString & vbCrLf, loggingLevel.abbreviated, "")

                                End If
                            Catch ex As Exception

                                ' Messages are compared exactly, apart from the redirect text. A
                                ' matching exception is logged, and the loop continues with the
                                ' next user; the current user's remaining folders are skipped.
                                If ex.Message = "The remote server returned an error: (401) Unauthorized." Or
                                ex.Message = "Root element is missing." Or
                                ex.Message = "Error Trying to getEventsDelete - process should skip current userkey" Or
                                ex.Message.Contains("Execution resulted in a redirect from") Then
                                    logMessage("********** ERROR EXCEPTION: (synchronize) " & ex.Message, loggingLevel.errors, "")

                                Else

                                    If ex.Message.Contains("ERROR - in getEvents ...  Execution of request failed:") Then
                                        logMessage("********** ERROR EXCEPTION: (synchronize) " & ex.Message, loggingLevel.errors, "")
                                        logMessage("********** <<< PROBLEM >>> (SKIP USER)", loggingLevel.errors, "")
                                    Else
                                        ' Any other exception is rewrapped with its message only.
                                        ' The outer Catch logs it as a hard error and rethrows,
                                        ' ending the whole run.
                                        Throw New Exception(ex.Message)
                                    End If
                                End If


                            End Try
                        Next
                    Else

                        logMessage("    Response XML len is not greater than 0 - " & responseXML.OuterXml, loggingLevel.abbreviated, "")
                    End If


                Else
                    logMessage("    Response XML object is empty", loggingLevel.abbreviated, "")
                End If

            Else
                logMessage("    Validation Failed", loggingLevel.abbreviated, "")
            End If

        Catch ex As Exception
            ' Reached by connection failures and by the rethrow above. The Finally clears
            ' inProcess whether the method ends normally, by Exit Sub, or by exception.
            logMessage("********** HARD ERROR EXCEPTION: " & ex.Message, loggingLevel.errors, "")
            Throw New Exception(ex.Message)
        Finally
            inProcess = False
        End Try


    End Sub

    Private Sub initMode(mode As String)
        ' Case-insensitive, so "Manual" and "MANUAL" also turn on screen output.
        Select Case mode.ToLower
            Case "manual"
                manualMode = True
        End Select
    End Sub

    ''' <summary>
    ''' Builds yyyyMMdd, optionally followed by T plus hour and minute. Month, day, hour and minute
    ''' are zero-padded by hand. Example: month 3, day 7, 9:05 with no separators gives
    ''' yyyy0307T090500Z; with dateSep "-" and timeSep ":" it gives yyyy-03-07T09:05:00Z.
    ''' </summary>
    Public Function FormatICSDate(ByVal Value As DateTime, Optional ByVal IncludeTime As Boolean = True, Optional ByVal dateSep As String = "", Optional ByVal timeSep As String = "") As String
        Dim Ret As String = ""
        ' The string is converted to a Date under the current culture before comparing. A value
        ' equal to that day yields an empty string.
        If Not CDate(Value) = "1/1/1900" Then
            Ret = Value.Year & dateSep
            If Value.Month < 10 Then
                Ret = Ret & "0" & Value.Month & dateSep
            Else
                Ret = Ret & Value.Month & dateSep
            End If
            If Value.Day < 10 Then
                Ret = Ret & "0" & Value.Day
            Else
                Ret = Ret & Value.Day
            End If
            If IncludeTime Then
                Ret = Ret & "T"
                If Value.Hour < 10 Then
                    Ret = Ret & "0" & Value.Hour & timeSep
                Else
                    Ret = Ret & Value.Hour & timeSep
                End If
                If Value.Minute < 10 Then
                    Ret = Ret & "0" & Value.Minute & timeSep
                Else
                    Ret = Ret & Value.Minute & timeSep
                End If
                ' Seconds are always written as 00, and Z is appended without converting the value
                ' to UTC.
                Ret = Ret & "00Z"
            End If
        End If
        Return Ret
    End Function

#Region "Requests"

    ''' <summary>
    '''     Pings the server to check authentication
    ''' </summary>
    '''<returns>Status</returns>
    ''' 
    Public Function ping() As Boolean
        Dim response As String = ""
        Dim errors As New ArrayList
        Dim hError As New Hashtable

        Try


            ' An empty URL makes validateConnection throw; the Catch below turns that into False.
            validateConnection()

            initRequestXML()

            generateAction("ping")

            generateAuth()

            ' A ping carries no key block, only action, authentication and version.
            generateVersion()

            logMessage("    STARTING - HTTPSend in ping", loggingLevel.detail, "")

            buildRequest()

            response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)

            logMessage("    COMPLETED - HTTPSend in ping - response: " & response, loggingLevel.detail, "")
            logMessage("    Loading response XML", loggingLevel.detail, "")

            ' An empty reply returns False before LoadXml, which would otherwise throw on an empty
            ' string.
            If response = "" Then
                logMessage("ERROR: ping -  the response variable is empty. Cannot proceed. Verify connectivity to server.", loggingLevel.errors, "")
                Return False
            End If

            ' Overwrites whatever users reply responseXML held before.
            responseXML.LoadXml(response)

            logMessage("    Response XML Loaded", loggingLevel.detail, "")

            ' Any error element in the reply means failure; only the first error's text is logged.
            If responseXML.SelectSingleNode("response/errors/error") IsNot Nothing Then
                logMessage("    WARNING: " & responseXML.SelectSingleNode("response/errors/error").InnerText, loggingLevel.abbreviated, "")
                Return False
            End If

            Return True
        Catch ex As XmlException
            logMessage("ERROR XMLException - Method:ping Message: " & ex.Message, loggingLevel.errors, "")
            addError(ex.Message)
            Return False
        Catch ex As Exception
            logMessage("ERROR Exception - Method:ping Message: " & ex.Message, loggingLevel.errors, "")
            addError(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    '''     Requests the users and their folder mappings from the server
    ''' </summary>
    '''<returns>Status</returns>
    ''' 
    Private Function requestUsers() As Boolean
        Dim response As String = ""
        Dim errors As New ArrayList
        Dim hError As New Hashtable

        Try


            validateConnection()

            initRequestXML()
            ' With a folder key set, the site is asked for a single user; otherwise for all users.
            If mlApplicationFolderKey > 0 Then
                generateAction("getSingleUser")
            Else
                generateAction("getUsers")
            End If
            generateAuth()

            generateVersion()

            logMessage("    STARTING - HTTPSend in requestUsers", loggingLevel.detail, "")

            buildRequest()

            response = HTTPSend(msWebURL, requestXML, msWebPort, msWebSSL)

            ' Passwords are masked before the reply is written to its own detail log file.
            logMessage("    COMPLETED - HTTPSend in requestUsers - response: " & maskSecrets(response), loggingLevel.detail, "requestUsersXML_" & mlUserKey & "_" & Now.Ticks.ToString)
            logMessage("    Loading response XML", loggingLevel.detail, "")

            If response = "" Then
                logMessage("ERROR: requestUsers -  the response variable is empty. Cannot proceed. Verify connectivity to server.", loggingLevel.errors, "")
                Return False
            End If

            responseXML.LoadXml(response)

            logMessage("    Response XML Loaded", loggingLevel.detail, "")

            If responseXML.SelectSingleNode("response/errors/error") IsNot Nothing Then
                logMessage("    WARNING: " & responseXML.SelectSingleNode("response/errors/error").InnerText, loggingLevel.abbreviated, "")
                Return False
            End If

            ' SelectSingleNode returns the first response/folders element, so the system email and
            ' company key come from the first user in the reply.
            msSystemEmail = u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "systemEmail")
            mlCompanyKey = CLng(u.Decrypt(u.XMLGetAttrValue(responseXML.SelectSingleNode("response/folders"), "companyKey"), True))


            Return True

        Catch ex As XmlException
            logMessage("ERROR XMLException - Method:requestUsers Message: " & ex.Message, loggingLevel.errors, "")
            addError(ex.Message)
            Return False
        Catch ex As Exception
            logMessage("ERROR Exception - Method:requestUsers Message: " & ex.Message, loggingLevel.errors, "")
            addError(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Must run before each request's generate calls. They append with +=, so without a reset the
    ''' previous request's action would remain: for example
    ''' "&lt;action&gt;Sync&lt;/action&gt;&lt;action&gt;Commit&lt;/action&gt;".
    ''' </summary>
    Private Sub initRequestXML()
        logMessage("    STARTED - initRequestXML", loggingLevel.detail, "")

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
            settingsXML = New XmlDocument
        End If

        ' An existing document is kept rather than replaced, so the users reply stays available to
        ' appendExFolder and to the fragments built in synchronize.
        If responseXML Is Nothing Then
            responseXML = New XmlDocument
        End If
        logMessage("    COMPLETED - initRequestXML", loggingLevel.detail, "")
    End Sub

    Private Sub generateAction(value As String)
        logMessage("    STARTING - generateAction - action: " & value, loggingLevel.detail, "")
        ' The value is inserted as-is, without XML escaping.
        actionXML += "<action>" & value & "</action>"
        logMessage("    COMPLETED - generateAction - action: " & value, loggingLevel.detail, "")
    End Sub

    Private Sub generateAuth()
        logMessage("    STARTING - generateAuth ", loggingLevel.detail, "")
        authXML += "<authentication>" & u.Encrypt(AUTH_KEY, True) & "</authentication>"
        logMessage("    COMPLETED - generateAuth ", loggingLevel.detail, "")
    End Sub

    Private Sub generateKeys(Optional email As String = "")
        logMessage("    STARTING - generateKeys ", loggingLevel.detail, "")
        ' The user key, company key and user ID are always sent. The values are inserted without
        ' XML escaping.
        keysXML += "<userKey>" & mlUserKey & "</userKey>"
        keysXML += "<companyKey>" & mlCompanyKey & "</companyKey>"
        keysXML += "<dorlemexUserID>" + msDORLEMEXUserID + "</dorlemexUserID>"
        ' The email block is added only when an email is given and a user key has been set.
        If email.Length > 0 And mlUserKey > 0 Then
            keysXML += "<email>" & email & "</email>"
            keysXML += "<applicationCMFolderKey>" & mlCMFolderKey & "</applicationCMFolderKey>"
            keysXML += ("<server>" & msWebFullURL & "</server>")
            keysXML += "<loginAttempts>" & mlLoginAttempts & "</loginAttempts>"
        End If

        logMessage("    COMPLETED - generateKeys ", loggingLevel.detail, "")


    End Sub

    Private Sub generateVersion()
        logMessage("    STARTING - generateVersion ", loggingLevel.detail, "")
        versionXML += "<requiredVersion>" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString.Replace(".", "") & "</requiredVersion>"
        logMessage("    COMPLETED - generateVersion ", loggingLevel.detail, "")
    End Sub

    Private Function generateConnection(msURL As String) As String
        Return msURL + "/dataexchange"
    End Function

    Private Sub buildRequest(Optional value As String = "")
        logMessage("    STARTING - buildRequest ", loggingLevel.detail, "")
        ' Element order: action, authentication, keys, version, the optional single folder key,
        ' the folder block, then the caller's value.
        requestXML = "<request>"
        requestXML += actionXML
        requestXML += authXML
        requestXML += keysXML
        requestXML += versionXML
        If mlApplicationFolderKey > 0 Then
            requestXML += "<singleFolderKey>" & mlApplicationFolderKey & "</singleFolderKey>"
        End If
        ' folderXML from appendExFolder opens <folder> and leaves it open. The helper's XML goes
        ' inside it, and the matching close comes after.
        If folderXML.Length > 0 Then
            requestXML += "<folders>"
            requestXML += folderXML
        End If
        If gSync IsNot Nothing Then
            requestXML += gSync.getEventsXML
            requestXML += gSync.getAllDSEventsXML

            requestXML += gSync.getExceptionXML
        End If
        If folderXML.Length > 0 Then
            requestXML += "</folder>"
            requestXML += "</folders>"
        End If
        ' Commit uses this to append the Sync reply's content after the folder block.
        requestXML += value
        requestXML += "</request>"
        logMessage("    COMPLETED - buildRequest ", loggingLevel.detail, "")
    End Sub

    ''' <summary>
    ''' ensures connection object is valid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <example>
    ''' </example>
    Private Function validateConnection() As Boolean
        Try
            logMessage("    STARTING - validateConnection", loggingLevel.detail, "")
            ' Only checks that the URL is not blank. The specific message thrown here is caught
            ' just below and replaced with a generic COMMUNICATIONS message.
            If Len(msWebURL.Trim) < 1 Then
                logMessage("    ERROR: Web Url is required", loggingLevel.errors, "")
                Throw New Exception("COMMUNICATIONS: application url cannot be empty")
            End If

            logMessage("    COMPLETED - validateConnection", loggingLevel.detail, "")
            Return True
        Catch ex As Exception
            logMessage("    ERROR: Exception - " & ex.Message, loggingLevel.errors, "")
            Throw New Exception("COMMUNICATIONS: error validating connection object")
        End Try
    End Function

    ''' <summary>
    ''' An empty value gives an empty element, such as "&lt;x&gt;&lt;/x&gt;". With useCData, "v"
    ''' becomes "&lt;x&gt;&lt;![CDATA[v]]&gt;&lt;/x&gt;"; otherwise the value is inserted raw.
    ''' </summary>
    Private Function generateChildNode(elementName As String, Optional value As String = "", Optional useCData As Boolean = False) As String
        Dim result = "<" + elementName + ">"

        If Not value = "" Then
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

    Private Sub addError(value As String)
    End Sub

    Private Function dbFolderType(folderType As String) As Long

        ' Matching is case-insensitive: "TCalendar" gives 2, and any unknown type gives 0.
        ' appendExFolder passes the result to generateChildNode, which turns it into text.
        Select Case folderType.ToLower
            Case "tuser"
                Return 1
            Case "tcalendar"
                Return 2
            Case Else
                Return 0
        End Select
    End Function

    Private Function formatDate(inputdate As String) As Date
        formatDate = Nothing

        ' An empty string returns Nothing, which for a Date is its default value. Any other text
        ' is parsed by CDate under the current culture and throws if it is not a date.
        If inputdate = "" Then
            formatDate = Nothing
        Else
            formatDate = CDate(inputdate)
        End If
    End Function

    Private Function overrideExistingStr(newValue As String, currentValue As String) As String
        'If newValue is empty then return the current value
        'else return the new value
        If newValue = "" Or newValue Is Nothing Then
            Return currentValue
        Else
            Return newValue
        End If
    End Function

    Private Sub appendExFolder(ByRef folder As XmlNode)
        Try
            logMessage("      STARTED - appendExFolder", loggingLevel.detail, "")
            folderXML = "<folder>"
            folderXML += "<details>"

            ' The credentials come from the user element whose applicationUserKey attribute equals
            ' the decrypted mlUserKey. userID and password are taken from that user's first folder
            ' child, not from the folder passed in.
            folderXML += generateChildNode("applicationUserKey", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/@applicationUserKey").InnerText, True)
            folderXML += generateChildNode("userId", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/folder/@userID").InnerText, True)
            folderXML += generateChildNode("password", responseXML.SelectSingleNode("response/folders[@applicationUserKey='" & mlUserKey & "']/folder/@password").InnerText, True)
            folderXML += generateChildNode("folderType", dbFolderType(folder.SelectSingleNode("folderType").InnerText), True)
            folderXML += generateChildNode("applicationCMFolderKey", folder.SelectSingleNode("applicationCMFolderKey").InnerText, True)
            folderXML += generateChildNode("folderName", folder.SelectSingleNode("folderName").InnerText, True)
            folderXML += generateChildNode("folderID", folder.SelectSingleNode("folderID").InnerText, True)
            folderXML += generateChildNode("syncDirection", folder.SelectSingleNode("syncDirection").InnerText, True)
            folderXML += generateChildNode("syncFolderKey", folder.SelectSingleNode("syncFolderKey").InnerText, True)
            folderXML += generateChildNode("lastSync", folder.SelectSingleNode("lastSync").InnerText, True)
            folderXML += "</details>"

            If Not mbDebug Then
                ' Passwords are masked in the logged copy only; folderXML itself still contains
                ' the password sent to the site.
                logMessage("        folderXML: " & maskSecrets(folderXML), loggingLevel.detail, mlUserKey & "_appendEXFolderXML_" & Now.Ticks)
            End If

            logMessage("      COMPLETED - appendExFolder", loggingLevel.detail, "")
        Catch ex As Exception
            ' On any missing node the error is only logged, and folderXML keeps what was built so
            ' far with <details> closed, so the request still goes out well formed.
            logMessage("********** ERROR EXCEPTION (appendExFolder): " & ex.Message, loggingLevel.errors, "")
            If Not folderXML.EndsWith("</details>") Then folderXML += "</details>"
        End Try
    End Sub

#End Region

#Region "Error Handling"

    Private Sub sendErrorMessage(sbody As String)
    End Sub

#End Region

#Region "Logging"

    Public Sub logMessage(message As String, level As Integer, Optional fileName As String = "")

        ' Example: with miLoggingLevel abbreviated (1), a detail (2) message is dropped, while
        ' errors (0) and abbreviated (1) messages pass.
        If Not level > miLoggingLevel Then

            Try

                Select Case level

                    Case loggingLevel.errors
                        ' Error messages never go to the screen, and they ignore fileName, so they
                        ' always go to the main log.
                        If manualMode Then

                        End If
                        writeToFile(message)

                    Case loggingLevel.detail
                        ' Detail messages are shown on screen only when they have no file name of
                        ' their own. They are written to the named detail file, or to the main log
                        ' when fileName is empty.
                        If manualMode And fileName = "" Then
                            writeToScreen(message)
                        End If

                        writeToFile(message, , fileName)

                    Case loggingLevel.abbreviated

                        ' Abbreviated messages go to the screen in manual mode and always to the
                        ' main log; fileName is ignored.
                        If manualMode Then
                            writeToScreen(message)
                        End If
                        writeToFile(message)
                End Select

            Catch ex As Exception
                ' if writing the log fails, write the message to a fallback log file.
                Dim sw As New System.IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "ErrorsGoogleSync.wjlog", True)
                sw.WriteLine("Unable to write to GoogleSync Log file.  " & message)
                sw.Close()
                sw = Nothing

                sendErrorMessage("Error trying to write GoogleSync Log file. " & ex.Message)

            End Try
        End If

    End Sub

    Private Function maskSecrets(value As String) As String
        If value Is Nothing Then Return value
        ' The lazy match with Singleline masks each password element separately, even across line
        ' breaks. For example, two <password> elements become two "<password>***</password>"
        ' elements, and the text between them is kept.
        value = Regex.Replace(value, "<password>.*?</password>", "<password>***</password>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        ' Masks the attribute form, such as password="x", which appears in the users reply.
        Return Regex.Replace(value, "password=""[^""]*""", "password=""***""", RegexOptions.IgnoreCase)
    End Function

    Private Sub writeToFile(ms As String, Optional ForceWrite As Boolean = False, Optional fName As String = "")

        ' Nothing is written unless a LogMessages.txt file exists in the application base
        ' directory or ForceWrite is set. Creating that file acts as the switch for all file
        ' logging.
        If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Or ForceWrite Then

            ' Messages with a file name go to GoogleDetailLogs\<name>.wjlog, and the folder is
            ' created on first use. Each call opens, appends and closes the file.
            If fName.Length > 0 Then
                If Not u.FolderExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\GoogleDetailLogs") Then

                    System.IO.Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\GoogleDetailLogs")
                End If
                Dim sw As New System.IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\GoogleDetailLogs\" & fName & ".wjlog", True)
                sw.WriteLine(ms)
                sw.Close()
                sw = Nothing
            Else
                Dim sw As New System.IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesGoogleSync.wjlog", True)
                sw.WriteLine(ms)
                sw.Close()
                sw = Nothing
            End If
        End If
    End Sub

    Private Sub writeToScreen(message As String)
        ' If txtWatch is Nothing, the exception is caught by logMessage, which then writes the
        ' fallback log line instead of the normal log entry.
        txtWatch.Text = u.OverrideBlank(txtWatch.Text) & message & vbCrLf
        ' The late-bound DoEvents call on [this] lets the window repaint while the sync runs on
        ' the UI thread.
        Me.[this].DoEvents
    End Sub

#End Region

#Region "Communations"

    ''' <summary>
    '''     Send an HTTP Post to DORLEMEX
    ''' </summary>
    '''<param name="strEndPoint">Endpoint</param>
    '''<param name="strPostData">Post Params</param>
    '''<param name="strPort">Port</param>
    '''<param name="strUseSSL">Use SSL - true or false</param>
    '''<param name="oSendHeaders">Send Headers</param>
    '''<param name="strMethod">Method - GET or POST</param>
    '''<param name="strUID">Username (if required for authentication)</param>
    '''<param name="strPWD">Password (if required for authentication)</param>
    '''<returns>Status</returns>
    Public Shared Function HTTPSend(strEndPoint As String, Optional strPostData As String = "", Optional strPort As String = "", Optional strUseSSL As String = "", Optional oSendHeaders As Net.WebHeaderCollection = Nothing, Optional strMethod As String = "POST", Optional strUID As String = "", Optional strPWD As String = "") As String
        Try
            ' A blank port becomes "80" and a blank SSL flag becomes "False", so CInt and CBool
            ' below always receive text. For example, loadSettings for an https address supplies
            ' "True" and "443".
            If strPort = "" Then
                strPort = "80"
            End If
            If strUseSSL = "" Then
                strUseSSL = CStr(False)
            End If
            Dim utils As New Utilities

            ' The request always goes to the fixed page /dataExchange/googlesync.aspx on the
            ' endpoint host.
            Return utils.MS_HTTPPost(strEndPoint, strPostData, "/dataExchange/googlesync.aspx", CInt(strPort), CBool(strUseSSL))
        Catch ex As Exception
            ' Every failure is rethrown with a COMMUNICATIONS prefix, a form that synchronize's
            ' tolerated-message checks do not match.
            Throw New Exception("COMMUNICATIONS: " & ex.Message & " " & Erl())
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Holds a Hashtable of exception dates and a last-modified time. The exceptionList field keeps
    ''' one instance of it.
    ''' </summary>
    Private Class EventExceptions

        Public exDates As Hashtable = New Hashtable
        Public lastModified As DateTime

    End Class

End Class

End Namespace
