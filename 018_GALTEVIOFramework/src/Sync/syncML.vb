Imports System.Web

Namespace Sync
Public Class SyncML
    'Official SyncML 1.0 XML Dictionary can be found here --> http://www.openmobilealliance.org/technical/release_program/docs/SyncML/V1_0_20020208/SyncML_RepPro_DataSyncObject_v11_20020215.pdf

#Region "Constants"
    'NO EDITS REQUIRED TO GET WORKBOARD TO WORK WITH NEWTON/IPAD SYNCML COMPONENT.
    'The newton/ipad syncml component will send an Alter query string value of 1. At the moment if the value of Alert is 1 then
    'WJBOARD will respond with device information. this has been updated so that is the only action that takes place.
    Private Const XMLNS_NAMESPACE_URI As String = "syncml:metinf"
    Private Const XMLNS_NAMESPACE_SYNCML As String = "SYNCML:SYNCML1.1"

    Private Const MODE_DEVICEINFO As Integer = 1

    'Meta Types
    Private Const META_CONTACT As String = "text/x-vcard"
    Private Const META_CALENDAR As String = "text/x-vcalendar"

    Private Const DEFAULT_LASTSYNCDATE As Date = #1/1/1901#
#End Region

#Region "Private Variables"
    Private context As HttpContext
    Private request As HttpRequest
    Private response As HttpResponse
    Private msBody As String
    Private xmlRequest As New Xml.XmlDocument
    Private xmlRoot As New Xml.XmlDocument
    Private xmlResponse As Xml.XmlElement
    Private xmlNamespace As Xml.XmlAttribute

    Private debug As Boolean = True
    'Variable defined to determine if user is authenticated
    Private authStatus As Integer

    Private xmlHash As Hashtable
    Private userKey As Long
    Private timeZoneIndex As Integer
    Private folderID As String
    Private logUserKey As Long
    Private companyKey As Long
    Private sessionID As String
    Private lastSessionID As String
    Private lastSync As Date
    Private syncDirection As Integer

    Private defaultContactCMFolderKey As Long
    Private defaultCalendarCMFolderKey As Long

    Private respQS As String

    Private nsMgr As Xml.XmlNamespaceManager

    'This hash table contains a mapping of child to parent event keys
    Private exceptionKeys As New Hashtable

#End Region

#Region "Protected Variables"
    Protected _dataAccess As New DAL
    Protected _utils As New Utilities
    Protected syncCore As New Core
#End Region

