' Receives an XML request posted by a sync client, checks its shared authentication key and client
' version, and dispatches on request/action to handlers. The handlers list folder mappings,
' synchronize contact and calendar folders, commit client results, replace folder mappings, count
' failed logins or send an authorization email. Every handler builds its output as elements of the
' shared xmlDoc under responseXML, while addError gathers problems in a separate errors element
' that generateResponseXML appends last before the text is written out. The sync and commit
' actions get a fresh Framework.Sync.Core for the request, and most actions call initVariables
' first so the user, company and time zone fields are set from the decrypted request user ID
' before the handler runs. Throughout the file, folder type 1 carries contacts and type 2 carries
' calendar events.
Imports System.Xml
Imports GALTEVIO.Modules.sales
Imports GALTEVIO.Framework.Sync
Imports GALTEVIO.Framework
Imports System.Data
Namespace DataExchange
''' <summary>
''' ASP.NET creates a new page instance per request, so the fields below hold state for a single
''' request; the handlers share them instead of passing values around.
''' </summary>
Public Class googlesync
    Inherits Framework.Page

    Private sKey As String = "<key>"
    Private requestXML As New XmlDocument
    Private Results As New Chilkat.Xml
    ''' <summary>
    ''' Set from the decrypted request user by initVariables; synchronize overwrites it with
    ''' details/applicationUserKey when that value is above 0.
    ''' </summary>
    Private mlUserKey As Int64
    ''' <summary>
    ''' Filled from sptUserGet in synchronize and passed to syncCore.init as the user time zone;
    ''' commit passes 0 in that position instead.
    ''' </summary>
    Private mlUserTimeZoneIndex As Int64 = 0
    Private mlApplicationItemKey As Int64
    Private mlCompanyKey As Int64
    Private dt As New DataTable
    Private dtEvents As New DataTable

    ''' <summary>
    ''' The default of 35 holds until initVariables reads the user's index; generateTimeZoneInfo
    ''' also falls back to this field when an event carries index 0.
    ''' </summary>
    Private mlTimeZoneIndex As Int64 = 35
    Private mbViewAll As Boolean = False
    Private mbDeleteContact As Boolean = False
    Private mbUpdateContact As Boolean = False
    Private mbViewContacts As Boolean = False
    Private mbAdministrator As Boolean = False
    Private mbAccessCalendar As Boolean = False
    Private mbAddNewMeeting As Boolean = False
    Private mbViewCompanyMeetings As Boolean = False
    Private mbIsAssigned As Boolean = False
    Private mbManage As Boolean = False
    Private mbUseCDATA As Boolean = False

    Protected MonthOfYear As String
    Protected DayOfMonth As String
    Protected DayOfWeekMask As String
    Protected Instance As String
    Protected Interval As String
    Protected Settings As New XmlDocument
    Protected us As XmlElement
    ''' <summary>
    ''' Loaded by initVariables from the user row; 0 when the column is null.
    ''' </summary>
    Protected miSyncDeletesContacts As Int16

    ''' <summary>
    ''' Created in Page_Load just before synchronize or commit and set back to Nothing afterwards;
    ''' other actions leave it Nothing, so only those two handlers may use it.
    ''' </summary>
    Protected syncCore As Framework.Sync.Core

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Owner document for every element in the response; the elements are never attached to it,
    ''' only serialized through responseXML.OuterXml. Nodes from requestXML belong to another
    ''' document and must be re-created here before they can be appended.
    ''' </summary>
    Private xmlDoc As New XmlDocument
    Dim responseBodyXML As XmlElement
    ''' <summary>
    ''' Root "response" element; created by initResponseXML or lazily by generateResponseXML, and
    ''' emptied on each initResponseXML call.
    ''' </summary>
    Private responseXML As XmlElement
    ''' <summary>
    ''' Lazily created "errors" container shared by all addError calls in the request; it stays
    ''' Nothing when no error occurred, so then no errors element is written.
    ''' </summary>
    Private errorsXML As XmlElement
    Private errorXML As XmlElement

    '--------------------------------------------------------------------------------------------------
    'Page_Load
    '--------------------------------------------------------------------------------------------------

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        
        Dim byteData(Request.InputStream.Length) As Byte
        ' The whole body is read in one call into a buffer sized from the stream length, before
        ' any parsing.
        Request.InputStream.Read(byteData, 0, Request.InputStream.Length)
        Dim bodyString As String = u.ByteString(byteData, True)

        Try
            ' An empty body skips authentication and is answered with a "request xml is empty"
            ' error inside a normal response.
            If bodyString.Length > 0 Then
                Try
                    ' On a parse failure the raw body is logged, an error mail is sent and the
                    ' exception text is written as plain text; Response.End then stops the
                    ' request, so no XML response follows.
                    requestXML.LoadXml(bodyString)

                Catch ex As Exception
                    u.logError(" **** GoogleSync LoadXML Error **** >> " & bodyString)
                    u.EmailError("System Error: " & u.GetAppSetting("Location") & " Google", ex.Message & vbCrLf & ex.StackTrace)
                    addError("GoogleSync cannot load the body xml: " & vbCrLf & bodyString.ToString())
                    Response.Write(ex.Message & vbCrLf & ex.StackTrace)
                    Response.End()
                End Try

                If Not requestXML Is Nothing Then

                    ' A request without request/authentication makes InnerText throw here, which
                    ' the outer Catch logs and rethrows.
                    Dim authKey As String = requestXML.SelectSingleNode("request/authentication").InnerText

                    If authKey.Length = 0 Then
                        u.logError(" **** GoogleSync Invalid Authentication Error **** >> " & bodyString)
                        ' An empty key is raised as an exception rather than answered with an
                        ' error element, so it also ends in the outer Catch.
                        Throw New Exception("Invalid Authentication")
                    End If
                    If Authenticated(authKey) Then
                        ' A client below the required version still gets a response: the handler
                        ' is skipped, an error is added and the response written below carries
                        ' only that error.
                        If validateClientVersion() Then
                            ' The action is lowercased, so matching ignores case; an unknown
                            ' action runs nothing and the reply is an empty response element plus
                            ' any errors.
                            Select Case requestXML.SelectSingleNode("request/action").InnerText.ToLower
                                Case "ping"
                                    ' ping and the user list need no user context, so they skip
                                    ' initVariables.
                                    initResponseXML()
                                    ping()
                                Case "getsingleuser"
                                    initResponseXML()
                                    getServerList("getsingleuser")
                                Case "getusers"
                                    initResponseXML()
                                    getServerList()
                                Case "sync"
                                    ' Sync and commit each need their own Core instance, and
                                    ' initVariables must run first because both pass mlUserKey,
                                    ' mlCompanyKey and mlTimeZoneIndex into syncCore.init.
                                    syncCore = New Framework.Sync.Core
                                    initVariables()
                                    synchronize()
                                    syncCore = Nothing
                                Case "commit"
                                    syncCore = New Framework.Sync.Core
                                    initVariables()
                                    commit()
                                    syncCore = Nothing
                                Case "folders"
                                    initVariables()
                                    updateFolders()
                                Case "details"
                                    initVariables()
                                    getDetails()
                                Case "unauthorized"
                                    initVariables()
                                    unauthorized()
                                Case "email"
                                    initVariables()
                                    sendEmail()
                                Case Else

                            End Select
                        Else

                            addError("The google client version number is not valid with the version of the server. The newer client URL can be found via the help guide. ")
                        End If
                        ' One write covers every authenticated path, including the version
                        ' failure; generateResponseXML adds the errors element at the end.
                        Response.Write(generateResponseXML())
                    Else
                        ' A failed key check puts its error element directly under response
                        ' instead of in the errors container; if Authenticated caught a decrypt
                        ' failure, that error also appears inside errors.
                        initResponseXML()
                        Dim errorTest As XmlElement

                        errorTest = xmlDoc.CreateElement("error")
                        errorTest.AppendChild(generateChildNode("message", "Authentication Failed"))

                        responseXML.AppendChild(errorTest)
                        Response.Write(generateResponseXML())
                    End If

                Else

                    Response.Write("Could Not Parse " & bodyString)
                End If

            Else
                initResponseXML()
                addError("The request xml is empty")
                Response.Write(generateResponseXML())
            End If

        Catch ex As Exception
            ' Any exception escaping the handlers is logged with its stack trace, echoed as plain
            ' text and rethrown as a new Exception that carries only the message.
            u.logError(" ****** Google.aspx: ******* " & ex.Message & vbCrLf & ex.StackTrace)
            Response.Write(ex.Message & vbCrLf & ex.StackTrace)
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub getDetails()

    End Sub

    ''' <summary>
    ''' Appends to responseXML, so initResponseXML must have run first; the reply is a ping element
    ''' with status "success".
    ''' </summary>
    Private Sub ping()
        Dim errorTest As XmlElement

        errorTest = xmlDoc.CreateElement("ping")
        errorTest.AppendChild(generateChildNode("status", "success"))

        responseXML.AppendChild(errorTest)

    End Sub

    Private Sub unauthorized()
        ' Both keys fall back to 0 through OverrideBlank, and nothing is recorded unless both are
        ' above 0.
        Dim applicationCMFolderKey As Int64 = u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "applicationCMFolderKey", Nothing), 0, "")
        Dim userKey As Int64 = u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "userKey", Nothing), 0, "")

        If Not requestXML.SelectSingleNode("request") Is Nothing Then
            If applicationCMFolderKey > 0 And userKey > 0 Then
                ' Exactly 29 reported attempts triggers the notification email, which also
                ' increments the counter; any other count, including values above 29, only
                ' increments it. For example, a client reporting 28 raises the stored count by one
                ' without mail, and a client reporting 29 mails the user.
                If u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "loginAttempts", Nothing), 0, "") = 29 Then
                    sendEmail()
                Else

                    moDBHelper.RemoveParameters(False)
                    ' ISNULL turns a never-set counter into 0, so the first failure stores 1; the
                    ' row must match both the folder key and the user key.
                    moDBHelper.ExecNonQuery(CommandType.Text, "UPDATE tCMFolder SET GoogleLoginAttempts = ISNULL(GoogleLoginAttempts,0) + 1 WHERE CMFolderKey = " & applicationCMFolderKey & " AND UserKey = " & userKey, True)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reached directly by the "email" action or from unauthorized at 29 attempts. It looks up the
    ''' folder name with sptCMFolderGet using mlCompanyKey, so initVariables must have run first,
    ''' then builds an HTML message; only when the request carries a non-empty email does it send
    ''' the mail and record the attempt.
    ''' </summary>
    Private Sub sendEmail()
        Dim tmpSMTP As SMTP
        Dim email As String = u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "email", Nothing))
        Dim applicationCMFolderKey As Int64 = u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "applicationCMFolderKey", Nothing), 0, "")
        Dim userKey As Int64 = u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "userKey", Nothing), 0, "")
        Dim server As String = u.OverrideBlank(u.XMLGetNodeValue(requestXML.SelectSingleNode("request"), "server", Nothing))
        Dim htmlBody As String

        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@CMFolderKey", applicationCMFolderKey, 0, 0)
        moDBHelper.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)

        'need to get sync folder name
        Dim objrow As DataRow = moDBHelper.ExecuteDataRow("sptCMFolderGet")
        htmlBody = "<p>Hello, unfortunately we were unable to authenticate with google. Please update your google credentials in evrebex if you wish to continue using this feature.</p>"
        htmlBody &= "<br/><p>Folder Name: " & objrow("FolderName") & " </p>"
        htmlBody &= "<br/><p>Server: " & server.Replace("http://", "").Replace("https://", "") & "</p>"
        htmlBody &= "<br/><a href='" & server & "'>Click Here To Login</a>"

        tmpSMTP = New SMTP(s, Nothing)

        ' An empty or missing email skips both the mail and the counter update, so the attempt is
        ' not recorded in that case.
        If Len(u.OverrideNull(email)) > 0 Then

            With tmpSMTP
                .Subject = "Google Sync Authorization Error"
                .SetHTMLBody(htmlBody)
                .Recipients.Clear()
                .AddTo(email, "")
                .From = s.SystemEmail("system@mailer.example")
                .SendMail("", "", 0)
            End With

            moDBHelper.RemoveParameters(False)
            ' The mail counts as one more login attempt and stamps GoogleLastEmailSent with the
            ' database server time; a later commit resets both columns.
            moDBHelper.ExecNonQuery(CommandType.Text, "UPDATE tCMFolder SET GoogleLoginAttempts = ISNULL(GoogleLoginAttempts,0) + 1, GoogleLastEmailSent = GetDate() WHERE CMFolderKey = " & applicationCMFolderKey & " AND UserKey = " & userKey, True)

        End If

        tmpSMTP = Nothing
    End Sub
    ''' <summary>
    ''' Lists every Google folder mapping grouped by user: a "folders" element per user carries user
    ''' and company keys, and a "folder" child per mapped folder carries its credentials, OAuth
    ''' settings and sync state. Rows are grouped by comparing each UserKey with the previous row,
    ''' so the stored procedure's row order decides the grouping; rows for users 5, 5, 7 yield
    ''' folders(5) with two children, then folders(7). With mode "getsingleuser" the rows are
    ''' filtered to one SyncFolderKey.
    ''' </summary>
    Private Sub getServerList(Optional ByVal mode As String = "getusers")
        Dim dv As New DataView
        Dim dr As DataRowView
        Dim lastUser As Integer = 0
        Dim currentFolder As XmlElement
        Dim currentUser As XmlElement
        moDBHelper.RemoveParameters(False)
        moDBHelper.AddParameter("@CompanyKey", 0, 0, 0)
        moDBHelper.AddParameter("@Application", "Google".ToLower, 0, 0)
        dv = moDBHelper.ExecuteDataView("sptSyncFolderGet")
        If mode = "getsingleuser" Then
            ' The key from request/singleFolderKey goes through Convert.ToInt64 and invariant
            ' formatting, so the filter text is a plain integer; non-numeric text throws and
            ' reaches the Page_Load handler.
            dv.RowFilter = "SyncFolderKey=" & Convert.ToInt64(requestXML.SelectSingleNode("request/singleFolderKey").InnerText).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

        If dv.Count > 0 Then
            For Each dr In dv
                ' A changed UserKey closes the current group by appending it and opens a new one;
                ' because 0 also marks "no previous row", every row whose UserKey is 0 starts its
                ' own group.
                If lastUser <> dr.Item("UserKey") Or lastUser = 0 Then
                    If Not currentFolder Is Nothing Then
                        responseXML.AppendChild(currentFolder)
                    End If

                    currentFolder = xmlDoc.CreateElement("folders")

                    currentFolder.SetAttribute("applicationUserKey", CStr(dr.Item("UserKey")))
                    currentFolder.SetAttribute("systemEmail", u.OverrideNull(dr.Item("SystemEmail"), ""))
                    ' Company key, user key and user ID are sent encrypted with u.Encrypt, while
                    ' applicationUserKey is sent in plain text; initVariables reads
                    ' request/dorlemexUserID through the matching u.Decrypt call.
                    currentFolder.SetAttribute("companyKey", u.Encrypt(CStr(dr.Item("CompanyKey")), True, False, False))
                    currentFolder.SetAttribute("userKey", u.Encrypt(CStr(dr.Item("UserKey")), True, False, False))
                    currentFolder.SetAttribute("dorlemexID", u.Encrypt(CStr(dr.Item("UserID")), True, False, False))
                    ' A null time zone index is reported as 35.
                    currentFolder.SetAttribute("timeZoneIndex", CStr(u.OverrideNull(dr.Item("TimeZoneIndex"), 35)))
                    currentFolder.SetAttribute("email", u.OverrideNull(dr.Item("email"), ""))

                End If

                ' Rows without a FolderID add no folder child, so a user with no mapped folders
                ' still gets an empty folders element.
                If u.OverrideNull(dr.Item("FolderID")) <> "" Then

                    currentUser = xmlDoc.CreateElement("folder")
                    currentUser.SetAttribute("userID", u.OverrideNull(dr.Item("GoogleUserID"), ""))
                    currentUser.SetAttribute("password", u.OverrideNull(dr.Item("GooglePassword"), ""))
                    currentUser.SetAttribute("loginAttempts", CStr(u.OverrideNull(dr.Item("GoogleLoginAttempts"), 0)))
                    ' A null last-email date is reported as yesterday in MM/dd/yyyy form.
                    currentUser.SetAttribute("lastEmailSent", u.OverrideNull(dr.Item("GoogleLastEmailSent"), u.ShortDate(Now.AddDays(-1), "MM/dd/yyyy")))

                    ' Rows whose Entity equals LIST_tUser are marked apiVersion 2, and all others
                    ' are marked 1.
                    If u.OverrideBlank(dr.Item("Entity")) = LIST_tUser Then
                        currentUser.SetAttribute("apiVersion", CStr(2))
                    Else
                        currentUser.SetAttribute("apiVersion", CStr(1))
                    End If
                    ' The OAuth client ID, secret and out-of-band redirect URI are fixed values
                    ' copied into every folder element.
                    currentUser.SetAttribute("clientID", "<google-client-id>")
                    currentUser.SetAttribute("clientSecret", "<google-client-secret>")
                    currentUser.SetAttribute("redirectURI", "urn:ietf:wg:oauth:2.0:oob")

                    currentUser.AppendChild(generateChildNode("userKey", u.OverrideNull(dr.Item("UserKey"))))
                    currentUser.AppendChild(generateChildNode("googleAuthToken", u.OverrideNull(dr.Item("GoogleAuthToken"))))
                    currentUser.AppendChild(generateChildNode("googleCalDAVPublicUserKey", u.OverrideNull(dr.Item("GoogleCalDAVPublicUserKey"))))
                    ' Entity, CMFolderKey, SyncFolderName, FolderID and SyncFolderKey are read
                    ' without OverrideNull, so they must be non-null; CStr of DBNull throws.
                    currentUser.AppendChild(generateChildNode("folderType", CStr(dr.Item("Entity"))))
                    currentUser.AppendChild(generateChildNode("applicationCMFolderKey", CStr(dr.Item("CMFolderKey"))))
                    currentUser.AppendChild(generateChildNode("folderName", CStr(dr.Item("SyncFolderName"))))
                    currentUser.AppendChild(generateChildNode("folderID", CStr(dr.Item("FolderID"))))
                    currentUser.AppendChild(generateChildNode("syncDirection", CStr(u.OverrideNull(dr.Item("SyncDirection"), 0))))
                    currentUser.AppendChild(generateChildNode("syncFolderKey", CStr(dr.Item("SyncFolderKey"))))
                    currentUser.AppendChild(generateChildNode("lastSync", u.OverrideNull(dr.Item("LastSync"), "")))

                    currentFolder.AppendChild(currentUser)
                End If

                lastUser = CType(dr.Item("UserKey"), Integer)


            Next
            ' The last group is never closed inside the loop, so it is appended here.
            responseXML.AppendChild(currentFolder)
        Else
            ' An empty result, including a single-folder filter that matches nothing, returns this
            ' error instead of folders.
            addError("There are no folder mappings.  Please complete the folder mapping.")
        End If

    End Sub
    Private Function validateClient() As Boolean

        If u.GetAppSetting("InstallLocation") = "Development" Then
            validateClient = True

        Else

            If Not requestXML.SelectSingleNode("request/requiredVersion") Is Nothing Then
                If IsNumeric(requestXML.SelectSingleNode("request/requiredVersion").InnerText) Then
                    If Convert.ToInt32(requestXML.SelectSingleNode("request/requiredVersion").InnerText) >= 2002 Then
                        validateClient = True
                    Else
                        validateClient = False
                    End If
                Else
                    validateClient = False
                End If
            Else
                validateClient = False
            End If
        End If


    End Function

    ''' <summary>
    ''' Makes the stored SyncApp 1 folder mappings for the current user match the folders the client
    ''' sends. Each request/folder is upserted with sptSyncFolderUpdate, and its row is removed from
    ''' an in-memory view of the stored mappings. Rows left in the view afterwards belong to folders
    ''' the client no longer lists and are deleted from tSyncFolder; for example, with A, B and C
    ''' stored and A and C sent, B is deleted.
    ''' </summary>
    Private Sub updateFolders()

        initResponseXML()

        If Not requestXML.SelectNodes("request/folder") Is Nothing Then
            Dim dvFolders As DataView
            For Each folderDetail As Object In requestXML.SelectNodes("request/folder")

                ' The stored mappings are loaded once, on the first folder, before any upsert
                ' changes them.
                If dvFolders Is Nothing Then
                    dvFolders = moDBHelper.ExecuteDataView(System.Data.CommandType.Text, "SELECT * FROM tSyncFolder (NOLOCK) WHERE CompanyKey = " & mlCompanyKey.ToString & " AND UserKey = " & mlUserKey.ToString & " AND SyncApp = 1")
                End If

                moDBHelper.RemoveParameters(False)
                moDBHelper.AddParameter("userKey", mlUserKey, 0, 0)
                moDBHelper.AddParameter("companyKey", mlCompanyKey, 0, 0)
                ' permanentURL is the folder's identity and is matched against FolderID below.
                moDBHelper.AddParameter("folderID", folderDetail.SelectSingleNode("permanentURL").InnerText, 0, 0)
                moDBHelper.AddParameter("name", folderDetail.SelectSingleNode("name").InnerText, 0, 0)
                moDBHelper.AddParameter("entity", folderDetail.SelectSingleNode("type").InnerText, 0, 0)
                moDBHelper.AddParameter("syncApp", 1, 0, 0)
                moDBHelper.ExecNonQuery("sptSyncFolderUpdate")

                ' A folder whose update reports an error stays in the view and is therefore
                ' deleted in the loop below.
                If moDBHelper.ErrorCount = 0 Then

                    ' Single quotes are doubled for the RowFilter literal. DataView.Delete only
                    ' marks the in-memory row, which drops it from the view without touching the
                    ' database. Clearing the filter afterwards lets the next folder and the final
                    ' loop see all remaining rows.
                    dvFolders.RowFilter = "FolderID='" & CStr(folderDetail.SelectSingleNode("permanentURL").InnerText).Replace("'", "''") & "'"
                    If dvFolders.Count > 0 Then dvFolders.Delete(0)
                    dvFolders.RowFilter = ""

                End If


            Next
            If dvFolders.Count > 0 Then
                For iLoop As Integer = 0 To dvFolders.Count - 1
                    ' Each leftover row is deleted by its own UserKey and SyncFolderKey within the
                    ' current company.
                    moDBHelper.ExecNonQuery(CommandType.Text, "DELETE tSyncFolder WHERE UserKey = " & dvFolders(iLoop).Item("UserKey").ToString & " AND CompanyKey = " & mlCompanyKey.ToString & " AND SyncFolderKey = " & dvFolders(iLoop).Item("SyncFolderKey").ToString, True)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs one sync pass for every request/folders/folder. Each folder's details fill a shared
    ''' Folder object, its contact or event elements become item objects, and its checkForDelete
    ''' entries become a map of item ID to last-modified text. syncCore.syncFolderBegin compares
    ''' these and returns add, update and delete lists. Exception elements are then applied to
    ''' stored calendar items, and the folder's details are echoed back with the three lists. Any
    ''' exception stops the remaining folders and is logged and turned into one error, while folders
    ''' already appended stay in the response.
    ''' </summary>
    Private Sub synchronize()


        Try
            Dim syncHT As Hashtable
            Dim folderCore As New Framework.Sync.Folder
            Dim coreItem As Framework.Sync.Contact
            Dim deletedHT As New Hashtable
            Dim eventItem As Framework.Sync.icsParserEventProperties
            Dim arrItemHV As New ArrayList
            Dim entityXML As XmlDocumentFragment
            Dim addXML As XmlElement
            Dim updateXML As XmlElement
            Dim deleteXML As XmlElement
            Dim folderXML As XmlElement
            Dim child As Framework.Sync.CalendarSync
            Dim parentItem As Framework.Sync.CalendarSyncEvent
            Dim applicationName As String = ""
            Dim drUser As DataRow

            ' Only the first folder's details are read here. A positive applicationUserKey
            ' replaces the user from initVariables and, when sptUserGet returns a row, supplies
            ' the user time zone.
            If Not requestXML.SelectSingleNode("request/folders/folder/details/applicationUserKey") Is Nothing Then
                If u.OverrideBlank(requestXML.SelectSingleNode("request/folders/folder/details/applicationUserKey").InnerText, 0, "") > 0 Then
                    mlUserKey = u.OverrideBlank(requestXML.SelectSingleNode("request/folders/folder/details/applicationUserKey").InnerText, 0, "")
                    moDBHelper.RemoveParameters(False)
                    moDBHelper.AddParameter("@UserKey", mlUserKey, 0, 0)
                    drUser = moDBHelper.ExecuteDataRow("sptUserGet")
                    If moDBHelper.Populated Then
                        mlUserTimeZoneIndex = CType(drUser.Item("TimeZoneIndex"), Int64)
                    End If

                End If
            End If
            ' The first folder's type picks the application name for syncCore.init: 1 gives
            ' GoogleContacts, 2 gives Google and anything else gives an empty name. A missing
            ' folderType node throws and ends the pass in the Catch.
            Select Case u.OverrideBlank(requestXML.SelectSingleNode("request/folders/folder/details/folderType").InnerText, 0, "")
                Case 1
                    applicationName = "GoogleContacts"
                Case 2
                    applicationName = "Google"

                Case Else
                applicationName = ""
            End Select

            ' init must precede startSync and every syncFolderBegin call; the response is cleared
            ' only after the sync has started.
            syncCore.init(mlUserKey, mlCompanyKey, mlTimeZoneIndex, applicationName, New sales.Contact, New sales.Address(mlCompanyKey, 0, LIST_tUser), mlUserTimeZoneIndex)
            syncCore.startSync()
            initResponseXML()

            For Each folderDetail As Object In requestXML.SelectNodes("request/folders/folder")

                ' The item list, delete map and previous result are cleared per folder so nothing
                ' leaks between folders. folderCore itself is one object reused for all folders,
                ' so its fields carry the latest values written.
                arrItemHV.Clear()
                deletedHT.Clear()
                If Not syncHT Is Nothing Then syncHT.Clear()

                ' populate folder object
                folderCore.applicationCMFolderKey = xmlValue(folderDetail.SelectSingleNode("details/applicationCMFolderKey"), 0)
                folderCore.dataStoreFolderID = xmlValue(folderDetail.SelectSingleNode("details/folderID"))
                folderCore.folderName = xmlValue(folderDetail.SelectSingleNode("details/folderName"))
                folderCore.folderType = xmlValue(folderDetail.SelectSingleNode("details/folderType"), 0)
                folderCore.syncDirection = xmlValue(folderDetail.SelectSingleNode("details/syncDirection"), 0)

                ' populate item objects
                Select Case folderCore.folderType
                    Case 1
                        applicationName = "GoogleContacts"
                        ' An empty lastSync makes the look-back ten years before today; a missing
                        ' lastSync node throws.
                        folderCore.lastSync = u.OverrideBlank(folderDetail.SelectSingleNode("details/lastSync").InnerText, Today.AddYears(-10), "")
                        For Each itemDetail As Object In folderDetail.SelectNodes("contact")
                            coreItem = New Framework.Sync.Contact
                            coreItem.anniversary = xmlValue(itemDetail.SelectSingleNode("anniversary"))
                            coreItem.applicationItemKey = xmlValue(itemDetail.SelectSingleNode("applicationItemKey"), 0)
                            coreItem.assistantsName = xmlValue(itemDetail.SelectSingleNode("assistantsName"))
                            coreItem.assistantsPhone = xmlValue(itemDetail.SelectSingleNode("assistantsPhone"))
                            coreItem.birthday = xmlValue(itemDetail.SelectSingleNode("birthday"))
                            coreItem.company = xmlValue(itemDetail.SelectSingleNode("company"))
                            coreItem.dataStoreItemID = xmlValue(itemDetail.SelectSingleNode("dataStoreItemID"))
                            coreItem.email = xmlValue(itemDetail.SelectSingleNode("email"))
                            ' The client's names differ from the object's: givenName maps to
                            ' firstName, surname to lastName and cell to mobilePhone.
                            coreItem.firstName = xmlValue(itemDetail.SelectSingleNode("givenName"))
                            coreItem.title = xmlValue(itemDetail.SelectSingleNode("title"))
                            coreItem.lastName = xmlValue(itemDetail.SelectSingleNode("surname"))
                            ' A missing lastModified falls back to 2 January 1901. The value is
                            ' converted to UTC, so a time without an offset is taken as server
                            ' local time.
                            coreItem.lastSync = CDate(xmlValue(itemDetail.SelectSingleNode("lastModified"), New Date("1901", 1, 2))).ToUniversalTime
                            coreItem.middleName = xmlValue(itemDetail.SelectSingleNode("middleName"))
                            coreItem.department = xmlValue(itemDetail.SelectSingleNode("department"))
                            coreItem.businessPhone = xmlValue(itemDetail.SelectSingleNode("businessPhone"))
                            coreItem.businessFax = xmlValue(itemDetail.SelectSingleNode("businessFax"))
                            coreItem.homePhone = xmlValue(itemDetail.SelectSingleNode("homePhone"))
                            coreItem.mobilePhone = xmlValue(itemDetail.SelectSingleNode("cell"))
                            coreItem.pager = xmlValue(itemDetail.SelectSingleNode("pager"))
                            coreItem.notes = xmlValue(itemDetail.SelectSingleNode("notes"))
                            coreItem.hobbies = xmlValue(itemDetail.SelectSingleNode("hobbies"))
                            coreItem.businessAddressCity = xmlValue(itemDetail.SelectSingleNode("businessCity"))
                            coreItem.businessAddressCountry = xmlValue(itemDetail.SelectSingleNode("businessCountry"))
                            coreItem.businessAddressPostalCode = xmlValue(itemDetail.SelectSingleNode("businessPostalCode"))
                            coreItem.businessAddressState = xmlValue(itemDetail.SelectSingleNode("businessState"))
                            coreItem.businessAddressStreet = xmlValue(itemDetail.SelectSingleNode("businessStreet"))
                            coreItem.businessAddressStreet2 = xmlValue(itemDetail.SelectSingleNode("businessStreet2"))
                            coreItem.businessAddressStreet3 = xmlValue(itemDetail.SelectSingleNode("businessStreet3"))
                            coreItem.homeAddressCity = xmlValue(itemDetail.SelectSingleNode("homeCity"))
                            coreItem.homeAddressCountry = xmlValue(itemDetail.SelectSingleNode("homeCountry"))
                            coreItem.homeAddressPostalCode = xmlValue(itemDetail.SelectSingleNode("homePostalCode"))
                            coreItem.homeAddressState = xmlValue(itemDetail.SelectSingleNode("homeState"))
                            coreItem.homeAddressStreet = xmlValue(itemDetail.SelectSingleNode("homeStreet"))
                            coreItem.homeAddressStreet2 = xmlValue(itemDetail.SelectSingleNode("homeStreet2"))
                            coreItem.homeAddressStreet3 = xmlValue(itemDetail.SelectSingleNode("homeStreet3"))
                            coreItem.otherAddressCity = xmlValue(itemDetail.SelectSingleNode("otherCity"))
                            coreItem.otherAddressCountry = xmlValue(itemDetail.SelectSingleNode("otherCountry"))
                            coreItem.otherAddressPostalCode = xmlValue(itemDetail.SelectSingleNode("otherPostalCode"))
                            coreItem.otherAddressState = xmlValue(itemDetail.SelectSingleNode("otherState"))
                            coreItem.otherAddressStreet = xmlValue(itemDetail.SelectSingleNode("otherStreet"))
                            coreItem.otherAddressStreet2 = xmlValue(itemDetail.SelectSingleNode("otherStreet2"))
                            coreItem.otherAddressStreet3 = xmlValue(itemDetail.SelectSingleNode("otherStreet3"))
                            coreItem.googleData = xmlValue(itemDetail.SelectSingleNode("googleData"))

                            arrItemHV.Add(coreItem)
                        Next
                    Case 2
                        applicationName = "Google"
                        ' A blank lastSync marks the calendar's first sync, and the look-back then
                        ' defaults to twelve months before today.
                        If u.OverrideBlank(folderDetail.SelectSingleNode("details/lastSync").InnerText, "") > "" Then
                            folderCore.firstSync = False
                        Else
                            folderCore.firstSync = True
                        End If

                        folderCore.lastSync = u.OverrideBlank(folderDetail.SelectSingleNode("details/lastSync").InnerText, Today.AddMonths(-12), "")

                        For Each itemDetail As Object In folderDetail.SelectNodes("event")
                            eventItem = New Framework.Sync.icsParserEventProperties
                            ' allDayEvent, startDate, isPrivate, uid, recurrenceID, instanceType,
                            ' isRecurring, reminderOffset, busyStatus and subject are read without
                            ' null checks, so each event must carry them or the pass ends; the
                            ' other fields fall back through xmlValue.
                            eventItem.allDay = IIf(CBool(itemDetail.SelectSingleNode("allDayEvent").InnerText), 1, 0)
                            eventItem.applicationItemKey = xmlValue(itemDetail.SelectSingleNode("applicationItemKey"), 0)
                            eventItem.description = xmlValue(itemDetail.SelectSingleNode("body"))
                            eventItem.dataStoreItemID = xmlValue(itemDetail.SelectSingleNode("id"))
                            eventItem.eventEnd = xmlValue(itemDetail.SelectSingleNode("endDate"))
                            eventItem.location = xmlValue(itemDetail.SelectSingleNode("location"))
                            eventItem.lastSync = xmlValue(itemDetail.SelectSingleNode("lastModified"))
                            eventItem.eventStart = itemDetail.SelectSingleNode("startDate").InnerText
                            eventItem.isPrivate = CInt(itemDetail.SelectSingleNode("isPrivate").InnerText)
                            If Not itemDetail.SelectSingleNode("attendeeStatus") Is Nothing Then
                                eventItem.attendeeStatus = CInt(itemDetail.SelectSingleNode("attendeeStatus").InnerText)
                            End If
                            If Not itemDetail.SelectSingleNode("recurrenceRules/recurrenceRule") Is Nothing Then
                                ' The recurrence text is split into lines; the first line is
                                ' parsed as the rule, and every line is scanned for EXDATE
                                ' entries.
                                Dim recurrenceDetail() As String = itemDetail.SelectSingleNode("recurrenceRules/recurrenceRule").InnerText.Split(vbCrLf)
                                Dim recurrenceInfo() As String = recurrenceDetail(0).Split(";")
                                Dim hashPairHT As New Hashtable
                                Dim hashInfo() As String
                                For iLoop As Integer = 0 To recurrenceDetail.Length - 1
                                    If recurrenceDetail(iLoop).Contains("EXDATE") Then
                                        Dim exDateInfo() As String = recurrenceDetail(iLoop).Split(":")
                                        If eventItem.exDate.Length > 0 Then
                                            eventItem.exDate &= "|"
                                        End If
                                        If exDateInfo(1).Length > 0 Then
                                            ' The text after the first colon must start with
                                            ' YYYYMMDD; it becomes MM/DD/YYYY, and values from
                                            ' several EXDATE lines are joined with "|". Only the
                                            ' leading eight characters are read, so later dates on
                                            ' the same line are not used.
                                            eventItem.exDate &= exDateInfo(1).Substring(4, 2) & "/" & exDateInfo(1).Substring(6, 2) & "/" & exDateInfo(1).Substring(0, 4)

                                        Else
                                            ' An EXDATE line with nothing after the colon adds no
                                            ' date and is logged.
                                            u.logToFile(" **** GoogleSync Error (synchronize) -  exdate is missing from recurrence **** ", 1, "logfile.wjlog")
                                        End If
                                    End If
                                Next
                                For iLoop As Integer = 0 To recurrenceInfo.Length - 1
                                    ' The rule is split on ";" into KEY=VALUE pairs. For example,
                                    ' FREQ=WEEKLY;INTERVAL=2;BYDAY=MO,WE;COUNT=5 gives FREQ
                                    ' WEEKLY, INTERVAL 2, BYDAY "MO,WE" and COUNT 5. Pieces
                                    ' without "=" are ignored, and a key that appears twice makes
                                    ' Hashtable.Add throw, which ends the sync pass.
                                    hashInfo = recurrenceInfo(iLoop).Split("=")
                                    If hashInfo.Length > 1 Then
                                        hashPairHT.Add(hashInfo(0), hashInfo(1))
                                    End If
                                Next
                                eventItem.freq = CStr(hashPairHT.Item("FREQ"))
                                ' Missing keys read as Nothing, which CInt turns into 0, so a rule
                                ' without COUNT gives recurringCount 0.
                                eventItem.recurringCount = CInt(hashPairHT.Item("COUNT"))
                                ' collect daily values
                                If eventItem.freq.ToUpper = "DAILY" And hashPairHT.Item("INTERVAL") = Nothing Then
                                    eventItem.interval = 1
                                Else
                                    eventItem.interval = CInt(hashPairHT.Item("INTERVAL"))
                                End If
                                eventItem.byMonthDay = CInt(hashPairHT.Item("BYMONTHDAY"))
                                ' collect weekly values
                                If u.OverrideBlank(hashPairHT.Item("BYSETPOS"), 0, "") > 0 Then
                                    eventItem.bySetPos = CInt(hashPairHT.Item("BYSETPOS"))
                                Else
                                    If hashPairHT.Contains("BYDAY") Then
                                        'this needs to get passed to CI
                                        Dim tmpDay() As String = hashPairHT.Item("BYDAY").ToString.Split(",")
                                        Dim tmpPosText() As String
                                        Dim tmpStringLoop As String
                                        Dim tmpStringLater As String
                                        ' A BYDAY beginning with a digit or "-" carries an
                                        ' ordinal. The first comma entry is trimmed and split on
                                        ' spaces; Split always returns at least one element, so
                                        ' the first branch below is the one taken.
                                        If IsNumeric(hashPairHT.Item("BYDAY").ToString.Substring(0, 1)) Or hashPairHT.Item("BYDAY").ToString.Substring(0, 1) = "-" Then
                                            '  so the number is in the meat of the string so we need to loop (split removes the commans but not the space
                                            If tmpDay.Length > 0 Then
                                                tmpPosText = LTrim(RTrim(tmpDay(0))).Split(" ")
                                            Else
                                                tmpPosText = hashPairHT.Item("BYDAY").ToString.Split(" ")
                                            End If
                                            Select Case tmpPosText.Length

                                                ' With no space, a purely numeric entry becomes
                                                ' bySetPos. An entry like 2TU is split character by
                                                ' character, with the digits "2" going to bySetPos
                                                ' and the letters "TU" setting the day.
                                                Case 1
                                                    ' remember this "1" will be multiple to get multiple days of teh week for teh east
                                                    If IsNumeric(RTrim(LTrim(tmpPosText(0)))) Then
                                                        eventItem.bySetPos = RTrim(LTrim(tmpPosText(0)))
                                                        'this is must be google data and not meet the standards of others.
                                                    Else
                                                        If IsNumeric(RTrim(LTrim(tmpPosText(0))).Substring(0, 1)) Then
                                                            tmpStringLoop = ""
                                                            tmpStringLater = ""
                                                            For tmpIntLoop As Integer = 0 To RTrim(LTrim(tmpPosText(0))).Length - 1

                                                                If IsNumeric(RTrim(LTrim(tmpPosText(0))).Substring(tmpIntLoop, 1)) Then
                                                                    tmpStringLoop = tmpStringLoop & RTrim(LTrim(tmpPosText(0))).Substring(tmpIntLoop, 1)
                                                                Else
                                                                    tmpStringLater = tmpStringLater & RTrim(LTrim(tmpPosText(0))).Substring(tmpIntLoop, 1)
                                                                End If


                                                            Next
                                                            eventItem.bySetPos = tmpStringLoop
                                                            setDayValue(eventItem, tmpStringLater)
                                                        End If
                                                    End If
                                                ' With a space, as in "2 TU", the first part is the
                                                ' position and the second part is the day.
                                                Case 2
                                                    eventItem.bySetPos = RTrim(LTrim(tmpPosText(0)))
                                                    setDayValue(eventItem, RTrim(LTrim(tmpPosText(1))))
                                            End Select
                                        End If
                                        '  this is the normal process.
                                        For iLoop As Integer = 0 To tmpDay.Length - 1
                                            setDayValue(eventItem, RTrim(LTrim(tmpDay(iLoop))))

                                        Next


                                    End If

                                End If
                                ' A YEARLY rule without BYMONTH repeats in the start month;
                                ' otherwise BYMONTH is used, or 0 when it is absent.
                                If eventItem.freq.ToUpper = "YEARLY" And hashPairHT.Item("BYMONTH") = Nothing Then
                                    eventItem.byMonth = eventItem.eventStart.Month
                                Else
                                    eventItem.byMonth = u.OverrideBlank(hashPairHT.Item("BYMONTH"), 0, "")
                                End If
                                'need to adjust for the default values after all processing

                                If Not hashPairHT.Contains("BYSETPOS") Then
                                    If Not hashPairHT.Contains("BYDAY") Then
                                        If Not hashPairHT.Contains("BYMONTHDAY") Then
                                            If eventItem.freq.ToUpper <> "DAILY" Then
                                                eventItem.byMonthDay = Day(eventItem.eventStart)
                                            End If
                                        End If                           
                                    End If
                                Else
                                    If hashPairHT.Contains("BYSETPOS") Then
                                        ' A negative BYSETPOS such as -1, meaning the last
                                        ' occurrence, replaces whatever the BYDAY parsing stored.
                                        If u.OverrideBlank(hashPairHT.Item("BYSETPOS"), 0, "") < 0 Then
                                            eventItem.bySetPos = CInt((hashPairHT.Item("BYSETPOS")))
                                        End If
                                    End If
                                End If

                                ' COUNT takes precedence over UNTIL, UNTIL's YYYYMMDD prefix
                                ' becomes MM/DD/YYYY, and a rule with neither is treated as never
                                ' ending.
                                If hashPairHT.Contains("COUNT") Then
                                    eventItem.recurringEndType = "Occurence"
                                ElseIf hashPairHT.Contains("UNTIL") Then
                                    eventItem.recurringEndType = "Date"
                                    eventItem.recurringEndDate = hashPairHT.Item("UNTIL").ToString.Substring(4, 2) & "/" & hashPairHT.Item("UNTIL").ToString.Substring(6, 2) & "/" & hashPairHT.Item("UNTIL").ToString.Substring(0, 4)
                                Else
                                    eventItem.recurringEndType = "NoEndDate"
                                End If


                                ' deletedExceptions are merged into exDate after the rule's EXDATE
                                ' values, joined by "|"; with no EXDATE the field takes
                                ' deletedExceptions as is, possibly empty.
                                If eventItem.exDate = "" Then
                                    eventItem.exDate = xmlValue(itemDetail.SelectSingleNode("deletedExceptions"))
                                ElseIf eventItem.exDate.Length > 0 And xmlValue(itemDetail.SelectSingleNode("deletedExceptions")).Length > 0 Then
                                    eventItem.exDate &= "|" & xmlValue(itemDetail.SelectSingleNode("deletedExceptions"))
                                ElseIf xmlValue(itemDetail.SelectSingleNode("deletedExceptions")).Length > 0 Then
                                    eventItem.exDate = xmlValue(itemDetail.SelectSingleNode("deletedExceptions"))
                                End If
                            End If


                            ' All-day events with an end are moved back one minute, so an end at
                            ' midnight falls on the event's last day rather than the next day.
                            If eventItem.eventEnd.ToString.Length > 0 And eventItem.allDay = 1 Then eventItem.eventEnd = DateAdd(DateInterval.Minute, -1, eventItem.eventEnd)
                            eventItem.UID = itemDetail.SelectSingleNode("uid").InnerText

                            ' A non-empty recurrenceID marks a single occurrence and is kept as
                            ' its original start.
                            If itemDetail.SelectSingleNode("recurrenceID").InnerText.ToString.Length > 0 Then
                                eventItem.originalStart = itemDetail.SelectSingleNode("recurrenceID").InnerText
                            End If
                            If Not itemDetail.SelectSingleNode("deletedExceptions") Is Nothing Then
                                If itemDetail.SelectSingleNode("deletedExceptions").InnerText > "" Then
                                    eventItem.deletedOccurrences = 1
                                Else
                                    eventItem.deletedOccurrences = 0
                                End If
                            End If
                            eventItem.exchangeInstanceType = itemDetail.SelectSingleNode("instanceType").InnerText
                            eventItem.recurring = IIf(CBool(itemDetail.SelectSingleNode("isRecurring").InnerText), 1, 0)
                            eventItem.reminderTime = u.OverrideBlank(itemDetail.SelectSingleNode("reminderOffset").InnerText, 0, "")
                            eventItem.showTimeAs = itemDetail.SelectSingleNode("busyStatus").InnerText
                            eventItem.subject = itemDetail.SelectSingleNode("subject").InnerText

                            ' Instance type 3 is handled as a child occurrence. The parent's
                            ' calendar key is found by UID within this folder, using a
                            ' CalendarSync created with fixed time zone 35, and generateEventXML
                            ' later reads the parent details with that key.
                            If eventItem.exchangeInstanceType = 3 Then
                                ' child event
                                ' we need to get the eventID and the startTime from the parent

                                If eventItem.parentApplicationItemKey = 0 Then

                                    child = New Framework.Sync.CalendarSync(mlUserKey, mlCompanyKey, "Google", 35)
                                    parentItem = child.getEventByUID(eventItem.UID, folderCore.applicationCMFolderKey, True, "")
                                    eventItem.parentApplicationItemKey = parentItem.calendarKey


                                End If
                            End If
                            arrItemHV.Add(eventItem)
                        Next
                    Case Else
                    ' do nothing
                End Select

                ' For contact and calendar folders the checkForDelete entries become a map of
                ' dataStoreItemID to lastModified. A repeated ID keeps its first entry, and other
                ' folder types pass an empty map.
                If (folderCore.folderType = 2 Or folderCore.folderType = 1) Then

                    For Each itemDetail As Object In folderDetail.SelectNodes("checkForDelete")
                        If Not deletedHT.ContainsKey(itemDetail.selectSingleNode("dataStoreItemID").InnerText) Then
                            deletedHT.Add(itemDetail.selectSingleNode("dataStoreItemID").InnerText, itemDetail.selectSingleNode("lastModified").InnerText)
                        End If
                    Next
                End If

                ' The returned table holds ArrayLists under "add", LIST_ITEM_UPDATE and
                ' LIST_ITEM_DELETE, which appendItems consumes below.
                syncHT = syncCore.syncFolderBegin(folderCore, False, arrItemHV, applicationName, deletedHT)

                ' Each exception element is matched to a stored calendar sync item by folder key
                ' and dataStoreItemID. A match is rebuilt from the stored event plus the sent
                ' exceptionDates and handed to dorlemexExceptionEvents; unmatched elements are
                ' skipped.
                For Each exceptions As XmlElement In folderDetail.SelectNodes("exception")
                    eventItem = New Framework.Sync.icsParserEventProperties
                    moDBHelper.RemoveParameters(False)
                    moDBHelper.AddParameter("@CMFolderKey", folderCore.applicationCMFolderKey, 0, 0)
                    moDBHelper.AddParameter("@DataStoreItemID", exceptions.SelectSingleNode("dataStoreItemID").InnerText, 0, 0)
                    moDBHelper.AddParameter("@Entity", "tCalendar", 0, 0)
                    Dim drParent As DataRow = moDBHelper.ExecuteDataRow("sptSyncItemGet")
                    If moDBHelper.Populated Then

                        eventItem.applicationItemKey = CType(drParent.Item("applicationItemKey"), Int64)
                        eventItem.exDate = exceptions.SelectSingleNode("exceptionDates").InnerText
                        eventItem.dataStoreItemID = exceptions.SelectSingleNode("dataStoreItemID").InnerText
                        eventItem.eventEnd = CType(drParent.Item("EventEnd"), Date)
                        eventItem.eventStart = CType(drParent.Item("EventStart"), Date)
                        eventItem.subject = CType(drParent.Item("Subject"), String)
                        eventItem.location = CType(drParent.Item("Location"), String)
                        eventItem.description = CType(drParent.Item("Description"), String)
                        eventItem.isPrivate = CInt(drParent.Item("Private"))
                        eventItem.showTimeAs = CType(drParent.Item("ShowTimeAs"), Int16)
                        eventItem.allDay = CType(drParent.Item("AllDayEvent"), Int16)
                        eventItem.UID = CType(drParent.Item("UID"), String)

                        syncCore.dorlemexExceptionEvents(eventItem, folderCore, "Google")

                    End If
                Next exceptions

                entityXML = xmlDoc.CreateDocumentFragment
                folderXML = xmlDoc.CreateElement("folder")
                ' The details element belongs to requestXML, so it is copied by re-parsing its
                ' OuterXml into a fragment owned by xmlDoc; appending the original node to an
                ' element of another document would throw.
                entityXML.InnerXml = folderDetail.SelectSingleNode("details").OuterXml
                folderXML.AppendChild(entityXML)

                addXML = xmlDoc.CreateElement("add")
                updateXML = xmlDoc.CreateElement(LIST_ITEM_UPDATE)
                deleteXML = xmlDoc.CreateElement(LIST_ITEM_DELETE)

                appendItems(syncHT.Item("add"), addXML)
                appendItems(syncHT.Item(LIST_ITEM_UPDATE), updateXML)
                appendItems(syncHT.Item(LIST_ITEM_DELETE), deleteXML)

                folderXML.AppendChild(addXML)
                folderXML.AppendChild(updateXML)
                folderXML.AppendChild(deleteXML)

                responseXML.AppendChild(folderXML)

            Next
        Catch ex As Exception
            ' The message goes to the log file and into the errors element; the folders processed
            ' before the failure remain in the response.
            u.logToFile(" **** GoogleSync Error (synchronize - exception) - " & ex.Message & "**** ", 1, "logfile.wjlog")
            addError(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the flag for a two-letter upper-case day code; any other text, including
    ''' ordinal-prefixed codes, is ignored.
    ''' </summary>
    Private Sub setDayValue(ByRef item As Framework.Sync.icsParserEventProperties, ByVal day As String)

        ' set eventItem.mo, eventItem
        Select Case day
            Case "MO"
                item.mo = 1
            Case "TU"
                item.tu = 1
            Case "WE"
                item.we = 1
            Case "TH"
                item.th = 1
            Case "FR"
                item.fr = 1
            Case "SA"
                item.sa = 1
            Case "SU"
                item.su = 1
        End Select


    End Sub
    ''' <summary>
    ''' Records the client's results for each request/folder. The add, update and delete entries of
    ''' the folder's item kind become TruthItems keyed 0, 1, 2 and so on in that order; for example,
    ''' two adds and one update give keys 0 and 1 for the adds and 2 for the update.
    ''' syncCore.syncFolderClientCommit stores them, after which the folder's GoogleLastSync is
    ''' stamped and the linked CMFolder's failed-login tracking is reset.
    ''' </summary>
    Private Sub commit()

        Dim folderCore As New Framework.Sync.Folder
        Dim coreItem As New Framework.Sync.Contact
        Dim deletedList As New ArrayList
        Dim favoritesList As New ArrayList
        Dim reminderList As New ArrayList
        Dim truthHV As New Hashtable
        Dim folderType As String = ""

        For Each folderDetail As Object In requestXML.SelectNodes("request/folder")

            ' Keys come from the current count, so clearing the table per folder restarts them at
            ' 0.
            truthHV.Clear()

            folderCore.folderType = xmlValue(folderDetail.SelectSingleNode("details/folderType"), 0)
            
            Select Case folderCore.folderType
                Case 1
                    folderType = "GoogleContacts"
                    For Each itemDetail As Object In folderDetail.SelectNodes("add/contact")
                        truthHV.Add(truthHV.Count, createTruthItem(itemDetail, folderDetail))
                    Next
                    For Each itemDetail As Object In folderDetail.SelectNodes("update/contact")
                        truthHV.Add(truthHV.Count, createTruthItem(itemDetail, folderDetail))
                    Next
                    For Each itemDetail As Object In folderDetail.SelectNodes("delete/contact")
                        truthHV.Add(truthHV.Count, createTruthItem(itemDetail, folderDetail))
                    Next
                Case 2
                    folderType = "Google"
                    For Each itemDetail As Object In folderDetail.SelectNodes("add/event")
                        truthHV.Add(truthHV.Count, createTruthItem(itemDetail, folderDetail))
                    Next
                    For Each itemDetail As Object In folderDetail.SelectNodes("update/event")
                        truthHV.Add(truthHV.Count, createTruthItem(itemDetail, folderDetail))
                    Next
                    For Each itemDetail As Object In folderDetail.SelectNodes("delete/event")
                        truthHV.Add(truthHV.Count, createTruthItem(itemDetail, folderDetail))
                    Next


                ' An unknown type leaves truthHV empty and folderType unchanged from the previous
                ' folder, or "" for the first folder; the commit and the timestamp updates still
                ' run.
                Case Else



            End Select
            ' init runs per folder because the application name can change between folders; the
            ' user time zone argument is 0 here.
            syncCore.init(mlUserKey, mlCompanyKey, mlTimeZoneIndex, folderType, New sales.Contact, New sales.Address(mlCompanyKey, 0, LIST_tUser), 0)
            syncCore.syncFolderClientCommit(truthHV)
            ' Val reads leading digits and gives 0 for non-numeric text, so "12abc" updates folder
            ' 12 and "abc" targets key 0.
            Dim syncFolderKey As Int64 = CLng(Val(folderDetail.SelectSingleNode("details/syncFolderKey").InnerText))
            moDBHelper.RemoveParameters(False)
            moDBHelper.ExecNonQuery(CommandType.Text, "UPDATE tSyncFolder SET GoogleLastSync = GetUTCDate() WHERE SyncFolderKey = " & syncFolderKey.ToString, True)
            moDBHelper.RemoveParameters(False)
            ' Clearing the counter and the last email date undoes what unauthorized and sendEmail
            ' recorded for this folder once a commit has arrived.
            moDBHelper.ExecNonQuery(CommandType.Text, "UPDATE tCMFolder SET GoogleLoginAttempts = 0, GoogleLastEmailSent = NULL WHERE GoogleSyncFolderKey = " & syncFolderKey.ToString, True)
        Next

    End Sub

    ''' <summary>
    ''' Builds the record that the commit consumes from one item element and its folder details.
    ''' Both deletion flags start at 0, a missing itemAction gives updateAction 0, a missing
    ''' lastSync gives 1 January 1901, and uid is read from googleUID.
    ''' </summary>
    Private Function createTruthItem(ByVal entity As XmlElement, ByVal folder As XmlElement) As Framework.Sync.TruthItem
        Dim newItem As New Framework.Sync.TruthItem

        newItem.applicationItemKey = xmlValue(entity.SelectSingleNode("applicationItemKey"), 0)
        newItem.applicationFolderKey = xmlValue(folder.SelectSingleNode("details/applicationCMFolderKey"), 0)
        newItem.applicationDeletion = 0
        newItem.updateAction = xmlValue(entity.SelectSingleNode("itemAction"), 0)
        newItem.lastSync = xmlValue(entity.SelectSingleNode("lastSync"), New Date(1901, 1, 1))
        newItem.dataStoreItemID = xmlValue(entity.SelectSingleNode("dataStoreItemID"))
        newItem.dataStoreFolderID = xmlValue(folder.SelectSingleNode("details/folderID"))
        newItem.dataStoreDeletion = 0
        newItem.uid = xmlValue(entity.SelectSingleNode("googleUID"))

        Return newItem
    End Function

    ''' <summary>
    ''' Picks the XML writer by the item's lower-cased runtime type name: "contact" items go to
    ''' generateContactXML and "icsparsereventproperties" items go to generateEventXML. Nothing
    ''' entries and other types are skipped, and a Nothing list makes For Each throw, which ends the
    ''' pass in synchronize's Catch.
    ''' </summary>
    Private Sub appendItems(ByVal items As ArrayList, ByRef parentXML As XmlElement)
        Dim contactItem As Framework.Sync.Contact
        Dim eventItem As Framework.Sync.icsParserEventProperties
        For Each item As Object In items

            If Not item Is Nothing Then
                Select Case item.GetType.Name.ToLower
                    Case "contact"
                        contactItem = item
                        generateContactXML(contactItem, parentXML)
                        item = contactItem
                    Case "icsparsereventproperties"
                        eventItem = item
                        generateEventXML(eventItem, parentXML)
                        item = eventItem
                End Select

            End If
        Next

    End Sub
    ''' <summary>
    ''' Writes one contact element whose child names differ from the request's: firstName, lastName,
    ''' jobTitle and mobilePhone here correspond to givenName, surname, title and cell in
    ''' synchronize. Non-string values are turned into text by VB conversion when passed to
    ''' generateChildNode.
    ''' </summary>
    Private Sub generateContactXML(ByRef contactItem As Framework.Sync.Contact, ByRef parentXML As XmlElement)
        Dim currentItem As XmlElement
        currentItem = xmlDoc.CreateElement("contact")
        currentItem.AppendChild(generateChildNode("anniversary", contactItem.anniversary))
        currentItem.AppendChild(generateChildNode("applicationItemKey", contactItem.applicationItemKey))
        currentItem.AppendChild(generateChildNode("assistantsName", contactItem.assistantsName))
        currentItem.AppendChild(generateChildNode("assistantsPhone", contactItem.assistantsPhone))
        currentItem.AppendChild(generateChildNode("birthday", contactItem.birthday))
        currentItem.AppendChild(generateChildNode("businessAddressCity", contactItem.businessAddressCity))
        currentItem.AppendChild(generateChildNode("businessAddressCountry", contactItem.businessAddressCountry))
        currentItem.AppendChild(generateChildNode("businessAddressPostalCode", contactItem.businessAddressPostalCode))
        currentItem.AppendChild(generateChildNode("businessAddressState", contactItem.businessAddressState))
        currentItem.AppendChild(generateChildNode("businessAddressStreet", contactItem.businessAddressStreet))
        currentItem.AppendChild(generateChildNode("businessAddressStreet2", contactItem.businessAddressStreet2))
        currentItem.AppendChild(generateChildNode("businessAddressStreet3", contactItem.businessAddressStreet3))
        currentItem.AppendChild(generateChildNode("businessFax", contactItem.businessFax))
        currentItem.AppendChild(generateChildNode("businessPhone", contactItem.businessPhone))
        currentItem.AppendChild(generateChildNode("children", contactItem.children))
        currentItem.AppendChild(generateChildNode("company", contactItem.company))
        currentItem.AppendChild(generateChildNode("dataStoreItemID", contactItem.dataStoreItemID))
        currentItem.AppendChild(generateChildNode("email", contactItem.email))
        currentItem.AppendChild(generateChildNode("firstName", contactItem.firstName))
        currentItem.AppendChild(generateChildNode("hobbies", contactItem.hobbies))
        currentItem.AppendChild(generateChildNode("homeAddressCity", contactItem.homeAddressCity))
        currentItem.AppendChild(generateChildNode("homeAddressCountry", contactItem.homeAddressCountry))
        currentItem.AppendChild(generateChildNode("homeAddressPostalCode", contactItem.homeAddressPostalCode))
        currentItem.AppendChild(generateChildNode("homeAddressState", contactItem.homeAddressState))
        currentItem.AppendChild(generateChildNode("homeAddressStreet", contactItem.homeAddressStreet))
        currentItem.AppendChild(generateChildNode("homeAddressStreet2", contactItem.homeAddressStreet2))
        currentItem.AppendChild(generateChildNode("homeAddressStreet3", contactItem.homeAddressStreet3))
        currentItem.AppendChild(generateChildNode("homePhone", contactItem.homePhone))
        currentItem.AppendChild(generateChildNode("jobTitle", contactItem.title))
        currentItem.AppendChild(generateChildNode("lastName", contactItem.lastName))
        currentItem.AppendChild(generateChildNode("lastSync", contactItem.lastSync))
        currentItem.AppendChild(generateChildNode("middleName", contactItem.middleName))
        currentItem.AppendChild(generateChildNode("mobilePhone", contactItem.mobilePhone))
        currentItem.AppendChild(generateChildNode("notes", contactItem.notes))
        currentItem.AppendChild(generateChildNode("otherAddressCity", contactItem.otherAddressCity))
        currentItem.AppendChild(generateChildNode("otherAddressCountry", contactItem.otherAddressCountry))
        currentItem.AppendChild(generateChildNode("otherAddressPostalCode", contactItem.otherAddressPostalCode))
        currentItem.AppendChild(generateChildNode("otherAddressState", contactItem.otherAddressState))
        currentItem.AppendChild(generateChildNode("otherAddressStreet", contactItem.otherAddressStreet))
        currentItem.AppendChild(generateChildNode("otherAddressStreet2", contactItem.otherAddressStreet2))
        currentItem.AppendChild(generateChildNode("otherAddressStreet3", contactItem.otherAddressStreet3))
        currentItem.AppendChild(generateChildNode("salutation", contactItem.salutation))
        currentItem.AppendChild(generateChildNode("spouse", contactItem.spouse))
        currentItem.AppendChild(generateChildNode("itemAction", contactItem.itemAction))
        currentItem.AppendChild(generateChildNode("href", contactItem.href))
        currentItem.AppendChild(generateChildNode("pager", contactItem.pager))
        currentItem.AppendChild(generateChildNode("department", contactItem.department))
        currentItem.AppendChild(generateChildNode("googleData", contactItem.googleData))
        ' The etag comes from the request's checkForDelete entry with the same dataStoreItemID,
        ' searched across all folders; items the client did not list get no etag element.
        Dim requestNode As XmlElement = findCheckForDelete(contactItem.dataStoreItemID)
        If Not requestNode Is Nothing Then
            currentItem.AppendChild(generateChildNode("etag", requestNode.SelectSingleNode("etag").InnerText))
        End If


        parentXML.AppendChild(currentItem)
    End Sub
    ''' <summary>
    ''' Returns the first checkForDelete element, in any folder, that has a dataStoreItemID child
    ''' equal to the given ID, or Nothing.
    ''' </summary>
    Private Function findCheckForDelete(ByVal dataStoreItemID As String) As XmlElement
        For Each node As XmlNode In requestXML.SelectNodes("request/folders/folder/checkForDelete")
            For Each idNode As XmlNode In node.SelectNodes("dataStoreItemID")
                If idNode.InnerText = dataStoreItemID Then
                    Return CType(node, XmlElement)
                End If
            Next
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes one event element. The start time appears as both recurrenceRangeStart and
    ''' startDateTime, and the reminder as both remindBeforehand and reminder. timeZoneInfo carries
    ''' the time zone XML as escaped text because generateChildNode sets InnerText. Extra queries
    ''' add parent details for child occurrences, the current user's attendee status and whether the
    ''' user attends the parent event.
    ''' </summary>
    Private Sub generateEventXML(ByRef eventItem As Framework.Sync.icsParserEventProperties, ByRef parentXML As XmlElement)
        Dim drParent As DataRow
        Dim currentItem As XmlElement
        currentItem = xmlDoc.CreateElement("event")
        currentItem.AppendChild(generateChildNode("allDayEvent", CInt(eventItem.allDay)))
        currentItem.AppendChild(generateChildNode("applicationItemKey", eventItem.applicationItemKey))
        currentItem.AppendChild(generateChildNode("dataStoreItemID", eventItem.dataStoreItemID))
        currentItem.AppendChild(generateChildNode("body", eventItem.description))
        currentItem.AppendChild(generateChildNode("endDateTime", eventItem.eventEnd))
        currentItem.AppendChild(generateChildNode("location", eventItem.location))

        currentItem.AppendChild(generateChildNode("recurrenceRangeEnd", u.OverrideNull(eventItem.recurringEndDate)))
        currentItem.AppendChild(generateChildNode("recurrenceRangeStart", eventItem.eventStart))
        currentItem.AppendChild(generateChildNode("isPrivate", u.OverrideNull(eventItem.isPrivate, 0)))
        currentItem.AppendChild(generateChildNode("exceptions", eventItem.exDate))
        currentItem.AppendChild(generateChildNode("isRecurring", isRecurring(eventItem.recurring)))
        currentItem.AppendChild(generateChildNode("remindBeforehand", eventItem.reminderTime))
        currentItem.AppendChild(generateChildNode("reminder", eventItem.reminderTime))
        currentItem.AppendChild(generateChildNode("showTimeAs", CInt(eventItem.showTimeAs)))
        currentItem.AppendChild(generateChildNode("startDateTime", eventItem.eventStart))
        currentItem.AppendChild(generateChildNode("subject", eventItem.subject))
        currentItem.AppendChild(generateChildNode("recurCount", eventItem.recurringCount))
        currentItem.AppendChild(generateChildNode("recurFrequency", eventItem.freq))
        currentItem.AppendChild(generateChildNode("recurByMonth", eventItem.byMonth))
        currentItem.AppendChild(generateChildNode("recurByMonthDay", eventItem.byMonthDay))
        currentItem.AppendChild(generateChildNode("recurBySetPos", eventItem.bySetPos))
        currentItem.AppendChild(generateChildNode("recurInterval", eventItem.interval))
        currentItem.AppendChild(generateChildNode("recurEndType", eventItem.recurringEndType))
        currentItem.AppendChild(generateChildNode("recur_FR", CInt(eventItem.fr)))
        currentItem.AppendChild(generateChildNode("recur_MO", CInt(eventItem.mo)))
        currentItem.AppendChild(generateChildNode("recur_SA", CInt(eventItem.sa)))
        currentItem.AppendChild(generateChildNode("recur_SU", CInt(eventItem.su)))
        currentItem.AppendChild(generateChildNode("recur_TU", CInt(eventItem.tu)))
        currentItem.AppendChild(generateChildNode("recur_TH", CInt(eventItem.th)))
        currentItem.AppendChild(generateChildNode("recur_WE", CInt(eventItem.we)))
        currentItem.AppendChild(generateChildNode("itemAction", eventItem.itemAction))
        currentItem.AppendChild(generateChildNode("originalStart", eventItem.originalStart))
        currentItem.AppendChild(generateChildNode("originalEnd", eventItem.originalEnd))
        currentItem.AppendChild(generateChildNode("instanceType", eventItem.exchangeInstanceType))
        currentItem.AppendChild(generateChildNode("parentApplicationItemKey", eventItem.parentApplicationItemKey))
        currentItem.AppendChild(generateChildNode("uid", eventItem.UID))
        currentItem.AppendChild(generateChildNode("timeZoneInfo", generateTimeZoneInfo(eventItem.organizerTimeZoneIndex)))
        currentItem.AppendChild(generateChildNode("timeZoneIndex", eventItem.organizerTimeZoneIndex))
        currentItem.AppendChild(generateChildNode("timeZoneName", TimeZoneName(eventItem.organizerTimeZoneIndex)))
        currentItem.AppendChild(generateChildNode("googleUID", eventItem.GoogleUID))
        currentItem.AppendChild(generateChildNode("isAttendee", eventItem.isAttendee))
        currentItem.AppendChild(generateChildNode("organizerKey", eventItem.organizerKey))
        currentItem.AppendChild(generateChildNode("deleted", eventItem.deleted))
        currentItem.AppendChild(generateChildNode("sequence", eventItem.sequence))
        ' For a child occurrence (type 3), the parent's GoogleUID, start and end are read from
        ' tCalendar by parentApplicationItemKey; nothing is added when the parent row is not
        ' found.
        If eventItem.exchangeInstanceType = 3 Then
            drParent = moDBHelper.ExecuteDataRow(System.Data.CommandType.Text, "SELECT GoogleUID, EventStart, EventEnd FROM tCalendar (NOLOCK) WHERE CalendarKey = " & eventItem.parentApplicationItemKey.ToString)
            If moDBHelper.Populated Then
                currentItem.AppendChild(generateChildNode("parentGoogleUID", u.OverrideNull(drParent.Item("GoogleUID"))))
                currentItem.AppendChild(generateChildNode("parentStartTime", u.OverrideNull(drParent.Item("EventStart"))))
                currentItem.AppendChild(generateChildNode("parentEndTime", u.OverrideNull(drParent.Item("EventEnd"))))
            End If
        End If
        ' The current user's attendee status comes from tCalendarAttendee; an item not yet stored
        ' (key 0), or a user not in the attendee list, gets an empty value.
        If eventItem.applicationItemKey > 0 Then
            moDBHelper.RemoveParameters(False)
            drParent = moDBHelper.ExecuteDataRow(CommandType.Text, "SELECT" & vbTab & "a.Status FROM (SELECT" & vbTab & "ca.EntityKey, ca.Status FROM" & vbTab & "tCalendar c (NOLOCK) LEFT JOIN tCalendarAttendee ca (NOLOCK) ON c.CalendarKey = ca.CalendarKey WHERE c.CalendarKey = " & eventItem.applicationItemKey.ToString & ") a WHERE a.EntityKey = " & mlUserKey.ToString)
            If moDBHelper.Populated Then
                currentItem.AppendChild(generateChildNode("attendeeStatus", u.OverrideNull(drParent.Item("Status"))))
            Else
                currentItem.AppendChild(generateChildNode("attendeeStatus", ""))

            End If
        Else
            currentItem.AppendChild(generateChildNode("attendeeStatus", ""))
        End If
        ' isAttendeeOnOriginal is 1 when the user's row on the parent event has Entity 'Attendee',
        ' and 0 otherwise, including for events without a parent.
        If eventItem.parentApplicationItemKey > 0 Then
            moDBHelper.RemoveParameters(False)
            drParent = moDBHelper.ExecuteDataRow(CommandType.Text, "SELECT" & vbTab & "Entity FROM (SELECT" & vbTab & "EntityKey, CASE ca.Entity WHEN 'Attendee' THEN 1 ELSE 0 END as Entity FROM" & vbTab & "tCalendar c (NOLOCK) LEFT JOIN tCalendarAttendee ca (NOLOCK) ON c.CalendarKey = ca.CalendarKey WHERE(c.CalendarKey = " & eventItem.parentApplicationItemKey.ToString & ") ) a WHERE" & vbTab & "a.EntityKey = " & mlUserKey.ToString)
            If moDBHelper.Populated Then
                currentItem.AppendChild(generateChildNode("isAttendeeOnOriginal", u.OverrideNull(drParent.Item("Entity"))))
            Else
                currentItem.AppendChild(generateChildNode("isAttendeeOnOriginal", 0))
            End If
        Else
            currentItem.AppendChild(generateChildNode("isAttendeeOnOriginal", 0))
        End If
        parentXML.AppendChild(currentItem)

    End Sub
    ''' <summary>
    ''' Index 0 falls back to mlTimeZoneIndex; an index missing from the cache gives "".
    ''' </summary>
    Private Function generateTimeZoneInfo(ByVal tzIdz As Integer) As String

        Dim timezoneInfoXML As XmlElement
        Dim timeZone As Int64
        If tzIdz = 0 Then
            timeZone = mlTimeZoneIndex
        Else
            timeZone = tzIdz
        End If
        timezoneInfoXML = getTimeZone(timeZone)
        If timezoneInfoXML Is Nothing Then
            generateTimeZoneInfo = ""
        Else
            generateTimeZoneInfo = timezoneInfoXML.OuterXml
        End If
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets cached time zone by index.
    ''' </summary>
    ''' <param name="timeZoneIndex"></param>
    ''' <returns></returns>
    ''' -----------------------------------------------------------------------------
    Function getTimeZone(ByVal timeZoneIndex As String) As XmlElement

        Try
            ' The time zone list is read from application state; if it is absent, or if the lookup
            ' throws, Nothing is returned.
            Dim timeZonesXML As XmlDocument = CType(System.Web.HttpContext.Current.Application("xmlTimeZones"), XmlDocument)
            If timeZonesXML Is Nothing Then
                getTimeZone = Nothing
            Else
                ' The XPath picks the first timeZone child of the root whose index child equals
                ' the text; the Integer index arrives here as its string form.
                getTimeZone = CType(timeZonesXML.DocumentElement.selectSingleNode("timeZone[index='" & timeZoneIndex & "']"), XmlElement)
            End If
        Catch ex As Exception
            getTimeZone = Nothing
        End Try

    End Function

    Private Function isRecurring(ByVal recurring As Integer) As String
        ' The Integer is compared with "1" through VB conversion, so 1 gives "true" and any other
        ' value gives "false".
        If recurring = "1" Then
            Return "true"
        Else
            Return "false"
        End If
    End Function

    ''' <summary>
    ''' Returns the node text when it is non-empty; otherwise it returns the default converted with
    ''' CStr, or "" when there is no default. A missing node with default 0 gives "0", and an empty
    ''' element without a default gives "". Callers assign the String to numeric or date fields
    ''' through implicit conversion.
    ''' </summary>
    Private Function xmlValue(ByVal node As XmlNode, Optional ByVal value As Object = Nothing) As String
        If node Is Nothing Then
            If value Is Nothing Then
                Return ""
            Else
                Return CStr(value)
            End If
        Else
            If node.InnerText <> "" Then
                Return node.InnerText
            Else
                If value Is Nothing Then
                    Return CStr(node.InnerText)
                Else
                    Return CStr(value)
                End If
            End If
        End If

    End Function

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Validates the client version VS the server codeVersion.
    ''' 
    ''' If the server is running in Development mode, then no validation will occur and the routine will
    ''' return success. 
    ''' </summary>
    ''' <returns>Boolean True for valid code version. False for invalid.</returns>
    ''' --------------------------------------------------------------------------------------------------

    Private Function validateClientVersion() As Boolean


        ' Development installs skip the check; otherwise requiredVersion must be an integer of at
        ' least 1000. "999" fails, "1000" passes, and a missing or non-numeric value fails;
        ' "1000.5" passes IsNumeric but makes Convert.ToInt32 throw, which the Page_Load handler
        ' catches.
        If u.GetAppSetting("InstallLocation") = "Development" Then
            validateClientVersion = True

        Else

            If Not requestXML.SelectSingleNode("request/requiredVersion") Is Nothing Then
                If IsNumeric(requestXML.SelectSingleNode("request/requiredVersion").InnerText) Then
                    If Convert.ToInt32(requestXML.SelectSingleNode("request/requiredVersion").InnerText) >= 1000 Then
                        validateClientVersion = True
                    Else
                        validateClientVersion = False
                    End If
                Else
                    validateClientVersion = False
                End If
            Else
                validateClientVersion = False
            End If

        End If

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initializes variables
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub initVariables()

        Dim dr As DataRow
        Dim sError As String

        moDBHelper.RemoveParameters(False)
        ' A missing request/dorlemexUserID node throws here; the decrypted value becomes the
        ' @UserID for sptUserGetByID.
        d.AddParameter("@UserID", u.Decrypt(requestXML.SelectSingleNode("request/dorlemexUserID").InnerText, True, False), 0, 0)

        dr = moDBHelper.ExecuteDataRow("sptUserGetByID")
        ' With no user row every field keeps its default: user 0, company 0 and time zone 35.
        If dr Is Nothing Then

        Else
            Try
                mlUserKey = CLng(dr.Item("UserKey"))
                'User key will usually be -1 because we are syncing user info. In this case we have to use the CompanyKey, otherwise use the owner company
                mlCompanyKey = CLng(u.OverrideNull((dr.Item("OwnerCompanyKey")), dr.Item("CompanyKey")))
                ' The user's own index wins, then the SystemTimeZoneIndex setting, then 35.
                mlTimeZoneIndex = u.OverrideNull(dr.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, ""))
                ' Admin flag
                mbAdministrator = u.DBBool(dr.Item("Administrator"))
                ' Sync deletes contacts flag
                miSyncDeletesContacts = u.OverrideNull(dr.Item("SyncDeletesContacts"), 0)

            Catch ex As Exception
                ' A failure midway is swallowed, and fields assigned before it keep their new
                ' values. For example, a bad Administrator value leaves user, company and time
                ' zone set but miSyncDeletesContacts at 0.
                sError = ex.Message
            End Try

        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Authenticates the request based on a shared Key.
    ''' </summary>
    ''' <param name="authKey">The Key to be decrypted to verify credentials.</param>
    ''' <returns>Boolean True if credentials validated. False if not.</returns>
    ''' -----------------------------------------------------------------------------
    Private Function Authenticated(ByVal authKey As String) As Boolean
        Try
            ' Succeeds only when the decrypted key equals the fixed shared value; if decryption
            ' throws, an error is added and the function falls through to its default False.
            If u.Decrypt(authKey, True, False) = "<shared-secret>" Then
                Return True
            Else
                Return False
            End If
        Catch OException As Exception
            addError("Authentication Error: " & OException.Message)
        End Try
    End Function
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' parse the client sent digest authorization header
    ''' </summary>
    ''' <returns>Boolean false if no username was sent
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Private Function AuthenticatedDigest() As Boolean

        Dim authorizationhdr As String
        Dim requestMethod As String
        Dim j As Long
        Dim authInfo As String()
        Dim Key As String
        Dim pairVal As String
        Dim i As Long
        Dim username As String
        Dim realm As String
        Dim uri As String
        Dim nonce As String
        Dim cnonce As String
        Dim nc As String
        Dim qop As String
        Dim response As String
        Dim algorithm As String

        authorizationhdr = Request.Headers("Authorization")
        requestMethod = Request.HttpMethod
        ' remove the Digest portion so we can parse the auth string
        j = authorizationhdr.IndexOf(" ")
        authInfo = Mid(authorizationhdr, j + 1).Split(",")
        For i = 0 To authInfo.Length - 1
            ' parse the key/value paris
            j = InStr(authInfo(i), "=", CompareMethod.Binary)
            If j > 0 Then
                Key = Left(authInfo(i), j - 1)
                pairVal = Replace(Mid(authInfo(i), j + 1), """", "")
                Select Case Key.ToLower.Trim()
                    Case "realm"
                        realm = pairVal
                    Case "username"
                        username = pairVal
                    Case "uri"
                        uri = pairVal
                    Case "nonce"
                        nonce = pairVal
                    Case "cnonce"
                        cnonce = pairVal
                    Case "nc"
                        nc = pairVal
                    Case "qop"
                        qop = pairVal
                    Case "response"
                        response = pairVal
                    Case "algorithm"
                        algorithm = pairVal

                End Select

            End If


        Next

        If u.OverrideBlank(username).Length = 0 Then
            ' can't proceed so bail
            AuthenticatedDigest = False
        End If
    End Function

    '--------------------------------------------------------------------------------------------------
    'initResponseXML
    '--------------------------------------------------------------------------------------------------

    Private Sub initResponseXML()

        ' Reusing the element with RemoveAll discards children left by an earlier call, so each
        ' handler starts from an empty response.
        If responseXML Is Nothing Then
            responseXML = xmlDoc.CreateElement("response")
        Else
            responseXML.RemoveAll()
        End If
    End Sub

    '--------------------------------------------------------------------------------------------------
    'generateResponseXML
    '--------------------------------------------------------------------------------------------------

    Private Function generateResponseXML() As String

        ' Created here when no handler ran, for example for an unknown action. Errors are appended
        ' last so they follow the handler's content, and the output is the element's XML text
        ' without a declaration.
        If responseXML Is Nothing Then
            responseXML = xmlDoc.CreateElement("response")
        End If

        If Not errorsXML Is Nothing Then
            responseXML.AppendChild(errorsXML)
        End If

        Return responseXML.OuterXml

    End Function

    '--------------------------------------------------------------------------------------------------
    'errorHeader
    '--------------------------------------------------------------------------------------------------

    Private Sub errorHeader(ByVal errorXMLChild As XmlElement)
        ' All errors of a request collect in one container, which is created on first use.
        If errorsXML Is Nothing Then
            errorsXML = xmlDoc.CreateElement("errors")
        End If

        errorsXML.AppendChild(errorXMLChild)

    End Sub

    '--------------------------------------------------------------------------------------------------
    'addError
    '--------------------------------------------------------------------------------------------------

    Private Sub addError(ByVal errorMsg As String)
        errorXML = xmlDoc.CreateElement("error")
        ' InnerText escapes markup, so messages containing raw request XML arrive as text.
        errorXML.InnerText = errorMsg
        errorHeader(errorXML)
    End Sub

    '--------------------------------------------------------------------------------------------------
    'generateResponseBody
    '--------------------------------------------------------------------------------------------------

    Private Sub generateResponseBody(ByVal elementName As String, ByVal value As String)
        responseBodyXML = xmlDoc.CreateElement(elementName)
        responseBodyXML.InnerText = value
        responseXML.AppendChild(responseBodyXML)
    End Sub

    Private Function generateChildNode(ByVal elementName As String, ByVal value As String) As XmlElement
        ' Values are stored through InnerText, so numbers, flags and dates passed in are converted
        ' by VB string conversion and any markup is escaped.
        generateChildNode = xmlDoc.CreateElement(elementName)
        generateChildNode.InnerText = value
    End Function


End Class
End Namespace
