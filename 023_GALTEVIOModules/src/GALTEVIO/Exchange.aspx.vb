' Serves as an XML endpoint for a sync client. Page_Load reads the raw request body and parses it.
' It then checks a token from request/authentication against the stored user password and checks
' the client's requiredVersion. Finally it dispatches on request/action to ping, user and folder
' listing, two-way sync, commit, folder mapping updates or notification mail. Every handler builds
' elements from the single xmlDoc factory into one shared responseXML root, and addError collects
' errors into a separate element that generateResponseXML appends last. Authenticated must run
' before any handler, because it sets the user, company and time zone fields they read;
' synchronize and commit also need syncCore, which Page_Load creates just before calling them.
Imports GALTEVIO.Modules
Imports System.Xml
Imports System.IO
Imports System.Web
Imports GALTEVIO.Framework
Imports Microsoft.VisualBasic

Namespace Global.GALTEVIO
''' <summary>
''' ASP.NET creates a new page instance for each request, so the fields below hold one request's
''' state and are how the handlers pass data to each other instead of through parameters.
''' </summary>
Public Class Exchange
    Inherits GALTEVIO.Framework.Page

    Private sKey As String = "YOUR_SECRET_KEY"
    ''' <summary>
    ''' Parsed request body. Every handler reads its nodes, so Page_Load must load it before
    ''' dispatching any action.
    ''' </summary>
    Private requestXML As New XmlDocument
    Private Results As New Chilkat.Xml
    ''' <summary>
    ''' Authenticated sets this to the caller's key. synchronize (from applicationUserKey),
    ''' unauthorized and the email action (from emailUserKey) later replace it, so later queries and
    ''' mail target that user.
    ''' </summary>
    Private mlUserKey As Long
    ''' <summary>
    ''' Stays 0 unless synchronize loads the mapped user's TimeZoneIndex. generateTimeZoneInfo
    ''' treats 0 as unset and falls back to mlTimeZoneIndex, while generateEventXML passes it
    ''' unchanged to u.ToLocalTime.
    ''' </summary>
    Private mlUserTimeZoneIndex As Long = 0
    Private mlApplicationItemKey As Long
    ''' <summary>
    ''' Set only in Authenticated, from OwnerCompanyKey or else CompanyKey. Folder queries,
    ''' syncCore.init and the administrator lookup all filter by it, so it is 0 if read before
    ''' authentication.
    ''' </summary>
    Private mlCompanyKey As Long
    Private dt As New DataTable
    Private dtEvents As New DataTable
    ''' <summary>
    ''' Authenticated replaces this starting value with the user's zone or the SystemTimeZoneIndex
    ''' setting. It is passed to syncCore.init and used for the daylight-saving comparison in
    ''' synchronize.
    ''' </summary>
    Private mlTimeZoneIndex As Long = 35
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
    Protected miSyncDeletesContacts As Short
    ''' <summary>
    ''' Created in Page_Load right before synchronize or commit and set back to Nothing right after,
    ''' so only those two handlers may use it.
    ''' </summary>
    Protected syncCore As Sync.Core
    ''' <summary>
    ''' Factory for every response element. Nothing is attached to its own root; only
    ''' responseXML.OuterXml is written to the client.
    ''' </summary>
    Private xmlDoc As New XmlDocument
    ''' <summary>
    ''' responseXML is the written root, and errorsXML collects error children and is appended last.
    ''' errorXML and responseBodyXML only keep the element most recently created by addError and
    ''' generateResponseBody.
    ''' </summary>
    Private responseBodyXML As XmlElement
    Private responseXML As XmlElement
    Private errorsXML As XmlElement
    Private errorXML As XmlElement
    Private msDBConnection As String
    Private d2 As DAL
    
    Private Const SYNC_APP As String = "Exchange"
    Private Const LOG_FILE As String = "exchangeSync.wjlog"
    
    Public Sub New()
        d2 = New DAL(u.GetAppSetting("DORLEMEXConnectionString"))
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim content As String
        ' The buffer is sized from InputStream.Length and filled from offset 0. The result of
        ' u.ByteString on it is both logged and parsed.
        Dim b(Request.InputStream.Length) As Byte
        
        ' Read and convert the byte array to a string
        
        Request.InputStream.Read(b, 0, CInt(Request.InputStream.Length))
        content = u.ByteString(b, True)
        
        u.logToFile("RECEIVED STREAM => " & content, 3, LOG_FILE)
        
        Dim ray As String()
        Dim authenicatedBy As String
        Dim authenicatedWith As String
        Dim authenticatedUser As String
        Dim authenticatedOption As String
        Dim responseBufferXML As XmlElement
        
        ' This Try catches any exception a handler throws and writes the message and stack trace
        ' as plain text, so in that case the client gets text rather than a response element.
        Try
            ' An empty body gets a response holding one error element rather than an exception.
            If content.Length > 0 Then
                Try
                    requestXML.LoadXml(content)
                Catch ex As Exception
                    u.logToFile("LOAD XML => " & ex.Message, 3, LOG_FILE)
                    Response.Write(ex.Message & vbCrLf & ex.StackTrace)
                    Response.End()
                End Try
                
                If Not requestXML Is Nothing Then
                    ' The authentication text goes through u.Decrypt and must hold at least two
                    ' "|"-separated parts. The first part is the user ID and the second goes
                    ' through u.Decrypt again before being compared. A missing authentication node
                    ' raises a null reference here, which the outer Catch reports.
                    authenicatedBy = requestXML.SelectSingleNode("request/authentication").InnerText
                    authenicatedWith = u.Decrypt(authenicatedBy, True, False)
                    ray = Split(authenicatedWith, "|")
                    ' A result with no "|" splits into one part and is rejected before any lookup.
                    ' This is logged at level 2 and reported through the outer Catch as "Invalid
                    ' Authentication".
                    If ray.Length <= 1 Then
                        u.logToFile("**** Exchange Invalid Authentication Error ****  >> ", 2, LOG_FILE)
                        Throw New Exception("Invalid Authentication")
                    End If
                    authenticatedUser = ray(0) 
                    authenticatedOption = u.Decrypt(ray(1), True, False)
                    
                    ' Authenticated fills mlUserKey, mlCompanyKey, mlTimeZoneIndex and the admin
                    ' flag, which every action below reads. This check must stay ahead of the
                    ' dispatch.
                    If Authenticated(authenticatedUser, authenticatedOption) Then  
                        
                        ' validateClient accepts only a numeric requiredVersion of 2003 or more,
                        ' except on Development installs. On rejection only the error element is
                        ' written and no action runs.
                        If validateClient() = True Then 'only do 2003 sync 
                            
                            ' Actions are matched case-insensitively. An action not listed here
                            ' leaves responseXML unset, and generateResponseXML then writes an
                            ' empty response element.
                            Select Case requestXML.SelectSingleNode("request/action").InnerText.ToLower
                                
                                Case "ping"
                                    initResponseXML()
                                    ping()
                                    
                                Case "getusers"
                                    initResponseXML()
                                    getServerList(authenticatedUser, authenticatedOption)
                                    
                                ' Each sync or commit request gets its own core instance.
                                ' synchronize calls initResponseXML itself, after the core has
                                ' started.
                                Case "sync"
                                    u.logToFile("----------- SERVER STARTING SYNC " & Now().ToString, 2, LOG_FILE)
                                    syncCore = New GALTEVIO.Framework.Sync.Core
                                    synchronize()
                                    syncCore = Nothing
                                    u.logToFile("----------- SERVER COMPLETED SYNC " & Now().ToString, 2, LOG_FILE)
                                    
                                Case "commit"
                                    syncCore = New GALTEVIO.Framework.Sync.Core
                                    commit()
                                    syncCore = Nothing
                                    u.logToFile("   ===== ==== ==== ==== ==== ==== ==== ==== ==== ==== ==== ==== === " & vbCrLf, 2, LOG_FILE)
                                    
                                ' updateFolders and unauthorized reset the response themselves.
                                ' The email branch does not, so its response element is created on
                                ' demand by generateResponseXML. Without emailUserKey no mail is
                                ' sent and the response is empty.
                                Case "folders"
                                    updateFolders()
                                    
                                    
                                Case "unauthorized"
                                    unauthorized()
                                    
                                Case "email"
                                    If Not requestXML.SelectSingleNode("request") Is Nothing Then 
                                        If Not requestXML.SelectSingleNode("request/emailUserKey") Is Nothing Then 
                                            mlUserKey = CLng(requestXML.SelectSingleNode("request/emailUserKey").InnerText)
                                            sendEmail()
                                        End If 
                                    End If 
                            End Select
                            
                        Else
                            addError("The exchange client version number is not valid with the version of the server. The newer client URL can be found via the help guide. ")
                        End If 
                        
                        ' Single write point for every authenticated path, including the
                        ' version-mismatch error added just above.
                        Response.Write(generateResponseXML())
                        
                    Else
                        ' On failed authentication the error is appended directly under response,
                        ' not through addError. It therefore appears as response/error instead of
                        ' response/errors/error.
                        initResponseXML()
                        responseBufferXML = xmlDoc.CreateElement("error")
                        responseBufferXML.AppendChild(generateChildNode("message", "Authentication Failed"))
                        responseXML.AppendChild(responseBufferXML)
                        Response.Write(generateResponseXML())
                    End If
                    
                Else
                    Response.Write("Could Not Parse " & content)
                End If
                
            Else
                initResponseXML()
                addError("The request xml is empty")
                Response.Write(generateResponseXML())
            End If
        Catch ex As Exception
            u.logError(" ****** Exchange.aspx: ******* " & ex.Message & vbCrLf & ex.StackTrace)
            Response.Write(ex.Message & vbCrLf & ex.StackTrace)
        End Try
       
    End Sub
    
    ''' <summary>
    ''' Picks the connection string from the first dot-separated label of url. For "alpha.beta" it
    ''' reads the "alpha.ConnectionString" setting, falls back to the default setting name when that
    ''' is blank, and throws when both are blank. It only assigns msDBConnection.
    ''' </summary>
    Private Sub getConnection(url As String)
        Dim ray As String()
        ray = Split(url, ".")
        If u.GetAppSetting(ray(0) & ".ConnectionString") = "" Then 
            msDBConnection = u.GetAppSetting("DORLEMEX.ConnectionString")
        Else 
            msDBConnection = u.GetAppSetting(ray(0) & ".ConnectionString")
        End If 
         
        If msDBConnection = "" Then Throw New Exception("Evrebex Database Connection is not setup")
     
    End Sub
    ''' <summary>
    ''' The first call creates the root. Later calls use RemoveAll, which drops children and
    ''' attributes, so a handler starts from an empty response. errorsXML is kept separately, so
    ''' errors added before the reset still reach the output.
    ''' </summary>
    Private Sub initResponseXML() 
        If responseXML Is Nothing Then
            responseXML = xmlDoc.CreateElement("response")
        Else
            responseXML.RemoveAll()
        End If
    End Sub
    
    ''' <summary>
    ''' Appends the shared errors element, if any, as the last child and returns the serialized
    ''' root. This is why errors follow all folder or user elements in the output.
    ''' </summary>
    Private Function generateResponseXML() As String
        If responseXML Is Nothing Then responseXML = xmlDoc.CreateElement("response")
        If Not errorsXML Is Nothing Then
            responseXML.AppendChild(errorsXML)
        End If
        Return responseXML.OuterXml
    End Function
    
    ''' <summary>
    ''' Creates the errors container on first use, so every error in a request ends up under one
    ''' errors element.
    ''' </summary>
    Private Sub errorHeader(errorXMLChild As XmlElement)
        If errorsXML Is Nothing Then errorsXML = xmlDoc.CreateElement("errors")
        errorsXML.AppendChild(errorXMLChild)
    End Sub
    
    ''' <summary>
    ''' Each call adds a new error element. Two calls give a response ending in errors holding two
    ''' error children, in call order.
    ''' </summary>
    Private Sub addError(errorMsg As String)
        errorXML = xmlDoc.CreateElement("error")
        errorXML.InnerText = errorMsg
        errorHeader(errorXML)
    End Sub
    
    ''' <summary>
    ''' Needs responseXML to exist already; with it unset the AppendChild call throws.
    ''' </summary>
    Private Sub generateResponseBody(elementName As String, value As String)
        responseBodyXML = xmlDoc.CreateElement(elementName)
        responseBodyXML.InnerText = value
        responseXML.AppendChild(responseBodyXML)
    End Sub
    ''' <summary>
    ''' Returns a detached element whose text is set through InnerText, so characters such as "&lt;"
    ''' are escaped on output. The caller decides where to append it.
    ''' </summary>
    Private Function generateChildNode(elementName As String, value As String) As XmlElement
        Dim xPath As XmlElement
        xPath = xmlDoc.CreateElement(elementName)
        xPath.InnerText = value
        Return xPath
    End Function
    
    
    ''' <summary>
    ''' Acts only when emailUserKey is present. The UPDATE raises EmailAttempts by one, counting a
    ''' null as 0 so the first report stores 1, and nulls ExchangeOnlineServer. sendEmail then mails
    ''' that user. A non-numeric key makes CLng throw, and the outer Catch reports it.
    ''' </summary>
    Private Sub unauthorized()
        initResponseXML()
        
        If Not requestXML.SelectSingleNode("request") Is Nothing Then  
            If Not requestXML.SelectSingleNode("request/emailUserKey") Is Nothing Then 
                mlUserKey = CLng(requestXML.SelectSingleNode("request/emailUserKey").InnerText)
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text,"UPDATE tUserPreference SET EmailAttempts = ISNULL(EmailAttempts,0) + 1 , ExchangeOnlineServer = NULL WHERE UserKey = " & mlUserKey, True)
                sendEmail()
            End If 
        End If 
    End Sub
 
    ''' <summary>
    ''' Reconciles stored folder mappings with the folders listed in the request. Each folder with a
    ''' userKey is saved through sptSyncFolderUpdate and, on success, dropped from dv by FolderID.
    ''' Rows still left in dv were not in the request and are deleted at the end. For example, with
    ''' A, B and C stored and A and C sent, only B is deleted.
    ''' </summary>
    Private Sub updateFolders()
        initResponseXML()
        
        Dim dv As DataView
        
        If Not requestXML.SelectNodes("request/folder") Is Nothing Then 
            
            ' A folder without a userKey attribute is skipped completely: it is neither saved nor
            ' removed from dv.
            For each folder As Object in requestXML.SelectNodes("request/folder")
                If Not folder.SelectSingleNode("@userKey") Is Nothing Then 
                    If dv Is Nothing Then 
                        ' Existing rows are loaded once, using the userKey of the first folder
                        ' that has one, and limited to the current company and rows whose SyncApp
                        ' is null or 0. Later folders' userKeys do not widen this set.
                        dv = d.ExecuteDataView(CommandType.Text, "SELECT * FROM tSyncFolder (NOLOCK) WHERE ISNULL(SyncApp,0) = 0 AND CompanyKey = " & mlCompanyKey.ToString & " AND UserKey = " & CLng(Val(folder.SelectSingleNode("@userKey").Value)).ToString)
                    End If 
                    
                
                
                    d.RemoveParameters(False)
                    d.AddParameter("userKey", folder.SelectSingleNode("@userKey").Value, 0, 0)
                    d.AddParameter("companyKey", mlCompanyKey, 0, 0)
                    d.AddParameter("folderID", folder.SelectSingleNode("permanentURL").InnerText, 0, 0)
                    d.AddParameter("name", folder.SelectSingleNode("name").InnerText, 0, 0)
                    ' The entity parameter comes from getFolderType, so an unrecognised type
                    ' string is saved with an empty entity.
                    d.AddParameter("entity", getFolderType(folder.SelectSingleNode("type").InnerText), 0, 0)
                    d.ExecNonQuery("sptSyncFolderUpdate")
                
                    If d.ErrorCount = 0 Then
                        ' Apostrophes are doubled so the FolderID is a valid RowFilter literal.
                        ' dv.Delete hides the first matching row from the view; resetting the
                        ' filter then leaves only unmatched rows. If the stored procedure reports
                        ' errors, the row stays and is deleted below.
                        dv.RowFilter = "FolderID='" & folder.SelectSingleNode("permanentURL").InnerText.Replace("'", "''") & "'"
                        If dv.Count > 0 Then dv.Delete(0)
                        dv.RowFilter = ""
                    End If
                End If 
               
            Next
            
            ' Deletes each leftover row by its own UserKey and SyncFolderKey within the current
            ' company. The view itself is not changed by these statements.
            If Not dv Is Nothing Then 
                If dv.Count > 0 Then 
                    For iCount As Integer = 0 To dv.Count - 1
                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, "DELETE tSyncFolder WHERE UserKey = " & dv(iCount)("UserKey").ToString & " AND CompanyKey = " & mlCompanyKey.ToString & " AND SyncFolderKey = " & dv(iCount)("SyncFolderKey").ToString, True)
                    Next
                End If
            End If
            
            
        End If
    End Sub
    
    ''' <summary>
    ''' Matches case-insensitively on either the content-class or the IPF form. "IPF.Appointment"
    ''' gives "tCalendar", "IPF.Contact" gives the LIST_tUser value, and any other text gives "".
    ''' </summary>
    Private Function getFolderType(value As String) As String
        
        Select Case value.ToLower
            Case "urn:content-classes:calendarfolder", "ipf.appointment"
                Return "tCalendar"
            Case "urn:content-classes:contactfolder", "ipf.contact"
                Return LIST_tUser
            Case Else
                Return ""
        End Select

    End Function
    
    ''' <summary>
    ''' Turns each requested folder's contacts or events into Sync objects, hands them to
    ''' syncCore.syncFolderBegin together with the client's delete candidates, and writes the core's
    ''' add, update and delete results into one response folder element. Any exception ends the loop
    ''' and becomes an error element; folders already written stay in the response.
    ''' </summary>
    Private Sub synchronize()
        
        Dim folder As New Sync.Folder
        Dim contact As Sync.Contact
        Dim Appt As Sync.icsParserEventProperties
        Dim calendarUID As String
        Dim orgTime As String
        Dim deletedList As New Hashtable
        Dim deletedItems As String()
        Dim xmlFrag As XmlDocumentFragment
        Dim itemsXML As New ArrayList
        Dim responseBufferXML As XmlElement
        Dim addXml As XmlElement
        Dim updateXml As XmlElement
        Dim deleteXml As XmlElement
        Dim returnValue As Hashtable
        Dim dt As DataTable
        Dim iCount As Integer     
        Dim appMode As String = SYNC_APP 
        
        Try
            ' load user information
            If Not requestXML.SelectSingleNode("request/folders/folder/details/applicationUserKey") Is Nothing Then 
                If u.OverrideBlank(requestXML.SelectSingleNode("request/folders/folder/details/applicationUserKey").InnerText, 0L, "") > 0 Then 
                    mlUserKey = u.OverrideBlank(requestXML.SelectSingleNode("request/folders/folder/details/applicationUserKey").InnerText, 0L, "")
                    d.RemoveParameters(False)
                    d.AddParameter("@UserKey", mlUserKey, 0, 0)
                    Dim drUser As DataRow
                    drUser = d.ExecuteDataRow("sptUserGet")
                    If d.Populated Then mlUserTimeZoneIndex = CLng(drUser("TimeZoneIndex"))
                End If 
            End If 
            
            

            ' The values "2010", "2013" and "2016" switch appMode. A request without
            ' exchangeVersion throws here, and the Catch turns that into an error element before
            ' any folder is processed.
            If requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "2010" Or requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "2013" Or requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "2016" Then 
                appMode = "Exchange2016"
                u.logToFile("   > AppMode -> " & appMode, 2, LOG_FILE)
            End If 
            
            ' The hosted-service version string also switches appMode. When request/server is
            ' present, it is lower-cased and sent to sptUserPreferenceUpdateServer for the current
            ' mlUserKey.
            If requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "office 365 (exchange)" Then 
                appMode = "Exchange2016"
                If Not requestXML.SelectSingleNode("request/server") Is Nothing Then 
                    d.RemoveParameters(False)
                    d.AddParameter("@UserKey", mlUserKey, 0, 0)
                    d.AddParameter("@Server", requestXML.SelectSingleNode("request/server").InnerText.ToLower, 0, 0)
                    d.ExecNonQuery("sptUserPreferenceUpdateServer")
                End If 
            End If 
            
            u.logToFile("   > Init Core ", 2, LOG_FILE)
            ' init must run before startSync, and both before any syncFolderBegin. The user time
            ' zone index is passed last, so the user lookup above has to come first.
            syncCore.init(mlUserKey, mlCompanyKey , CInt(mlTimeZoneIndex), appMode, New GALTEVIO.Modules.sales.Contact, New GALTEVIO.Modules.sales.Address(mlCompanyKey, 0, LIST_tUser) , mlUserTimeZoneIndex )
            u.logToFile("   > Start Core Sync ", 2, LOG_FILE)
            syncCore.startSync()
            
            ' The response is cleared only after the core has started. Errors added by the Catch
            ' still reach the output through errorsXML.
            initResponseXML()
            
            'For items passed in the request
            For Each folderNode As Object In requestXML.SelectNodes("request/folders/folder")
                ' itemsXML, deletedList, returnValue and the single folder object are reused for
                ' every folder. The collections are cleared here, but folder properties set only
                ' conditionally (clientVersion, startMonth) keep the previous folder's value when
                ' their node is missing.
                itemsXML.Clear()
                deletedList.Clear()
                If Not returnValue Is Nothing Then returnValue.Clear()
                
                
                ' clientVersion is set only for a numeric requiredVersion of 2003 or more. "2016"
                ' sets 2016, while "2002" or "abc" leave the previous value.
                If Not requestXML.SelectSingleNode("request/requiredVersion") Is Nothing Then 
                    If IsNumeric(requestXML.SelectSingleNode("request/requiredVersion").InnerText) Then 
                        If Not Convert.ToInt32(requestXML.SelectSingleNode("request/requiredVersion").InnerText) < 2003 Then 
                            folder.clientVersion = Convert.ToInt32(requestXML.SelectSingleNode("request/requiredVersion").InnerText) 
                        End If 
                    End If 
                End If 
                
                ' xmlValue with a default returns "0" for a missing or empty node. A folderType of
                ' "0" matches neither case below, so such a folder is sent to the core with no
                ' items.
                folder.applicationCMFolderKey = xmlValue(folderNode.SelectSingleNode("details/applicationCMFolderKey"), 0)
                
                folder.dataStoreFolderID = xmlValue(folderNode.SelectSingleNode("details/folderID"))
                
                folder.folderName = xmlValue(folderNode.SelectSingleNode("details/folderName"))

                folder.folderType = xmlValue(folderNode.SelectSingleNode("details/folderType"), 0)
                
                If Not requestXML.SelectSingleNode("request/startMonth") Is Nothing Then
                    folder.startMonth = xmlValue(requestXML.SelectSingleNode("request/startMonth"), -3)
                End If
                
                ' For contacts, a blank lastSync is given a fallback 48 months back. For other
                ' types the fallback is folder.startMonth months from today; startMonth -3 falls
                ' back three months and -6 six.
                If folder.folderType = 1 Then
                    folder.lastSync = u.OverrideBlank(folderNode.SelectSingleNode("details/lastSync").InnerText, Today.AddMonths(-48), "")
                Else
                    folder.lastSync = u.OverrideBlank(folderNode.SelectSingleNode("details/lastSync").InnerText, Today.AddMonths(folder.startMonth), "")
                End If
                
                ' deleteTimeframe and deleteMonthsOrDays fall back to -3 and "Months" when their
                ' nodes are missing or empty.
                folder.deleteTimeframe = xmlValue(requestXML.SelectSingleNode("request/deleteTimeframe"), -3)
                folder.deleteMonthsOrDays = xmlValue(requestXML.SelectSingleNode("request/deleteMonthsOrDays"), "Months")
                folder.syncDirection = xmlValue(folderNode.SelectSingleNode("details/syncDirection"), 0)
                
               
                Select Case folder.folderType 
                    
                    Case 1
                        ' Each contact node becomes one Sync.Contact. Every field is optional:
                        ' missing nodes give "", applicationItemKey gives "0", and lastSync comes
                        ' from lastModified with a fixed early default.
                        For Each objItem As Object In folderNode.SelectNodes("contact")
                            ' Populate the data members of this object.
                            contact = New Sync.Contact
                            contact.anniversary = xmlValue(objItem.SelectSingleNode("anniversary"))
                            contact.applicationItemKey = xmlValue(objItem.SelectSingleNode("applicationItemKey"), 0)
                            contact.assistantsName = xmlValue(objItem.SelectSingleNode("assistantsName"))
                            contact.assistantsPhone = xmlValue(objItem.SelectSingleNode("assistantsPhone"))
                            contact.birthday = xmlValue(objItem.SelectSingleNode("birthday"))
                            contact.businessAddressCity = xmlValue(objItem.SelectSingleNode("businessAddressCity"))
                            contact.businessAddressCountry = xmlValue(objItem.SelectSingleNode("businessAddressCountry"))
                            contact.businessAddressPostalCode = xmlValue(objItem.SelectSingleNode("businessAddressPostalCode"))
                            contact.businessAddressState = xmlValue(objItem.SelectSingleNode("businessAddressState"))
                            contact.businessAddressStreet = xmlValue(objItem.SelectSingleNode("businessAddressStreet"))
                            contact.businessFax = xmlValue(objItem.SelectSingleNode("businessFax"))
                            contact.businessPhone = xmlValue(objItem.SelectSingleNode("businessPhone"))
                            contact.children = xmlValue(objItem.SelectSingleNode("children"))
                            contact.company = xmlValue(objItem.SelectSingleNode("company"))
                            contact.dataStoreItemID = xmlValue(objItem.SelectSingleNode("dataStoreItemID"))
                            contact.department = xmlValue(objItem.SelectSingleNode("department"))
                            contact.email = xmlValue(objItem.SelectSingleNode("email"))
                            contact.firstName = xmlValue(objItem.SelectSingleNode("firstName"))
                            contact.hobbies = xmlValue(objItem.SelectSingleNode("hobbies"))
                            contact.homeAddressCity = xmlValue(objItem.SelectSingleNode("homeAddressCity"))
                            contact.homeAddressCountry = xmlValue(objItem.SelectSingleNode("homeAddressCountry"))
                            contact.homeAddressPostalCode = xmlValue(objItem.SelectSingleNode("homeAddressPostalCode"))
                            contact.homeAddressState = xmlValue(objItem.SelectSingleNode("homeAddressState"))
                            contact.homeAddressStreet = xmlValue(objItem.SelectSingleNode("homeAddressStreet"))
                            contact.homePhone = xmlValue(objItem.SelectSingleNode("homePhone"))
                            contact.href = xmlValue(objItem.SelectSingleNode("href"))
                            contact.lastName = xmlValue(objItem.SelectSingleNode("lastName"))
                            contact.lastSync = xmlValue(objItem.SelectSingleNode("lastModified"), New Date(CInt("1901"), 1, 1))
                            contact.middleName = xmlValue(objItem.SelectSingleNode("middleName"))
                            contact.mobilePhone = xmlValue(objItem.SelectSingleNode("mobilePhone"))
                            contact.notes = xmlValue(objItem.SelectSingleNode("notes"))
                            contact.otherAddressCity = xmlValue(objItem.SelectSingleNode("otherAddressCity"))
                            contact.otherAddressCountry = xmlValue(objItem.SelectSingleNode("otherAddressCountry"))
                            contact.otherAddressPostalCode = xmlValue(objItem.SelectSingleNode("otherAddressPostalCode"))
                            contact.otherAddressState = xmlValue(objItem.SelectSingleNode("otherAddressState"))
                            contact.otherAddressStreet = xmlValue(objItem.SelectSingleNode("otherAddressStreet"))
                            contact.pager = xmlValue(objItem.SelectSingleNode("pager"))
                            contact.salutation = xmlValue(objItem.SelectSingleNode("salutation"))
                            contact.spouse = xmlValue(objItem.SelectSingleNode("spouse"))
                            contact.title = xmlValue(objItem.SelectSingleNode("title"))
                            itemsXML.Add(contact)
                        Next
                        
                         
                    Case 2
                        u.logToFile("   > Add Event Loop" , 2, LOG_FILE)
                        ' Several event nodes are read through InnerText directly (allDayEvent,
                        ' startDate, isPrivate, uid, recurrenceID, instanceType, isRecurring,
                        ' reminderOffset, busyStatus, subject). An event missing any of them
                        ' throws and ends the whole sync through the Catch.
                        For Each objItem As Object In folderNode.SelectNodes("event")
                            Appt = New Sync.icsParserEventProperties
                            ' IIf converts the text to Boolean, so "true" stores 1 and "false"
                            ' stores 0.
                            Appt.allDay = IIf(objItem.SelectSingleNode("allDayEvent").InnerText, 1, 0)
                            Appt.applicationItemKey = xmlValue(objItem.SelectSingleNode("applicationItemKey"), 0)
                            Appt.description = xmlValue(objItem.SelectSingleNode("body"))

                            ' In transit "/\/\" stands for "]]>". It is restored here and swapped
                            ' back in generateEventXML, so a body "a/\/\b" is stored as "a]]>b".
                            Appt.description = Appt.description.Replace("/\/\", "]]>")
                            
                            Appt.dataStoreItemID = xmlValue(objItem.SelectSingleNode("id"))
                            Appt.eventEnd = xmlValue(objItem.SelectSingleNode("endDate"))
                            Appt.location = xmlValue(objItem.SelectSingleNode("location"))
                            Appt.lastSync = xmlValue(objItem.SelectSingleNode("lastModified"))
                            Appt.eventStart = objItem.SelectSingleNode("startDate").InnerText
                            Appt.isPrivate = objItem.SelectSingleNode("isPrivate").InnerText
                            Appt.modifiedOccurrences = xmlValue(objItem.SelectSingleNode("modifiedOccurrences"), 0)
                            Appt.deletedOccurrences = xmlValue(objItem.SelectSingleNode("deletedOccurrences"), 0)
                            
                            If objItem.SelectSingleNode("recurrenceRules/recurrenceRule") Is Nothing = False Then
                                ' The rule is split on ";" and then "=".
                                ' "FREQ=WEEKLY;INTERVAL=2;BYDAY=MO,WE" gives FREQ WEEKLY, INTERVAL
                                ' 2 and BYDAY "MO,WE". A repeated key makes Hashtable.Add throw,
                                ' and so does a part without "=", when stringItems(1) is read. A
                                ' missing key reads as Nothing, which CInt turns into 0.
                                Dim recurArray() As String = objItem.SelectSingleNode("recurrenceRules/recurrenceRule").InnerText.Split(";")
                                Dim recurHashtable As New Hashtable
                                For i As Integer = 0 To recurArray.Length - 1
                                    Dim stringItems() As String = recurArray(i).Split("="c)
                                    recurHashtable.Add(stringItems(0), stringItems(1))
                                Next
                                Appt.freq = recurHashtable("FREQ")
                                Appt.recurringCount = recurHashtable("COUNT")
                                Appt.interval = CInt(recurHashtable("INTERVAL"))
                                Appt.byMonthDay = recurHashtable("BYMONTHDAY")
                                ' An explicit BYSETPOS above 0 is used as is. Otherwise the
                                ' position is taken from a numeric prefix on BYDAY.
                                If u.OverrideBlank(recurHashtable("BYSETPOS"), 0L, "") > 0 Then 
                                    Appt.bySetPos = CInt(recurHashtable("BYSETPOS"))
                                Else 
                                    If recurHashtable.Contains("BYDAY") Then
                                        Dim day() As String =  recurHashtable("BYDAY").ToString.Split(","c) ' RE: BYDAY=2SU,4SU 
                                        ' Only a BYDAY starting with a digit or "-" carries a
                                        ' position. Tracing "2SU,4SU": day is {"2SU","4SU"}, and
                                        ' setPos comes from the first entry only, giving {"2SU"}.
                                        ' That is not numeric but starts with a digit, so the
                                        ' digits "2" and letters "SU" split out, setting bySetPos
                                        ' 2 and su 1. The second entry's 4 is not used.
                                        If IsNumeric(recurHashtable("BYDAY").ToString.Substring(0,1)) Or recurHashtable("BYDAY").ToString.Substring(0,1) = "-" Then 
                                            Dim setPos() As String
                                            If day.Length > 0 Then 
                                                setPos = LTrim(RTrim(day(0))).Split(" "c)
                                            Else 
                                                setPos = recurHashtable("BYDAY").ToString.Split(" "c)
                                            End If 
                                            Select Case setPos.Length
                                                
                                                Case 1 
                                                    If IsNumeric(RTrim(LTrim(setPos(0)))) Then 
                                                        Appt.bySetPos = RTrim(LTrim(setPos(0)))
                                                    Else 
                                                        If IsNumeric(RTrim(LTrim(setPos(0))).Substring(0,1)) Then 
                                                            Dim sNumber As String = ""
                                                            Dim sDay As String = ""
                                                            For iDayCount As Integer = 0 To RTrim(LTrim(setPos(0))).Length - 1
                                                                If IsNumeric(RTrim(LTrim(setPos(0))).Substring(iDayCount,1)) Then 
                                                                    sNumber = sNumber & RTrim(LTrim(setPos(0))).Substring(iDayCount,1)
                                                                Else 
                                                                    sDay = sDay & RTrim(LTrim(setPos(0))).Substring(iDayCount,1)
                                                                End If 
                                                            Next
                                                            Appt.bySetPos = CInt(sNumber)
                                                             setDayValue(Appt, sDay)
                                                        End If 
                                                    End If 
                                                ' The spaced form "2 SU" splits into two parts,
                                                ' setting bySetPos 2 and the SU flag.
                                                Case 2
                                                    Appt.bySetPos = CInt(RTrim(LTrim(setPos(0))))
                                                    setDayValue(Appt, RTrim(LTrim(setPos(1))))
                                            End Select
                                        End If 
                                        ' Days flag for weekly recurring events
                                        For iDayCount As Integer = 0 To day.Length - 1
                                            setDayValue(Appt, RTrim(LTrim(day(iDayCount))))
                                        Next
                                    End If 
                                End If 
                                ' deletedExceptions is "|"-separated, so "x|y" gives two entries
                                ' in exDateList. An empty value leaves exDateList unset.
                                Appt.exDate = xmlValue(objItem.SelectSingleNode("deletedExceptions"))
                                If Appt.exDate.Length > 0 Then
                                    Appt.exDateList = Appt.exDate.Split("|"c)
                                End If
                                Appt.byMonth = CInt(recurHashtable("BYMONTH"))
                                ' When the rule has none of BYSETPOS, BYDAY or BYMONTHDAY and FREQ
                                ' is not DAILY, byMonthDay is taken from eventStart. A monthly
                                ' rule starting on the 15th gets 15; weekly rules get it too.
                                If Not recurHashtable.Contains("BYSETPOS") Then
                                    If Not recurHashtable.Contains("BYDAY") Then
                                        If Not recurHashtable.Contains("BYMONTHDAY") Then
                                            If Appt.freq.ToUpper <> "DAILY" Then Appt.byMonthDay = Day(Appt.eventStart)
                                        End If
                                    End If
                                End If

                                ' COUNT takes precedence over UNTIL. For UNTIL, the end date comes
                                ' from the event's recurringEnd node rather than from the rule
                                ' text.
                                If recurHashtable.Contains("COUNT") Then
                                    Appt.recurringEndType = "Occurence"
                                Else
                                    If recurHashtable.Contains("UNTIL") Then
                                        Appt.recurringEndType = "Date"
                                        Appt.recurringEndDate = objItem.SelectSingleNode("recurringEnd").InnerText
                                    Else
                                        Appt.recurringEndType = "NoEndDate"
                                    End If
                                End If
                            End If
                            ' All-day events have their end moved back one minute, so an end at
                            ' midnight becomes 23:59 of the previous day. An empty end is left
                            ' alone.
                            If Appt.eventEnd.ToString.Length > 0 And Appt.allDay = 1 Then
                                Appt.eventEnd = DateAdd(DateInterval.Minute, -1, Appt.eventEnd)
                            End If
                           
                            Appt.UID = objItem.SelectSingleNode("uid").InnerText
                            
                            If objItem.SelectSingleNode("recurrenceID").InnerText.ToString.Length > 0 Then
                                Appt.originalStart = objItem.SelectSingleNode("recurrenceID").InnerText
                            End If
                            
                            Appt.exchangeInstanceType = objItem.SelectSingleNode("instanceType").InnerText
                            Appt.recurring = IIf(objItem.SelectSingleNode("isRecurring").InnerText, 1, 0)
                            ' reminderOffset is divided by 60, so 900 becomes 15. A blank value
                            ' falls back to 0.
                            Appt.reminderTime = u.OverrideBlank(objItem.SelectSingleNode("reminderOffset").InnerText, 0L, "") / 60
                            ' busyStatus maps 0 to 3, 1 to 1, 2 to 2 and 3 to 4. Any other number
                            ' leaves showTimeAs as it was. Select Case compares the text against
                            ' numbers, so non-numeric text throws.
                            Select Case objItem.SelectSingleNode("busyStatus").InnerText
                                Case 0
                                    Appt.showTimeAs = 3
                                Case 1
                                    Appt.showTimeAs = 1
                                Case 2
                                    Appt.showTimeAs = 2
                                Case 3
                                    Appt.showTimeAs = 4
                            End Select
                            Appt.subject = objItem.SelectSingleNode("subject").InnerText.ToString.Replace("/\/\", "]]>")
                           
                            ' For instanceType 3 items with no parent key, the stored event with
                            ' the same UID is looked up in this folder's application folder key.
                            ' Its calendarKey becomes the parent key only when editLevel is 2.
                            If Appt.exchangeInstanceType = 3 Then
                                If Appt.parentApplicationItemKey = 0 Then
                                    Dim oSync As New Sync.CalendarSync( mlUserKey, mlCompanyKey, appMode, 35 )
                                    Dim item As Sync.CalendarSyncEvent = oSync.getEventByUID(Appt.UID, folder.applicationCMFolderKey, True, SYNC_APP )
                                    If item.editLevel = 2 Then 
                                        Appt.parentApplicationItemKey = item.calendarKey
                                    End If 
                                    ' For timed items, the master event (same UID, instanceType
                                    ' '1') is searched across all folders in the request. When the
                                    ' master starts outside daylight saving and this item inside
                                    ' it, originalStart moves by the absolute gap between the
                                    ' offsets: standard -5 and daylight -4 add one hour.
                                    If Not Appt.allDay Then 
                                        Dim parentMaster As XmlElement = requestXML.SelectSingleNode("request/folders/folder/event[uid='" & Appt.UID & "' and instanceType = '1']")
                                        If Not parentMaster Is Nothing Then 
                                          
                                            If Not CType(TimeZones.GetTimeZone(CInt(mlTimeZoneIndex)), SimpleTimeZone).IsDaylightSavingTime(CDate(parentMaster.SelectSingleNode("startDate").InnerText)) And CType(TimeZones.GetTimeZone(CInt(mlTimeZoneIndex)), SimpleTimeZone).IsDaylightSavingTime(Appt.eventStart) Then
                                                Dim standardOffset As Double = CType(TimeZones.GetTimeZone(CInt(mlTimeZoneIndex)), SimpleTimeZone).StandardOffset.TotalHours
                                                Dim dstOffset As Double = CType(TimeZones.GetTimeZone(CInt(mlTimeZoneIndex)), SimpleTimeZone).DaylightOffset.TotalHours
                                                Dim offset As Double = standardOffset - dstOffset
                                                If offset < 0 Then offset = offset * -1
                                                Appt.originalStart = CDate( Appt.originalStart ).AddHours(offset).ToString
                                            End If 
                                        End If 
                                    End If 
                                    
                                End If
                                
                            End If
                            
                            itemsXML.Add(Appt)
                            
                            
                        Next
                        
                        
                End Select
                
                ' Delete candidates are read only for folder types 1 and 2, keyed by
                ' dataStoreItemID with lastModified as the value. For a repeated ID the first
                ' entry is kept.
                If folder.folderType = 2 Or folder.folderType = 1 Then
                    
                    For Each d As Object In folderNode.SelectNodes("checkForDelete")
                        If deletedList.ContainsKey(d.selectSingleNode("dataStoreItemID").InnerText) = False Then deletedList.Add(d.selectSingleNode("dataStoreItemID").InnerText, d.selectSingleNode("lastModified").InnerText)
                    Next
                    
                End If
                
                u.logToFile("   > Core Sync Begin " , 2, LOG_FILE)
                ' The returned Hashtable must hold lists under "add", LIST_ITEM_UPDATE and
                ' LIST_ITEM_DELETE. appendItems iterates each of them, and a missing list throws.
                returnValue = syncCore.syncFolderBegin(folder, False, itemsXML, appMode, deletedList)
                u.logToFile("   > Core Sync End " , 2, LOG_FILE)
                xmlFrag = xmlDoc.CreateDocumentFragment
                     
                ' Each folder's response starts with a copy of the request's details element,
                ' re-parsed into xmlDoc through the fragment. It is followed by add, update and
                ' delete elements, written even when empty.
                responseBufferXML = xmlDoc.CreateElement("folder")
                xmlFrag.InnerXml = folderNode.SelectSingleNode("details").OuterXml
                responseBufferXML.AppendChild(xmlFrag)
                addXml = xmlDoc.CreateElement("add")
                updateXml = xmlDoc.CreateElement(LIST_ITEM_UPDATE)
                deleteXml = xmlDoc.CreateElement(LIST_ITEM_DELETE)

                appendItems(returnValue("add"), addXml)
                appendItems(returnValue(LIST_ITEM_UPDATE), updateXml)
                appendItems(returnValue(LIST_ITEM_DELETE), deleteXml)

                responseBufferXML.AppendChild(addXml)
                responseBufferXML.AppendChild(updateXml)
                responseBufferXML.AppendChild(deleteXml)
                
                responseXML.AppendChild(responseBufferXML)

            Next
 
        Catch ex As Exception
            u.logToFile("Exchange.synchronize exception -->" & ex.Message, 1, LOG_FILE)
            addError(ex.Message)
        End Try
    End Sub
    
    ''' <summary>
    ''' Only exact upper-case two-letter codes match. "mo" or "2SU" set no flag, so callers must
    ''' trim and split first, as synchronize does.
    ''' </summary>
    Private Sub setDayValue(ByRef item As Sync.icsParserEventProperties, ByVal day As String )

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
    ''' Collects each folder's client-side add, update and delete entities into truth items, reports
    ''' them through syncCore.syncFolderClientCommit, and then stamps the stored folder's LastSync.
    ''' </summary>
    Private Sub commit()
       
        Dim folder As New Sync.Folder
        Dim contact As New Sync.Contact
        Dim add As New ArrayList
        Dim update As New ArrayList
        Dim delete As New ArrayList
        Dim xUID As String
        Dim truthList As New Hashtable
        Dim resultCode As String
        Dim appMode As String = SYNC_APP 
        
        ' This reads request/folder directly, while synchronize reads request/folders/folder, so
        ' the two requests use different layouts.
        For Each folderNode As Object In requestXML.SelectNodes("request/folder")
            truthList.Clear()
            folder.folderType = xmlValue(folderNode.SelectSingleNode("details/folderType"), 0)
            Select Case folder.folderType
                Case 1
                    ' Keys are a running count, with adds first, then updates, then deletes. Two
                    ' adds, one update and one delete give keys 0 and 1 for adds, 2 for the update
                    ' and 3 for the delete. The list section is not stored; each truth item
                    ' carries only its entity's itemAction value.
                    For Each i As Object In folderNode.SelectNodes("add/contact")
                        truthList.Add(truthList.Count, createTruthItem(i, folderNode))
                    Next
                    For Each i As Object In folderNode.SelectNodes("update/contact")
                       truthList.Add(truthList.Count, createTruthItem(i,folderNode))
                    Next
                    For Each i As Object In folderNode.SelectNodes("delete/contact")
                        truthList.Add(truthList.Count, createTruthItem(i,folderNode))
                    Next
                Case 2
                    For Each i As Object In folderNode.SelectNodes("add/event")
                        truthList.Add(truthList.Count, createTruthItem(i, folderNode))
                    Next
                    For Each i As Object In folderNode.SelectNodes("update/event")
                        truthList.Add(truthList.Count, createTruthItem(i,folderNode))
                    Next
                    For Each i As Object In folderNode.SelectNodes("delete/event")
                        truthList.Add(truthList.Count, createTruthItem(i,folderNode))
                    Next
            End Select
            
            ' appMode is set from the same request node on every folder, so it holds one value for
            ' the whole commit.
            If requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "2010" Or requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "2013" Or requestXML.SelectSingleNode("request/exchangeVersion").InnerText.ToLower = "2016" Then appMode = "Exchange2016"

            ' Unlike synchronize, the user time zone argument is fixed at 0 here.
            syncCore.init(mlUserKey, mlCompanyKey , CInt(mlTimeZoneIndex), appMode, New GALTEVIO.Modules.sales.Contact, New GALTEVIO.Modules.sales.Address(mlCompanyKey, 0, LIST_tUser), 0 )
            syncCore.syncFolderClientCommit(truthList)

            d.RemoveParameters(False)
            ' LastSync is set to the database's UTC time. Val gives 0 for non-numeric text, so a
            ' bad syncFolderKey becomes key 0, while a missing node throws.
            d.ExecNonQuery(CommandType.Text,"UPDATE tSyncFolder SET LastSync = GetUTCDate() WHERE SyncFolderKey = " & CLng(Val(folderNode.SelectSingleNode("details/syncFolderKey").InnerText)).ToString, True)

        Next
    End Sub
    
    ''' <summary>
    ''' Combines entity-level values (item key, action, lastSync, item ID, uid) with folder-level
    ''' ones from the parent details. Both deletion flags start at 0. Missing nodes give "", "0", or
    ''' a fixed early date for lastSync.
    ''' </summary>
    Private Function createTruthItem(entity As XmlElement, folder As XmlElement) As Sync.TruthItem
        Dim returnItem As New Sync.TruthItem
        
        returnItem.applicationItemKey = xmlValue(entity.SelectSingleNode("applicationItemKey"), 0)
        returnItem.applicationFolderKey = xmlValue(folder.SelectSingleNode("details/applicationCMFolderKey"), 0)
        returnItem.applicationDeletion = 0
        returnItem.updateAction = xmlValue(entity.SelectSingleNode("itemAction"), 0)
        returnItem.lastSync = xmlValue(entity.SelectSingleNode("lastSync"), New Date(1900, 1, 1 ))
        returnItem.dataStoreItemID = xmlValue(entity.SelectSingleNode("dataStoreItemID"))
        returnItem.dataStoreFolderID = xmlValue(folder.SelectSingleNode("details/folderID"))
        returnItem.dataStoreDeletion = 0
        returnItem.uid = xmlValue(entity.SelectSingleNode("uid"))
        Return returnItem
    End Function

    ''' <summary>
    ''' Dispatches on the runtime type name in lower case. Nothing entries and any type other than
    ''' Contact or icsParserEventProperties are skipped silently.
    ''' </summary>
    Private Sub appendItems(items As ArrayList, ByRef parentXML As XmlElement)
        Dim objItem As Object

        For Each objItem In items
            If Not objItem Is Nothing Then
                Select Case objItem.GetType.Name.ToLower
                    Case "contact"
                        generateContactXML(objItem, parentXML)
                    Case "icsparsereventproperties"
                        generateEventXML(objItem, parentXML)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the same element names synchronize reads for contacts, plus itemAction. lastSync goes
    ''' through CStr, so its text follows the server's culture settings.
    ''' </summary>
    Private Sub generateContactXML(ByRef contactItem As Sync.Contact, ByRef parentXML As XmlElement)
        Dim contactXML As XmlElement
        contactXML = xmlDoc.CreateElement("contact")
        contactXML.AppendChild(generateChildNode("anniversary", contactItem.anniversary))
        contactXML.AppendChild(generateChildNode("applicationItemKey", CStr(contactItem.applicationItemKey)))
        contactXML.AppendChild(generateChildNode("assistantsName", contactItem.assistantsName))
        contactXML.AppendChild(generateChildNode("assistantsPhone", contactItem.assistantsPhone))
        contactXML.AppendChild(generateChildNode("birthday", contactItem.birthday))
        contactXML.AppendChild(generateChildNode("businessAddressCity", contactItem.businessAddressCity))
        contactXML.AppendChild(generateChildNode("businessAddressCountry", contactItem.businessAddressCountry))
        contactXML.AppendChild(generateChildNode("businessAddressPostalCode", contactItem.businessAddressPostalCode))
        contactXML.AppendChild(generateChildNode("businessAddressState", contactItem.businessAddressState))
        contactXML.AppendChild(generateChildNode("businessAddressStreet", contactItem.businessAddressStreet))
        contactXML.AppendChild(generateChildNode("businessFax", contactItem.businessFax))
        contactXML.AppendChild(generateChildNode("businessPhone", contactItem.businessPhone))
        contactXML.AppendChild(generateChildNode("children", contactItem.children))
        contactXML.AppendChild(generateChildNode("company", contactItem.company))
        contactXML.AppendChild(generateChildNode("dataStoreItemID", contactItem.dataStoreItemID))
        contactXML.AppendChild(generateChildNode("department", contactItem.department))
        contactXML.AppendChild(generateChildNode("email", contactItem.email))
        contactXML.AppendChild(generateChildNode("firstName", contactItem.firstName))
        contactXML.AppendChild(generateChildNode("hobbies", contactItem.hobbies))
        contactXML.AppendChild(generateChildNode("homeAddressCity", contactItem.homeAddressCity))
        contactXML.AppendChild(generateChildNode("homeAddressCountry", contactItem.homeAddressCountry))
        contactXML.AppendChild(generateChildNode("homeAddressPostalCode", contactItem.homeAddressPostalCode))
        contactXML.AppendChild(generateChildNode("homeAddressState", contactItem.homeAddressState))
        contactXML.AppendChild(generateChildNode("homeAddressStreet", contactItem.homeAddressStreet))
        contactXML.AppendChild(generateChildNode("homePhone", contactItem.homePhone))
        contactXML.AppendChild(generateChildNode("href", contactItem.href))
        contactXML.AppendChild(generateChildNode("itemAction", contactItem.itemAction))
        contactXML.AppendChild(generateChildNode("lastName", contactItem.lastName))
        contactXML.AppendChild(generateChildNode("lastSync", CStr(contactItem.lastSync)))
        contactXML.AppendChild(generateChildNode("middleName", contactItem.middleName))
        contactXML.AppendChild(generateChildNode("mobilePhone", contactItem.mobilePhone))
        contactXML.AppendChild(generateChildNode("notes", contactItem.notes))
        contactXML.AppendChild(generateChildNode("otherAddressCity", contactItem.otherAddressCity))
        contactXML.AppendChild(generateChildNode("otherAddressCountry", contactItem.otherAddressCountry))
        contactXML.AppendChild(generateChildNode("otherAddressPostalCode", contactItem.otherAddressPostalCode))
        contactXML.AppendChild(generateChildNode("otherAddressState", contactItem.otherAddressState))
        contactXML.AppendChild(generateChildNode("otherAddressStreet", contactItem.otherAddressStreet))
        contactXML.AppendChild(generateChildNode("pager", contactItem.pager))
        contactXML.AppendChild(generateChildNode("salutation", contactItem.salutation))
        contactXML.AppendChild(generateChildNode("spouse", contactItem.spouse))
        contactXML.AppendChild(generateChildNode("title", contactItem.title))
        parentXML.AppendChild(contactXML)
    End Sub
    ''' <summary>
    ''' Event output uses different names from the request in some places: startDate is read but
    ''' startDateTime is written, and body carries the description. Both subject and body swap
    ''' "]]&gt;" back to "/\/\".
    ''' </summary>
    Private Sub generateEventXML(ByRef eventItem As Sync.icsParserEventProperties, ByRef parentXML As XmlElement)
        Dim eventXML As XmlElement
        eventXML = xmlDoc.CreateElement("event")
        eventXML.AppendChild(generateChildNode("allDayEvent", CStr(eventItem.allDay)))
        eventXML.AppendChild(generateChildNode("applicationItemKey", CStr(eventItem.applicationItemKey)))
        eventXML.AppendChild(generateChildNode("dataStoreItemID", eventItem.dataStoreItemID))
        eventXML.AppendChild(generateChildNode("body", eventItem.description.Replace("]]>", "/\/\")))
        eventXML.AppendChild(generateChildNode("endDateTime", u.OverrideNull(eventItem.eventEnd.ToString)))
        ' This string is how an unset Date prints in a US-style culture. Such values get an empty
        ' local element; other values are converted with mlUserTimeZoneIndex, which is 0 unless
        ' synchronize loaded the user's zone.
        If eventItem.eventEnd.ToString = "1/1/0001 12:00:00 AM" Then
            eventXML.AppendChild(generateChildNode("endDateTimeLocal", ""))
        Else
            eventXML.AppendChild(generateChildNode("endDateTimeLocal", CStr(u.ToLocalTime(eventItem.eventEnd, CInt(mlUserTimeZoneIndex), -1, #1/1/1900#, False))))
        End If
        eventXML.AppendChild(generateChildNode("location", eventItem.location))
        eventXML.AppendChild(generateChildNode("recurrenceRangeEnd", u.OverrideNull(eventItem.recurringEndDate)))
        eventXML.AppendChild(generateChildNode("recurrenceRangeStart", CStr(eventItem.eventStart)))
        eventXML.AppendChild(generateChildNode("isPrivate", CStr(u.OverrideNull(eventItem.isPrivate, 0L))))
        eventXML.AppendChild(generateChildNode("exceptions", eventItem.exDate))
        eventXML.AppendChild(generateChildNode("isRecurring", isRecurring(eventItem.recurring)))
        ' The same reminderTime value is written under two element names.
        eventXML.AppendChild(generateChildNode("remindBeforehand", CStr(eventItem.reminderTime)))
        eventXML.AppendChild(generateChildNode("reminder", CStr(eventItem.reminderTime)))
        eventXML.AppendChild(generateChildNode("showTimeAs", CStr(eventItem.showTimeAs)))
        eventXML.AppendChild(generateChildNode("startDateTime", CStr(eventItem.eventStart)))
        If eventItem.eventStart.ToString = "1/1/0001 12:00:00 AM" Then
            eventXML.AppendChild(generateChildNode("startDateTimeLocal", ""))
        Else
            eventXML.AppendChild(generateChildNode("startDateTimeLocal", CStr(u.ToLocalTime(eventItem.eventStart, CInt(mlUserTimeZoneIndex), -1, #1/1/1900#, False))))
        End If
        eventXML.AppendChild(generateChildNode("subject", eventItem.subject.Replace("]]>", "/\/\")))
        eventXML.AppendChild(generateChildNode("recurCount", CStr(eventItem.recurringCount)))
        eventXML.AppendChild(generateChildNode("recurFrequency", eventItem.freq))
        eventXML.AppendChild(generateChildNode("recurByMonth", CStr(eventItem.byMonth)))
        eventXML.AppendChild(generateChildNode("recurByMonthDay", CStr(eventItem.byMonthDay)))
        eventXML.AppendChild(generateChildNode("recurBySetPos", CStr(eventItem.bySetPos)))
        eventXML.AppendChild(generateChildNode("recurInterval", CStr(eventItem.interval)))
        eventXML.AppendChild(generateChildNode("recurEndType", eventItem.recurringEndType))
        eventXML.AppendChild(generateChildNode("recur_FR", CStr(eventItem.fr)))
        eventXML.AppendChild(generateChildNode("recur_MO", CStr(eventItem.mo)))
        eventXML.AppendChild(generateChildNode("recur_SA", CStr(eventItem.sa)))
        eventXML.AppendChild(generateChildNode("recur_SU", CStr(eventItem.su)))
        eventXML.AppendChild(generateChildNode("recur_TU", CStr(eventItem.tu)))
        eventXML.AppendChild(generateChildNode("recur_TH", CStr(eventItem.th)))
        eventXML.AppendChild(generateChildNode("recur_WE", CStr(eventItem.we)))
        eventXML.AppendChild(generateChildNode("itemAction", eventItem.itemAction))
        eventXML.AppendChild(generateChildNode("originalStart", CStr(eventItem.originalStart)))
        eventXML.AppendChild(generateChildNode("originalEnd", CStr(eventItem.originalEnd)))
        eventXML.AppendChild(generateChildNode("instanceType", CStr(eventItem.exchangeInstanceType)))
        eventXML.AppendChild(generateChildNode("parentApplicationItemKey", CStr(eventItem.parentApplicationItemKey)))
        eventXML.AppendChild(generateChildNode("uid", eventItem.UID))
        eventXML.AppendChild(generateChildNode("deleted", CStr(eventItem.deleted)))
        eventXML.AppendChild(generateChildNode("timeZoneInfo", generateTimeZoneInfo()))
        eventXML.AppendChild(generateChildNode("timeZoneIndex", CStr(mlUserTimeZoneIndex)))
        eventXML.AppendChild(generateChildNode("timeZoneName", TimeZoneName(CInt(mlUserTimeZoneIndex))))
        parentXML.AppendChild(eventXML)
    End Sub
    
    ''' <summary>
    ''' Uses the user's zone when mlUserTimeZoneIndex is set, otherwise mlTimeZoneIndex. Returns
    ''' that zone's data text, or "" when no entry is found.
    ''' </summary>
    Private Function generateTimeZoneInfo() As String 
        Dim fromZone As Long 
        If mlUserTimeZoneIndex = 0 Then 
            fromZone = mlTimeZoneIndex
        Else 
            fromZone = mlUserTimeZoneIndex
        End If 
        Dim timeZoneNode As XmlNode = getTimeZone(CInt(fromZone))
        If timeZoneNode Is Nothing Then
            Return ""
        Else
            Return timeZoneNode.SelectSingleNode("data").InnerText
        End If
    End Function
    
    ''' <summary>
    ''' Reads the time zone document cached in application state and selects the timeZone child
    ''' whose index child matches; index 35 gives timeZone[index = "35"]. A missing cache, or any
    ''' exception, returns Nothing.
    ''' </summary>
    Private Function getTimeZone(timeZoneIndex As Integer) As XmlNode

        Try
            Dim xmlTimeZones As XmlDocument = CType(HttpContext.Current.Application("xmlTimeZonesExchange"), XmlDocument)
            If xmlTimeZones Is Nothing Then Return Nothing
            Return xmlTimeZones.DocumentElement.SelectSingleNode("timeZone[index = """ & timeZoneIndex & """]")
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    
    ''' <summary>
    ''' VB converts the comparison for you, so 1 gives "true" and 0 or any other number gives
    ''' "false".
    ''' </summary>
    Private Function isRecurring(recurring As Integer) As String
        If recurring = "1" Then
            Return "true"
        Else
            Return "false"
        End If
    End Function
    
    ''' <summary>
    ''' Needs responseXML to exist; Page_Load calls initResponseXML before this.
    ''' </summary>
    Private Sub ping()
        Dim ping As XmlElement
        ping = xmlDoc.CreateElement("ping")
        ping.AppendChild(generateChildNode("status", "success"))
        responseXML.AppendChild(ping)
    End Sub

    ''' <summary>
    ''' Authenticates again with the same credentials, then lists every mapped folder for the
    ''' company and this sync app. The rows are grouped into one folders element per UserKey.
    ''' </summary>
    Private Sub getServerList(userID As String, password As String)
        Dim dv As New DataView
        Dim drv As DataRowView
        Dim userXML As XmlElement = Nothing
        Dim folderXML As XmlElement
        Dim iUserKey As Integer = 0

        If Authenticated(userID, password) Then  
            'MUST SORT BY UserKey const..
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
            d.AddParameter("@Application", SYNC_APP.ToUpper, 0, 0)
            dv = d.ExecuteDataView("sptSyncFolderGet")
            ' With no rows, only the folder mapping error is returned, and no folders elements are
            ' written.
            If dv.Count <= 0 Then 
                addError("There are no folder mappings.  Please complete the folder mapping.")
                Exit Sub
            End If 
            
            For Each drv In dv
                
                ' A new group starts whenever UserKey changes, so rows 7, 7, 9 give two folders
                ' elements. This depends on the procedure sorting by UserKey. Because of the
                ' iUserKey = 0 test, rows with UserKey 0 each start their own group. The previous
                ' group is appended before being replaced, and the last one after the loop.
                If iUserKey <> drv("UserKey") Or iUserKey = 0 Then
                    If Not userXML Is Nothing Then
                        responseXML.AppendChild(userXML)
                    End If
                    userXML = xmlDoc.CreateElement("folders")
                    userXML.SetAttribute("applicationUserKey", drv("UserKey"))
                    ' Null columns become "" or 0. emailLastSent falls back to yesterday in
                    ' MM/dd/yyyy form. The companyKey and userKey attributes go through u.Encrypt
                    ' before being written.
                    userXML.SetAttribute("mailbox", u.OverrideNull(drv("EmailMailBox"), ""))
                    userXML.SetAttribute("userID", u.OverrideNull(drv("EmailUserID"), ""))
                    userXML.SetAttribute("password", u.OverrideNull(drv("EmailPassword"), ""))
                    userXML.SetAttribute("systemEmail", u.OverrideNull(drv("SystemEmail"), ""))
                    userXML.SetAttribute("emailAttempts", CStr(u.OverrideNull(drv("EmailAttempts"), 0L)))
                    userXML.SetAttribute("emailLastSent", u.OverrideNull(drv("EmailLastSent"), u.ShortDate(Now.AddDays(-1), "MM/dd/yyyy")))
                    userXML.SetAttribute("companyKey", u.Encrypt(CStr(mlCompanyKey), True, False, False))
                    userXML.SetAttribute("userKey", u.Encrypt(CStr(drv("userKey")), True, False, False))
                    userXML.SetAttribute("isFirstSync", CStr(u.DBBool(drv("isFirstSync"))))
                    userXML.SetAttribute("server", u.OverrideNull(drv("ExchangeOnlineServer"), ""))
                End If
                
                ' A row without FolderID still opens its user's group but adds no folder. A user
                ' with no mapped folders is therefore listed with an empty folders element.
                If u.OverrideNull(drv("FolderID"))<> "" Then
                    
                    folderXML = xmlDoc.CreateElement("folder")
                    folderXML.AppendChild(generateChildNode("folderType", drv("Entity"))) 'UserKey = 0, Contacts = 1, Calendar = 2
                    folderXML.AppendChild(generateChildNode("applicationCMFolderKey", drv("CMFolderKey")))
                    folderXML.AppendChild(generateChildNode("folderName", drv("SyncFolderName")))
                    folderXML.AppendChild(generateChildNode("folderID", drv("FolderID")))
                    folderXML.AppendChild(generateChildNode("syncDirection", CStr(u.OverrideNull(drv("SyncDirection"), 0L))))
                    folderXML.AppendChild(generateChildNode("syncFolderKey", drv("SyncFolderKey")))
                    folderXML.AppendChild(generateChildNode("lastSync", u.OverrideNull(drv("LastSync"), "")))
                    folderXML.AppendChild(generateChildNode("folderCount", CStr(u.OverrideNull(drv("TruthCount"), 0L))))
                    userXML.AppendChild(folderXML)
                End If
                iUserKey = drv("UserKey")
            Next
            

            responseXML.AppendChild(userXML)
        End If
    End Sub
    
    ''' <summary>
    ''' A missing node gives the default, or "" when none is given. An empty node gives the default
    ''' when one is given. Otherwise the node's text is returned. Because the result is a String,
    ''' xmlValue(Nothing, -3) returns "-3" and a Date default returns its text form.
    ''' </summary>
    Private Function xmlValue(node As XmlNode, Optional value As Object = Nothing) As String
        
        If node Is Nothing Then 
            If value Is Nothing Then Return ""
            Return value
        End If 
        If Not value Is Nothing And node.InnerText = "" Then Return value
        Return node.InnerText
    End Function
    
    ''' <summary>
    ''' Looks up the user's Email and sends the notice only when it is non-empty. EmailLastSent is
    ''' updated either way, and getServerList reports that value back as emailLastSent.
    ''' </summary>
    Private Sub sendEmail()
        s.LoadUser(mlUserKey, False)
        
        d.RemoveParameters(False)
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT Email FROM tUser (NOLOCK) WHERE UserKey = " & mlUserKey )
        
        Dim sMail As New GALTEVIO.Framework.SMTP( s, Nothing)
        If Len(u.OverrideNull(dr("Email"))) > 0 Then 
            With sMail
                .Subject = "Exchange Sync Authorization Error"
                .Body = "Please update or verify your Exchange credentials in Evrebex for your Exchange sync to work." & vbCrLf & vbCrLf & 
                        "If this is not the first time you have received this message and your Exchange credentials are correct, please check with your system administrator to verify connectivity to the Exchange server or have them contact Evrebex support." & vbCrLf & vbCrLf & 
                        "https://support.example/hc/en-us/articles/360022652852-Exchange-Calendar-Sync"
                .Recipients.Clear()
                .AddTo(CStr(dr("Email")), "")
                .From = s.SystemEmail("system@notify.example")
                .SendMail("", "", 0)
            End With 
            
        End If 
        
        sMail = Nothing 
       
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "UPDATE tUserPreference SET EmailLastSent = GetDate() WHERE UserKey = " & mlUserKey, True)
        
    End Sub
    
    ''' <summary>
    ''' "2003" and "2016" pass, while "2002", "abc" or a missing node fail. The Development install
    ''' setting skips the check entirely.
    ''' </summary>
    Private Function validateClient() As Boolean
        If u.GetAppSetting("InstallLocation") = "Development" Then return True

        If Not requestXML.SelectSingleNode("request/requiredVersion") Is Nothing Then 
            If IsNumeric(requestXML.SelectSingleNode("request/requiredVersion").InnerText) Then 
                If Not Convert.ToInt32(requestXML.SelectSingleNode("request/requiredVersion").InnerText) < 2003 Then   
                    Return True 
                Else 
                    Return False
                End If 
            Else 
                Return False
            End If
        Else 
            Return False
        End If 
    End Function 

   
    ''' <summary>
    ''' Joins the Email values of active administrators in the company with commas and no trailing
    ''' comma, so three rows give "x,y,z". Mail is sent only when the query is populated and
    ''' reported no errors.
    ''' </summary>
    Private Sub notifyAdmin()
        
        Dim dt As DataTable
        Dim emailAddresses As String = ""
        
        d.RemoveParameters(False)
        dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tUser (NOLOCK) WHERE Administrator = 1 AND Active = 1 AND CompanyKey = " & mlCompanyKey )
        
        If d.Populated Then 
            If d.ErrorCount = 0 Then
                
                Dim i As Integer
                For i = 0 To dt.Rows.Count - 1
                    If i = dt.Rows.Count - 1 Then
                        emailAddresses = emailAddresses & dt.Rows(i)("Email")
                    Else 
                        emailAddresses = emailAddresses & dt.Rows(i)("Email") & ","
                    End If 
                Next
                
                Dim sMail As New GALTEVIO.Framework.SMTP(0)
                Dim sMessage As String = "The version of your Evrebex Exchange Sync Client needs to be updated.  To stop receiving this email either update the client or stop the service." & vbCrLf
                
                With sMail
                    .AddMultipleTo(emailAddresses)
                    .From = "system@notify.example"
                    .Subject = "Evrebex Exchange Client Needs to be updated"
                    .Body = sMessage
                    .SendMail("", "", 0)
                End With 
                
                sMail = Nothing 
                
            End If 
        End If 
            
           
    End Sub
    
    
    ''' <summary>
    ''' Looks the user up by ID and compares the stored password (passed through u.Decrypt) with the
    ''' supplied one. On a match it loads the caller's keys, time zone (the user's, else the
    ''' setting, else 35) and flags. If reading those columns throws, the message is kept in
    ''' sMessage and the function returns its default, False.
    ''' </summary>
    Private Function Authenticated(ByVal sUserName As String, ByVal sPassword As String) As Boolean
        Dim sPass As String
        Dim sMessage As String
        
        d.RemoveParameters(False)
        d.AddParameter("@UserID", sUserName, 0, 0)       
        
        Dim dataRowUser As DataRow = d.ExecuteDataRow("sptUserGetByID")
        
        If dataRowUser Is Nothing Then 
            Return False
        End If 
        
        sPass = u.Decrypt(u.OverrideNull(dataRowUser("Password")), True, False)
        ' The token's password must be the user's stored one; as at login, a blank one is refused.
        If String.IsNullOrEmpty(sPassword) OrElse sPass <> sPassword Then Return False
       
        Try
            mlUserKey = dataRowUser("UserKey")
            mlCompanyKey = u.OverrideNull(dataRowUser("OwnerCompanyKey"), dataRowUser("CompanyKey"))
            mlTimeZoneIndex = u.OverrideNull(dataRowUser("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35L, ""))
            mbAdministrator = u.DBBool(dataRowUser("Administrator"))
            miSyncDeletesContacts = u.OverrideNull(dataRowUser("SyncDeletesContacts"), 0L)
            Return True
            
        Catch ex As Exception
            sMessage = ex.Message
        End Try
        
    End Function

    ''' <summary>
    ''' Reads the Authorization header after its first space, splits it on commas, and stores each
    ''' name=value pair with quotes removed, matching names case-insensitively. The header Digest
    ''' username="u1", realm="r1" yields sUserName "u1" and sRealm "r1". The local sKey hides the
    ''' class field of the same name here. A blank username returns False.
    ''' </summary>
    Private Function AuthenticatedDigest() As Boolean
        
        Dim sUserName As String = ""
        Dim sFullUri As String
        Dim sUri As String
        Dim sRealm As String
        Dim sNonce As String
        Dim snC As String
        Dim sCNonce As String
        Dim snCValue As String
        Dim sQop As String
        Dim sResponse As String
        Dim sAlgorithm As String
        Dim sAuthHeader As String = Request.Headers("Authorization")
        Dim sHttpMethod As String = Request.HttpMethod
        Dim x As Long
        Dim y As Long
        Dim z As Long
        Dim w As String
        Dim q As String  
        Dim ray() As String
        Dim ray1() As String
        Dim sKey As String
        Dim sValue As String
        x = sAuthHeader.IndexOf(" ")
        ray1 = Mid( sAuthHeader, CInt(x + 1)).Split(","c)
        For z = 0 To ray1.Length - 1
        
            x = InStr(ray1(CInt(z)), "=")
            If x > 0 Then 
                sKey = Left(ray1(CInt(z)), CInt(x - 1))
                sValue = Replace(Mid(ray1(CInt(z)), CInt(x + 1)), Chr(34), "")
                Select Case sKey.ToLower.Trim 
                    Case "realm"
                        sRealm = sValue
                    Case "username"
                        sUserName = sValue
                    Case "uri"
                        sUri = sValue
                    Case "nonce"
                        sNonce = sValue
                    Case "cnonce"
                        sCNonce = sValue
                    Case "nc"
                        snCValue = sValue
                    Case "qop"
                        sQop = sValue
                    Case "response"
                        sResponse = sValue
                    Case "algorithm"
                        sAlgorithm = sValue
                End Select 
            End If 
        Next
        
        
        
        If u.OverrideBlank(sUserName).Length = 0 Then
            Return False
        End If

    End Function

End Class
End Namespace