#Region "Public Functions"
    Public Sub processRequest(ByRef context As HttpContext)
        Try
            Me.context = context

            request = context.Request
            response = context.Response

            If request Is Nothing Or response Is Nothing Then Exit Sub

            Dim lBody As Byte() = New Byte(CInt(request.InputStream.Length)) {}
            request.InputStream.Read(lBody, 0, CInt(request.InputStream.Length))

            msBody = _utils.OverrideBlank(_utils.ByteString(lBody, True))

            If request.ContentType = "application/vnd.syncml+wbxml" Then
                logWarning("application/vnd.syncml+wbxml ContentType not supported")
            End If

            xmlRequest.XmlResolver = Nothing
            xmlRequest.LoadXml(msBody.Trim)

            logUserKey = _utils.OverrideBlank(_utils.GetAppSetting("LogUserKey"), 0, "")

            'Mask credentials before writing the request to the log
            Dim logRequest As Xml.XmlDocument = CType(xmlRequest.CloneNode(True), Xml.XmlDocument)
            For Each credData As Xml.XmlNode In logRequest.SelectNodes("//*[local-name()='Cred']/*[local-name()='Data']")
                credData.InnerText = "***"
            Next
            logDebug("RequestXML: " & logRequest.OuterXml)

            'Define name space manager for the request xml
            nsMgr = New Xml.XmlNamespaceManager(xmlRequest.NameTable)
            nsMgr.AddNamespace("s", XMLNS_NAMESPACE_URI)

            If Not xmlRequest Is Nothing Then

                'Get all the namespace attributes from the namespace of the request xml
                xmlNamespace = xmlRequest.SelectSingleNode("//namespace::*")

                'Filter Out Invalid Namespaces (i.e. xml:xml, xmlns:s & xmlns:meta)
                If Not xmlNamespace Is Nothing Then
                    If xmlNamespace.Name = "xmlns:xml" Then
                        xmlNamespace = Nothing
                    ElseIf xmlNamespace.Name = "xmlns" Then
                        'Add in Namespace for s11 prefix... ps11 works with ps for now.
                        nsMgr.AddNamespace("s11", xmlNamespace.Value)

                    Else
                        'Add in name space for use with all named space values if it isnt already there
                        nsMgr.AddNamespace(xmlNamespace.LocalName, xmlNamespace.Value)
                    End If
                End If


                'Check for session values to cull any userkey & sessionid information.
                'good for a solution to pass only the querystring value in the header to the auth method from the syncHandler based on the selectSingleNode check value.
                If authenticated() Then

                    logDebug("Authenticated")
                    logDebug("SyncML Context Request Message: " & request.ToString)
                    logDebug("SyncML Context Response Message: " & response.ToString)

                    'Determine if the source namespace is defined
                    'Withoug a namespace provider xml ref to the start node this code falls back to a
                    'recursive loop in some cases
                    If xmlNamespace Is Nothing Then
                        requestHandler()
                        response.Write(xmlResponse.OuterXml)
                    Else
                        'Check of the xmlns namespace has a value of syncml then the we will ignore adding a prefix on the xml nodes
                        If xmlNamespace.Name = "xmlns" And xmlNamespace.Value = XMLNS_NAMESPACE_SYNCML Then
                            'Call the main request handler function with the s11 namespace prefix
                            Dim res As String = requestHandler("s11:")

                            'Send the response object to the handler 
                            response.Write(res)

                        Else
                            'Call the main request handler and pass along the namespace prefix by obtaining the name of the xmlNamespace object.
                            response.Write(requestHandler(xmlNamespace.LocalName & ":"))
                        End If

                    End If
                Else


                    If response.StatusCode = 401 Then
                        response.Write("")
                    Else
                        authStatus = 407

                        'this was done to prevent sending the authentication error message right away.  The default action of a brand new connection is to assume ability to get the user password.  Newton will always send a generic response without credentials first.  iPad/Android will not send unless asked for password.  iPad & android will also pass along its current sessionid.  Newtons will keep sending the same one so the logic that we can use to confirm we can authenticate to proceed is to ge platform type and session id. Newton does treat repeated wrong password call as a popup, while Andriod/iPad treats as a quick alert using http status codes is not the solution (as there are specific status to say it is not authorized vs password incorrect).

                        'Newtons do send the correct platform info, but do not send a correct session id.

                        'Logixs 2 things in liu of http status codes to authenticate (platform used, and sessionID)
                        '1. the safest use case is to determine platform info. The only platform supported now is funambol (all platforms use the funambol software to talk to the server)

                        '2. Session ID is a newton problem, so the logic that will be added here is any device that uses the same sessin id as the last time we made the connection will check a list of recent sessions (including their status data).  If the last session was an authentication error then the most logical scenario under our control is to assume they are trying to authenticate again as newtons will repeat same session id until user credentials are good.  Once they are good, the newton gets a new session id every time.

                        'unknown consequence --> Andriod/iPads use long running apps so they wont move from app to app as often as newton devices, there is a law of probability chances that we could get the same session of another newton user.  In this scanario, the refresh of credentials is recommended, and the best method is go ahead and send a generic request, make sure the syncml body starts with something other than alert, put or maybe this another person trying to force sync without knowing user info.

                        respQS = _utils.Encrypt(userKey & "|" & companyKey & "|" & xmlRequest.SelectSingleNode("*[local-name()='SyncML']/*[local-name()='SyncHdr']/*[local-name()='SessionID']").InnerText & "|" & timeZoneIndex & "|" & lastSessionID & "|" & syncDirection & "|" & defaultContactCMFolderKey & "|" & defaultCalendarCMFolderKey, True, False, False)
                        'Send a generic response back to the request to pass authenication error.

                        If Not xmlNamespace Is Nothing Then
                            If xmlNamespace.Name = "xmlns" Then
                                generateResponseWithNS("s11:")
                            Else
                                generateResponseWithNS(xmlNamespace.LocalName & ":")
                            End If
                        Else
                            generateResponse()
                        End If

                        addFinalNode()

                        response.Write(xmlResponse.OuterXml)
                    End If

                End If


            End If
        Catch ex As Exception
            logError("ERROR: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Private Functions"
    Private Function requestHandler(Optional ByVal ns As String = "") As String
        Dim folderKey As Long
        If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr) Is Nothing Then
            folderID = xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText
        Else
            folderID = ""
        End If

        'Sync Check because we do not get a sync request even if the sync flag is set if there arent any synchronization commands needed.
        If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Sync", nsMgr) Is Nothing Then
            If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Sync/" & ns & "Source/" & ns & "LocURI", nsMgr) Is Nothing Then
                Select Case xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Sync/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText.ToLower
                    Case "contact", "contactspersonalfolderscontacts", "addressbook"
                        folderKey = defaultContactCMFolderKey

                    Case "appointment"
                        folderKey = defaultCalendarCMFolderKey
                End Select
            End If

            'Get the last device sync date
            _dataAccess.RemoveParameters(False)
            _dataAccess.AddParameter("@folderID", folderID, 0, 0)

            'NOTE datastoreID needs to get the name of the database...
            Dim dtr As DataRow = _dataAccess.ExecuteDataRow(CommandType.Text, "SELECT Top 1 LastSync FROM tSyncActivity (NOLOCK) WHERE UserKey = " & userKey & " AND CompanyKey = " & companyKey & " AND CMFolderKey = " & folderKey & " AND SourceURI = @folderID  ORDER BY LastSync DESC")
            If _dataAccess.ErrorCount = 0 Then
                Dim lastSyncDate As Object = dtr.Item("LastSync")
                If IsDate(lastSyncDate) Then
                    lastSync = lastSyncDate
                Else
                    lastSync = DEFAULT_LASTSYNCDATE
                End If
            Else
                If _dataAccess.Errors(0) = "The requested information was not found" Then

                    'Get the last device sync date
                    _dataAccess.RemoveParameters(False)
                    _dataAccess.AddParameter("@sessionID", sessionID, 0, 0)
                    _dataAccess.AddParameter("@folderID", folderID, 0, 0)
                    dtr = _dataAccess.ExecuteDataRow(CommandType.Text, "SELECT Top 1 LastSync FROM tSyncActivity (NOLOCK) WHERE UserKey = " & userKey & " AND SessionID <> @sessionID AND CompanyKey = " & companyKey & " AND SourceURI = @folderID  ORDER BY LastSync DESC")
                    If _dataAccess.ErrorCount = 0 Then
                        Dim lastSyncDate As Object = dtr.Item("LastSync")

                        If IsDate(lastSyncDate) Then
                            lastSync = lastSyncDate
                        Else
                            lastSync = DEFAULT_LASTSYNCDATE
                        End If
                    Else
                        If _dataAccess.Errors(0) = "The requested information was not found" Then
                            lastSync = DEFAULT_LASTSYNCDATE
                        Else
                            Return ""
                        End If
                    End If


                Else
                    Return ""
                End If
            End If

            logDebug("Class: SyncML | Msg: starting SyncHandler")
            syncHandler(xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody", nsMgr), ns)
        Else
            If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Map", nsMgr) Is Nothing Then
                logDebug("Class: SyncML | Msg: updating Truth Database with mappings")
                For Each maps As Xml.XmlElement In xmlRequest.SelectNodes(ns & "SyncML/" & ns & "SyncBody/" & ns & "Map/" & ns & "MapItem", nsMgr)
                    If Not maps.ParentNode.SelectSingleNode(ns & "Source/" & ns & "LocURI", nsMgr) Is Nothing Then
                        Select Case maps.ParentNode.SelectSingleNode(ns & "Source/" & ns & "LocURI", nsMgr).InnerText.ToLower
                            Case "contact", "contactspersonalfolderscontacts", "addressbook"
                                folderKey = defaultContactCMFolderKey

                            Case "appointment"
                                folderKey = defaultCalendarCMFolderKey
                        End Select
                    End If


                    _dataAccess.RemoveParameters(False)
                    _dataAccess.AddParameter("@applicationItemKey", maps.SelectSingleNode(ns & "Target/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
                    _dataAccess.AddParameter("@dataStoreItemID", maps.SelectSingleNode(ns & "Source/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
                    _dataAccess.AddParameter("@dataStoreFolderID", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
                    _dataAccess.ExecNonQuery(CommandType.Text, "insert tSyncItem (CompanyKey, ApplicationItemKey, ApplicationFolderKey, DataStoreItemID, DataStoreFolderID, DataStoreDeletion, ApplicationDeletion, LastSync ) Values ( " & companyKey & ",@applicationItemKey," & folderKey & ",@dataStoreItemID,@dataStoreFolderID,0, 0,GetUTCDate())", False)

                    If _dataAccess.ErrorCount = 0 Then
                        _dataAccess.RemoveParameters(False)
                        _dataAccess.AddParameter("@sessionID", sessionID, 0, 0)
                        _dataAccess.AddParameter("@sourceURI", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
                        _dataAccess.ExecNonQuery(CommandType.Text, "UPDATE tSyncActivity SET LastSync = GetUTCDate() WHERE CompanyKey = " & companyKey & " AND UserKey = " & userKey & " AND SessionID = @sessionID AND SourceURI = @sourceURI", False)
                        If _dataAccess.ErrorCount = 0 Then
                            generateResponseWithNS(ns)
                        Else
                            logError("Class: SyncML | Msg: error updating tSyncActivity")
                            generateErrorResponse(ns)
                        End If
                    Else
                        logError("Class: SyncML | Msg: error inserting into tSyncItem")
                        generateErrorResponse(ns)
                    End If

                    addFinalNode()
                Next

            Else
                If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Data", nsMgr) Is Nothing Then
                    'Update Contact and Calendar Mapping to prevent issues with device IDs
                    'This is very busy, this should only be done when the an existing item had its sourceID changed originally for our TruthDB
                    'All other adds, deletes, and updates will be handled through callback functions of the data action.
                    If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Item/" & ns & "Target/" & ns & "LocURI", nsMgr) Is Nothing Then
                        For Each maps As Xml.XmlElement In xmlRequest.SelectNodes(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert", nsMgr)
                            Select Case maps.SelectSingleNode(ns & "Item/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText.ToLower
                                Case "contact", "contactspersonalfolderscontacts", "addressbook"
                                    getDefaultFolder(1)
                                Case "appointment"
                                    getDefaultFolder(2)
                            End Select
                        Next
                    End If

                    Select Case xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Data", nsMgr).InnerText
                        Case "200", "201"
                            logDebug("two way response")
                            generateTwoWayResponse(ns)

                        Case "204"
                            generateTwoWayResponse(ns, "204")

                        Case "202"
                            logDebug("Device to Server")
                            generateResponseWithNS("")

                        Case "222"
                            nextMessage(ns)

                        Case Else
                            generateNotSupportedResponse()
                    End Select
                    'The check for response syncbody was to prevent oversending final nodes.
                    'issues with iOS was if there was a failure to sync normal procedure does nto send a 222 result (which is to send nextresult data.
                    'ios does not pass along a 222 so we have a call to ifnore the alert data object with the nextmessage function that just rebuilds the
                    'xmlresponse variable from the xmlrequest, When the newtonsoft xmlfinal check is done, if the initial status checks fails and there is a final node from the nextmessage
                    'call, it is removed to allow for the final code to appear.  We just overcall the xml final node if the generate response with ns was ran.
                    If Not xmlResponse Is Nothing Then
                        If Not xmlResponse.SelectSingleNode("SyncBody") Is Nothing Then
                            addFinalNode()
                        End If
                    End If
                Else
                    'Receive Map Items from Device and return result alert mappings.
                    'Map Event Types for Syncronization
                    'Map item fire when iPhone Syncs
                    If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Get/" & ns & "Item/" & ns & "Target/" & ns & "LocURI", nsMgr) Is Nothing Then
                        Select Case xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Get/" & ns & "Item/" & ns & "Target/" & ns & "LocURI", nsMgr).InnerText.ToLower
                            Case "./devinf11"
                                'NEws app/device that requests to get and post devinfo needs to e logged as a device
                                'now we need to asnwer in the protocol of the get (s or s11)
                                appendServerInfo(ns, generateResponseWithNS(ns))
                        End Select

                        sessionID = xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "SessionID", nsMgr).InnerText
                        updateRespQS()

                        addFinalNode()

                    Else
                        If ns = "" Then
                            generateResponse()
                            addFinalNode()
                        Else
                            generateResponseWithNS(ns)
                            addFinalNode()
                        End If
                    End If
                End If
            End If
        End If


        logDebug("RESPONSE XML: " & xmlResponse.OuterXml)

        Return xmlResponse.OuterXml
    End Function

    Private Sub nextMessage(ByVal ns As String)


        Dim folderKey As Long
        logDebug("Next Message Data Command")
        If ns = "" Then
            generateResponse()
        Else

            If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Sync/" & ns & "Source/" & ns & "LocURI", nsMgr) Is Nothing Then
                Select Case xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Sync/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText.ToLower
                    Case "contact", "contactspersonalfolderscontacts", "addressbook"
                        folderKey = defaultContactCMFolderKey

                    Case "appointment"
                        folderKey = defaultCalendarCMFolderKey
                End Select
            End If

            _dataAccess.RemoveParameters(False)
            _dataAccess.AddParameter("@userKey", userKey, 0, 0)
            _dataAccess.AddParameter("@companyKey", companyKey, 0, 0)
            _dataAccess.AddParameter("@sessionID", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "SessionID", nsMgr).InnerText, 0, 0)
            _dataAccess.AddParameter("@sourceURI", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
            _dataAccess.AddParameter("@folderKey", folderKey, 0, 0)

            'THIS IS A PROBLEM WHEN THE FIRST MESSAGE FROM THE CLIENT IS AN ALERT.
            'THIS RESPONSE IS SAYING THAT WE HAVE NO MESSAGES WHEN THE SERVER is not the one supposed to send the message
            Dim dtr As DataRow = _dataAccess.ExecuteDataRow("sptSyncActivityGet")

            If _dataAccess.ErrorCount = 0 Then
                If dtr.Table.Rows.Count > 0 Then
                    generateResponseWithNS(ns, dtr.Item("toDeviceData"))
                Else
                    generateNotSupportedResponse()
                End If
            Else
                If _dataAccess.Errors(0) = "The requested information was not found" Then
                    logDebug("No Contacts found")
                    generateResponseWithNS(ns)
                Else
                    generateNotSupportedResponse()
                End If
            End If

        End If
    End Sub

    Private Sub syncHandler(ByVal syncData As Xml.XmlElement, Optional ByVal ns As String = "")
        If Not syncData.SelectSingleNode(ns & "Sync/" & ns & "Target/" & ns & "LocURI", nsMgr) Is Nothing Then
            Select Case syncData.SelectSingleNode(ns & "Sync/" & ns & "Target/" & ns & "LocURI", nsMgr).InnerText.ToLower
                Case "scard", "./maccontacts", "card"
                    logDebug("Class: SyncML | Msg: starting contactHandler")
                    'Call Contact Handler Function
                    contactHandler(syncData.SelectSingleNode(ns & "Sync", nsMgr), ns)

                Case "vcal", "event"
                    logDebug("Class: SyncML | Msg: starting calendarHandler")
                    'Call Calendar Handler Function
                    calendarHandler(syncData.SelectSingleNode(ns & "Sync", nsMgr))


                Case Else
                    logWarning("Class: SyncML | Msg: targetRef Type not support. Currenty we only support scard, vcal & event")
            End Select
        Else
            If validCmd(syncData, ns) Then
                Select Case syncData.SelectSingleNode(ns & "Sync/" & ns & "Target/" & ns & "LocURI", nsMgr).InnerText.ToLower
                    Case "scard", "./maccontacts", "card"
                        logDebug("Class: SyncML | Msg: starting contactHandler")
                        'Call Contact Handler Function
                        contactHandler(syncData.SelectSingleNode(ns & "Sync", nsMgr), ns)

                    Case "vcal", "event"
                        logDebug("Class: SyncML | Msg: starting calendarHandler")
                        'Call Calendar Handler Function
                        calendarHandler(syncData.SelectSingleNode(ns & "Sync", nsMgr))


                    Case Else
                        logWarning("Class: SyncML | Msg: targetRef Type not support. Currenty we only support scard, vcal & event")
                End Select

            Else
                'The problem with the exclusion of unsupported syncebody commands is if the command allerady exists we will not get updates
                'this exclusion should only be if a status for the sync item was not sent.

                generateResponse()
                addFinalNode()

            End If
        End If


    End Sub

    Private Function validCmd(ByVal syncData As Xml.XmlElement, Optional ByVal ns As String = "") As Boolean
        'looping the sync node should do the trick otherwise do the XPath selection.

        For Each i In syncData.SelectSingleNode(ns & "Sync", nsMgr).ChildNodes
            Select Case i.Name.ToString.ToLower
                Case "replace", "put", "delete", "add"
                    Return True

                Case Else
            End Select
        Next

        Return False

    End Function

    Private Sub getDefaultFolder(ByVal folderType As Integer)

        Select Case folderType
            Case 1 'Contacts

                _dataAccess.RemoveParameters(False)
                _dataAccess.AddParameter("@userKey", userKey, 0, 0)
                _dataAccess.AddParameter("@companyKey", companyKey, 0, 0)
                _dataAccess.AddParameter("@folderID", folderID, 0, 0)
                _dataAccess.AddParameter("@cmFolderKey", defaultContactCMFolderKey, 0, 0)
                _dataAccess.ExecNonQuery("sptSyncFolderGetDefault")

                If _dataAccess.ErrorCount = 0 Then
                    defaultContactCMFolderKey = _dataAccess.ReturnValue
                End If

            Case 2 'Calendar

                _dataAccess.RemoveParameters(False)
                _dataAccess.AddParameter("@UserKey", userKey, 0, 0)
                _dataAccess.ExecNonQuery("spCalendarManagerEnsureUserDefaultCalendar")

                If _dataAccess.ErrorCount = 0 Then
                    defaultCalendarCMFolderKey = _dataAccess.ReturnValue
                End If
        End Select

        respQS = _utils.Encrypt(userKey & "|" & companyKey & "|" & sessionID & "|" & timeZoneIndex & "|" & lastSessionID & "|" & syncDirection & "|" & defaultContactCMFolderKey & "|" & defaultCalendarCMFolderKey, True, False, False)

    End Sub


#End Region

#Region "Contact Functions"
    Private Sub contactHandler(ByVal data As Xml.XmlElement, Optional ByVal ns As String = "")


        Dim f As New Folder
        Dim sendItems As New ArrayList
        Dim itemList As Hashtable
        Dim xmlStr As String = ""

        Dim ensureContactFolder As Boolean = (defaultContactCMFolderKey = 0)

        If ensureContactFolder Then
            getDefaultFolder(1)
        End If

        f.applicationCMFolderKey = defaultContactCMFolderKey
        f.dataStoreFolderID = folderID
        f.folderName = folderID
        f.folderType = 1
        f.lastSync = lastSync
        f.syncDirection = syncDirection

        For Each cmnd In data.SelectNodes(ns & "Add", nsMgr)
            If Not cmnd.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                Select Case data.SelectSingleNode(ns & "Add/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                    Case META_CONTACT
                        For Each i In cmnd.SelectNodes(ns & "Item", nsMgr)
                            sendItems.Add(addTruthContact(i, 3, ns))
                        Next
                End Select

            End If
        Next

        For Each cmnd In data.SelectNodes(ns & "Delete", nsMgr)
            If Not cmnd.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                Select Case data.SelectSingleNode(ns & "Delete/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                    Case META_CONTACT
                        For Each i In cmnd.SelectNodes(ns & "Item", nsMgr)
                            sendItems.Add(addTruthContact(i, 4, ns))
                        Next
                End Select
            Else

                For Each i In cmnd.SelectNodes(ns & "Item", nsMgr)
                    sendItems.Add(addTruthContact(i, 4, ns))
                Next
            End If
        Next

        For Each cmnd In data.SelectNodes(ns & "Put", nsMgr)
            If Not cmnd.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                Select Case data.SelectSingleNode(ns & "Put/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                    Case META_CONTACT
                        For Each i In cmnd.SelectNodes(ns & "Item", nsMgr)
                            sendItems.Add(addTruthContact(i, 3, ns))
                        Next
                End Select

            End If
        Next

        For Each cmnd In data.SelectNodes(ns & "Replace", nsMgr)
            If Not cmnd.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                Select Case data.SelectSingleNode(ns & "Replace/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                    Case META_CONTACT
                        For Each i In cmnd.SelectNodes(ns & "Item", nsMgr)
                            sendItems.Add(addTruthContact(i, 2, ns))
                        Next
                End Select

            End If
        Next

        'Call function to instantiate the contacts to update by creating an icontact object
        syncCore.init(userKey, companyKey, timeZoneIndex, "SyncML", Nothing, Nothing, 0)

        syncCore.startSync()

        'Show the add and update function to deviceIDs mapping list
        itemList = syncCore.syncFolderBegin(f, False, sendItems, "SyncML", Nothing)

        If itemList.ContainsKey("error") Then
            'This should never happen
            generateErrorResponse(ns)
        Else

            'Generate the XML Nodes to the response object.
            generateItemXML(itemList("add"), "Add")
            generateItemXML(itemList("update"), "Replace")
            generateItemXML(itemList("delete"), "Delete")

            If Not xmlHash Is Nothing Then
                Dim count As Integer = xmlHash.Count
                For i As Integer = 1 To count
                    xmlStr += xmlHash(i)
                Next
            End If

            _dataAccess.RemoveParameters(False)
            _dataAccess.AddParameter("@userKey", userKey, 0, 0)
            _dataAccess.AddParameter("@companyKey", companyKey, 0, 0)
            _dataAccess.AddParameter("@sessionID", sessionID, 0, 0)
            _dataAccess.AddParameter("@sourceURI", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
            _dataAccess.AddParameter("@folderKey", defaultContactCMFolderKey, 0, 0)
            _dataAccess.AddParameter("@data", xmlStr, 0, 0)
            _dataAccess.ExecNonQuery("sptSyncActivityUpdate")

        End If


        If ns = "" Then
            generateResponse()
        Else
            generateResponseWithNS(ns)
        End If

    End Sub

    Private Sub generateItemXML(ByVal itemList As ArrayList, ByVal command As String, Optional ByVal meta As String = "")
        Try
            If itemList.Count > 0 Then
                Dim ics As ICS
                Dim xmlElement As Xml.XmlElement
                Dim attChild As Xml.XmlAttribute
                Dim xmlItemElement As Xml.XmlElement
                Dim xmlStr As String = ""

                'Prepare VCard Information for Sending the Add Item
                attChild = xmlRoot.CreateAttribute("xmlns")
                attChild.Value = XMLNS_NAMESPACE_URI

                xmlElement = xmlRoot.CreateElement(command)
                xmlElement.AppendChild(generateChildNode("CmdID"))
                xmlElement.AppendChild(generateChildNode("Meta"))
                xmlElement.SelectSingleNode("Meta").AppendChild(generateChildNode("Type"))
                xmlElement.SelectSingleNode("Meta/Type").Attributes.Append(attChild)
                xmlElement.SelectSingleNode("Meta/Type").InnerText = meta

                For Each i In itemList
                    If Not i Is Nothing Then
                        Dim cdataSection As Xml.XmlCDataSection
                        Select Case i.GetType().Name.ToLower
                            Case "contact"
                                xmlItemElement = xmlRoot.CreateElement("Item")
                                xmlItemElement.AppendChild(generateChildNode("Source"))
                                xmlItemElement.AppendChild(generateChildNode("Data"))
                                xmlItemElement.SelectSingleNode("Source").AppendChild(generateChildNode("LocURI"))


                                Select Case command.ToLower
                                    Case "replace", "delete"
                                        xmlItemElement.SelectSingleNode("Source/LocURI").InnerText = i.dataStoreItemID
                                    Case "add"
                                        xmlItemElement.SelectSingleNode("Source/LocURI").InnerText = i.applicationItemKey
                                End Select

                                xmlItemElement.SelectSingleNode("Data").InnerXml = generateVCard(i)

                                xmlElement.AppendChild(xmlItemElement)
                            Case "icsparsereventproperties"
                                xmlItemElement = xmlRoot.CreateElement("Item")
                                xmlItemElement.AppendChild(generateChildNode("Source"))
                                xmlItemElement.AppendChild(generateChildNode("Data"))
                                xmlItemElement.SelectSingleNode("Source").AppendChild(generateChildNode("LocURI"))

                                Select Case command.ToLower
                                    Case "replace", "delete"
                                        xmlItemElement.SelectSingleNode("Source/LocURI").InnerText = i.dataStoreItemID
                                    Case "add"
                                        xmlItemElement.SelectSingleNode("Source/LocURI").InnerText = i.applicationItemKey
                                End Select

                                ics = Nothing
                                ics = New ICS(_dataAccess, "", False)

                                xmlStr = ics.BuildICS(i, timeZoneIndex)
                                cdataSection = xmlRoot.CreateCDataSection(xmlStr.Replace("VERSION:2.0", "VERSION:1.0"))
                                xmlItemElement.SelectSingleNode("Data").AppendChild(cdataSection)

                                xmlElement.AppendChild(xmlItemElement)


                                If i.parentApplicationItemKey > 0 Then
                                    exceptionKeys.Add(i.applicationItemKey, i.parentApplicationItemKey)
                                End If

                            Case Else
                        End Select

                    End If
                Next

                If xmlHash Is Nothing Then
                    xmlHash = New Hashtable
                End If
                xmlHash.Add(xmlHash.Count + 1, xmlElement.OuterXml)

            End If

        Catch ex As Exception
            Throw New Exception("Exception Occured")
        End Try

    End Sub

    Private Function itemListContains(ByVal items As ArrayList, ByVal key As Long) As Boolean
        For i = 0 To items.Count - 1
            If items(i).applicationItemKey = key Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub AddLine(ByRef vCardInfo As String, ByVal Value As String)
        vCardInfo += Value & vbCrLf
    End Sub

    Private Function generateVCard(ByVal contactItem As Contact) As String

        'disable inner xml tags --> <![CDATA[%]]>
        'BEGIN:VERSION --> VERSION:3.0  This is because the newton vcard specification is the outline for the data.newton cards properly sync to macs and iphones.  Macisi cads and iphone cards to not properly convert to the newtons the way they are sent from the mac/iphone.  will only encod text fields if there is an encoding issue.  encoding is not a problem and ant attempts to do so were failures.  New linke are technically <crlf> but the newton apps use a tab character (0x1111).  when adding large note values (edge case) is necessary then add in the code ooptions to do so.  if new vcard fields, such as picture or multiple emails are required, please adjust this code and update the unit test by adding a contact with any new valuees, the compare new xml to see how to implement a new element.

        Dim vCardInfo As String = "<![CDATA[" & vbCrLf

        'We only need to ad the basic info...

        AddLine(vCardInfo, "BEGIN:VCARD")
        AddLine(vCardInfo, "VERSION:2.1")
        AddLine(vCardInfo, "N:" & contactItem.lastName.Replace(vbVerticalTab, "") & "; " & contactItem.firstName.Replace(vbVerticalTab, ""))
        AddLine(vCardInfo, "BDAY:" & formatVCardDate(contactItem.birthday))
        AddLine(vCardInfo, "NOTE;ENCODING=QUOTED-PRINTABLE;CHARSET=UTF-8:=0D=0A")
        AddLine(vCardInfo, "TEL;WORK;FAX:" & contactItem.businessFax)
        AddLine(vCardInfo, "TEL;VOICE;WORK:" & contactItem.businessPhone)
        AddLine(vCardInfo, "FN:" & contactItem.lastName.Replace(vbVerticalTab, "") & ", " & contactItem.firstName.Replace(vbVerticalTab, ""))
        AddLine(vCardInfo, "EMAIL;INTERNET:" & contactItem.email.Replace(vbVerticalTab, ""))
        AddLine(vCardInfo, "TITLE:" & contactItem.title)
        AddLine(vCardInfo, "TEL;VOICE;HOME:" & contactItem.homePhone)
        AddLine(vCardInfo, "TEL;CELL:" & contactItem.mobilePhone)
        AddLine(vCardInfo, "TEL;PAGER:" & contactItem.pager)
        AddLine(vCardInfo, "ORG:" & contactItem.company & ";" & contactItem.department & ";")
        AddLine(vCardInfo, "ADR;HOME: ;;" & contactItem.homeAddressStreet.Replace(vbVerticalTab, " ") & "; " & contactItem.homeAddressCity & "; " & contactItem.homeAddressState & "; " & contactItem.homeAddressPostalCode & "; " & contactItem.homeAddressCountry)
        AddLine(vCardInfo, "ADR: ;;" & contactItem.otherAddressStreet.Replace(vbVerticalTab, " ") & "; " & contactItem.otherAddressCity & "; " & contactItem.otherAddressState & "; " & contactItem.otherAddressPostalCode & "; " & contactItem.otherAddressCountry)
        AddLine(vCardInfo, "ADR;WORK: ;;" & contactItem.businessAddressStreet.Replace(vbVerticalTab, " ") & "; " & contactItem.businessAddressCity & "; " & contactItem.businessAddressState & "; " & contactItem.businessAddressPostalCode & "; " & contactItem.businessAddressCountry)
        AddLine(vCardInfo, "X-ANNIVERSARY:" & formatVCardDate(contactItem.anniversary))
        AddLine(vCardInfo, "X-SPOUSE:" & contactItem.spouse)
        AddLine(vCardInfo, "X-LASTSYNC:" & formatVCardDate(contactItem.lastSync))
        AddLine(vCardInfo, "X-ABUID:" & contactItem.dataStoreItemID.Replace(":ABPerson", "\:ABPerson"))
        AddLine(vCardInfo, "END:VCARD")
        AddLine(vCardInfo, "]]>")

        Return vCardInfo & vbCrLf
    End Function

    Private Function formatVCardDate(ByVal dte As String) As String
        If dte = "" Then
            Return ""
        End If
        Return Date.Parse(dte).ToString("yyyy-MM-dd")
    End Function

    Private Function parseVCard(ByVal dataElement As Xml.XmlElement, Optional ByVal ns As String = "") As vCard.VCard

        If Not dataElement.SelectSingleNode(ns & "Data", nsMgr) Is Nothing Then
            Return vCard.VCardReader.ParseText(dataElement.SelectSingleNode(ns & "Data", nsMgr).InnerText)
        Else
            Return New vCard.VCard
        End If
    End Function

    Private Function addTruthContact(ByVal data As Xml.XmlElement, ByVal action As Integer, Optional ByVal ns As String = "") As Contact
        Dim wPhone As Boolean = False
        Dim wFax As Boolean = False
        Dim hPhone As Boolean = False
        Dim mPhone As Boolean = False
        Dim pager As Boolean = False

        Dim deviceID As vCard.VCard = parseVCard(data, ns)
        Dim dEmails As Object = deviceID.Emails
        Dim dPhones As Object = deviceID.Phones

        Dim truthContact As New Contact

        truthContact.itemAction = action
        truthContact.anniversary = deviceID.Anniversary
        truthContact.birthday = deviceID.Birthday
        truthContact.company = deviceID.Org
        truthContact.dataStoreItemID = data.SelectSingleNode(ns & "Source/" & ns & "LocURI", nsMgr).InnerText
        truthContact.firstName = deviceID.GivenName
        truthContact.title = deviceID.Title
        truthContact.lastName = deviceID.Surname
        truthContact.lastSync = lastSync
        truthContact.middleName = deviceID.MiddleName
        truthContact.department = deviceID.Department
        truthContact.spouse = deviceID.Spouse

        For Each cm As vCard.PhoneNumber In deviceID.Phones
            Select Case cm.HomeWorkTypes
                Case GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.HOME
                    Select Case cm.PhoneTypes
                        Case GALTEVIO.Framework.Sync.vCard.PhoneTypes.VOICE
                            If Not hPhone Then
                                truthContact.homePhone = cm.Number
                                hPhone = True
                            End If
                        Case Else
                            'FAX, CELL, PAGER, VCARD.
                    End Select
                Case GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.WORK
                    Select Case cm.PhoneTypes
                        Case GALTEVIO.Framework.Sync.vCard.PhoneTypes.VOICE
                            If Not wPhone Then
                                truthContact.businessPhone = cm.Number
                                wPhone = True
                            End If
                        Case GALTEVIO.Framework.Sync.vCard.PhoneTypes.FAX
                            If Not wFax Then
                                truthContact.businessFax = cm.Number
                                wFax = True
                            End If
                        Case Else
                            'CELL, PAGER, VCARD.
                    End Select

                Case GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.None
                    Select Case cm.PhoneTypes
                        Case GALTEVIO.Framework.Sync.vCard.PhoneTypes.CELL
                            If Not mPhone Then
                                truthContact.mobilePhone = cm.Number
                                mPhone = True
                            End If

                        Case GALTEVIO.Framework.Sync.vCard.PhoneTypes.PAGER
                            If Not pager Then
                                truthContact.pager = cm.Number
                                pager = True
                            End If

                        Case Else
                            'VOICE, FAX, VCARD.
                    End Select
                Case Else

            End Select
        Next

        For Each cm As vCard.EmailAddress In deviceID.Emails
            If Not cm.Address = "" Then
                truthContact.email = cm.Address
            End If
        Next

        For Each cm As vCard.Address In deviceID.Addresses
            Select Case cm.HomeWorkType
                Case GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.HOME
                    truthContact.homeAddressCity = cm.Locality
                    truthContact.homeAddressStreet = cm.Street
                    truthContact.homeAddressStreet2 = cm.POBox
                    truthContact.homeAddressPostalCode = cm.Postcode
                    truthContact.homeAddressState = cm.Region
                    truthContact.homeAddressCountry = cm.Country
                Case GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.WORK
                    truthContact.businessAddressCity = cm.Locality
                    truthContact.businessAddressStreet = cm.Street
                    truthContact.businessAddressStreet2 = cm.POBox
                    truthContact.businessAddressPostalCode = cm.Postcode
                    truthContact.businessAddressState = cm.Region
                    truthContact.businessAddressCountry = cm.Country
            End Select

        Next
        Return truthContact
    End Function
#End Region

#Region "Calendar Functions"
    Private Function nsPrefix(ByVal node As Xml.XmlNode) As String
        If node.NamespaceURI = "" Then Return ""
        Return nsMgr.LookupPrefix(node.NamespaceURI) & ":"
    End Function

    Private Function isValidDay(ByVal day As String) As Boolean
        Select Case day
            Case "SU"
            Case "MO"
            Case "TU"
            Case "WE"
            Case "TH"
            Case "FR"
            Case "SA"
            Case Else
                Return False
        End Select

        Return True
    End Function

    Private Function buildRecurring(ByVal rrule As String) As String

        'iPhone Values i.e. DNNNNNNN [T] SU MO TU WE TH FR SA [#NNNNNNNN]
        '1. D - the Meta Data Frequency Indicator (Values Daily, Weekly, MonthlyByWeek, MonthlyByDate, YearlyByDate, YearlyByWeek)
        '2. NNNNNNNN - 8 numeric values, one for each week of the year, 1 indicates the event occurs during that week, i.e. the value od the first position is the first week of the year.
        '3. 8 characters representing the days of the week.  And a T indicates the end of the day of week collection.
        '4. # begin of event occurrence, N is the occurrance count value, event will occur during the posted date range.

        'Then you can take the D and the quantity of occurrences from four and assume that they indicate the UNTIL value of the RRULE, then you take the 8 day fields from two and parse to the set of BYDAY values, then the 8 WN values (if there are any) are added as the BYMONTH values, and the "#" value for occurrences is the UNTIL value.

        'Meta Data Frequency
        '1-Daily
        '2-Weekly
        'MonthlyByWeek assumes we will aleady know the day of month offset for the monhth:  i.e. third tuesday of the month
        'MonthlyByDate data is intended to work on the same day value of every month, i.e. every 15th of the month.
        'YearlyByDate data is intended to work on the same month value every year, i.e. every april 15th.
        'YearlyByWeek data is intended to work on the the same day and week of year every yar, i.e. yearly snapshot on the 11th thursday of the year.

        'iPhone Freq to RRule
        'D --> DAILY
        'W --> WEEKLY
        'MP --> MONTHLY BY WEEK
        'MD --> MONTHLY BY DATE
        'YM --> YEARLY BY MONTH AND DAY  ex. YEARLY APRIL 15
        'YD --> YEARLY BY DAY OF WEEK  ex. YEARLY SECOND SUNDAY IN APRIL

        'Handle Daily Recurrence Pattern(DAILY, NO EXCEPTIONS)
        'RRULE:FREQ=DAILY;INTERVAL=3;STARTDATE=20120103;STARTTIME=123000;DURATION=PT1H0M00S

        'handle weekly recurrence pattern (the byday is used to create the repeat days for a week for non single day events)
        ' rule:FREQ=WEEKLY;BYDAY=MO,TU,WE,TH,FR;STARTDATE=20120105;STARTTIME=083000;DURATION=PT30M00S

        'Separate iPhone Event to determine rRule components
        Dim parts As Array = Split(rrule, " ")
        Dim sFreq As String = ""
        Dim Count As String = ""
        Dim cnt As String = ""
        Dim bday As String = ""
        Dim until As String = ""
        Dim bsetpos As String = ""
        Dim bmonth As String = ""
        Dim tempMonth As Boolean = False

        Try
            If rrule = "" Then
                Return ""
            End If

            For i = 0 To parts.Length - 1
                If i = 0 Then
                    'Find the alpha value for the recurrence pattern of the event
                    For j = 0 To parts(i).ToString.Length - 1
                        If IsNumeric(parts(i).ToString.Substring(j, 1)) Then
                            cnt = cnt & parts(i).ToString.Substring(j, 1)
                        Else
                            sFreq = sFreq & parts(i).ToString.Substring(j, 1)
                        End If
                    Next

                    If cnt.Length > 0 Then
                        cnt = "INTERVAL=" & cnt & ";"
                    End If
                    Select Case sFreq
                        Case "D"
                            sFreq = "FREQ=DAILY;"

                        Case "W"
                            sFreq = "FREQ=WEEKLY;"

                        Case "MP"
                            sFreq = "FREQ=MONTHLY;"

                        Case "MD"
                            sFreq = "FREQ=MONTHLY;"

                        Case "YM"
                            sFreq = "FREQ=YEARLY;"
                            tempMonth = True

                        Case "YD"
                            sFreq = "FREQ=YEARLY;"

                        Case Else

                    End Select
                End If

                If isValidDay(parts(i)) Then
                    If bday.Length > 1 Then
                        bday = "BYDAY:" + parts(i) + ";"
                    Else
                        bday.Replace(";", ",")
                        bday = bday + parts(i) + ";"
                    End If
                End If

                If (parts(i).ToString.Substring(0, 1) = "#") Then
                    If (CInt(parts(i).ToString.Substring(1)) > 0) Then
                        Count = "COUNT=" + parts(i).ToString.Substring(1) + ";"
                    Else
                        Count = ""
                    End If
                ElseIf (parts(i).ToString.Length > 8) Then
                    'iOS specific reference
                    If parts(i).ToString.Substring(8, 1) = "T" Then
                        until = "UNTIL=" + parts(i) + ";"
                    End If
                    'Pseudo Rule for MONTHLY, Week Of Month FREQ=MONTHLY;BYDAY=SU;BYSETPOS=1 --> this returns the 1st sunday of the month. or the first SU found in the interval.

                End If
                'BYMONTH=; not in the time frame
                If tempMonth And i < parts(i).ToString.Length And i > 0 And IsNumeric(parts(i)) Then
                    'For Year by Day of Week BYMONTH is the month of the year day to begin with, i.e. 15 of 1=January, 2=February which can be used to ensure the UNTIL date is accurate.
                    'BYMONTH=x : not needed for our system of break out events as the calculation would force day of week into a new column.  if we allow for recurring yearly to return patterns like FREQ=YEARLY;BYMONTH=6,7;BYDAY=TH --> 2nd and 4threa Thursday in June or July. Instead lets just leave the incrementing by minimum to the UNTIL value and BYDAY being valid against the minimum and not ny theand value of interval.

                    bmonth.Replace(";", ",")
                    bmonth = "BYMONTH=" + parts(i) + ";"
                End If
                If parts(i).ToString.EndsWith("+") Or parts(i).ToString.EndsWith("-") Then
                    'day of week - ; at the end, (+,-) prefix
                    bsetpos = "BYSETPOS=" & parts(i).ToString.Substring(parts(i).ToString.Length - 1, 1) & parts(i).ToString.Substring(0, parts(i).ToString.Length - 1) & ";"
                End If
            Next

            Dim sRule As String = "RRULE:" & sFreq & Count & bmonth & cnt & bday & until & bsetpos

            ' trim any remaining semicolons if the last item in the field  'iPhone chops off any subsequent interval values too.
            Dim index As Integer = sRule.LastIndexOf(";")
            sRule = sRule.Substring(0, index)

            Return sRule & vbCrLf

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        'iPhone Recurrence Pattern Stuff... nightmares...
        'D1001000000 T MO TU WE TH #00000005    DAILY, Event Occurs Monday - Friday 5 times in the weeks of W1, W4, and W5 of January and February.
        'W1111110 T SU MO TU WE TH FR SA  #00000005    WEEKLY, Event occurs every day for 5 days, Event Occurs all days of the week 5 times in the weeks of W1, W4, and W5 of January and February.  Event will occur every day of the week for the first 5 consecutive weeks starting during the February 2 week of the year.  i.e. the last week of january could have an event during the last part of the week meaning there is one day of the week and 5 total days of the week for that day type set. The first set of this recurrence pattern will occur the following monday, tuesday, wednesday, and thursday for the first week, all 7 days for the second week, and Monday - Wednesday for the last week of the 5 weeks that is occurring set.  even though it is on DAILY for 5 events, the weeks referenced or the 5 event occurrences which are 5 sets or weeks collections of days with events. EX. a bit more freq challenged than the first.
        'M1000000 T SU MO TU WE TH FR SA  #00000001 -  MONTHLYBYDATE on the first day of the month. IPhone wants the day of the month and has a byDate value indicator "W". it allways denotes a byDate Indicator if the wN values are populated. FREQ=MONTHLY;BYMONTHDAY=2 --> Occurs Monday 2 of the month with an optional count or interval value. and until value.
        'M#1000000 T SU MO TU WE TH FR SA  #00000001 - MONTHLYBYWEEKDAY.  The  nth or 1st represent the first occurence of that day of the month.  Subsequent event day sets will typically show the day of every week
        'Occurs third Wed of every month
        'YMXXXXXXXX
        '#Y# fre Mo
        'YDNNNNNNNN
        '#Y#
        '01-365 represents the day of the year considering all days a day through 365 despite of the year (353 if leap year, (FREQ=YEARLY;BYYEARDAY=118 --> could set frequency an interval and a count or until date/time.
        'EXDATE;TZID=America/New_York:20120109T133000

    End Function

    Private Function addTruthEvent(ByVal data As Xml.XmlElement, ByVal action As Integer) As icsParserEventProperties
        Dim ics As New icsParser(icsParser.PARSER_COMPONENT.EW)
        Dim cData As String
        Dim ns As String = nsPrefix(data)

        If action = 5 Then

            Dim evt As New icsParserEventProperties

            evt.dataStoreItemID = data.SelectSingleNode(ns & "Source/" & ns & "LocURI", nsMgr).InnerText
            evt.itemAction = action

            Return evt

        Else

            'it is probess to check the meta data type for utf-8 than char text or UTF-16, this is windows UTF-8.  encoding type will need to be addressed when upgrading systems to anything other than XP  using its language files.  all UI controls should be showing utf-8 or higher entity reference and can be translated into almost any language as the entity references are actually based on their method, for instance &copy; is denoted as 02a9 so for versions of Windows that support more of UTF16 for Chinese and other lanuguge system pulic features, windwos is only using UTF-8 for its default encodning.

            If Not data.SelectSingleNode(ns & "Meta/s:Format", nsMgr) Is Nothing Then
                If data.SelectSingleNode(ns & "Meta/s:Format", nsMgr).InnerText = "b64" Then
                    Dim enc As New System.Text.UTF8Encoding
                    cData = enc.GetString(Convert.FromBase64String(data.SelectSingleNode(ns & "Data", nsMgr).InnerText))
                ElseIf data.SelectSingleNode(ns & "Meta/s:Format", nsMgr).InnerText = "bin" Then
                    cData = data.SelectSingleNode(ns & "Data", nsMgr).InnerText

                ElseIf data.SelectSingleNode(ns & "Meta/s:Format", nsMgr).InnerText = "des;b64" Then

                End If
            Else
                cData = data.SelectSingleNode(ns & "Data", nsMgr).InnerText

            End If

            If ics.load(cData) Then
                If ics.events.Length > 0 Then

                    Dim rtn As icsParserEventProperties = New icsParserEventProperties(ics.events(0), icsParser.PARSER_COMPONENT.EW, 35)

                    With rtn
                        .dataStoreItemID = data.SelectSingleNode(ns & "Source/" & ns & "LocURI", nsMgr).InnerText
                        .itemAction = action

                        Return rtn
                    End With

                Else
                    Throw New Exception("ics.events.length is 0")
                End If
            Else
                Return Nothing
            End If
        End If

    End Function

    Private Sub calendarHandler(ByVal data As Xml.XmlElement)
        Dim ns As String = nsPrefix(data)
        Dim f As New Folder
        Dim sendItems As New ArrayList
        Dim itemList As Hashtable
        Dim xmlStr As String = ""

        'Handle DTSTAMP  instead of lastSync for iphones but need to reutilize at other times this method should be modular in functinoality so it may simply be inherited by other devices.
        If lastSync = DEFAULT_LASTSYNCDATE Then
            lastSync = DateAdd(DateInterval.Month, -3, Now)
        End If

        f.applicationCMFolderKey = defaultCalendarCMFolderKey
        f.dataStoreFolderID = folderID
        f.folderName = folderID
        f.folderType = 2
        f.lastSync = lastSync
        f.syncDirection = syncDirection

        syncCore.init(userKey, companyKey, timeZoneIndex, "SyncML", Nothing, Nothing, 0)

        syncCore.startSync()

        For Each i In data.ChildNodes
            Select Case i.Name.ToString.ToLower
                Case "replace"
                    If i.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                        Select Case i.SelectSingleNode(ns & "Item/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 2))
                                Next
                        End Select
                    Else
                        'NEWTON URL: SEND Replace Command WITHOUT ITEM NODE IF NEWTON ONLY HAS ONE TYPE OF ITEM IN A DATAFOLDER (I.E. CONTACT OR APPOINTMENT).
                        Select Case i.SelectSingleNode(ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 2))
                                Next
                        End Select
                    End If

                Case "add"
                    If i.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                        Select Case i.SelectSingleNode(ns & "Item/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 3))
                                Next
                        End Select
                    Else
                        'NEWTON URL: SEND Add Command WITHOUT ITEM NODE IF NEWTON ONLY HAS ONE TYPE OF ITEM IN A DATAFOLDER (I.E. CONTACT OR APPOINTMENT).
                        Select Case i.SelectSingleNode(ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 3))
                                Next
                        End Select

                    End If

                Case "put"
                    If i.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                        Select Case i.SelectSingleNode(ns & "Item/" & ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 3))
                                Next
                        End Select
                    Else
                        'NEWTON URL: SEND Put Command WITHOUT ITEM NODE IF NEWTON ONLY HAS ONE TYPE OF ITEM IN A DATAFOLDER (I.E. CONTACT OR APPOINTMENT).
                        Select Case i.SelectSingleNode(ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 3))
                                Next
                        End Select
                    End If

                Case "delete"
                    If i.SelectSingleNode(ns & "Meta/s:Type", nsMgr) Is Nothing Then
                        For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                            sendItems.Add(addTruthEvent(j, 5))
                        Next
                        'NEWTON URL: SEND Replace Command WITHOUT ITEM NODE IF NEWTON ONLY HAS ONE TYPE OF ITEM IN A DATAFOLDER (I.E. CONTACT OR APPOINTMENT). 
                    Else
                        Select Case i.SelectSingleNode(ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case META_CALENDAR
                                For Each j As Xml.XmlElement In i.SelectNodes(ns & "Item", nsMgr)
                                    sendItems.Add(addTruthEvent(j, 5))
                                Next
                        End Select
                    End If


                Case Else
            End Select
        Next

        'Show the add and update function to deviceIDs mapping list
        itemList = syncCore.syncFolderBegin(f, False, sendItems, "SyncML", Nothing)

        If itemList.ContainsKey("error") Then
            'This should never happen
            generateErrorResponse(ns)
        Else
            'Generate the XML Nodes to the response object.
            generateItemXML(itemList("add"), "Add")
            generateItemXML(itemList("update"), "Replace")


            'CHECK EXCEPTIONS HERE FOR NEW PARENT THAT WAS ADDED
            'MAP CHILD EVENTS PROPPERLY and ONCE ADD OR UPDATE OF CHILD IS PERFORMED WE WEILL NEED TO ADDS AN UPDATE OF THE CHILD (GENERATE NEW ITEMXML)
            If exceptionKeys.Count > 0 Then
                Dim itemCol As New ArrayList

                Dim enumerator As IDictionaryEnumerator
                enumerator = exceptionKeys.GetEnumerator()

                While enumerator.MoveNext
                    If Not itemListContains(itemList("add"), enumerator.Current.value) Then
                        If Not itemListContains(itemList("update"), enumerator.Current.value) Then
                            Dim evt As New icsParserEventProperties
                            Dim se As New CalendarSync(userKey, companyKey, "SyncML", 35)
                            Dim child As CalendarSyncEvent = se.getEvent(enumerator.Current.value)


                            evt.applicationItemKey = child.calendarKey

                            evt.eventStart = child.getEventData("EventStart", "")
                            evt.eventEnd = child.getEventData("EventEnd", "")
                            evt.location = child.getEventData("Location", "")
                            evt.subject = child.getEventData("Subject", "")
                            evt.UID = child.getEventData("UID", "")
                            evt.parentApplicationItemKey = child.getEventData("ParentKey", "")
                            evt.originalStart = child.getEventData("OriginalStart", "")
                            evt.allDay = child.getEventData("AllDayEvent", "")
                            evt.showTimeAs = child.getEventData("ShowTimeAs", "")
                            evt.lastModified = child.getEventData("LastModified", "")
                            evt.recurring = child.getEventData("Recurring", "")
                            evt.recurringEndType = child.getEventData("RecurringEndType", "")
                            evt.recurringCount = _utils.OverrideNull(child.getEventData("RecurringCount", ""), 0)
                            evt.recurringEndDate = child.getEventData("RecurringEndDate", "")

                            evt.freq = child.getEventData("Freq", "")
                            evt.interval = _utils.OverrideNull(child.getEventData("Interval", ""), 0)
                            evt.su = _utils.OverrideNull(child.getEventData("Su", ""), 0)
                            evt.mo = _utils.OverrideNull(child.getEventData("Mo", ""), 0)
                            evt.tu = _utils.OverrideNull(child.getEventData("Tu", ""), 0)
                            evt.we = _utils.OverrideNull(child.getEventData("We", ""), 0)
                            evt.th = _utils.OverrideNull(child.getEventData("Th", ""), 0)
                            evt.fr = _utils.OverrideNull(child.getEventData("Fr", ""), 0)
                            evt.sa = _utils.OverrideNull(child.getEventData("Sa", ""), 0)
                            evt.byMonthDay = _utils.OverrideNull(child.getEventData("ByMonthDay", ""), 0)
                            evt.bySetPos = _utils.OverrideNull(child.getEventData("BySetPos", ""), 0)
                            evt.byMonth = _utils.OverrideNull(child.getEventData("ByMonth", ""), 0)

                            evt.deleted = _utils.OverrideNull(child.getEventData("Deleted", ""), 0)
                            evt.reminderTime = _utils.OverrideNull(child.getEventData("ReminderTime", ""), 0)
                            evt.isPrivate = _utils.OverrideNull(child.getEventData("Private", ""), 0)

                            _dataAccess.RemoveParameters(False)
                            Dim dr As DataRow = _dataAccess.ExecuteDataRow(CommandType.Text, "SELECT * FROM tSyncItem (NOLOCK) WHERE CompanyKey = " & companyKey.ToString & " AND ApplicationItemKey = " & enumerator.Current.value.ToString)

                            If _dataAccess.Populated Then
                                evt.dataStoreItemID = dr("DataStoreItemID")
                                itemCol.Insert(itemCol.Count, evt)
                            End If
                        End If
                    End If
                End While

                'send the updated child items back to the device
                generateItemXML(itemCol, "Replace")
            End If

            generateItemXML(itemList("delete"), "Delete")

            If Not xmlHash Is Nothing Then
                Dim count As Integer = xmlHash.Count
                For i As Integer = 1 To count
                    xmlStr += xmlHash(i)
                Next
            End If


            _dataAccess.RemoveParameters(False)
            _dataAccess.AddParameter("@userKey", userKey, 0, 0)
            _dataAccess.AddParameter("@companyKey", companyKey, 0, 0)
            _dataAccess.AddParameter("@sessionID", sessionID, 0, 0)
            _dataAccess.AddParameter("@sourceURI", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText, 0, 0)
            _dataAccess.AddParameter("@folderKey", defaultCalendarCMFolderKey, 0, 0)
            _dataAccess.AddParameter("@data", xmlStr, 0, 0)
            _dataAccess.ExecNonQuery("sptSyncActivityUpdate")
        End If

        If ns = "" Then
            generateResponse()
        Else
            generateResponseWithNS(ns)
        End If

    End Sub


#End Region

#Region "Generate Response"
    Private Sub generateTwoWayResponse(Optional ByVal ns As String = "", Optional ByVal alertCmd As String = "")
        'iPhone Specific Response
        Dim statusCode As Integer

        Dim rs As DataRow
        Dim attChild As Xml.XmlAttribute

        Dim mCount As Integer = 0
        Dim msgID As Integer = 1
        Dim cmdCnt As Integer = 0

        Dim targetRef As Xml.XmlNodeList = xmlRequest.SelectNodes(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Item/" & ns & "Target/" & ns & "LocURI", nsMgr)
        Dim sourceRef As Xml.XmlNodeList = xmlRequest.SelectNodes(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Item/" & ns & "Source/" & ns & "LocURI", nsMgr)

        'Create XML Header
        initXML()
        createHeader(ns)

        'Create SyncBody Element
        xmlResponse.AppendChild(generateChildNode("SyncBody"))

        mCount += 1
        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(authStatus, mCount, msgID, 0, "SyncHdr", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Target/" & ns & "LocURI", nsMgr).InnerText, xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText))

        Dim iPhoneAlerts As Xml.XmlNodeList

        For Each i In xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody", nsMgr).ChildNodes
            Select Case i.Name.ToString.ToLower
                Case "alert"


                    If Not xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='Alert']") Is Nothing Then
                        cmdCnt += 1
                    End If

                    mCount += 1

                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, msgID, 1, "Alert", targetRef(cmdCnt).SelectSingleNode(".").InnerText, sourceRef(cmdCnt).SelectSingleNode(".").InnerText))
                    xmlResponse.SelectSingleNode("SyncBody/Status[TargetRef='" & targetRef(cmdCnt).SelectSingleNode(".").InnerText & "' and Data='200']").AppendChild(generateChildNode("Item"))
                    xmlResponse.SelectSingleNode("SyncBody/Status[TargetRef='" & targetRef(cmdCnt).SelectSingleNode(".").InnerText & "']/Item").AppendChild(generateChildNode("Data"))
                    xmlResponse.SelectSingleNode("SyncBody/Status[TargetRef='" & targetRef(cmdCnt).SelectSingleNode(".").InnerText & "']/Item/Data").AppendChild(generateChildNode("Anchor"))

                    attChild = xmlRoot.CreateAttribute("xmlns")
                    attChild.Value = XMLNS_NAMESPACE_URI

                    xmlResponse.SelectSingleNode("SyncBody/Status[TargetRef='" & targetRef(cmdCnt).SelectSingleNode(".").InnerText & "']/Item/Data/Anchor").Attributes.Prepend(attChild)
                    xmlResponse.SelectSingleNode("SyncBody/Status[TargetRef='" & targetRef(cmdCnt).SelectSingleNode(".").InnerText & "']/Item/Data/Anchor").AppendChild(generateChildNode("Next", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Item[" & ns & "Target/" & ns & "LocURI='" & targetRef(cmdCnt).SelectSingleNode(".").InnerText & "']/" & ns & "Meta/s:Anchor/s:Next", nsMgr).InnerText))

                    'If enumerating on server items is more prominent then a match on the alert datasource and the addition/update/delete source on a datastore item type is in order.  While this should be done, its the article reference point that must match the root id of the nodechild only.  the target reference is how we find the datafolder to get this information.  In theory we could have a syncbody with a folder item type like calendar space then a content type of contact.  That makes three matches for any full enumeration. 1 matches the datastore, that datastore either has the itemtype or it does not.  the intemtype must exist to be mapped, 2nd match is to see if the contenttype is mapped to that itemtype. now we message matching for each content commmand for again the syncbody cmd is based on acontenttype



                Case "put"
                    mCount += 1

                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, msgID, i.SelectSingleNode(ns & "CmdID", nsMgr).InnerText, i.Name, "", i.SelectSingleNode(ns & "Item/" & ns & "Source/" & ns & "LocURI", nsMgr).InnerText))

                Case "get"
                    mCount += 1
                    If authStatus = 407 Then
                        statusCode = authStatus

                        Select Case i.SelectSingleNode(ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case "application/vnd.syncml-devinf+xml"
                                'Send Server an Unauthenticated Response Status which will cause the device to request credentials in plain text
                                'ASSUME WE ARE NOT GETTING MORE THAN JUST GET/DEVINF
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']").AppendChild(generateChildNode("Chal"))
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']/Chal").AppendChild(generateChildNode("Meta"))
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']/Chal/Meta").AppendChild(generateChildNode("Format", "b64", XMLNS_NAMESPACE_URI))
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']/Chal/Meta").AppendChild(generateChildNode("Type", "syncml:auth-basic", XMLNS_NAMESPACE_URI))

                        End Select

                    Else
                        statusCode = 200
                    End If

                    'Append Status for Get Command...
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(statusCode, mCount, msgID, i.SelectSingleNode(ns & "CmdID", nsMgr).InnerText, i.Name, i.SelectSingleNode(ns & "Item/" & ns & "Target/" & ns & "LocURI", nsMgr).InnerText, ""))

                Case Else

            End Select
        Next

        cmdCnt = 0

        For Each i In xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody", nsMgr).ChildNodes
            Select Case i.Name.ToString.ToLower
                Case "alert"
                    mCount += 1

                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Alert"))
                    iPhoneAlerts = xmlResponse.SelectNodes("SyncBody/Alert")
                    iPhoneAlerts(iPhoneAlerts.Count - 1).AppendChild(generateChildNode("CmdID"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).AppendChild(generateChildNode("Data"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).AppendChild(generateChildNode("Item"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item").AppendChild(generateChildNode("Target"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item").AppendChild(generateChildNode("Source"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item").AppendChild(generateChildNode("Meta"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item/Target").AppendChild(generateChildNode("LocURI"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item/Source").AppendChild(generateChildNode("LocURI"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item/Meta").AppendChild(generateChildNode("Anchor", , XMLNS_NAMESPACE_URI))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item/Meta/Anchor").AppendChild(generateChildNode("Last", "1242409700156"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item/Meta/Anchor").AppendChild(generateChildNode("Next", "1242841238208"))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("Item/Meta").AppendChild(generateChildNode("MaxObjSize", "262144", XMLNS_NAMESPACE_URI))
                    iPhoneAlerts(iPhoneAlerts.Count - 1).SelectSingleNode("CmdID").InnerText = mCount

                Case "get"
                    mCount += 1
                    If statusCode = 200 Then
                        Select Case i.SelectSingleNode(ns & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case "application/vnd.syncml-devinf+xml"
                                appendServerInfo(ns, mCount)
                        End Select
                    End If

                Case Else
            End Select

        Next

        'Loop through Alert Nodes and Generate Status Code to Return the availability of syncing... New Anchor Value for Timestamp Maybe if sync files fail... need some logic here.
        'Remember we have a fall back value of a new full enumerated server sync if errors occur and another full enumerated device sync will occur with these items being deleted reques if the same file does not return from the server.
        '200 to tell newton to do the full sync starting by letting us know what the device ID information is and timezone offset.
        '201 is if we do not need to perform a full enumerated sync and the device can send its slow sync now folder update information to us as an Add command.

        iPhoneAlerts = xmlResponse.SelectNodes("SyncBody/Alert")

        For j = 0 To iPhoneAlerts.Count - 1
            If alertCmd = "" Then
                _dataAccess.RemoveParameters(False)
                _dataAccess.AddParameter("@folderID", folderID, 0, 0)
                _dataAccess.AddParameter("@lastSessionID", lastSessionID, 0, 0)
                rs = _dataAccess.ExecuteDataRow(CommandType.Text, "SELECT * FROM tSyncActivity (NOLOCK) WHERE UserKey = " & userKey & " AND SourceURI = @folderID AND SessionID = @lastSessionID ORDER BY LastSync DESC")

                If _dataAccess.ErrorCount = 0 Then
                    'No Device Information Exists, OR Two Way Sync
                    iPhoneAlerts(j).SelectSingleNode("Data").InnerText = 200

                Else
                    If _dataAccess.Errors(0) = "The requested information was not found" Then
                        'Device is Starting Sync, Device Information May or May Not Exists...
                        iPhoneAlerts(j).SelectSingleNode("Data").InnerText = 201

                    Else
                        iPhoneAlerts(j).SelectSingleNode("Data").InnerText = 500

                    End If
                End If
            Else
                iPhoneAlerts(j).SelectSingleNode("Data").InnerText = alertCmd
            End If

            iPhoneAlerts(j).SelectSingleNode("Item/Target/LocURI").InnerText = sourceRef(j).SelectSingleNode(".").InnerText
            iPhoneAlerts(j).SelectSingleNode("Item/Source/LocURI").InnerText = targetRef(j).SelectSingleNode(".").InnerText
        Next

    End Sub

    Private Sub generateNotSupportedResponse()
        Dim hdnNode As Xml.XmlElement
        Dim attChild As Xml.XmlAttribute
        Dim xmlNsURI As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(xmlRequest.NameTable)
        Dim deviceID As String = xmlRequest.SelectSingleNode("SyncML/SyncBody/Alert/Item/Target/LocURI").InnerText
        Dim truthDBID As String = xmlRequest.SelectSingleNode("SyncML/SyncBody/Alert/Item/Source/LocURI").InnerText

        initXML()
        xmlNsURI.AddNamespace("meta", XMLNS_NAMESPACE_URI)

        'Create XML Header
        createHeader()

        'Create SyncBody Element
        xmlResponse.AppendChild(generateChildNode("SyncBody"))


        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(authStatus, 1, 1, 0, "SyncHdr", xmlRequest.SelectSingleNode("SyncML/SyncHdr/Target/LocURI").InnerText, xmlRequest.SelectSingleNode("SyncML/SyncHdr/Source/LocURI").InnerText))
        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(508, 2, 1, 1, "Alert", deviceID, truthDBID))

        xmlResponse.SelectSingleNode("SyncBody/Status[Data='508']").AppendChild(generateChildNode("Item"))
        xmlResponse.SelectSingleNode("SyncBody/Status/Item").AppendChild(generateChildNode("Data"))
        xmlResponse.SelectSingleNode("SyncBody/Status/Item/Data").AppendChild(generateChildNode("Anchor"))

        'Quick fix until we make funoption for the newton
        attChild = xmlRoot.CreateAttribute("xmlns")
        attChild.Value = XMLNS_NAMESPACE_URI

        xmlResponse.SelectSingleNode("SyncBody/Status/Item/Data/Anchor").Attributes.Prepend(attChild)
        xmlResponse.SelectSingleNode("SyncBody/Status/Item/Data/Anchor").AppendChild(generateChildNode("Next", xmlRequest.SelectSingleNode("SyncML/SyncBody/Alert/Item/Meta/meta:Anchor/meta:Next", xmlNsURI).InnerText))

        hdnNode = xmlResponse.SelectSingleNode("SyncBody")

        For Each i In xmlRequest.SelectSingleNode("SyncML/SyncBody").ChildNodes
            hdnNode.AppendChild(xmlRoot.ImportNode(i, True))
        Next

        xmlResponse.SelectSingleNode("SyncBody/Alert/CmdID").InnerText = 3
        xmlResponse.SelectSingleNode("SyncBody/Alert/Data").InnerText = 500

        xmlResponse.SelectSingleNode("SyncBody/Alert/Item/Target/LocURI").InnerText = truthDBID
        xmlResponse.SelectSingleNode("SyncBody/Alert/Item/Source/LocURI").InnerText = deviceID


    End Sub

    Private Sub generateErrorResponse(Optional ByVal nspace As String = "", Optional ByVal errorCode As Integer = 0)

        Dim txtMsgID As Integer = xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "MsgID", nsMgr).InnerText
        Dim mCount As Integer = 0

        initXML()
        createHeader(nspace)

        'Create SyncBody Element
        xmlResponse.AppendChild(generateChildNode("SyncBody"))

        If authStatus = 212 And txtMsgID > 1 Then
            authStatus = 200
        End If

        mCount = mCount + 1
        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(authStatus, mCount, txtMsgID, 0, "SyncHdr", xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

        For Each j As Xml.XmlElement In xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody", nsMgr).ChildNodes
            Select Case j.Name.ToString.ToLower
                Case "sync", "map"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(errorCode, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, j.SelectSingleNode(nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, j.SelectSingleNode(nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                Case "alert"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(errorCode, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, j.SelectSingleNode(nspace & "Item/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, j.SelectSingleNode(nspace & "Item/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                    xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]").AppendChild(generateChildNode("Item"))
                    xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]/Item").AppendChild(generateChildNode("Data"))

                    If j.SelectSingleNode(nspace & "Item/" & nspace & "Meta", nsMgr) Is Nothing Then
                        'Down the road to update other information types we can add more comparisons...
                    Else
                        xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]/Item/Data").AppendChild(generateChildNode("Anchor", , XMLNS_NAMESPACE_URI))
                        xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]/Item/Data/Anchor", nsMgr).AppendChild(generateChildNode("Next", j.SelectSingleNode(nspace & "Item/" & nspace & "Meta/s:Anchor/s:Next", nsMgr).InnerText))
                    End If

                Case "put"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(errorCode, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, "", xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                Case "get"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(errorCode, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, j.SelectSingleNode(nspace & "Item/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, ""))

                Case Else
            End Select
        Next

        If Not xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody/" & nspace & "Sync", nsMgr) Is Nothing Then
            For Each j As Xml.XmlElement In xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody/" & nspace & "Sync", nsMgr).ChildNodes
                Select Case j.Name.ToString.ToLower
                    Case "add", "replace"
                        mCount = mCount + 1

                        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(errorCode, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, , j.SelectSingleNode(nspace & "Item/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                    Case Else

                End Select
            Next
        End If

        'Finalnode
        xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Final"))

    End Sub

    Private Function generateResponseWithNS(ByVal nspace As String, Optional ByVal data As String = "") As Integer

        Dim txtMsgID As Integer = xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "MsgID", nsMgr).InnerText
        Dim mCount As Integer = 0

        initXML()
        createHeader(nspace)

        'Create SyncBody Element
        xmlResponse.AppendChild(generateChildNode("SyncBody"))

        If authStatus = 212 And txtMsgID > 1 Then
            authStatus = 200
        End If

        mCount = mCount + 1
        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(authStatus, mCount, txtMsgID, 0, "SyncHdr", xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

        For Each j As Xml.XmlElement In xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody", nsMgr).ChildNodes
            Dim statusCode As Integer
            Select Case j.Name.ToString.ToLower
                Case "sync", "map"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, j.SelectSingleNode(nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, j.SelectSingleNode(nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                Case "alert"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, j.SelectSingleNode(nspace & "Item/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, j.SelectSingleNode(nspace & "Item/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                    xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]").AppendChild(generateChildNode("Item"))
                    xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]/Item").AppendChild(generateChildNode("Data"))

                    If j.SelectSingleNode(nspace & "Item/" & nspace & "Meta", nsMgr) Is Nothing Then
                        'Down the road to update other information types we can add more comparisons...
                    Else
                        xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]/Item/Data").AppendChild(generateChildNode("Anchor", , XMLNS_NAMESPACE_URI))
                        xmlResponse.SelectSingleNode("SyncBody/Status[CmdID=" & mCount & "]/Item/Data/Anchor", nsMgr).AppendChild(generateChildNode("Next", j.SelectSingleNode(nspace & "Item/" & nspace & "Meta/s:Anchor/s:Next", nsMgr).InnerText))
                    End If

                Case "put"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, "", xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                Case "get"
                    mCount = mCount + 1
                    If authStatus = 407 Then
                        statusCode = authStatus

                        Select Case j.SelectSingleNode(nspace & "Meta/s:Type", nsMgr).InnerText.ToString.ToLower
                            Case "application/vnd.syncml-devinf+xml"
                                'Send Server an Unauthenticated Response Status which will cause the device to request credentials in plain text
                                'ASSUME WE ARE NOT GETTING MORE THAN JUST GET/DEVINF
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']").AppendChild(generateChildNode("Chal"))
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']/Chal").AppendChild(generateChildNode("Meta"))
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']/Chal/Meta").AppendChild(generateChildNode("Format", "b64", XMLNS_NAMESPACE_URI))
                                xmlResponse.SelectSingleNode("SyncBody/Status[Cmd='SyncHdr']/Chal/Meta").AppendChild(generateChildNode("Type", "syncml:auth-basic", XMLNS_NAMESPACE_URI))

                        End Select

                    Else
                        statusCode = 200
                    End If

                    'Append Status for Get Command...
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(statusCode, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, j.SelectSingleNode(nspace & "Item/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText, ""))

                Case Else
            End Select
        Next

        If Not xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody/" & nspace & "Sync", nsMgr) Is Nothing Then
            For Each j As Xml.XmlElement In xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody/" & nspace & "Sync", nsMgr).ChildNodes
                Select Case j.Name.ToString.ToLower
                    Case "add", "replace"
                        mCount = mCount + 1

                        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, txtMsgID, j.SelectSingleNode(nspace & "CmdID", nsMgr).InnerText, j.Name, , j.SelectSingleNode(nspace & "Item/" & nspace & "Source/" & nspace & "LocURI", nsMgr).InnerText))

                    Case Else

                End Select
            Next

        End If

        'Continue Process to generate XML if DATA Parameter is populated
        If Len(data) > 0 Then
            xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Sync"))
            xmlResponse.SelectSingleNode("SyncBody/Sync").AppendChild(generateChildNode("CmdID"))
            xmlResponse.SelectSingleNode("SyncBody/Sync").AppendChild(generateChildNode("Target"))
            xmlResponse.SelectSingleNode("SyncBody/Sync/Target").AppendChild(generateChildNode("LocURI"))
            xmlResponse.SelectSingleNode("SyncBody/Sync").AppendChild(generateChildNode("Source"))
            xmlResponse.SelectSingleNode("SyncBody/Sync/Source").AppendChild(generateChildNode("LocURI"))
            xmlResponse.SelectSingleNode("SyncBody/Sync").AppendChild(generateChildNode("NumberOfChanges"))


            xmlResponse.SelectSingleNode("SyncBody/Sync/Target/LocURI").InnerText = "./MacContacts"
            xmlResponse.SelectSingleNode("SyncBody/Sync/Source/LocURI").InnerText = "Contacts"

            xmlResponse.SelectSingleNode("SyncBody/Sync").InnerXml = xmlResponse.SelectSingleNode("SyncBody/Sync").InnerXml & data


            For Each i As Xml.XmlElement In xmlResponse.SelectNodes(".//CmdID")
                If i.InnerText = "" Then
                    mCount = mCount + 1
                    i.InnerText = mCount
                End If

            Next

            xmlResponse.SelectSingleNode("SyncBody/Sync/NumberOfChanges").InnerText = xmlResponse.SelectNodes("SyncBody/Sync/*/Item").Count

        End If

        Return mCount

    End Function

    Private Sub appendServerInfo(ByVal nspace As String, Optional ByVal id As Integer = 0)
        Dim txtMsgID As Integer = xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncHdr/" & nspace & "MsgID", nsMgr).InnerText
        Dim mCount As Integer = id

        mCount += 1

        xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Results"))
        xmlResponse.SelectSingleNode("SyncBody/Results").AppendChild(generateChildNode("CmdID", mCount))
        xmlResponse.SelectSingleNode("SyncBody/Results").AppendChild(generateChildNode("MsgRef", txtMsgID))
        xmlResponse.SelectSingleNode("SyncBody/Results").AppendChild(generateChildNode("CmdRef", xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody/" & nspace & "Get/" & nspace & "CmdID", nsMgr).InnerText))

        xmlResponse.SelectSingleNode("SyncBody/Results").AppendChild(generateChildNode("Meta"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Meta").AppendChild(generateChildNode("Type", "application/vnd.syncml-devinf+xml", XMLNS_NAMESPACE_URI))

        xmlResponse.SelectSingleNode("SyncBody/Results").AppendChild(generateChildNode("Item"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item").AppendChild(generateChildNode("Source"))

        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Source").AppendChild(generateChildNode("LocURI", xmlRequest.SelectSingleNode(nspace & "SyncML/" & nspace & "SyncBody/" & nspace & "Get/" & nspace & "Item/" & nspace & "Target/" & nspace & "LocURI", nsMgr).InnerText))

        xmlResponse.SelectSingleNode("SyncBody/Results/Item").AppendChild(generateChildNode("Data"))

        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data").AppendChild(generateChildNode("DevInf", , "syncml:devinf"))

        'WE need devinfo for syncml 11 and 12.1
        ' rather than <meta:Type>application/vnd.syncml-devinf+xml</meta:Type>, could be  <meta:Type xmlns:meta="syncml:metinf">application/vnd.syncml-devinf+xml</meta:Type>.

        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("VerDTD", "1.1"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("Man", "Funambol"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("Mod", "DS Server CarEd"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("OEM", "-"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("FwV", "-"))
        'SwV -- Not sure if the lastsync date will mess around with newtons...
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("SwV", "7.1.1"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("HwV", "-"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("DevID", "funambol"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("DevTyp", "server"))
        'UTC Element Required for iPhone
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("UTC"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("SupportLargeObjs"))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateChildNode("SupportNumberOfChanges"))

        'Generate DataStore node XML
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateDatastore("scard", META_CONTACT))
        xmlResponse.SelectSingleNode("SyncBody/Results/Item/Data/DevInf").AppendChild(generateContentType)

    End Sub


    Private Function generateDatastore(ByVal source As String, ByVal type As String) As Xml.XmlElement
        Dim xmlDatastore As System.Xml.XmlElement

        xmlDatastore = xmlRoot.CreateElement("DataStore")
        _utils.XMLAppendChild(xmlRoot, xmlDatastore, "SourceRef", source, False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore, "DisplayName", source, False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore, "MaxGUIDSize", "32", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore, "Rx-Pref", "", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("Rx-Pref"), "CTType", type, False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("Rx-Pref"), "VerCT", "1.0", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore, "Tx-Pref", "", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("Tx-Pref"), "CTType", type, False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("Tx-Pref"), "VerCT", "1.0", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore, "SyncCap", "", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("SyncCap"), "SyncType", "1", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("SyncCap"), "SyncType", "2", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("SyncCap"), "SyncType", "3", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("SyncCap"), "SyncType", "4", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("SyncCap"), "SyncType", "5", False)
        _utils.XMLAppendChild(xmlRoot, xmlDatastore.SelectSingleNode("SyncCap"), "SyncType", "6", False)

        Return xmlDatastore

    End Function

    Private Function generateContentType() As Xml.XmlElement
        Dim xmlContentType As System.Xml.XmlElement

        xmlContentType = xmlRoot.CreateElement("CTCap")
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "CTType", META_CONTACT, False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "BEGIN", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ValEnum", "VCARD", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "END", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ValEnum", "VCARD", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "VERSION", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ValEnum", "2.1", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "N", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "TEL", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ParamName", "VOICE", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ParamName", "FAX", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ParamName", "CELL", False)


        _utils.XMLAppendChild(xmlRoot, xmlContentType, "CTType", "text/vcard", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "BEGIN", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ValEnum", "VCARD", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "END", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ValEnum", "VCARD", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "VERSION", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ValEnum", "3.0", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "N", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "PropName", "TEL", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ParamName", "VOICE", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ParamName", "FAX", False)
        _utils.XMLAppendChild(xmlRoot, xmlContentType, "ParamName", "CELL", False)

        Return xmlContentType


    End Function

    Private Sub generateResponse(Optional ByVal data As String = "")

        Dim txtMsgID As Integer = xmlRequest.SelectSingleNode("SyncML/SyncHdr/MsgID").InnerText
        Dim mCount As Integer = 0

        'Whether we return a 200 or 407, we should always go ahead and generate a response back to the device...

        initXML()
        If authStatus = 212 Then authStatus = 200
        createHeader()

        'Create SyncBody Element
        xmlResponse.AppendChild(generateChildNode("SyncBody"))

        mCount = mCount + 1
        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(authStatus, mCount, txtMsgID, 0, "SyncHdr", xmlRequest.SelectSingleNode("SyncML/SyncHdr/Target/LocURI").InnerText, xmlRequest.SelectSingleNode("SyncML/SyncHdr/Source/LocURI").InnerText))


        'Create Initial Statuses
        For Each i In xmlRequest.SelectSingleNode("SyncML/SyncBody").ChildNodes

            Select Case i.Name.ToString.ToLower
                Case "sync", "map"
                    mCount = mCount + 1
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(200, mCount, txtMsgID, i.SelectSingleNode("CmdID").InnerText, i.Name, i.SelectSingleNode("Target/LocURI").InnerText, i.SelectSingleNode("Source/LocURI").InnerText))

                Case "get"
                    'may have to take the meta data type (desktop or newton) into account here as a split point for the auth process.  the main reason for the below code in  not clear, I think it was intended to create challenge response information to receive credentials.
                    mCount += 1
                    Select Case i.SelectSingleNode("Meta/Type").InnerText.ToString.ToLower
                        Case "application/vnd.syncml-devinf+xml"
                            'Send Server an Unauthenticated Response Status which will cause the device to request credentials in plain text
                            'ASSUME WE ARE NOT GETTING MORE THAN JUST GET/DEVINF
                            xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Chal"))
                            xmlResponse.SelectSingleNode("SyncBody/Chal").AppendChild(generateChildNode("Meta"))
                            xmlResponse.SelectSingleNode("SyncBody/Chal/Meta").AppendChild(generateChildNode("Format", "b64", XMLNS_NAMESPACE_URI))
                            xmlResponse.SelectSingleNode("SyncBody/Chal/Meta").AppendChild(generateChildNode("Type"))
                            xmlResponse.SelectSingleNode("SyncBody/Chal/Meta").AppendChild(generateChildNode("Format"))
                    End Select


                Case Else
            End Select
        Next

        'Status Response for Add/Replace Commands
        If Not xmlRequest.SelectSingleNode("SyncML/SyncBody/Sync") Is Nothing Then
            For Each i In xmlRequest.SelectSingleNode("SyncML/SyncBody/Sync").ChildNodes
                Select Case i.Name.ToString.ToLower
                    Case "add", "replace"
                        mCount = mCount + 1
                        xmlResponse.SelectSingleNode("SyncBody").AppendChild(createStatus(201, mCount, txtMsgID, i.SelectSingleNode("CmdID").InnerText, i.Name, , i.SelectSingleNode("Item/Source/LocURI").InnerText))


                    Case Else

                End Select
            Next
        End If


        'MUST RETURN A STATUS SUCCESS FOR 507, CAN BE USED TO PUT THE ALERT WHEN WE ARE THE CLIENT SENDING THE FIRST ALERT
        'THIS IS WHERE THE REQUesT AND RESPONSE SIDES ARE COMPLETELY DIFFERENT.
        'ITS ONE THING FROM CLIENT TO SERVER THE ALERT IS THE FOLDER TYPE WE ARE ADDING DATA TO. BUT TO GET IT FROM THE SERVER WE ARE ASKING FOR THE DATA SO DATA FOLDER TYPE IS THE REQUEST MEANING AND THE TARGET IS THE DATA. IT SEEMED COUNTERPRODUCTIVE BUT WE ARE NO SENDING DATA TO THE SERVER AT A LOOSE FOLDER, WE ARE REQUESTING DATA FROM THE FOLDER TYPE SO THAT MAKES SENSE.

        'WE NEED TO PROGRAMTICALLY REVERSE THE VALUES OF THE TARGET/SOURCE LOCURI FOR THE ALERT ITEM and ALSO FOR THE SYNC ITEMS FOR THE SIDE SENDING THE DATA.

        Dim alerts As Xml.XmlNodeList = xmlRequest.SelectNodes("SyncML/SyncBody/Alert")
        Dim folderKey As Long

        For i As Integer = 0 To alerts.Count - 1
            logDebug("Next Message Data Command")

            If Not alerts(i).SelectSingleNode("Item/Source/LocURI") Is Nothing Then
                'iphone target has two levels foldername/file (datsource/file)
                'iphone source has one level foldername (datasource)

                Select Case alerts(i).SelectSingleNode("Item/Source/LocURI").InnerText.ToLower
                    Case "contact", "contactspersonalfolderscontacts", "addressbook"
                        folderKey = defaultContactCMFolderKey

                    Case "appointment"
                        folderKey = defaultCalendarCMFolderKey
                End Select
            End If

            'syncActivity kepps track of alerts and how many times a contact query was sent to the device and how many updates were retrieve until there are no more updates.
            _dataAccess.RemoveParameters(False)
            _dataAccess.AddParameter("@userKey", userKey, 0, 0)
            _dataAccess.AddParameter("@companyKey", companyKey, 0, 0)
            _dataAccess.AddParameter("@sessionID", xmlRequest.SelectSingleNode("SyncML/SyncHdr/SessionID").InnerText, 0, 0)
            _dataAccess.AddParameter("@sourceURI", xmlRequest.SelectSingleNode("SyncML/SyncHdr/Source/LocURI").InnerText, 0, 0)
            _dataAccess.AddParameter("@folderKey", folderKey, 0, 0)

            'THIS IS A PROBLEM WHEN THE FIRST MESSAGE FROM THE CLIENT IS AN ALERT.
            'THIS RESPONSE IS SAYING THAT WE HAVE NO MESSAGES WHEN THE SERVER is not the one supposed to send the message
            Dim dtr As DataRow = _dataAccess.ExecuteDataRow("sptSyncActivityGet")

            If _dataAccess.ErrorCount = 0 Then
                If dtr.Table.Rows.Count > 0 Then
                    xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Sync"))

                    Dim targetRef As Xml.XmlNodeList = xmlResponse.SelectNodes("SyncBody/Sync")

                    targetRef((targetRef.Count - 1)).AppendChild(generateChildNode("CmdID"))
                    targetRef((targetRef.Count - 1)).AppendChild(generateChildNode("CmdID"))
                    targetRef((targetRef.Count - 1)).AppendChild(generateChildNode("Target"))
                    targetRef((targetRef.Count - 1)).SelectSingleNode("Target").AppendChild(generateChildNode("LocURI"))
                    targetRef((targetRef.Count - 1)).AppendChild(generateChildNode("Source"))
                    targetRef((targetRef.Count - 1)).SelectSingleNode("Source").AppendChild(generateChildNode("LocURI"))
                    targetRef((targetRef.Count - 1)).AppendChild(generateChildNode("NumberOfChanges"))
                    targetRef((targetRef.Count - 1)).SelectSingleNode("Target/LocURI").InnerText = alerts(i).SelectSingleNode("Item/Source/LocURI").InnerText
                    targetRef((targetRef.Count - 1)).SelectSingleNode("Source/LocURI").InnerText = alerts(i).SelectSingleNode("Item/Target/LocURI").InnerText
                    targetRef((targetRef.Count - 1)).InnerXml = targetRef((targetRef.Count - 1)).InnerXml & _utils.OverrideNull(dtr("toDeviceData"))

                    'Update the CmdIDs on the response object.
                    For Each j In xmlResponse.SelectNodes(".//CmdID")
                        If j.InnerText = "" Then
                            mCount = mCount + 1
                            j.InnerText = mCount
                        End If

                    Next

                    targetRef((targetRef.Count - 1)).SelectSingleNode("NumberOfChanges").InnerText = targetRef((targetRef.Count - 1)).SelectNodes("*/Item").Count

                End If
            End If

        Next
    End Sub

    Private Function createStatus(ByVal status As Integer, Optional ByVal cmdID As Integer = 0, Optional ByVal msgRef As Integer = 0, Optional ByVal cmdRef As Integer = 0, Optional ByVal cmd As String = "", Optional ByVal target As String = "", Optional ByVal source As String = "") As Xml.XmlElement
        Dim xmlStatus As Xml.XmlElement

        xmlStatus = generateChildNode("Status")
        xmlStatus.AppendChild(generateChildNode("CmdID", cmdID))
        xmlStatus.AppendChild(generateChildNode("MsgRef", msgRef))
        xmlStatus.AppendChild(generateChildNode("CmdRef", cmdRef))
        xmlStatus.AppendChild(generateChildNode("Cmd", cmd))
        If target <> "" Then xmlStatus.AppendChild(generateChildNode("TargetRef", target))
        If source <> "" Then xmlStatus.AppendChild(generateChildNode("SourceRef", source))
        xmlStatus.AppendChild(generateChildNode("Data", status))

        Return xmlStatus
    End Function
#End Region


#Region "Verify Header Info"
    Private Sub createHeader(Optional ByVal ns As String = "")
        xmlResponse.AppendChild(generateChildNode("SyncHdr"))
        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("VerDTD", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "VerDTD", nsMgr).InnerText))
        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("VerProto", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "VerProto", nsMgr).InnerText))
        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("SessionID", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "SessionID", nsMgr).InnerText))
        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("MsgID", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "MsgID", nsMgr).InnerText))
        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("Target"))
        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("Source"))

        'Backslash Found in NewtonXML' URI Following Sync Target LocURI.  Need to crop off the ?QS string and add in our own response object QS
        Dim respURI As String = xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Target/" & ns & "LocURI", nsMgr).InnerText
        respURI = respURI.Substring(0, IIf(respURI.Contains("?QS"), respURI.IndexOf("?QS"), respURI.Length))

        xmlResponse.SelectSingleNode("SyncHdr").AppendChild(generateChildNode("RespURI", respURI & "?QS=" & respQS))
        xmlResponse.SelectSingleNode("SyncHdr/Target").AppendChild(generateChildNode("LocURI", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Source", nsMgr).InnerText))
        xmlResponse.SelectSingleNode("SyncHdr/Source").AppendChild(generateChildNode("LocURI", xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Target", nsMgr).InnerText))

    End Sub

    Private Sub addFinalNode()
        'Finalnode
        If xmlResponse.SelectSingleNode("SyncBody/Final") Is Nothing Then
            xmlResponse.SelectSingleNode("SyncBody").AppendChild(generateChildNode("Final"))
        End If
    End Sub

    Private Function authenticated() As Boolean
        respQS = ""

        If Not request.QueryString("QS") Is Nothing Then
            Dim qs As Array = _utils.Decrypt(request.QueryString("QS"), True, False).ToString.Split("|")

            If qs.Length > 2 Then
                userKey = qs(0)
                companyKey = qs(1)
                sessionID = qs(2)
                If qs.Length > 7 Then
                    timeZoneIndex = qs(3)
                    lastSessionID = qs(4)
                    syncDirection = qs(5)

                    defaultContactCMFolderKey = qs(6)
                    defaultCalendarCMFolderKey = qs(7)
                End If

                If userKey > 0 And companyKey > 0 And sessionID.Length > 0 And timeZoneIndex > 0 Then
                    'return session or sessionID
                    authStatus = 212
                    respQS = request.QueryString("QS")
                    Return True
                Else
                    If Not xmlRequest.SelectSingleNode("SyncML/SyncHdr/Cred") Is Nothing Then
                        Return validateCredentials()
                    ElseIf Not xmlNamespace Is Nothing Then
                        If xmlNamespace.Name = "xmlns" And xmlNamespace.Value = XMLNS_NAMESPACE_SYNCML Then
                            If Not xmlRequest.SelectSingleNode("s11:SyncML/s11:SyncHdr/s11:Cred", nsMgr) Is Nothing Then
                                Return validateCredentials("s11:")
                            Else
                                'Ask for password, if sessionid is same as last time
                            End If
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        Else
            'Validate Credentials 
            If xmlRequest.SelectSingleNode("SyncML/SyncHdr/Cred") Is Nothing Then
                If Not nsMgr.HasNamespace("s11") OrElse xmlRequest.SelectSingleNode("s11:SyncML/s11:SyncHdr/s11:Cred", nsMgr) Is Nothing Then
                    Return False
                Else
                    Return validateCredentials("s11:")
                End If
            Else
                Return validateCredentials()
            End If
        End If

    End Function

    Private Function validateCredentials(Optional ByVal ns As String = "") As Boolean
        Dim passHash As String
        Dim authCred As Array

        Dim credType As String
        Dim digestAuth As DigestAuthentication

        Dim lastAnchor As String = ""

        credType = _utils.OverrideBlank(xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Cred/" & ns & "Meta/s:Type", nsMgr).InnerText)
        passHash = _utils.ByteString(Convert.FromBase64String(xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "Cred/" & ns & "Data", nsMgr).InnerText), False)
        Dim tSessionID As String = xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "SessionID", nsMgr).InnerText

        If Not xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Item/" & ns & "Meta/s:Anchor/s:Last", nsMgr) Is Nothing Then
            lastAnchor = xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncBody/" & ns & "Alert/" & ns & "Item/" & ns & "Meta/s:Anchor/s:Last", nsMgr).InnerText
        End If

        Select Case credType
            Case "syncml:auth-basic"
                authCred = passHash.Split(":")

                If authCred.Length >= 2 Then
                    _dataAccess.RemoveParameters(False)
                    _dataAccess.AddParameter("@UserID", authCred(0), 0, 0)
                    Dim userInfo As DataRow = _dataAccess.ExecuteDataRow("sptUserGetByID")

                    If Not userInfo Is Nothing Then
                        'ONLY Need to pass password clear text for newtons
                        If authCred(1) = _utils.Decrypt(_utils.OverrideNull(userInfo("Password")), True, False) Then
                            userKey = userInfo("UserKey")
                            companyKey = userInfo("CompanyKey")
                            sessionID = tSessionID
                            timeZoneIndex = userInfo("TimeZoneIndex")
                            lastSessionID = lastAnchor
                            syncDirection = _utils.OverrideNull(userInfo.Item("SyncMLDirection"), 1)


                            defaultContactCMFolderKey = _utils.OverrideNull(userInfo("DefaultContactCMFolderKey"), 0)
                            defaultCalendarCMFolderKey = _utils.OverrideNull(userInfo("DefaultCMFolderKey"), 0)
                            updateRespQS()
                            authStatus = 212

                            Return True
                        Else
                            'passwords failed to match
                            Return False
                        End If
                    Else
                        'no user was found with this information
                        Return False
                    End If

                Else
                    Return False
                End If

            Case "syncml:auth-md5"
                digestAuth = New DigestAuthentication(request, response)

                If digestAuth.authenticated Then
                    'passHash is a digest, parse the string
                    companyKey = digestAuth.companyKey
                    userKey = digestAuth.userKey

                    respQS = _utils.Encrypt(userKey & "|" & companyKey & "|" & xmlRequest.SelectSingleNode(ns & "SyncML/" & ns & "SyncHdr/" & ns & "SessionID", nsMgr).InnerText, True, False, False)

                    Return True

                Else
                    Return False
                End If


            Case Else

                Return False

        End Select
    End Function

    Private Sub updateRespQS()
        respQS = _utils.Encrypt(userKey & "|" & companyKey & "|" & sessionID & "|" & timeZoneIndex & "|" & lastSessionID & "|" & syncDirection & "|" & defaultContactCMFolderKey & "|" & defaultCalendarCMFolderKey, True, False, False)
    End Sub

#End Region


#Region "Generic Node and XML Response Management"
    Private Function generateChildNode(ByVal elementName As String, Optional ByVal value As String = "", Optional ByVal ns As String = "") As Xml.XmlNode
        Dim newNode As Xml.XmlElement

        If ns = "" Then
            newNode = xmlRoot.CreateElement(elementName)
        Else
            newNode = xmlRoot.CreateElement(elementName)
            newNode.SetAttribute("xmlns", ns)
        End If
        If Not value = "" Then newNode.InnerText = value

        Return newNode
    End Function

    Private Sub initXML()
        If xmlRoot Is Nothing Then
            xmlRoot = New Xml.XmlDocument
        End If

        If xmlResponse Is Nothing Then
            xmlResponse = xmlRoot.CreateElement("SyncML")
        Else
            xmlResponse.RemoveAll()
            xmlResponse = Nothing
            initXML()
        End If
    End Sub
#End Region

#Region "Logging"

    Private Sub logDebug(ByVal msg As String)
        If logUserKey = userKey Then
            _utils.logDebug("SyncML Debug: " & msg)
        End If
    End Sub

    Private Sub logWarning(ByVal msg As String)
        If logUserKey = userKey Then
            _utils.logWarning("SyncML Warning: " & msg)
        End If
    End Sub

    Private Sub logError(ByVal msg As String)
        If logUserKey = userKey Then
            _utils.logError("SyncML Error: " & msg)
        End If
    End Sub
#End Region

End Class
End Namespace
