' Serves CardDAV address-book requests over HTTP. processRequest reads the request body and
' answers OPTIONS without credentials. Every other verb must first pass digest authentication,
' then goes to a PROPFIND, REPORT, PUT, GET or DELETE handler. Most handlers call parseURL to
' split the request path into the thread-static UrlDetails fields, look up the contacts folder
' with stored procedures, and call checkSecurity. checkSecurity sets the canView, canEdit and
' canDelete fields that the rest of the handler reads. Responses are built as DAV multistatus XML
' through setupResponseRootNode and XMLAppendChild, contacts leave as vCard text from
' generateVCard and arrive through initContact, and the one DAL instance d serves every query
' including log, so handlers clear its parameters before each query.
Imports GALTEVIO.Modules
Imports System.Web
Imports System.Xml
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Sync
Imports GALTEVIO.Framework.Sync.vCard
Imports System.Text.RegularExpressions
Namespace Global.GALTEVIO.Carddav
''' <summary>
''' Per-request state lives in fields rather than parameters: processRequest fills the request
''' fields and keys, and checkSecurity fills the permission flags that later steps in the same
''' handler test.
''' </summary>
Public Class CardDAV

    ''' <summary>
    ''' Set in processRequest; the handlers and setupResponse use request and response without
    ''' checking them again.
    ''' </summary>
    Dim context As HttpContext
    Dim request As HttpRequest
    Dim response As HttpResponse

    ''' <summary>
    ''' Raw request path; parseURL, propFind, put, delete and log all read it, and log falls back to
    ''' PATH_INFO while it is still empty.
    ''' </summary>
    Dim path As String = ""
    ''' <summary>
    ''' Whole request body as text; loadRequestXML parses it as XML for PROPFIND and REPORT, and put
    ''' hands it to initContact as vCard text.
    ''' </summary>
    Dim body As String = ""
    ''' <summary>
    ''' Stays -1 until digest authentication succeeds, so log rows written before that carry -1 as
    ''' the user key.
    ''' </summary>
    Dim userKey As Int64 = -1
    Dim companyKey As Int64
    Dim ip As String = ""
    ''' <summary>
    ''' A new GUID per request, written by log as CardDavLogKey so that all rows of one request can
    ''' be grouped.
    ''' </summary>
    Dim guid As String = ""
    ''' <summary>
    ''' All three start False and are only raised by checkSecurity; a handler that skips
    ''' checkSecurity sees them False.
    ''' </summary>
    Dim canView As Boolean = False
    Dim canEdit As Boolean = False
    Dim canDelete As Boolean = False

    ''' <summary>
    ''' Shared by every query in this class, including log, so a log call between AddParameter and
    ''' the execute call would discard the pending parameters.
    ''' </summary>
    Dim d As New DAL
    Dim s As DBSession
    Dim f As New Framework.Functions
    Dim u As New Framework.Utilities

    ''' <summary>
    ''' Namespace URIs used both for the response prefixes in XMLAppendChild and
    ''' setupResponseRootNode and for the XPath prefixes in getXMLNamespaceManager.
    ''' </summary>
    Const CARDDAV_NAMESPACE_URI = "urn:ietf:params:xml:ns:carddav"
    Const DAV_NAMESPACE_URI = "DAV:"
    Const ICAL_NAMESPACE_URI = "http://apple.com/ns/ical/"
    Const CAL_NAMESPACE_URI = "urn:ietf:params:xml:ns:caldav"
    Const SERVER_NAMESPACE_URI = "http://calendarserver.org/ns/"
    ''' <summary>
    ''' Only XMLAppendChild maps this URI, to prefix ns2; neither the namespace manager nor the
    ''' multistatus root declares it.
    ''' </summary>
    Const ME_DOT_COM_NAMESPACE_URI = "http://me.com/_namespace/"

    ''' <summary>
    ''' Values are the HTTP status numbers themselves; setupResponse assigns them straight to
    ''' response.StatusCode.
    ''' </summary>
    Private Enum StatusCodes
        MULTISTATUS = 207
        BAD_REQUEST = 400
        NOT_FOUND = 404
        FORBIDDEN = 403
        INTERNAL_SERVER_ERROR = 500
        METHOD_NOT_ALLOWED = 405
        NO_CONTENT = 204
        OK = 200
        CREATED = 201
        MOVED_PERMANENTLY = 301
    End Enum


    ''' <summary>
    ''' Holds the pieces of the last parsed URL. The fields are ThreadStatic, so each thread keeps
    ''' its own copy and values survive from one request to the next on that thread, which is why
    ''' every handler calls clear before parseURL.
    ''' </summary>
    Private Class UrlDetails
        <ThreadStatic()> Public Shared userId As String
        <ThreadStatic()> Public Shared folderName As String
        <ThreadStatic()> Public Shared uid As String
        <ThreadStatic()> Public Shared ownerKey As Int64
        <ThreadStatic()> Public Shared folders As Boolean

        ''' <summary>
        ''' Resets all fields; assigning Nothing to the Int64 ownerKey makes it 0. Callers use it as
        ''' a statement and ignore the return value.
        ''' </summary>
        Public Shared Function clear()
            userId = Nothing
            folderName = Nothing
            uid = Nothing
            ownerKey = Nothing
            folders = False
        End Function
    End Class


    ''' <summary>
    ''' Entry point for one HTTP request: captures log identity, reads the body, then either answers
    ''' OPTIONS or authenticates and dispatches on the verb. When authenticated is False this method
    ''' writes no status of its own.
    ''' </summary>
    Public Sub processRequest(ByRef context As HttpContext)
        Try
            ' guid and ip are set before the first log call so that every row of this request
            ' carries them.
            guid = System.Guid.NewGuid().ToString()
            ' Reads the address from HttpContext.Current, not from the context argument.
            ip = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            log("Init Process Request")

            ' The context fields are assigned only after the first log call; path is still empty
            ' then, so that row records PATH_INFO.
            Me.context = context
            request = context.Request
            response = context.Response
            If request Is Nothing Then
                log("request is nothing")
                Return
            End If
            If response Is Nothing Then
                log("response is nothing")
                Return
            End If
            path = u.OverrideBlank(request.Path)
            ' The array bound is Length, so it holds Length + 1 elements: a 10-byte body gives 11
            ' bytes and index 10 is never filled by Read and stays 0. loadRequestXML drops a
            ' trailing character 0 from body before parsing.
            Dim bytes(CInt(request.InputStream.Length)) As Byte
            request.InputStream.Read(bytes, 0, CInt(request.InputStream.Length))
            body = u.ByteString(bytes, False)

            ' Upper-casing makes the verb comparisons below case-insensitive.
            Dim verb As String = u.OverrideBlank(request.RequestType).ToUpper

            ' OPTIONS is answered before authentication, so a client can discover the DAV
            ' capabilities without sending credentials.
            If verb = "OPTIONS" Then
                options()
            Else
                Dim auth As New Framework.DigestAuthentication(request, response)

                If auth.authenticated Then

                    ' Company and user keys come from the authenticator and scope every later
                    ' folder and contact query.
                    companyKey = auth.companyKey
                    userKey = auth.userKey
                    s = New DBSession
                    s.Load("user", userKey)

                    log("Path: " & path & vbCrLf & "; Body: " & body & vbCrLf & vbCrLf, verb.ToUpper)

                    ' Only these five verbs reach a handler; any other verb, including ones that
                    ' options advertises in Allow, gets 405 with an empty body.
                    Select Case verb
                        Case "PROPFIND"
                            propFind()
                        Case "REPORT"
                            report()
                        Case "PUT"
                            put()
                        Case "GET"
                            getProcess()
                        Case "DELETE"
                            delete()
                        Case Else
                            setupResponse(StatusCodes.METHOD_NOT_ALLOWED)
                            log("Response StatusCode: " & response.StatusCode)
                    End Select
                End If
            End If
        Catch ex As Exception
            ' Any exception from a handler ends here: status 500, with the message and stack trace
            ' both logged and written into the response body.
            setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
            log("Response StatusCode: " & response.StatusCode.ToString() & "; Error Message: " & ex.Message & "; Stack Trace: " & ex.StackTrace)
            response.Write("Error Message: " & ex.Message & "; Stack Trace: " & ex.StackTrace)
        End Try

    End Sub


    ''' <summary>
    ''' Capability answer with no body: Allow and DAV are each appended twice, so the client
    ''' receives two headers of each name, and the DAV values include addressbook.
    ''' </summary>
    Private Sub options()
        With response
            .AppendHeader("Content-Length", "0")
            .AppendHeader("Allow", "OPTIONS, GET, HEAD, POST, PUT, DELETE, TRACE, COPY, MOVE")
            .AppendHeader("Allow", "MKCOL, PROPFIND, PROPPATCH, LOCK, UNLOCK, REPORT, ACL")
            .AppendHeader("DAV", "1, access-control, addressbook")
            .AppendHeader("DAV", "extended-mkcol")
            .StatusCode = 200

        End With
    End Sub

    ''' <summary>
    ''' Answers PROPFIND with one multistatus. It resolves the folder either by the name in the URL
    ''' or as the user's default, checks view rights and fills one propstat from the requested
    ''' props. Unknown props go into a 404 propstat, and getetag adds one extra response per
    ''' contact. When the URL principal does not match the default folder's owner, the href is
    ''' rewritten and sent with 301 and Location.
    ''' </summary>
    Private Sub propFind()
        ' resource 
        Dim xmlRequest As XmlDocument = loadRequestXML()
        ' parmsLoaded is False when the body is not XML or its root is not propfind; in that case
        ' only a log row is written and no status or body is set here.
        Dim propfindparms As New PropFindParms(xmlRequest)
        Dim folderOwnerUserKey As Int64
        Dim folderKey As Int64
        Dim folderName As String
        Dim principalChanged As Boolean = False

        If Not propfindparms.parmsLoaded Then
            log("propfindparms empty", "PROPFIND")
        Else
            Dim xmlResponse As XmlDocument
            xmlResponse = New XmlDocument
            Dim responseRoot As XmlNode = setupResponseRootNode(xmlResponse)
            Dim responseNode As XmlNode = XMLAppendChild(xmlResponse, responseRoot, "response", DAV_NAMESPACE_URI)
            ' thisHref starts as the request path passed through endsWith with "/", and is the
            ' base for every href written below.
            Dim thisHref As String = endsWith(path)

            Dim propstatNode As XmlNode
            ' Clearing first keeps values parsed on an earlier request on this thread from leaking
            ' into this one.
            UrlDetails.clear()
            parseURL(path)

            ' Length > 1, so a one-character folder name such as "a" is treated like no folder
            ' name and the default folder is used instead.
            If u.OverrideBlank(UrlDetails.folderName).Length > 1 Then
                Dim contactsFolder As DataRow = getCMFolderByName(UrlDetails.folderName)

                If contactsFolder Is Nothing Then
                    ' A named folder that does not exist for the URL owner gives 400 with no body.
                    setupResponse(StatusCodes.BAD_REQUEST, 0)
                    Return
                End If

                folderName = contactsFolder("FolderName")
                folderKey = contactsFolder("CMFolderKey")
                folderOwnerUserKey = contactsFolder("UserKey")
            Else
                ' The default folder is looked up for the authenticated user, not for the user
                ' named in the URL.
                d.RemoveParameters()
                d.AddParameter("UserKey", userKey)
                d.AddParameter("Entity", "tUser")
                Dim contactsFolder As DataRow = d.ExecuteDataRow("sptCMFolderGetDefault")
                If contactsFolder Is Nothing Then
                    log("Cannot find default for userkey", "PROPFIND", True)
                    setupResponse(StatusCodes.FORBIDDEN)
                    response.Write("Cannot find default folder.  Please verify that the user account configuration meets the necessary requirements.")
                    Return
                End If
                ' Only this branch URL-path-encodes the name, e.g. "My Contacts" becomes
                ' "My%20Contacts", and that encoded form is what displayname reports.
                folderName = HttpUtility.UrlPathEncode(contactsFolder("FolderName"))
                folderKey = contactsFolder("CMFolderKey")
                folderOwnerUserKey = contactsFolder("UserKey")


                ' Keeps the href when the URL names the default folder's owner and that owner is
                ' not "public". Otherwise the href gets the folder path appended and a 301
                ' follows. Example: path "/app/carddav/" leaves userId Nothing, which does not
                ' equal "jdoe", so thisHref becomes "/app/carddav/jdoe/folders/default".
                If UrlDetails.userId = contactsFolder("UserId") And UrlDetails.userId <> "public" Then
                    thisHref = thisHref
                    principalChanged = False
                Else
                    thisHref &= createUrlPath("default", contactsFolder("UserID"))
                    principalChanged = True
                End If

            End If

            ' Fills canView, canEdit and canDelete for this folder; the owner gets all three.
            checkSecurity(folderOwnerUserKey, folderKey)

            ' From here on canView is True, so the current-user-privilege-set branch always lists
            ' the read privileges.
            If Not canView Then
                setupResponse(StatusCodes.FORBIDDEN)
                Return
            End If

            ' Swaps the decoded folder name in the href for its URL-path-encoded form, e.g.
            ' ".../folders/My Contacts/" becomes ".../folders/My%20Contacts/".
            If u.OverrideBlank(UrlDetails.folderName).Length > 0 Then
                thisHref = thisHref.Replace(UrlDetails.folderName, HttpUtility.UrlPathEncode(UrlDetails.folderName))
            End If

            XMLAppendChild(xmlResponse, responseNode, "href", DAV_NAMESPACE_URI, thisHref)

            ' add propstatnode
            propstatNode = XMLAppendChild(xmlResponse, responseNode, "propstat", DAV_NAMESPACE_URI)
            Dim propNode As XmlNode
            Dim propItemNode As XmlNode
            ' loadRequestXML always returns a document and parmsLoaded needed a root element, so
            ' this condition holds and propNode is set before the loop uses it.
            If Not xmlRequest Is Nothing Then
                propNode = XMLAppendChild(xmlResponse, propstatNode, "prop", DAV_NAMESPACE_URI)
            End If

            Dim propName As String = ""
            ' Keyed by local name; Add throws if two unrecognised props share a local name, and
            ' the outer Catch in processRequest turns that into a 500.
            Dim badPropList As New Hashtable
            Dim modHref As String
            Dim propListNodeItem As XmlNode

            ' modHref drops the folder segment and any "default/" so the principal-set href points
            ' at the folders level, e.g. "/app/carddav/jdoe/folders/Work/" becomes
            ' "/app/carddav/jdoe/folders/".
            If u.OverrideBlank(UrlDetails.folderName).Length > 1 Then
                modHref = thisHref.Replace(folderName & "/", "").Replace("default/", "")
            Else
                modHref = thisHref
            End If


            ' Hashtable enumeration order decides the order of props in the response, not the
            ' order in the request.
            For Each propListDictionary As DictionaryEntry In propfindparms.propList
                propListNodeItem = propListDictionary.Value
                ' Props are matched on local name only, so a prop requested under any namespace
                ' prefix takes the same branch.
                propName = propListNodeItem.LocalName

                Select Case propName
                    Case "current-user-principal-set"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)
                        XMLAppendChild(xmlResponse, propItemNode, "href", DAV_NAMESPACE_URI, modHref)

                    Case "displayname"
                        ' True only when path ends exactly in "/folders/": for
                        ' "/app/carddav/jdoe/folders/" LastIndexOf gives 15 and 15 + 9 equals the
                        ' length 24, so the home set is named "Homeset".
                        If path.LastIndexOf("/folders/") + 9 = path.Length Then
                            propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem, "Homeset")
                        Else
                            propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem, folderName)
                        End If

                    Case "principal-collection-set"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)

                    ' Lists seven supported-report entries, each a report element wrapping one
                    ' report name in the DAV or CardDAV namespace.
                    Case "supported-report-set"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)

                        Dim supportedReportNode As XmlNode
                        Dim reportNode As XmlNode
                        supportedReportNode = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode = XMLAppendChild(xmlResponse, supportedReportNode, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode, "principal-search-property-set", DAV_NAMESPACE_URI)

                        Dim supportedReportNode2 As XmlNode
                        Dim reportNode2 As XmlNode
                        supportedReportNode2 = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode2 = XMLAppendChild(xmlResponse, supportedReportNode2, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode2, "addressbook-query", CARDDAV_NAMESPACE_URI)

                        Dim supportedReportNode3 As XmlNode
                        Dim reportNode3 As XmlNode
                        supportedReportNode3 = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode3 = XMLAppendChild(xmlResponse, supportedReportNode3, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode3, "expand-property", DAV_NAMESPACE_URI)

                        Dim supportedReportNode4 As XmlNode
                        Dim reportNode4 As XmlNode
                        supportedReportNode4 = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode4 = XMLAppendChild(xmlResponse, supportedReportNode4, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode4, "principal-property-search", DAV_NAMESPACE_URI)

                        Dim supportedReportNode5 As XmlNode
                        Dim reportNode5 As XmlNode
                        supportedReportNode5 = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode5 = XMLAppendChild(xmlResponse, supportedReportNode5, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode5, "acl-principal-prop-set", DAV_NAMESPACE_URI)

                        Dim supportedReportNode6 As XmlNode
                        Dim reportNode6 As XmlNode
                        supportedReportNode6 = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode6 = XMLAppendChild(xmlResponse, supportedReportNode6, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode6, "addressbook-multiget", CARDDAV_NAMESPACE_URI)

                        Dim supportedReportNode7 As XmlNode
                        Dim reportNode7 As XmlNode
                        supportedReportNode7 = XMLAppendChild(xmlResponse, propItemNode, "supported-report", DAV_NAMESPACE_URI)
                        reportNode7 = XMLAppendChild(xmlResponse, supportedReportNode7, "report", DAV_NAMESPACE_URI)
                        XMLAppendChild(xmlResponse, reportNode7, "principal-match", DAV_NAMESPACE_URI)


                    Case "carddav:displayname"

                    ' Besides the prop, this case adds another DAV response header listing
                    ' compliance classes 1, 2 and 3.
                    Case "addressbook-home-set"
                        response.AddHeader("DAV", "1, 2, 3, addressbook, access-control")
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)
                        XMLAppendChild(xmlResponse, propItemNode, "href", DAV_NAMESPACE_URI, thisHref)

                    Case "principal-URL"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)
                        XMLAppendChild(xmlResponse, propItemNode, "href", DAV_NAMESPACE_URI, thisHref)

                    Case "current-user-principal"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)
                        XMLAppendChild(xmlResponse, propItemNode, "href", DAV_NAMESPACE_URI, thisHref)

                    ' Read privileges follow canView and write privileges follow canEdit;
                    ' canDelete is not reported.
                    Case "current-user-privilege-set"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)
                        If canView Then
                            Dim privilegeNode As XmlNode
                            privilegeNode = XMLAppendChild(xmlResponse, propItemNode, "privilege", DAV_NAMESPACE_URI)
                            XMLAppendChild(xmlResponse, privilegeNode, "read", DAV_NAMESPACE_URI)
                            privilegeNode = XMLAppendChild(xmlResponse, propItemNode, "privilege", DAV_NAMESPACE_URI)
                            XMLAppendChild(xmlResponse, privilegeNode, "read-acl", DAV_NAMESPACE_URI)
                            privilegeNode = XMLAppendChild(xmlResponse, propItemNode, "privilege", DAV_NAMESPACE_URI)
                            XMLAppendChild(xmlResponse, privilegeNode, "read-current-user-privilege-set", DAV_NAMESPACE_URI)
                        End If
                        If canEdit Then
                            Dim privilegeNode As XmlNode
                            privilegeNode = XMLAppendChild(xmlResponse, propItemNode, "privilege", DAV_NAMESPACE_URI)
                            XMLAppendChild(xmlResponse, privilegeNode, "write", DAV_NAMESPACE_URI)
                            privilegeNode = XMLAppendChild(xmlResponse, propItemNode, "privilege", DAV_NAMESPACE_URI)
                            XMLAppendChild(xmlResponse, privilegeNode, "write-acl", DAV_NAMESPACE_URI)
                        End If
                    ' Every href is a collection, and an addressbook marker is added unless
                    ' thisHref equals one fixed folders path.
                    Case "resourcetype"
                        propItemNode = XMLAppendChild(xmlResponse, propNode, propListNodeItem)
                        XMLAppendChild(xmlResponse, propItemNode, "collection", DAV_NAMESPACE_URI)
                        If thisHref <> "/dorlemex1053/carddav/tc/folders/" Then
                            XMLAppendChild(xmlResponse, propItemNode, "addressbook", CARDDAV_NAMESPACE_URI)
                        End If

                    ' Now.Ticks counts 100-nanosecond intervals, so the ctag differs on every
                    ' request and clients see the collection as changed each time.
                    Case "getctag"
                        XMLAppendChild(xmlResponse, propNode, "getctag", DAV_NAMESPACE_URI, """" & Now.Ticks & """")

                    Case "getetag"

                        Dim contacts As DataView
                        Dim contactRecord As Object
                        Dim contactNode As XmlNode
                        Dim contactPropstatNode As XmlNode
                        Dim propertyNode As XmlNode

                        ' add Etag
                        Dim thedate As New Date(2013, 1, 1)
                        d.RemoveParameters()
                        d.AddParameter("CMFolderKey", folderKey)

                        ' Clears the parameters again, so only the five parameters added below
                        ' reach sptCMFolderItemsGet.
                        d.RemoveParameters()

                        d.AddParameter("@userKey", userKey)
                        d.AddParameter("@companyKey", companyKey)
                        d.AddParameter("@cmFolderKey", folderKey)
                        ' A fixed date is passed as the last-modified threshold for the item
                        ' query.
                        d.AddParameter("@lastModifiedDate", thedate)
                        d.AddParameter("@application", "carddav")

                        contacts = d.ExecuteDataView("sptCMFolderItemsGet")

                        If Not contacts Is Nothing Then
                            ' Each row becomes a sibling response under the multistatus root, with
                            ' href thisHref plus the row's Uid and an etag built from LastModified
                            ' ticks in quotes.
                            For Each contactRecord In contacts
                                contactNode = XMLAppendChild(xmlResponse, responseRoot, "response", DAV_NAMESPACE_URI)
                                XMLAppendChild(xmlResponse, contactNode, "href", DAV_NAMESPACE_URI, thisHref & contactRecord("Uid"))
                                contactPropstatNode = XMLAppendChild(xmlResponse, contactNode, "propstat", DAV_NAMESPACE_URI)
                                addPropStatusOK(xmlResponse, contactPropstatNode)
                                propertyNode = XMLAppendChild(xmlResponse, contactPropstatNode, "prop", DAV_NAMESPACE_URI)
                                XMLAppendChild(xmlResponse, propertyNode, "getetag", DAV_NAMESPACE_URI, """" & CDate(contactRecord("LastModified")).Ticks & """")
                            Next
                        End If

                    Case Else
                        badPropList.Add(propName, propListNodeItem)
                End Select
            Next
            ' The status element goes after the prop element inside the main propstat.
            addPropStatusOK(xmlResponse, propstatNode)
            ' Adds a second propstat with status 404 only when at least one requested prop was
            ' unrecognised.
            addBadProps(badPropList, xmlResponse, responseNode)
            badPropList.Clear()


            'for microsoft to recognize an Address Book node we need to stick one in for contacts folder
            If path.LastIndexOf("/folders/") + 9 = path.Length Then
                Dim tempXml As New XmlDocument
                For x = 1 To 1
                    tempXml.LoadXml("<root>" & responseNode.OuterXml & "</root>")
                    Dim n As XmlNamespaceManager = getXMLNamespaceManager(tempXml)
                    If tempXml.SelectSingleNode("root/d:response/d:href", n) IsNot Nothing And tempXml.SelectSingleNode("root/d:response/d:propstat/d:prop/d:displayname", n) IsNot Nothing Then
                        tempXml.SelectSingleNode("root/d:response/d:href", n).InnerText = "/dorlemex1053/carddav/tc/folders/My%20Default%20Contacts/"
                        tempXml.SelectSingleNode("root/d:response/d:propstat/d:prop/d:displayname", n).InnerText = "Address Book"
                        Try
                            Dim addyBook As XmlNode = xmlResponse.ImportNode(tempXml.SelectSingleNode("root/d:response", n), True)
                            ' Moves sync-token from the 404 propstat to the OK propstat. This only
                            ' works when the client asked for both sync-token and resourcetype;
                            ' otherwise a lookup returns Nothing, the call throws, the Catch
                            ' swallows it and the extra response is left out.
                            addyBook.SelectSingleNode("d:propstat[d:status='HTTP/1.1 404 NOT FOUND']", n).SelectSingleNode("d:prop", n).RemoveChild(addyBook.SelectSingleNode("d:propstat/d:prop/d:sync-token", n))
                            XMLAppendChild(xmlResponse, addyBook.SelectSingleNode("d:propstat/d:prop", n), "sync-token", DAV_NAMESPACE_URI)
                            XMLAppendChild(xmlResponse, addyBook.SelectSingleNode("d:propstat/d:prop/d:resourcetype", n), "addressbook", CARDDAV_NAMESPACE_URI)
                            xmlResponse.SelectSingleNode("d:multistatus", n).AppendChild(addyBook)
                            Dim xml As String = xmlResponse.OuterXml
                            ' The copy made through text carries its own xmlns:d declaration; the
                            ' string replace removes it so the root's declaration applies, and
                            ' reloading rebuilds the document from the edited text.
                            xml = xml.Replace("<d:response xmlns:d=""DAV:"">", "<d:response>")
                            xmlResponse.LoadXml(xml)
                        Catch ex As Exception
                            Dim noop = 1
                        End Try
                    End If
                Next
            End If

            ' The 301 still carries the full multistatus body, with Location pointing at the
            ' rewritten href.
            If principalChanged Then
                ' Content-Length is the UTF-8 byte count of the XML, matching the UTF-8 charset
                ' that setupResponse sets.
                setupResponse(StatusCodes.MOVED_PERMANENTLY, System.Text.Encoding.UTF8.GetByteCount(xmlResponse.OuterXml), "text/xml")
                response.AddHeader("Location", thisHref)
            Else
                setupResponse(StatusCodes.MULTISTATUS, System.Text.Encoding.UTF8.GetByteCount(xmlResponse.OuterXml), "text/xml")
            End If

            ' Date and Expires both carry the current UTC time, so the response is already expired
            ' when sent.
            response.AddHeader("Date", Now.ToUniversalTime.ToString("ddd, d MMM yyyy H:mm:ss") & " GMT")
            response.AddHeader("Expires", Now.ToUniversalTime.ToString("ddd, d MMM yyyy H:mm:ss") & " GMT")
            response.AddHeader("Alternate-Protocol", "443:quic")
            response.AddHeader("X-Content-Type-Options", "nosniff")
            response.AddHeader("X-Frame-Options", "SAMEORIGIN")
            response.AddHeader("X-XSS-Protection", "1; mode=block")

            ' The response is logged before it is written.
            log("Response StatusCode: " & response.StatusCode & ". Body: " & xmlResponse.OuterXml, "PROPFIND", True)
            response.Write(xmlResponse.OuterXml)
        End If
    End Sub

    ''' <summary>
    ''' With a uid, builds "uid/folders/fName", e.g. ("default", "jdoe") gives
    ''' "jdoe/folders/default"; with an empty uid only fName comes back.
    ''' </summary>
    Private Function createUrlPath(ByVal fName As String, Optional ByVal uid As String = "") As String
        If uid.Length = 0 Then
            Return fName
        Else
            Return uid & "/folders/" & fName
        End If
    End Function

    Private Function getFullFolderList() As String
        Return endsWith(path) & "folders/"
    End Function

    Private Function getPrincipalPath() As String
        Return path.Substring(0, path.LastIndexOf("carddav/") + 8) & UrlDetails.userId
    End Function

    ''' <summary>
    ''' Serves an addressbook-multiget for one contact: it takes the first href, parses it into
    ''' UrlDetails, checks view rights on that folder and returns that contact's vCard as
    ''' address-data in a 207. Other hrefs in the request get no response.
    ''' </summary>
    Private Sub report()
        Dim xmlRequest As XmlDocument = loadRequestXML()
        Dim reportParms As New ReportParms(xmlRequest)
        Dim assignedPath As String
        Dim showDeclined As Boolean = False

        If Not reportParms.parmsLoaded Then
            setupResponse(StatusCodes.BAD_REQUEST)
            log("ReportParms empty", "REPORT")
            Return
        End If
        ' XPath uses the fixed prefixes from getXMLNamespaceManager, so it matches by namespace
        ' URI whatever prefixes the client chose; SelectSingleNode yields only the first href.
        assignedPath = xmlRequest.SelectSingleNode("card:addressbook-multiget/d:href", getXMLNamespaceManager(xmlRequest)).InnerText

        Dim xmlResponse As XmlDocument = New XmlDocument
        Dim responseRoot As XmlNode = setupResponseRootNode(xmlResponse)
        Dim responseNode As XmlNode = XMLAppendChild(xmlResponse, responseRoot, "response", DAV_NAMESPACE_URI)

        Dim calListNode As XmlNode

        UrlDetails.clear()
        parseURL(assignedPath)
        ' The folder is resolved from the href, not from the request path, using the owner key
        ' that parseURL just stored.
        Dim contactFolder As DataRow = getCMFolderByName(UrlDetails.folderName)

        If contactFolder Is Nothing Then
            setupResponse(StatusCodes.NOT_FOUND)
            Return
        End If

        ' Permissions come from the folder's owner and key; a user other than the owner needs
        ' CanView on that folder.
        checkSecurity(u.OverrideNull(contactFolder("UserKey"), 0L), u.OverrideNull(contactFolder("CMFolderKey"), 0L))
        If Not canView Then
            setupResponse(StatusCodes.FORBIDDEN)
            Return
        End If

        ' The client's href is echoed unchanged in the response.
        XMLAppendChild(xmlResponse, responseNode, "href", DAV_NAMESPACE_URI, assignedPath)

        d.RemoveParameters()
        d.AddParameter("Uid", UrlDetails.uid)
        d.AddParameter("CMFolderKey", contactFolder("CMFolderKey"))
        ' The uid is the last URL segment with ".vcf" removed by parseURL.
        Dim contact As DataRow = d.ExecuteDataRow("sptUserGetByUid")
        Dim vcard As String = ""

        Dim badProps As New Hashtable

        calListNode = XMLAppendChild(xmlResponse, responseNode, "propstat", DAV_NAMESPACE_URI)
        ' A missing contact still gives 207, with a propstat that has only a 404 status and no
        ' prop.
        If contact Is Nothing Then
            addPropStatusNotFound(xmlResponse, calListNode)
        Else
            Dim addrpropNode As XmlNode = XMLAppendChild(xmlResponse, calListNode, "prop", DAV_NAMESPACE_URI)
            addPropStatusOK(xmlResponse, calListNode)

            ' The etag is the LastModified value from FormatICSDate with "Z" removed and a fixed
            ' offset text appended, all inside quotes.
            XMLAppendChild(xmlResponse, addrpropNode, "getetag", DAV_NAMESPACE_URI, """" & u.FormatICSDate(contact("LastModified"), True, "-", ":").Replace("Z", "") & "-04:00""")
            vcard = generateVCard(contact)
            ' remove control char code 0
            Dim addrNode As XmlNode = XMLAppendChild(xmlResponse, addrpropNode, "address-data", CARDDAV_NAMESPACE_URI, vcard)
            ' XML 1.0 cannot represent character 0, so it must be stripped from the vCard text
            ' before OuterXml is serialised.
            addrNode.InnerText = Regex.Replace(addrNode.InnerText, "\0", "")
        End If
        ' No content type is passed, so this 207 goes out as application/xml, unlike the text/xml
        ' of propFind.
        setupResponse(StatusCodes.MULTISTATUS, System.Text.Encoding.UTF8.GetByteCount(xmlResponse.OuterXml))
        response.Write(xmlResponse.OuterXml)
        log("Response StatusCode: " & response.StatusCode & ". Body: " & xmlResponse.OuterXml, "REPORT", True)

    End Sub


    ''' <summary>
    ''' Stores an uploaded vCard in the folder named by the URL. It checks edit rights and that the
    ''' folder name matches, parses the body, then updates the contact if the duplicate check finds
    ''' it or adds a new one. Finally it records a uid mapping and answers 201 in both cases.
    ''' </summary>
    Private Sub put()

        Dim sc As New Core
        Dim sf As New Folder
        Dim c As Contact
        Dim newContact As Boolean = False

        UrlDetails.clear()
        parseURL(path)
        ' The folder row is used without a Nothing check, so an unknown folder makes the next line
        ' throw and processRequest answers 500.
        Dim contactFolder As DataRow = getCMFolderByName(UrlDetails.folderName)

        checkSecurity(u.OverrideNull(contactFolder("UserKey"), 0L), u.OverrideNull(contactFolder("CMFolderKey"), 0L))

        If canEdit Then
            ' If the decoded URL folder name differs from the stored name, nothing is saved and no
            ' status is set.
            If UrlDetails.folderName = u.OverrideNull(contactFolder("FolderName")) Then
                sc.init(userKey, companyKey, , "CardDav", New GALTEVIO.Modules.sales.Contact, New GALTEVIO.Modules.sales.Address(companyKey, , "tUser"))

                sf.applicationCMFolderKey = contactFolder("CMFolderKey")
                sf.folderName = contactFolder("FolderName")

                ' Turns the request body into a Contact; see initContact for which vCard fields
                ' are kept.
                c = initContact(body)
                d.RemoveParameters()
                d.AddParameter("FirstName", c.firstName)
                d.AddParameter("LastName", c.lastName)
                d.AddParameter("Email", c.email)
                d.AddParameter("Uid", c.uid)
                d.AddParameter("CMFolderKey", contactFolder("CMFolderKey"))
                ' The stored procedure's return value decides the path: for example 57 means an
                ' existing contact with key 57 that gets updated, and 0 means the contact is
                ' added.
                d.ExecNonQuery("sptUserDuplicateCheck")

                If d.ReturnValue > 0 Then
                    c.applicationItemKey = d.ReturnValue
                    sc.dorlemexUpdateContact(c, sf)
                Else
                    sc.dorlemexAddContact(c, sf)
                End If

                ' The mapping insert runs after both add and update, and ties the uid and folder
                ' to c.applicationItemKey, which the update path sets from ReturnValue.
                d.RemoveParameters()
                d.AddParameter("OwnerUserKey", userKey)
                d.AddParameter("CMFolderKey", contactFolder("CMFolderKey"))
                d.AddParameter("UserKey", c.applicationItemKey)
                d.AddParameter("Uid", c.uid)
                d.ExecNonQuery("sptUserMappingInsert")


                ' 201 is sent for updates as well as new contacts.
                setupResponse(StatusCodes.CREATED)
                log(StatusCodes.CREATED.ToString(), "PUT", True)
            End If
        Else
            setupResponse(StatusCodes.FORBIDDEN)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the contact named by the URL's uid, but only when the company preference
    ''' SyncDeletesContacts is 1 and the user may delete. Only the preference-off case sets a status
    ''' (403). A missing right or an unknown uid, as well as a successful delete, leave the response
    ''' status as it was.
    ''' </summary>
    Private Sub delete()
        Dim c As New Contact
        Dim sc As New Core
        sc.init(userKey, companyKey, , "CardDav", New GALTEVIO.Modules.sales.Contact, New GALTEVIO.Modules.sales.Address(companyKey, , "tUser"))

        UrlDetails.clear()
        ' The preference row is read for the authenticated company before the URL is parsed.
        Dim pref As DataRow = f.GetPreferenceRow(companyKey)
        parseURL(path)
        Dim contactFolder As DataRow = getCMFolderByName(UrlDetails.folderName)

        checkSecurity(u.OverrideNull(contactFolder("UserKey"), 0L), u.OverrideNull(contactFolder("CMFolderKey"), 0L))

        If u.OverrideNull(pref("SyncDeletesContacts"), 0L) = 1 Then
            If canDelete Then
                d.RemoveParameters()
                d.AddParameter("Uid", UrlDetails.uid)
                d.AddParameter("CMFolderKey", contactFolder("CMFolderKey"))

                Dim existingContact As DataRow = d.ExecuteDataRow("sptUserGetByUid")
                ' Success of the lookup is judged by d.Populated rather than by testing
                ' existingContact for Nothing.
                If d.Populated Then
                    c.applicationItemKey = existingContact("UserKey")

                    sc.dorlemexDeleteContact(c)
                    log(StatusCodes.OK.ToString(), "DELETE", True)
                End If
            End If
        Else
            setupResponse(StatusCodes.FORBIDDEN)
        End If
        Return
    End Sub

    ''' <summary>
    ''' The folder owner gets all three rights. For anyone else, view comes from the folder's
    ''' security row, edit from the user right editOtherContacts, and delete needs both edit and
    ''' deleteContacts. Example: a user with editOtherContacts but not deleteContacts gets canEdit
    ''' True and canDelete False, whatever the folder row says. If the security query returns no
    ''' row, reading CanView throws and processRequest answers 500.
    ''' </summary>
    Private Sub checkSecurity(ByVal ownerUserKey As Int64, ByVal cmFolderKey As Int64)
        If userKey <> ownerUserKey Then
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", cmFolderKey)
            d.AddParameter("@UserKey", userKey)

            Dim rights As DataRow = d.ExecuteDataRow("sptCMFolderSecurityGetUserRights")

            canView = u.DBBool(rights("CanView"))
            canEdit = f.GetUserRight(userKey, "editOtherContacts")
            If canEdit Then
                canDelete = f.GetUserRight(userKey, "deleteContacts")
            Else
                canDelete = False
            End If
        ElseIf userKey = ownerUserKey Then
            canView = True
            canEdit = True
            canDelete = True
        End If
    End Sub

    ''' <summary>
    ''' GET answers 200 with no body; contact data in this class goes out only through REPORT.
    ''' </summary>
    Private Sub getProcess()
        setupResponse(StatusCodes.OK)
        Return
    End Sub

    ''' <summary>
    ''' Maps a vCard onto a Contact. It picks the email, copies names, dates, organisation and
    ''' notes, and keeps the raw text when ProdId contains one producer marker. Only the first
    ''' number of each supported phone kind is taken, and the home and work addresses come from the
    ''' last matching entries. Phone kinds without a branch, such as home fax or work cell, are
    ''' dropped.
    ''' </summary>
    Private Function initContact(ByVal body As String) As Contact
        Dim c As New Contact
        Dim email As String = ""
        Dim phone As Global.GALTEVIO.Framework.Sync.vCard.PhoneNumber
        Dim hasBusinessPhone As Boolean = False
        Dim hasBusinessFax As Boolean = False
        Dim hasMobilePhone As Boolean = False
        Dim hasOtherPhone As Boolean = False
        Dim hasPager As Boolean = False

        Dim v As Global.GALTEVIO.Framework.Sync.vCard.VCard = VCardReader.ParseText(body)

        ' If several emails are marked preferred, the last one wins, e.g. a (pref), b (pref) gives
        ' b.
        For i As Int32 = 0 To v.Emails.Count - 1
            If v.Emails(i).Pref Then
                email = v.Emails(i).Address
            End If
        Next

        ' With no preferred email, the first listed email is used; with none at all, email stays
        ' "".
        If email = "" AndAlso v.Emails.Count > 0 Then
            email = v.Emails(0).Address
        End If

        c = New Contact
        c.anniversary = v.Anniversary
        c.birthday = v.Birthday
        c.company = v.Org
        c.firstName = v.GivenName
        c.title = v.Title
        c.lastName = v.Surname
        c.middleName = v.MiddleName
        c.department = v.Department
        c.spouse = v.Spouse
        c.email = email
        c.uid = v.Uid
        ' Turns the two-character escape \n in vCard notes into CRLF; generateVCard does the
        ' reverse when sending.
        If u.OverrideBlank(v.Note).Length > 0 Then
            c.notes = v.Note.Replace("\n", vbCrLf)
        Else
            c.notes = v.Note
        End If

        ' The raw vCard is kept only for this producer, and generateVCard later patches that
        ' stored text instead of building a new card.
        If v.ProdId.Contains("Apple Inc.") Then
            c.originalVCard = body
        End If

        For Each phone In v.Phones
            Select Case phone.HomeWorkTypes
                Case Global.GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.Home
                    Select Case phone.PhoneTypes
                        Case Global.GALTEVIO.Framework.Sync.vCard.PhoneTypes.Voice
                            ' Home voice numbers are tracked with hasOtherPhone, so only the first
                            ' one becomes homePhone.
                            If Not hasOtherPhone Then
                                c.homePhone = phone.Number
                                hasOtherPhone = True
                            End If
                    End Select

                Case Global.GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.Work
                    Select Case phone.PhoneTypes
                        Case Global.GALTEVIO.Framework.Sync.vCard.PhoneTypes.Voice
                            If Not hasBusinessPhone Then
                                c.businessPhone = phone.Number
                                hasBusinessPhone = True
                            End If
                        Case Global.GALTEVIO.Framework.Sync.vCard.PhoneTypes.Fax
                            If Not hasBusinessFax Then
                                c.businessFax = phone.Number
                                hasBusinessFax = True
                            End If
                    End Select

                ' Only cell and pager numbers without a home or work type are used.
                Case Global.GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.Unspecified
                    Select Case phone.PhoneTypes
                        Case Global.GALTEVIO.Framework.Sync.vCard.PhoneTypes.Cell
                            If Not hasMobilePhone Then
                                c.mobilePhone = phone.Number
                                hasMobilePhone = True
                            End If
                        Case Global.GALTEVIO.Framework.Sync.vCard.PhoneTypes.Pager
                            If Not hasPager Then
                                c.pager = phone.Number
                                hasPager = True
                            End If
                    End Select
            End Select
        Next

        ' No flags here, so a later address of the same type overwrites an earlier one; POBox is
        ' stored as the second street line and other address types are ignored.
        For Each addr In v.Addresses
            Select Case addr.HomeWorkType
                Case Global.GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.Home
                    c.homeAddressCity = addr.Locality
                    c.homeAddressStreet = addr.Street
                    c.homeAddressStreet2 = addr.POBox
                    c.homeAddressPostalCode = addr.Postcode
                    c.homeAddressState = addr.Region
                    c.homeAddressCountry = addr.Country
                Case Global.GALTEVIO.Framework.Sync.vCard.HomeWorkTypes.Work
                    c.businessAddressCity = addr.Locality
                    c.businessAddressStreet = addr.Street
                    c.businessAddressStreet2 = addr.POBox
                    c.businessAddressPostalCode = addr.Postcode
                    c.businessAddressState = addr.Region
                    c.businessAddressCountry = addr.Country
            End Select
        Next

        Return c
    End Function

    Private Function formatFolderName(ByVal folderName As String) As String
        Return folderName.Replace(" ", "_")
    End Function

    Private Function endsWith(ByVal value As String) As String
        Return u.EndsWith(value, "/")
    End Function

    ''' <summary>
    ''' Adds one propstat holding an empty element for each unrecognised prop, in that prop's own
    ''' namespace, followed by a 404 status. Nothing is added when the list is empty.
    ''' </summary>
    Private Sub addBadProps(ByVal badPropList As Hashtable, ByVal xmlResponse As XmlDocument, ByVal responseNode As XmlNode)
        Dim proplistNode As XmlNode
        Dim propstatNode As XmlNode
        Dim propNode As XmlNode
        Dim badPropLocalName As String
        Dim propName As String = ""
        If badPropList.Count > 0 Then
            proplistNode = XMLAppendChild(xmlResponse, responseNode, "propstat", DAV_NAMESPACE_URI)
            propstatNode = XMLAppendChild(xmlResponse, proplistNode, "prop", DAV_NAMESPACE_URI)
            For Each badPropListDictionary As DictionaryEntry In badPropList
                propNode = badPropListDictionary.Value
                badPropLocalName = propNode.LocalName
                ' A namespace that XMLAppendChild does not map gets an empty prefix.
                XMLAppendChild(xmlResponse, propstatNode, badPropLocalName, propNode.NamespaceURI)
            Next
            XMLAppendChild(xmlResponse, proplistNode, "status", DAV_NAMESPACE_URI, "HTTP/1.1 404 NOT FOUND")
        End If
    End Sub

    Private Sub addPropStatusOK(ByVal xmlResponse As XmlDocument, ByVal propstatNode As XmlNode)
        XMLAppendChild(xmlResponse, propstatNode, "status", DAV_NAMESPACE_URI, "HTTP/1.1 200 OK")
    End Sub

    Private Sub addPropStatusNotFound(ByVal xmlResponse As XmlDocument, ByVal propstatNode As XmlNode)
        XMLAppendChild(xmlResponse, propstatNode, "status", DAV_NAMESPACE_URI, "HTTP/1.1 404 NOT FOUND")
    End Sub

    ''' <summary>
    ''' Reads a REPORT body: the root name sets the report type, the d:prop children become
    ''' propList, and the d:href values ending in ".ics" become contactList keyed by their uid.
    ''' </summary>
    Private Class ReportParms
        Private xmlRequest As XmlDocument
        Private nsMgr As XmlNamespaceManager
        Private _contactList As Hashtable
        Private _propList As Hashtable
        Private _filterList As Hashtable
        Private _parmsLoaded As Boolean = False
        Private _reportType As reportTypes
        Private u As New Framework.Utilities
        Enum reportTypes
            UNKNOWN = 0
            QUERY
            MULTI_GET
        End Enum

        Public propNode As XmlNode
        Public filterNode As XmlNode
        Public startDate As DateTime
        Public endDate As DateTime

        Public Sub New(ByVal xmlRequest As XmlDocument)
            Me.xmlRequest = xmlRequest
            ' An empty or unparseable body leaves DocumentElement Nothing, so reading LocalName
            ' throws and processRequest answers 500.
            Dim rootNode As XmlElement = Me.xmlRequest.DocumentElement()
            Dim contactURI As String

            ' Any other root name leaves the type at UNKNOWN (0).
            Select Case rootNode.LocalName.ToLower()
                Case "addressbook-query"
                    _reportType = reportTypes.QUERY
                Case "addressbook-multiget"
                    _reportType = reportTypes.MULTI_GET
            End Select

            nsMgr = getXMLNamespaceManager(Me.xmlRequest)
            propNode = rootNode.SelectSingleNode("d:prop", nsMgr)

            Dim contactNodeList As XmlNodeList = rootNode.SelectNodes("d:href", nsMgr)

            If contactNodeList.Count > 0 Then
                _contactList = New Hashtable

                For Each contactNode As XmlNode In contactNodeList
                    ' hrefs without ".ics" give an empty uid and are skipped; two hrefs with the
                    ' same uid make Add throw.
                    contactURI = getCalendarUID(contactNode.InnerText)
                    If contactURI.Length > 0 Then _contactList.Add(contactURI, contactNode.InnerText)
                Next
            End If

            loadProps()

            ' Set True whenever the constructor runs to the end.
            _parmsLoaded = True
        End Sub

        Public ReadOnly Property parmsLoaded() As Boolean
            Get
                Return _parmsLoaded
            End Get
        End Property

        ''' <summary>
        ''' Never returns Nothing: callers get an empty table when the request had no hrefs.
        ''' </summary>
        Public ReadOnly Property contactList() As Hashtable
            Get
                If _contactList Is Nothing Then
                    Return New Hashtable
                Else
                    Return _contactList
                End If
            End Get
        End Property

        Public ReadOnly Property propList() As Hashtable
            Get
                Return _propList
            End Get
        End Property

        Public ReadOnly Property reportType() As reportTypes
            Get
                Return _reportType
            End Get
        End Property

        Public ReadOnly Property filterList() As Hashtable
            Get
                Return _filterList
            End Get
        End Property

        ''' <summary>
        ''' Takes the last path segment, URL-decodes it and cuts it at ".ics": "/a/b/Foo%20Bar.ics"
        ''' gives "Foo Bar". Without ".ics", or when the segment starts with it (index 0), "" is
        ''' returned.
        ''' </summary>
        Private Function getCalendarUID(ByVal url As String) As String
            Dim locOffset As Integer = url.LastIndexOf("/")
            url = url.Substring(locOffset + 1)
            url = HttpUtility.UrlDecode(url)
            Dim exts() As String = New String() {".ics"}
            Dim i As Integer
            For Each ext In exts
                i = url.IndexOf(ext)
                If i > 0 Then
                    Return (url.Substring(0, i))
                End If
            Next
            Return ""
        End Function


        ''' <summary>
        ''' An absent d:prop leaves propList empty; props are keyed by local name, so two with the
        ''' same local name make Add throw.
        ''' </summary>
        Private Sub loadProps()
            _propList = New Hashtable

            If propNode Is Nothing Then
                Return
            End If

            For Each propFindNode As XmlNode In propNode.ChildNodes
                If u.OverrideBlank(propFindNode.LocalName).Length > 0 Then
                    _propList.Add(propFindNode.LocalName, propFindNode)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Reads a PROPFIND body. The root must have local name propfind, in any namespace, and the
    ''' d:prop children are collected into propList. parmsLoaded is True only when that root is
    ''' found and the props are loaded.
    ''' </summary>
    Private Class PropFindParms
        Private xmlRequest As XmlDocument
        Private nsMgr As XmlNamespaceManager
        Private _parmsLoaded As Boolean = False
        Private _propList As Hashtable
        Private u As New Framework.Utilities

        Public propNode As XmlNode

        Public Sub New(ByVal xmlRequest As XmlDocument)
            Dim rootNode As XmlElement

            Me.xmlRequest = xmlRequest
            rootNode = Me.xmlRequest.DocumentElement()

            ' An empty or unparseable body gives a document with no root, so parmsLoaded stays
            ' False.
            If rootNode Is Nothing Then
                Return
            ElseIf rootNode.LocalName() <> "propfind" Then
                Return
            End If

            nsMgr = getXMLNamespaceManager(Me.xmlRequest)

            ' A propfind without a d:prop child, such as allprop, leaves propNode Nothing, and
            ' loadProps then throws.
            propNode = rootNode.SelectSingleNode("d:prop", nsMgr)

            _parmsLoaded = loadProps()
        End Sub

        Public ReadOnly Property propList() As Hashtable
            Get
                Return _propList
            End Get
        End Property

        Public ReadOnly Property parmsLoaded() As Boolean
            Get
                Return _parmsLoaded
            End Get
        End Property

        Private Function loadProps() As Boolean
            _propList = New Hashtable
            For Each propListNode As XmlNode In propNode.ChildNodes
                If u.OverrideBlank(propListNode.LocalName).Length > 0 Then
                    ' A second prop with the same local name is keyed by its qualified Name
                    ' instead, e.g. "displayname" then "C:displayname"; a third with the same Name
                    ' would make Add throw. propFind matches on the node's LocalName, so both take
                    ' the same branch.
                    If Not _propList.Contains(propListNode.LocalName) Then
                        _propList.Add(propListNode.LocalName, propListNode)
                    Else
                        _propList.Add(propListNode.Name, propListNode)
                    End If
                End If
            Next

            Return True
        End Function

    End Class

    ''' <summary>
    ''' Splits the part after "/carddav/" into user id, folders flag, folder name and uid, then
    ''' looks up the owner's key. Example: "/app/carddav/jdoe/folders/Work%20Contacts/abc.vcf" gives
    ''' userId "jdoe", folders True, folderName "Work Contacts" and uid "abc". The path must reach
    ''' at least one character past "/carddav", or Substring throws.
    ''' </summary>
    Private Sub parseURL(ByVal url As String)
        Dim cleanUrl As String = url.Substring(url.LastIndexOf("/carddav") + 9, url.Length - (url.LastIndexOf("/carddav") + 9))

        ' An empty remainder, as for "/app/carddav/", leaves every UrlDetails field as clear set
        ' it.
        If cleanUrl.Length > 0 Then
            ' One trailing slash is dropped so that Split does not produce an empty last segment.
            If cleanUrl.Substring(cleanUrl.Length - 1, 1) = "/" Then
                cleanUrl = cleanUrl.Substring(0, cleanUrl.Length - 1)
            End If

            Dim ar As Array

            Dim ownerKey As Int64 = 0

            ar = cleanUrl.Split("/")
            UrlDetails.userId = ar(0)
            ' Any second segment sets folders True; its text is not checked.
            If ar.Length > 1 Then
                UrlDetails.folders = True
            Else
                UrlDetails.folders = False
            End If
            If ar.Length > 2 Then
                UrlDetails.folderName = HttpUtility.UrlDecode(ar(2))
            Else
                UrlDetails.folderName = ""
            End If

            If ar.Length > 3 Then
                ' Every ".vcf" in the segment is removed, not only a suffix.
                UrlDetails.uid = CStr(ar(3)).Replace(".vcf", "")
            Else
                UrlDetails.uid = ""
            End If


            ' The "public" id and an empty id skip the owner lookup, as does an unknown id, and
            ' ownerKey stays 0 in all three cases.
            If UrlDetails.userId.ToLower <> "public" And UrlDetails.userId.Length > 0 Then
                d.RemoveParameters()
                d.AddParameter("UserID", UrlDetails.userId)

                Dim owner As DataRow = d.ExecuteDataRow("sptUserGetByID")
                If owner IsNot Nothing Then ownerKey = owner("UserKey")
            End If
            UrlDetails.ownerKey = ownerKey
        End If
    End Sub

    ''' <summary>
    ''' The lookup uses UrlDetails.ownerKey, so parseURL must run first; the folder is also scoped
    ''' to the authenticated company and the tUser entity.
    ''' </summary>
    Private Function getCMFolderByName(ByVal folderName As String) As DataRow
        d.RemoveParameters()
        d.AddParameter("CompanyKey", companyKey)
        d.AddParameter("UserKey", UrlDetails.ownerKey)
        d.AddParameter("Entity", "tUser")
        d.AddParameter("FolderName", folderName)
        Return d.ExecuteDataRow("sptCMFolderGetByName")
    End Function


    ''' <summary>
    ''' Sets the status, the content type and the UTF-8 charset on each call. Content-Length is
    ''' added only when positive, so callers that send no body pass 0. The length must be a UTF-8
    ''' byte count, not a string length: "é" is one character but two bytes.
    ''' </summary>
    Private Sub setupResponse(Optional ByVal statusCode As StatusCodes = StatusCodes.MULTISTATUS, Optional ByVal contentLength As Integer = 0, Optional ByVal contentType As String = "application/xml")
        response.StatusCode = statusCode
        response.ContentType = contentType
        response.Charset = "UTF-8"
        Dim secure As Boolean = request.IsSecureConnection
        If secure Then

        End If
        If contentLength > 0 Then response.AddHeader("Content-Length", contentLength)
    End Sub

    ''' <summary>
    ''' Drops one trailing character 0 before parsing. On an XmlException the empty document is
    ''' returned, and callers detect failure by its missing DocumentElement. A body that is only a
    ''' character 0 also gives an empty document.
    ''' </summary>
    Private Function loadRequestXML() As XmlDocument
        Dim xml As New XmlDocument

        Try
            If Asc(body.Substring(body.Length - 1, 1)) = 0 Then
                If body.Substring(0, body.Length - 1) <> "" Then
                    xml.LoadXml(body.Substring(0, body.Length - 1))
                End If
            Else
                xml.LoadXml(body)
            End If

            Return xml
        Catch ex As XmlException
            Return xml
        End Try
    End Function

    ''' <summary>
    ''' Appends the value and a CRLF, so every vCard line ends in CRLF as parseVCard expects.
    ''' </summary>
    Private Sub AddLine(ByRef vCardInfo As String, ByVal Value As String)
        vCardInfo = vCardInfo & Value & vbCrLf
    End Sub

    ''' <summary>
    ''' Builds the vCard text for a contact row. When the row holds an original vCard, the current
    ''' column values are patched into it line by line with replaceVCard. Otherwise a vCard 3.0 is
    ''' written from the columns alone. Names and email drop character code 11, streets replace it
    ''' with a space, and CRLF in comments becomes \n.
    ''' </summary>
    Private Function generateVCard(ByVal contactItem As DataRow) As String
        ' vCard starts as Nothing; VB string concatenation treats Nothing as "", so the first
        ' AddLine works.
        Dim vCard As String

        If u.OverrideNull(contactItem("OriginalVCard")).Length > 0 Then
            vCard = CStr(contactItem("OriginalVCard"))
            ' Removes one exact PRODID line, including its CRLF, from the stored card.
            vCard = vCard.Replace("PRODID:-//Apple Inc.//Address Book 6.1.3//EN" & vbCrLf, "")
            ' N is written as "Last;First;;;", e.g. "Doe;Jane;;;".
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("LastName")).Replace(Chr(11), "") & ";" & u.OverrideNull(contactItem("FirstName")).Replace(Chr(11), "") & ";;;", "N:", True)
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Birthday")), "BDAY;value=date:", True)
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("FirstName")).Replace(Chr(11), "") & " " & u.OverrideNull(contactItem("LastName")).Replace(Chr(11), ""), "FN:", True)
            ' The ":" separator is passed so that the search prefix can include the parameter
            ' list: a line like "EMAIL;type=INTERNET;type=WORK:old value" becomes the same prefix
            ' plus ":" and the new value.
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Email")).Replace(Chr(11), ""), "EMAIL;type=INTERNET;type=WORK", True, ":")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Title")), "TITLE:", True)
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Fax")), "TEL;type=WORK;type=FAX", True, ":")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Pager")), "TEL;type=PAGER", True, ":")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Phone1")), "TEL;type=WORK;type=VOICE", True, ":")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Phone2")), "TEL;type=HOME;type=VOICE", True, ":")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Cell")), "TEL;type=CELL;type=VOICE", True, ":")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("UserCompanyName")), "ORG:", True)
            ' The joined address always contains "; " separators, e.g. "; ; ; ; " for all-blank
            ' parts, so it is never empty and the ADR line is always written. Matching ignores
            ' line starts here, and ": ;;" puts the empty PO box and extended fields first.
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("HomeAddressStreet")).Replace(Chr(11), " ") & "; " & u.OverrideNull(contactItem("homeAddressCity")) & "; " & u.OverrideNull(contactItem("HomeAddressState")) & "; " & u.OverrideNull(contactItem("HomeAddressPostalCode")) & "; " & u.OverrideNull(contactItem("HomeAddressCountry")), "ADR;type=HOME", False, ": ;;")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("OtherAddressStreet")).Replace(Chr(11), " ") & "; " & u.OverrideNull(contactItem("OtherAddressCity")) & "; " & u.OverrideNull(contactItem("OtherAddressState")) & "; " & u.OverrideNull(contactItem("OtherAddressPostalCode")) & "; " & u.OverrideNull(contactItem("OtherAddressCountry")), "ADR;type=OTHER", False, ": ;;")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("BusinessAddressStreet")).Replace(Chr(11), " ") & "; " & u.OverrideNull(contactItem("BusinessAddressCity")) & "; " & u.OverrideNull(contactItem("BusinessAddressState")) & "; " & u.OverrideNull(contactItem("BusinessAddressPostalCode")) & "; " & u.OverrideNull(contactItem("BusinessAddressCountry")), "ADR;type=WORK", False, ": ;;")
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Uid")), "UID:", True)
            vCard = replaceVCard(vCard, u.FormatICSDate(CDate(u.OverrideNull(contactItem("LastModified"))), True, "-", ":"), "REV:", True)
            vCard = replaceVCard(vCard, u.OverrideNull(contactItem("Comments")).Replace(vbCrLf, "\n"), "NOTE:", True)

        Else

            AddLine(vCard, "BEGIN:VCARD")
            AddLine(vCard, "VERSION:3.0")
            AddLine(vCard, "N:" & u.OverrideNull(contactItem("LastName")).Replace(Chr(11), "") & ";" & u.OverrideNull(contactItem("FirstName")).Replace(Chr(11), "") & ";;;")
            ' A blank birthday gives an empty "BDAY:" line.
            AddLine(vCard, "BDAY:" & formatVCardDate(u.OverrideNull(contactItem("Birthday"))))
            AddLine(vCard, "TEL;TYPE=FAX:" & u.OverrideNull(contactItem("Fax")))
            AddLine(vCard, "TEL;TYPE=PAGER:" & u.OverrideNull(contactItem("Pager")))
            AddLine(vCard, "TEL;TYPE=WORK,PREF:" & u.OverrideNull(contactItem("Phone1")))
            AddLine(vCard, "FN:" & u.OverrideNull(contactItem("FirstName")).Replace(Chr(11), "") & " " & u.OverrideNull(contactItem("LastName")).Replace(Chr(11), ""))
            AddLine(vCard, "EMAIL;INTERNET:" & u.OverrideNull(contactItem("Email")).Replace(Chr(11), ""))
            AddLine(vCard, "TITLE:" & u.OverrideNull(contactItem("Title")))
            AddLine(vCard, "TEL;TYPE=HOME:" & contactItem("Phone2"))
            AddLine(vCard, "TEL;TYPE=CELL:" & u.OverrideNull(contactItem("Cell")))
            AddLine(vCard, "ORG:" & u.OverrideNull(contactItem("UserCompanyName")))
            AddLine(vCard, "ADR;TYPE=HOME: ;;" & u.OverrideNull(contactItem("HomeAddressStreet")).Replace(Chr(11), " ") & "; " & u.OverrideNull(contactItem("homeAddressCity")) & "; " & u.OverrideNull(contactItem("HomeAddressState")) & "; " & u.OverrideNull(contactItem("HomeAddressPostalCode")) & "; " & u.OverrideNull(contactItem("HomeAddressCountry")))
            AddLine(vCard, "ADR;TYPE=OTHER: ;;" & u.OverrideNull(contactItem("OtherAddressStreet")).Replace(Chr(11), " ") & "; " & u.OverrideNull(contactItem("OtherAddressCity")) & "; " & u.OverrideNull(contactItem("OtherAddressState")) & "; " & u.OverrideNull(contactItem("OtherAddressPostalCode")) & "; " & u.OverrideNull(contactItem("OtherAddressCountry")))
            AddLine(vCard, "ADR;TYPE=WORK: ;;" & u.OverrideNull(contactItem("BusinessAddressStreet")).Replace(Chr(11), " ") & "; " & u.OverrideNull(contactItem("BusinessAddressCity")) & "; " & u.OverrideNull(contactItem("BusinessAddressState")) & "; " & u.OverrideNull(contactItem("BusinessAddressPostalCode")) & "; " & u.OverrideNull(contactItem("BusinessAddressCountry")))
            AddLine(vCard, "UID:" & u.OverrideNull(contactItem("Uid")))
            AddLine(vCard, "REV:" & u.FormatICSDate(CDate(u.OverrideNull(contactItem("LastModified"))), True, "-", ":"))
            AddLine(vCard, "NOTE:" & u.OverrideNull(contactItem("Comments")).Replace(vbCrLf, "\n"))
            AddLine(vCard, "END:VCARD")
            ' An extra CRLF follows END:VCARD.
            vCard = vCard & vbCrLf

        End If
        Return vCard
    End Function

    ''' <summary>
    ''' Replaces or adds one property line in a stored vCard. An empty value leaves the card
    ''' unchanged, so a cleared column keeps its old line. If the prefix is found, the whole line is
    ''' swapped for prefix, separator and value, and String.Replace changes every identical copy of
    ''' that line. Otherwise the new line is inserted before the last END:VCARD. Example:
    ''' "TITLE:Old" with value "New" becomes "TITLE:New".
    ''' </summary>
    Private Function replaceVCard(ByVal orgVCard As String, ByVal wjVal As Object, ByVal vcardIdx As String, ByVal includeVbCrlf As Boolean, Optional ByVal seperator As String = "") As String
        Dim newVal As String = vcardIdx
        Dim wjStrVal As String = wjVal

        If wjStrVal.Length > 0 Then
            If includeVbCrlf Then
                ' Searching for CRLF plus the prefix only matches the property at the start of a
                ' line; a match at index 0 counts as not found.
                If orgVCard.IndexOf(vbCrLf & newVal) > 0 Then
                    orgVCard = orgVCard.Replace(parseVCard(orgVCard, newVal, includeVbCrlf), newVal & seperator & wjStrVal)
                Else
                    orgVCard = orgVCard.Insert(orgVCard.LastIndexOf("END:VCARD"), newVal & seperator & wjStrVal & vbCrLf)
                End If
            Else
                If orgVCard.IndexOf(newVal) > 0 Then
                    orgVCard = orgVCard.Replace(parseVCard(orgVCard, newVal, includeVbCrlf), newVal & seperator & wjStrVal)
                Else
                    orgVCard = orgVCard.Insert(orgVCard.LastIndexOf("END:VCARD"), newVal & seperator & wjStrVal & vbCrLf)
                End If
            End If
        End If

        Return orgVCard
    End Function

    ''' <summary>
    ''' Returns the text from the matched property up to, but not including, the next CRLF: for idx
    ''' "TITLE:" in "...\r\nTITLE:Old\r\nEND:VCARD" it gives "TITLE:Old". The +2 skips the CRLF
    ''' found before the property, and the line must be followed by a CRLF.
    ''' </summary>
    Private Function parseVCard(ByVal vcard As String, ByVal idx As String, Optional ByVal includeVCrLf As Boolean = False) As String
        Dim txt As String

        If includeVCrLf Then
            txt = vcard.Substring(vcard.IndexOf(vbCrLf & idx) + 2, vcard.Length - (vcard.IndexOf(vbCrLf & idx) + 2))
        Else
            txt = vcard.Substring(vcard.IndexOf(idx), vcard.Length - vcard.IndexOf(idx))
        End If

        txt = txt.Substring(0, txt.IndexOf(vbCrLf))

        Return txt

    End Function

    ''' <summary>
    ''' "" stays ""; anything else is parsed with the current culture and written as yyyy-MM-dd,
    ''' e.g. "3/15/1980" gives "1980-03-15" under a culture that reads the month first.
    ''' </summary>
    Private Function formatVCardDate(ByVal dte As String) As String
        If dte = "" Then
            Return ""
        Else
            Return DateTime.Parse(dte).ToString("yyyy-MM-dd")
        End If
    End Function

    ''' <summary>
    ''' Picks the prefix that setupResponseRootNode declares for the namespace URI, so child
    ''' elements share the root's declarations; an unmapped URI gets an empty prefix.
    ''' </summary>
    Private Function XMLAppendChild(ByVal doc As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode, ByVal childName As String, Optional ByVal namespaceURI As String = "DAV:", Optional ByVal value As String = "", Optional ByVal CDATA As Boolean = False) As System.Xml.XmlElement
        Dim prefix As String = ""

        Select Case namespaceURI
            Case CARDDAV_NAMESPACE_URI

                prefix = "card"
            Case DAV_NAMESPACE_URI
                prefix = "d"
            Case CAL_NAMESPACE_URI
                prefix = "cal"
            Case ICAL_NAMESPACE_URI
                prefix = "ical"
            Case SERVER_NAMESPACE_URI
                prefix = "cs"
            Case ME_DOT_COM_NAMESPACE_URI
                prefix = "ns2"
            Case Else
        End Select

        Return u.XMLAppendChild(doc, node, childName, prefix, namespaceURI, value, CDATA)
    End Function

    ''' <summary>
    ''' Copies the local name and namespace URI from a request node, so the response element keeps
    ''' the client's namespace; a prop in the CardDAV namespace comes back with prefix card.
    ''' </summary>
    Private Function XMLAppendChild(ByVal doc As System.Xml.XmlDocument, ByVal node As System.Xml.XmlNode, ByVal copyNode As XmlNode, Optional ByVal value As String = "", Optional ByVal CDATA As Boolean = False) As System.Xml.XmlElement
        Return XMLAppendChild(doc, node, copyNode.LocalName, copyNode.NamespaceURI, value, CDATA)
    End Function

    ''' <summary>
    ''' Fixed prefixes for XPath over request documents, independent of the client's own prefixes;
    ''' it is Shared so that the nested parameter classes can call it.
    ''' </summary>
    Public Shared Function getXMLNamespaceManager(ByVal xmlRequest As XmlDocument) As XmlNamespaceManager
        Dim ns As New XmlNamespaceManager(xmlRequest.NameTable)
        ns.AddNamespace("card", CARDDAV_NAMESPACE_URI)
        ns.AddNamespace("d", DAV_NAMESPACE_URI)
        ns.AddNamespace("cal", CAL_NAMESPACE_URI)
        ns.AddNamespace("ical", ICAL_NAMESPACE_URI)
        ns.AddNamespace("cs", SERVER_NAMESPACE_URI)
        Return ns
    End Function

    ''' <summary>
    ''' Creates the d:multistatus document element and declares five namespace prefixes on it;
    ''' elements added later with XMLAppendChild use the same prefixes.
    ''' </summary>
    Private Function setupResponseRootNode(ByRef xmlResponse As XmlDocument) As XmlNode
        Dim responseRoot As XmlNode
        responseRoot = xmlResponse.CreateElement("d", "multistatus", DAV_NAMESPACE_URI)

        u.XMLSetAttrValue(xmlResponse, responseRoot, "xmlns:d", DAV_NAMESPACE_URI)
        u.XMLSetAttrValue(xmlResponse, responseRoot, "xmlns:card", CARDDAV_NAMESPACE_URI)
        u.XMLSetAttrValue(xmlResponse, responseRoot, "xmlns:cal", CAL_NAMESPACE_URI)
        u.XMLSetAttrValue(xmlResponse, responseRoot, "xmlns:ical", ICAL_NAMESPACE_URI)
        u.XMLSetAttrValue(xmlResponse, responseRoot, "xmlns:cs", SERVER_NAMESPACE_URI)
        xmlResponse.AppendChild(responseRoot)
        Return responseRoot
    End Function

    ''' <summary>
    ''' Writes one log row with the request's guid, user key, IP, path and verb, falling back to
    ''' PATH_INFO while path is empty. It reuses d and clears its parameters first, so it must not
    ''' be called while a query's parameters are being built.
    ''' </summary>
    Private Sub log(ByVal msg As String, Optional ByVal verb As String = "", Optional ByVal isResponse As Boolean = False)
        Dim pth As String
        If path.Length = 0 Then
            pth = HttpContext.Current.Request.ServerVariables("PATH_INFO")
        Else
            pth = Me.path
        End If

        With d
            .RemoveParameters()
            .AddParameter("CardDavLogKey", Me.guid)
            .AddParameter("UserKey", Me.userKey)
            .AddParameter("IP", Me.ip)
            .AddParameter("Path", pth)
            .AddParameter("Verb", verb)
            .AddParameter("Message", msg & vbCrLf)
            .AddParameter("IsResponse", isResponse)
            .ExecNonQuery("sptCardDavLogInsert")
        End With
    End Sub


End Class

End Namespace
