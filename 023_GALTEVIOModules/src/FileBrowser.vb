' Serves remote-object requests from a client file browser: each public function takes an ASObject
' request, validates it, acts on a remote file store or on database tables, and returns the shared
' response. The overridden initRequest reads path, folderID and webDAVServerOptions from the
' request and builds the wd connection. Functions that call MyBase.initRequest directly leave wd
' unset and instead build their own connection objects or work through Functions and the database.
' File operations log events through Functions.LogEvent, the upload functions record file rows and
' e-mail recipients, and the security functions write per-group and per-user folder permissions
' through stored procedures.
Imports GALTEVIO.Framework
Imports System.Web
Imports com.TheSilentGroup.Fluorine

''' <summary>
''' Per-request state lives in the fields below and is filled by the overridden initRequest, so a
''' function must initialise through it before touching wd, path or folderID.
''' </summary>
Public Class FileBrowser
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Folder path taken from the request's path parameter; only the overridden initRequest sets
    ''' it, so it stays empty in functions that use MyBase.initRequest.
    ''' </summary>
    Dim path As String = ""
    ''' <summary>
    ''' Provider folder identifier sent next to path to folder listing and folder creation; like
    ''' path, it is only filled by the overridden initRequest.
    ''' </summary>
    Dim folderID As String = ""
    ''' <summary>
    ''' Built by getWebDAV during the overridden initRequest; setResponse checks it for Nothing
    ''' because functions that use MyBase.initRequest never create it.
    ''' </summary>
    Dim wd As WebDAV
    ''' <summary>
    ''' Serialised server options sent by the client and handed to the WebDAV constructor in
    ''' getWebDAV.
    ''' </summary>
    Dim webDAVServerOptions As String = ""
    Dim metaDAta As ASObject

    ''' <summary>
    ''' Runs the base validation first and only reads parameters and builds wd when it succeeds; on
    ''' failure callers return the response at once, so wd is never used when validation failed.
    ''' </summary>
    Public Overrides Function initRequest(request As ASObject, Optional validateTicket As Boolean = True, Optional validateClientLogin As Boolean = False) As Boolean
        Dim ok As Boolean = MyBase.initRequest(request, validateTicket, validateClientLogin)
        If ok Then
            path = u.OverrideBlank(parms("path"))
            folderID = u.OverrideBlank(parms("folderID"))
            webDAVServerOptions = u.OverrideBlank(parms("webDAVServerOptions"))
            ' Must come after webDAVServerOptions is read, because getWebDAV passes that field to
            ' the constructor.
            wd = getWebDAV()
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Adds the last raw reply from the store when a connection exists, stamps the end time and
    ''' returns the shared response; the public functions finish here except when they return early.
    ''' </summary>
    Protected Overrides Function setResponse() As ASObject
        If wd IsNot Nothing Then response("rawResponse") = wd.rawResponse
        setEndTime()
        Return response
    End Function

    Private Function getWebDAV() As WebDAV
        ' A blank or missing projectKey becomes 0, which selects the company-level constructor
        ' below.
        Dim onboardingProjectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        ' Example: projectKey "57" gives 57 > 0, so the connection is opened for that project with
        ' the options and a trailing 0; a value of 0 falls to the overload without a project.
        If onboardingProjectKey > 0 Then
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, onboardingProjectKey, webDAVServerOptions, 0)
        Else
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, webDAVServerOptions)
        End If
    End Function

    ''' <summary>
    ''' Uses only base initialisation, so no wd is created; returns the options string stored for
    ''' the company and the requested office, where a blank officeKey becomes 0.
    ''' </summary>
    Public Function getWebDAVServerURL(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim f As New Functions
        response("webDAVServerOptions") = f.GetWebDAVServerOptions(companyKey, u.OverrideBlank(parms("officeKey"), 0, "")).optionsString
        Return setResponse()
    End Function

    ''' <summary>
    ''' Parses the options string sent by the client. For an Amazon store the key pair comes from
    ''' decrypting the stored auth token and splitting it; otherwise the DORLEMEXAmazonWebDAV object
    ''' supplies both keys and also a path prefix, returned as amazonPathPrefix.
    ''' </summary>
    Public Function getAmazonKeys(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim serverOptions As New WebDAVServerOptions(u.OverrideBlank(parms("serverOptions")))
        If serverOptions.isAmazon Then
            Dim aWebDAV As New AmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, serverOptions, Nothing)
            aWebDAV.splitAccessKeys(u.Decrypt(serverOptions.authToken))
            response("ak") = aWebDAV.accessKey
            response("sak") = aWebDAV.secretAccessKey
        Else
            Dim wmjaWebDAV As New DORLEMEXAmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, serverOptions, Nothing)
            response("ak") = wmjaWebDAV.accessKey
            response("sak") = wmjaWebDAV.secretAccessKey
            response("amazonPathPrefix") = wmjaWebDAV.pathPrefix
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds a Box connection from client-sent options and returns the access code it reports for
    ''' the code the client supplied.
    ''' </summary>
    Public Function getBoxAccessCode(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim serverOptions As New WebDAVServerOptions(u.OverrideBlank(parms("serverOptions")))
        Dim box As New BoxWebDav(userKey, companyKey, HttpContext.Current.Server, serverOptions, Nothing)
        response("accessCode") = box.getCurrentAccessCode(u.OverrideBlank(parms("accessCode")))
        Return setResponse()
    End Function

    Public Function createBoxAttachmentFolder(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        ' Unlike getBoxAccessCode, the server options come from the company's stored settings
        ' through the inherited f rather than from the request; the new folder's identifier is
        ' returned as folderID.
        Dim box As New BoxWebDav(userKey, companyKey, HttpContext.Current.Server, f.GetWebDAVServerOptions(companyKey), Nothing)
        response("folderID") = box.createAttachmentFolder(u.OverrideBlank(parms("attachmentFolder")))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the project row, converted to an ASObject, for projectKey; a blank key becomes 0.
    ''' </summary>
    Public Function getProjectData(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim f As New Functions
        response("project") = getASObjectFromDataRow(f.GetProjectRow(u.OverrideBlank(parms("projectKey"), 0, "")))
        Return setResponse()
    End Function

    Public Function getDownloadLink(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' The path parameter is read again here rather than through the path field, though both
        ' come from the same request value.
        response("link") = wd.getDownloadLink(u.OverrideBlank(parms("path")))
        Return setResponse()
    End Function

    Public Function getFolder(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' The project and client properties are copied from wd after the listing call; rawResponse
        ' is written here and again by setResponse.
        response("items") = wd.getFolderItems(path, folderID)
        response("rawResponse") = wd.rawResponse
        response("projectNumber") = wd.projectNumber
        response("projectName") = wd.projectName
        response("clientID") = wd.clientID
        response("clientName") = wd.clientName
        response("filesArchived") = wd.filesArchived
        ' The security list is added only when returnSecurity is true; a blank value defaults to
        ' False.
        If u.OverrideBlank(parms("returnSecurity"), False, "") Then response("securityList") = wd.secList.rawList
        Return setResponse()
    End Function

    Public Function getFolderList(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        response("folderList") = wd.getFolderList(path)
        Return setResponse()
    End Function

    Public Function getFileInfo(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' The item parameter is passed exactly as received, without OverrideBlank.
        response("fileInfo") = wd.getFileInfo(parms("item"))
        Return setResponse()
    End Function

    Public Function getDropboxThumbnail(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Asks the connection for a thumbnail URL of item inside the current path at the requested
        ' iconSize.
        response("dropBoxThumbnailURL") = wd.getDropboxThumbnail(path, parms("item"), u.OverrideBlank(parms("iconSize")))
        Return setResponse()
    End Function

    Public Function getDropboxUploadURL(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Returns an upload URL for fileName inside the current path.
        response("dropBoxUploadURL") = wd.getDropboxUploadURL(path, u.OverrideBlank(parms("fileName")))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Handles three cases: folders, items picked from search results, and files in the current
    ''' folder. Each successful delete writes a LogEvent entry naming the project number and the
    ''' full path.
    ''' </summary>
    Public Function delete(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim f As New Functions
        Dim itemID As String = u.OverrideBlank(parms("itemID"))
        If u.OverrideBlank(parms("itemType")) = "folder" Then
            ' Folder deletion needs a project-scoped connection; with projectKey 0 the error is
            ' returned at once, before setResponse, so no end time or rawResponse is added.
            If wd.projectKey = 0 Then
                appendError("Unable to delete folder")
                Return response
            End If
            ' The full folder path is wd.pathEndsWith(path) followed by itemName, and the item ID
            ' is passed as well.
            wd.deleteFolder(wd.pathEndsWith(path) & u.OverrideBlank(parms("itemName")), itemID)
            f.LogEvent(userKey, "WebDav", 0, "Folder Deleted", wd.projectKey, "On project " & wd.projectNumber & ", folder " & wd.pathEndsWith(path) & u.OverrideBlank(parms("itemName")) & " was deleted")
        Else
            Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath"))
            Dim searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
            ' Either a search-result path or a search-result ID is enough to treat the item as
            ' coming from search.
            If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                ' Search results carry a path relative to the server, so the location is built
                ' from webDAVServerURL; the final False marks this case, while True below marks an
                ' item in the current folder.
                wd.deleteFile(wd.pathEndsWith(wd.webDAVServerURL) & searchResultItemPath, searchResultItemID, False)
                f.LogEvent(userKey, "WebDav", 0, "File Deleted", wd.projectKey, "On project " & wd.projectNumber & ", file " & wd.pathEndsWith(wd.webDAVServerURL) & searchResultItemPath & " was deleted")
            Else
                wd.deleteFile(wd.pathEndsWith(path) & u.OverrideBlank(parms("itemName")), itemID, True)
                f.LogEvent(userKey, "WebDav", 0, "File Deleted", wd.projectKey, "On project " & wd.projectNumber & ", file " & wd.pathEndsWith(path) & u.OverrideBlank(parms("itemName")) & " was deleted")
            End If

        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' The folder name goes through WebDAV.safeFileName with the company's stored server options,
    ''' not the request's, while the log records the name as the client sent it.
    ''' </summary>
    Public Function newFolder(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim f As New Functions()
        Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)
        Dim resp As String = wd.newFolder(path, WebDAV.safeFileName(u.OverrideBlank(parms("folderName")), serverOptions), folderID)
        f.LogEvent(userKey, "WebDav", 0, "Folder Created", wd.projectKey, "Folder name: " & u.OverrideBlank(parms("folderName")))
        response("resp") = resp
        Return setResponse()
    End Function

    ''' <summary>
    ''' Follows the same three cases as delete: folder, search result, or file in the current
    ''' folder. The new name is converted with the company's stored options, and the log keeps both
    ''' names as sent.
    ''' </summary>
    Public Function rename(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim itemID As String = u.OverrideBlank(parms("itemID"))
        Dim f As New Functions
        Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)
        If u.OverrideBlank(parms("itemType")) = "folder" Then
            Dim newName As String = WebDAV.safeFileName(u.OverrideBlank(parms("newName")), serverOptions)
            wd.renameFolder(wd.pathEndsWith(path) & u.OverrideBlank(parms("itemName")), itemID, newName)
            f.LogEvent(userKey, "WebDav", 0, "Folder Renamed", wd.projectKey, "Renamed from " & u.OverrideBlank(parms("itemName")) & " to " & u.OverrideBlank(parms("newName")))
        Else
            Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath"))
            Dim searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
            Dim newFileName As String = WebDAV.safeFileName(u.OverrideBlank(parms("newName")), serverOptions)
            If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                ' Search results are located from webDAVServerURL plus the result's path, with
                ' False as the last argument; files in the current folder use path plus itemName
                ' with True.
                wd.renameFile(wd.pathEndsWith(wd.webDAVServerURL) & searchResultItemPath, searchResultItemID, newFileName, False)
                f.LogEvent(userKey, "WebDav", 0, "File Renamed", wd.projectKey, "Renamed from " & u.OverrideBlank(parms("itemName")) & " to " & u.OverrideBlank(parms("newName")))
            Else
                wd.renameFile(wd.pathEndsWith(path) & u.OverrideBlank(parms("itemName")), itemID, newFileName, True)
                f.LogEvent(userKey, "WebDav", 0, "File Renamed", wd.projectKey, "Renamed from " & u.OverrideBlank(parms("itemName")) & " to " & u.OverrideBlank(parms("newName")))
            End If
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Any exception whose message is "Item already exists" is returned in response("message")
    ''' instead of as an error. Any other exception becomes a generic error; in both cases
    ''' setResponse still runs.
    ''' </summary>
    Public Function move(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim itemName As String = u.OverrideBlank(parms("itemName"))
        Dim itemID As String = u.OverrideBlank(parms("itemID"))
        Dim newPath As String = u.OverrideBlank(parms("newPath"))
        Dim newFolderID As String = u.OverrideBlank(parms("newFolderID"))
        ' A blank overwrite becomes 0 before conversion to the OverwriteOption enum.
        Dim overwrite As WebDAV.OverwriteOption = u.OverrideBlank(parms("overwrite"), 0, "")
        Try
            If u.OverrideBlank(parms("itemType")) = "folder" Then
                ' Folders are located from path plus itemName and moved to newPath or newFolderID.
                wd.moveFolder(wd.pathEndsWith(path) & itemName, itemID, itemName, newPath, newFolderID, overwrite)
            Else
                Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath"))
                Dim searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
                If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                    ' For a search result the source is built from webDAVServerURL and the
                    ' destination newPath goes through wd.setPath; the final False marks this
                    ' case.
                    wd.moveFile(wd.pathEndsWith(wd.webDAVServerURL) & searchResultItemPath, searchResultItemID, itemName, wd.setPath(newPath), newFolderID, overwrite, False)
                Else
                    ' For an item in the current folder the source is the folder path alone, with
                    ' itemName passed separately, and newPath is used as given.
                    wd.moveFile(wd.pathEndsWith(path), itemID, itemName, newPath, newFolderID, overwrite, True)
                End If
            End If
        Catch ex As Exception
            'if file already exists then return flag for just that
            If ex.Message = "Item already exists" Then
                response("message") = ex.Message
            Else
                appendError("Error moving item")
            End If
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Mirrors move, calling the copy operations with the same path rules, the same overwrite
    ''' option and the same handling of "Item already exists".
    ''' </summary>
    Public Function copy(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim itemName As String = u.OverrideBlank(parms("itemName"))
        Dim itemID As String = u.OverrideBlank(parms("itemID"))
        Dim newPath As String = u.OverrideBlank(parms("newPath"))
        Dim newFolderID As String = u.OverrideBlank(parms("newFolderID"))
        Dim overwrite As WebDAV.OverwriteOption = u.OverrideBlank(parms("overwrite"), 0, "")
        Try
            If u.OverrideBlank(parms("itemType")) = "folder" Then
                wd.copyFolder(wd.pathEndsWith(path) & itemName, itemID, itemName, newPath, newFolderID, overwrite)
            Else
                Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath"))
                Dim searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
                If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                    wd.copyFile(wd.pathEndsWith(wd.webDAVServerURL) & searchResultItemPath, searchResultItemID, itemName, wd.setPath(newPath), newFolderID, overwrite, False)
                Else
                    wd.copyFile(wd.pathEndsWith(path), itemID, itemName, newPath, newFolderID, overwrite, True)
                End If
            End If
        Catch ex As Exception
            If ex.Message = "Item already exists" Then
                response("message") = ex.Message
            Else
                appendError("Error copying item")
            End If
        End Try

        Return setResponse()
    End Function

    Public Function archiveToggle(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' The store is toggled first and the database is updated only if that succeeded, so a
        ' failed toggle leaves the project row unchanged.
        Dim success As Boolean = wd.archiveToggle()
        If success Then
            ' The CASE flips the flag: NULL or 0 becomes 1, and any other value becomes 0. A blank
            ' projectKey becomes 0.
            d.ExecNonQuery(CommandType.Text, "UPDATE tProject SET FilesArchived = CASE WHEN ISNULL(FilesArchived, 0) = 0 THEN 1 ELSE 0 END WHERE ProjectKey = " & u.OverrideBlank(parms("projectKey"), 0, ""))
        Else
            appendError("Error changing project archive status")
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs review generation in steps. The previous step's response, if sent as prevResp, seeds a
    ''' GenerateReviewResponse, and the new state is returned as genResp so it can be sent back on
    ''' the next call.
    ''' </summary>
    Public Function generateReviewFile(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim prevResp As ASObject = parms("prevResp")
        Dim genResp As New GenerateReviewResponse(prevResp)
        Dim reviewResp As GenerateReviewResponse = wd.generateReviewFile(u.OverrideBlank(parms("reviewDeliverableKey"), 0, ""), u.OverrideBlank(parms("reviewRoundKey"), 0, ""), path, u.OverrideBlank(parms("isURL"), False, ""), u.OverrideBlank(parms("reviewRoundFileKey"), 0, ""), genResp)
        Dim fileString = reviewResp.fileString
        ' Fails when step 3 produced no file string, or when any step reported an error; the error
        ' text is added to the message when there is one.
        If (reviewResp.nextStep = 3 And fileString.Length = 0) Or reviewResp.errorString.Length > 0 Then
            If reviewResp.errorString.Length > 0 Then
                appendError("Error generating review file" & vbCrLf & reviewResp.errorString)
            Else
                appendError("Error generating review file")
            End If
        Else
            Dim serverOptions As New WebDAVServerOptions(parms("webDAVServerOptions"))
            ' The page count is saved only when pages were produced and one of these holds: the
            ' store is DORLEMEX, the seed response is at step 1, or the path is non-empty and has
            ' no ".pdf". Example: path "plans.dwg" with pageCount 4 qualifies; "plans.pdf" on
            ' another store past step 1 does not.
            If (serverOptions.isDORLEMEX Or genResp.nextStep = 1 Or (u.OverrideBlank(parms("path")).Contains(".pdf") = False And u.OverrideBlank(parms("path")).Length > 0)) And reviewResp.pageCount > 0 Then
                Dim rrf_key As Long = 0
                ' prevResp is Nothing on a first call, which leaves rrf_key at 0.
                If prevResp IsNot Nothing Then
                    rrf_key = prevResp("reviewRoundFileKey")
                End If
                ' The request's reviewRoundFileKey wins, and the key from prevResp is used when
                ' the request's key is blank. Example: a blank parameter with a prevResp key of 42
                ' stores the count for 42; if both are 0 nothing is written.
                If rrf_key > 0 Or u.OverrideBlank(parms("reviewRoundFileKey"), 0, "") > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("ReviewRoundFileKey", u.OverrideBlank(parms("reviewRoundFileKey"), rrf_key, ""))
                    d.AddParameter("PageCount", reviewResp.pageCount)
                    d.ExecNonQuery("sptReviewRoundFileUpdatePageCount")
                End If
            End If
            response("files") = fileString
            response("genResp") = reviewResp.toASObject()
        End If

        Return setResponse()
    End Function

    Public Function clearReviewFolder(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Blank deliverable and round keys become 0.
        wd.clearReviewFolder(u.OverrideBlank(parms("reviewDeliverableKey"), 0, ""), u.OverrideBlank(parms("reviewRoundKey"), 0, ""))
        Return setResponse()
    End Function

    Public Function getReviewThumbnailIDs(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' fromReviewSourceFolder defaults to False when blank; the files list is passed as
        ' received.
        response("files") = wd.getReviewThumbnailIDs(u.OverrideBlank(parms("reviewDeliverableKey"), 0, ""), u.OverrideBlank(parms("reviewRoundKey"), 0, ""), parms("files"), u.OverrideBlank(parms("fromReviewSourceFolder"), False, ""))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Records each uploaded file in the database without contacting the store. The local path
    ''' hides the path field, which stays empty here because only base initialisation runs.
    ''' </summary>
    Public Function uploadComplete(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim path As String = u.OverrideBlank(parms("path"))
        Dim comments As String = u.OverrideBlank(parms("comments"))
        Dim description As String = u.OverrideBlank(parms("description"))

        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)


        ' Names are converted with the company's stored options, so the lookup and the update
        ' below use the same stored file name.
        For Each file As ASObject In parms("uploadedFiles")
            Dim fileKey As String = ""
            'Encode filename
            Dim fileName As String = WebDAV.safeFileName(u.OverrideBlank(file("name")), serverOptions)

            'get the fileKey
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@Path", path)
            d.AddParameter("@FileName", fileName)
            ' When a row exists its FileKey is reused; otherwise fileKey stays empty and that
            ' empty value goes through u.DBValue to the update.
            Dim dv As DataView = d.ExecuteDataView("sptWebDavFileGet")
            If dv.Count > 0 Then fileKey = u.OverrideNull(dv(0)("FileKey"))

            d.RemoveParameters()
            d.AddParameter("@FileKey", u.DBValue(fileKey))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@Path", path)
            d.AddParameter("@FileName", fileName)
            d.AddParameter("@ModifiedBy", userKey)
            ' A blank FileSize is stored as 0; comments are passed as text, while description goes
            ' through u.DBValue.
            d.AddParameter("@FileSize", u.OverrideBlank(file("FileSize"), 0, ""))
            d.AddParameter("@Comments", comments)
            d.AddParameter("@Description", u.DBValue(description))
            d.ExecNonQuery("sptWebDavFileUpdate")
        Next


        Return setResponse()
    End Function

    ''' <summary>
    ''' Sends one e-mail that lists the uploaded files, each with a download link and a link to
    ''' start a review. The connection is built here from the request's projectKey and
    ''' serverOptions, because only base initialisation runs.
    ''' </summary>
    Public Function uploadNotify(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim mailer = New SMTP(companyKey)
        Dim sendTo As String = ""
        Dim bodyHtml As String = ""
        Dim downLoadLink As String = ""
        Dim authToken As String = u.getEncryptedAuthToken(userKey, companyKey)
        Dim fileLink As String = ""
        Dim uploadPath As String = u.OverrideBlank(parms("uploadPath"))
        Dim uploadWebDAV = New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, u.OverrideBlank(parms("projectKey"), 0, ""), u.OverrideBlank(parms("serverOptions")), 0)

        'take off server and user stuff from link if necessary - for saving here.
        If uploadWebDAV.serverOptions.isDORLEMEXAmazon Then uploadPath = parms("uploadPath").Substring(parms("uploadPath").IndexOf(parms("projectNumber").ToString()))
        ' For Box the links need item IDs, so the target folder is listed once and resource names
        ' are mapped, lower-cased, to their IDs; when two names clash the first ID is kept.
        Dim resourceNameKeys As Hashtable = Nothing
        If uploadWebDAV.serverOptions.isBox Then
            Dim relPath As String = uploadWebDAV.getRelativePath(uploadPath)
            Dim fItems As Array = uploadWebDAV.getFolderItems(relPath, "", False, True)
            resourceNameKeys = New Hashtable
            For Each it As ASObject In fItems
                If u.OverrideBlank(it("Type")) = "resource" Then
                    Dim lName As String = u.OverrideBlank(it("Name")).ToLower
                    If Not resourceNameKeys.Contains(lName) Then
                        resourceNameKeys.Add(lName, u.OverrideBlank(it("ID")))
                    End If
                End If
            Next
        End If
        ' All client-supplied text is HTML-encoded before it goes into the body.
        bodyHtml = "<html><body><b><font color='black' size='4'>" & HttpUtility.HtmlEncode(u.OverrideBlank(parms("emailSubject"))) & "<br>Uploaded by: " & HttpUtility.HtmlEncode(u.OverrideBlank(parms("userName"))) & "<br>Comments:</font></b><br><p>" & HttpUtility.HtmlEncode(parms("comments")) & "</p></font></b><br>"
        bodyHtml += "<b><font color='black' size='4'>Files:</font></b><br>"
        For Each file As Object In parms("uploadedFiles")
            ' When the store rewrites names, every name field of the file is updated by replacing
            ' the original name with the converted one. name itself is changed last because the
            ' replacements above still need the original.
            If uploadWebDAV.serverOptions.useSafeFileName Then
                file("Src") = u.OverrideBlank(file("Src")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions))
                file("formattedName") = u.OverrideBlank(file("formattedName")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions))
                file("shortName") = u.OverrideBlank(file("shortName")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions))
                file("FileName") = u.OverrideBlank(file("FileName")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions))
                file("name") = u.OverrideBlank(file("name")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions))
            End If
            ' Box links come from the ID map, matched without regard to case; a file not found in
            ' the map gets no download link in the body.
            If uploadWebDAV.serverOptions.type = WebDAV.ServerType.Box Then
                If resourceNameKeys IsNot Nothing Then
                    If resourceNameKeys.Contains(u.OverrideBlank(file("name")).ToLower) Then
                        downLoadLink = resourceNameKeys(u.OverrideBlank(file("name")).ToLower)
                        downLoadLink = uploadWebDAV.getDownloadLink(downLoadLink)
                        bodyHtml += "<br><a href='" & HttpUtility.HtmlAttributeEncode(downLoadLink) & "'>" & HttpUtility.HtmlEncode(file("name")) & "</a>          "
                    End If
                End If
            ElseIf uploadWebDAV.serverOptions.type = WebDAV.ServerType.dropbox OrElse uploadWebDAV.serverOptions.type >= WebDAV.ServerType.WebDAVBasic Then
                ' Only a leading slash is dropped, and a lone "/" is kept so the path is not
                ' emptied.
                If uploadPath.StartsWith("/") And uploadPath.Length > 1 Then uploadPath = uploadPath.Substring(1)
                downLoadLink = uploadWebDAV.getDownloadLink(u.EndsWith(uploadPath, "/") & u.OverrideBlank(file("name")))
                bodyHtml += "<br><a href='" & HttpUtility.HtmlAttributeEncode(downLoadLink) & "'>" & HttpUtility.HtmlEncode(file("name")) & "</a>          "
            Else
                ' Other types link straight to the upload location with the converted file name
                ' URL-encoded, commas replaced by "_" and "+" turned into "%20"; the auth token is
                ' appended as the a parameter.
                downLoadLink = u.EndsWith(uploadPath, "/") & HttpContext.Current.Server.UrlEncode(WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions).Replace(",", "_")).Replace("+", "%20")
                bodyHtml += "<br><a href='" & HttpUtility.HtmlAttributeEncode(downLoadLink & "?a=" & authToken) & "'>" & HttpUtility.HtmlEncode(WebDAV.safeFileName(file("name"), uploadWebDAV.serverOptions).Replace(",", "_")) & "</a>          "
            End If
            ' The review link needs the path relative to the project, so the link is cut after the
            ' last occurrence of the project number. Example: ".../P100/Docs/a.pdf" with "P100"
            ' becomes "/Docs/a.pdf"; if the number does not occur the link is left whole.
            Dim projectNumberIndex As Integer = downLoadLink.LastIndexOf(parms("projectNumber"))
            If projectNumberIndex >= 0 Then downLoadLink = downLoadLink.Substring(projectNumberIndex + parms("projectNumber").length())
            ' Box and Amazon-type stores instead rebuild that relative path from the original
            ' uploadPath and the file name, then drop a leading "/".
            If uploadWebDAV.serverOptions.isBox Then
                downLoadLink = HttpContext.Current.Server.UrlEncode(file("name"))
                downLoadLink = u.EndsWith(parms("uploadPath").Substring(parms("uploadPath").LastIndexOf(parms("projectNumber")) + parms("projectNumber").length()), "/") & downLoadLink
                If downLoadLink.StartsWith("/") Then downLoadLink = downLoadLink.Substring(1)
            ElseIf uploadWebDAV.serverOptions.isAmazon Or uploadWebDAV.serverOptions.isDORLEMEXAmazon Then
                downLoadLink = u.EndsWith(parms("uploadPath").Substring(parms("uploadPath").LastIndexOf(parms("projectNumber")) + parms("projectNumber").length()), "/") + file("name")
                If downLoadLink.StartsWith("/") Then downLoadLink = downLoadLink.Substring(1)
            End If
            ' The projectKey and the relative file path are sent together in initobjectvals,
            ' separated by "~".
            Dim fileReviewLink As String = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=arRoundEdit&actionkey=0&initobjectparms=ProjectKey~filePath&initobjectvals=" & parms("projectKey") & "~" & downLoadLink, False)
            bodyHtml += "<a style='padding-left:20px;' href='" & HttpUtility.HtmlAttributeEncode(fileReviewLink) & "'>" & "Click here to send the file for review</a>"
        Next
        bodyHtml += "<p></html>"
        sendTo = ""
        ' Recipient addresses are joined with ";", which leaves a trailing separator, before being
        ' passed to AddMultipleTo.
        For Each item As Object In parms("emailToList")
            sendTo &= item("Email") & ";"
        Next
        mailer.Subject = parms("emailSubject")
        mailer.AddMultipleTo(sendTo)
        ' The recipient list is appended only when displayRecipients is present and True;
        ' otherwise the body is sent unchanged.
        If parms("displayRecipients") IsNot Nothing Then
            If parms("displayRecipients") = True Then
                Dim recList As String = bodyHtml
                recList &= "<br><br>Recipient List<br>----------------------------"
                For Each item As Object In parms("emailToList")
                    recList &= "<br>" & HttpUtility.HtmlEncode(item("Email")) & " - " & HttpUtility.HtmlEncode(item("UserName"))
                Next
                mailer.SetHTMLBody(recList)
            Else
                mailer.SetHTMLBody(bodyHtml)
            End If
        Else
            mailer.SetHTMLBody(bodyHtml)
        End If
        mailer.From = parms("userEmail")
        mailer.SendMail()

        Return setResponse()
    End Function

    Public Function search(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' allProjects defaults to False when blank.
        Dim searchResults As ASObject() = wd.search(u.OverrideBlank(parms("searchText")), u.OverrideBlank(parms("allProjects"), False, ""))
        response("searchResults") = searchResults
        Return setResponse()
    End Function

    Public Function getFullSecurityList(request As ASObject) As ASObject
        ' Only reads security data, so no connection is built.
        If Not MyBase.initRequest(request) Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""))
        ' Returns the stored security rows for the company and project as a table through
        ' addTable; a blank projectKey becomes 0.
        MyBase.addTable(d.ExecuteDataTable("sptWebDavSecurityGetList"))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Applies client edits from two DataManager sets: security groups first, then users, each with
    ''' updates before deletes. Group rows are keyed by SecurityGroupKey and user rows by UserKey.
    ''' </summary>
    Public Function updateSecurity(request As ASObject) As ASObject
        If Not MyBase.initRequest(request) Then Return response
        Dim sgdm As New DataManager(parms("securityGroups"))
        For Each item As ASObject In sgdm.updatedItems
            updateSecurityLine(item, "tSecurityGroup", "SecurityGroupKey")
        Next
        For Each item As ASObject In sgdm.deletedItems
            deleteSecurityLine(item, "tSecurityGroup", "SecurityGroupKey")
        Next
        Dim udm As New DataManager(parms("users"))
        For Each item As ASObject In udm.updatedItems
            updateSecurityLine(item, "tUser", "UserKey")
        Next
        For Each item As ASObject In udm.deletedItems
            deleteSecurityLine(item, "tUser", "UserKey")
        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' Writes one row's nine permission flags for the folder at the request's path, with each blank
    ''' flag sent as 0. The entity name and key field let the same routine serve both groups and
    ''' users.
    ''' </summary>
    Public Sub updateSecurityLine(item As ASObject, entity As String, entityKeyField As String)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""))
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", u.OverrideBlank(item(entityKeyField)))
        d.AddParameter("@Path", u.OverrideBlank(parms("path")))
        d.AddParameter("@AddFolder", u.OverrideBlank(item("AddFolder"), 0, ""))
        d.AddParameter("@DeleteFolder", u.OverrideBlank(item("DeleteFolder"), 0, ""))
        d.AddParameter("@RenameMoveFolder", u.OverrideBlank(item("RenameMoveFolder"), 0, ""))
        d.AddParameter("@ViewFolder", u.OverrideBlank(item("ViewFolder"), 0, ""))
        d.AddParameter("@ModifyFolderSecurity", u.OverrideBlank(item("ModifyFolderSecurity"), 0, ""))
        d.AddParameter("@AddFile", u.OverrideBlank(item("AddFile"), 0, ""))
        d.AddParameter("@UpdateFile", u.OverrideBlank(item("UpdateFile"), 0, ""))
        d.AddParameter("@DeleteFile", u.OverrideBlank(item("DeleteFile"), 0, ""))
        d.AddParameter("@RenameMoveFile", u.OverrideBlank(item("RenameMoveFile"), 0, ""))
        d.ExecNonQuery("sptWebDavSecurityUpdate")
    End Sub

    ''' <summary>
    ''' Writes the debug log and the event log before the delete procedure runs, so both entries
    ''' exist even when the procedure then fails.
    ''' </summary>
    Public Sub deleteSecurityLine(item As ASObject, entity As String, entityKeyField As String)
        Dim entityKey As Long = u.OverrideBlank(item(entityKeyField), 0, "")
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        u.logDebug("deleteSecurityLine: companyKey=" & companyKey.ToString & ", projectKey = " & projectKey.ToString & ", entity = " & entity & ", entityKey = " & entityKey & ", path = " & u.OverrideBlank(parms("path")) & ", deleteSubFolders = " & u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False, "")).ToString)
        Dim f As New Functions
        f.LogEvent(companyKey, userKey, "WebDav", entityKey, entity & " Deleted", projectKey, "WebDAV Security Deleted: path = " & u.OverrideBlank(parms("path")) & ", deleteSubFolders = " & u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False, "")).ToString)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@Path", u.OverrideBlank(parms("path")))
        ' deleteSubFolders defaults to False when blank and is converted with u.DBBoolValue, the
        ' same value used in both log lines.
        d.AddParameter("@DeleteSubFolders", u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False, "")))
        d.ExecNonQuery("sptWebDavSecurityDelete")
    End Sub

    ''' <summary>
    ''' Resets the security at the request's path to the defaults for the company and project.
    ''' </summary>
    Public Function clearSecurity(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        ' A missing or zero projectKey is sent to the procedure as -1 rather than 0.
        If projectKey = 0 Then projectKey = -1
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@Path", u.OverrideBlank(parms("path")))
        d.ExecNonQuery("sptWebDavSecurityResetToDefault")
        Return setResponse()
    End Function


End Class
