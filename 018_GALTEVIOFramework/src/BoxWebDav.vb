' Connects the WebDAV-style file layer to the Box REST API, so listing, creating, copying, moving,
' renaming, deleting, searching and review-file handling all become JSON calls through the shared
' callServer helpers, and createFolderItem turns the replies into WebDAVListItem trees. Paths
' arrive either as plain slash paths or as "id|path" strings, which formatPath builds and BoxPath
' parses. When an ID is present it is used directly; otherwise getFolderByPath walks the tree from
' the Box root folder "0", helped by an in-memory CacheItem tree and a stored path-to-ID lookup.
' The API wrappers share one pattern: send with authHeader, append the reply to rawResponse, and
' on an unauthorized reply call getNewAccessCode and retry, which stops once the per-instance
' counter passes two. The review methods implement IReview so that WebDAVReview can drive folder
' creation, copying and uploads through this class.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters


''' <summary>
''' The token, the session flags set by loadSession, the folder cache and the response logs are all
''' per instance, and nothing in this class clears them, so they last as long as the object.
''' </summary>
Public Class BoxWebDav
    Inherits ThirdPartyWebDAV
    Implements IReview

    ''' <summary>
    ''' Token endpoint used by validateAuthCode and refreshAccessCode. The API base URL below ends
    ''' in a slash, so endpoint names such as "folders/" are appended to it directly.
    ''' </summary>
    Public Const TOKEN_URL As String = "https://app.box.com/api/oauth2/token"
    Public Const URL As String = "https://api.box.com/2.0/"
    ''' <summary>
    ''' Multipart upload endpoint used by reviewFileUpload, which sends the parent folder ID as a
    ''' form field rather than in the URL.
    ''' </summary>
    Public Const UPLOAD_URL As String = "https://upload.box.com/api/2.0/files/content"
    ''' <summary>
    ''' Client credentials are sent in the form body of both token requests, together with the grant
    ''' type.
    ''' </summary>
    Public Const CLIENT_ID As String = "YOUR_BOX_CLIENT_ID"
    Public Const CLIENT_SECRET As String = "YOUR_BOX_CLIENT_SECRET"
    ''' <summary>
    ''' Limit for the manual redirect following in callServer. The test is redirectCount &gt;
    ''' maxRedirects, so up to six follow-up requests are made before the last reply is parsed as
    ''' JSON.
    ''' </summary>
    Private Const maxRedirects As Integer = 5

    ''' <summary>
    ''' Set by authenticate. getNewAccessCode asks it for a new token, and getSharedLink reads its
    ''' accessToken directly for the SSO download string.
    ''' </summary>
    Private token As BoxToken
    ''' <summary>
    ''' Built from accessToken on every read, so after getNewAccessCode replaces the token, each
    ''' retried call picks up the new value when it re-evaluates this property.
    ''' </summary>
    Private ReadOnly Property authHeader As String
        Get
            Return "Authorization: Bearer " & accessToken
        End Get
    End Property
    ''' <summary>
    ''' authenticate compares the newly loaded token with this value to tell whether the reload
    ''' produced anything new to retry with.
    ''' </summary>
    Private accessToken As String
    ''' <summary>
    ''' Set by loadSession. getSharedLink checks it so that the rights lookup runs only on the first
    ''' link request of an instance.
    ''' </summary>
    Private userSessionLoaded As Boolean = False
    ''' <summary>
    ''' Access levels for shared links that getSharedLink creates; they map to the API strings
    ''' "open", "company" and "collaborators".
    ''' </summary>
    Private Enum companySharedLinks
        OPEN = 1
        COMPANY = 2
        COLLABORATORS = 3
    End Enum
    ''' <summary>
    ''' Defaults to open. loadSession may change it, and because the collaborators check runs after
    ''' the company check, collaborators wins when both customizations are present.
    ''' </summary>
    Private sharedLinkOption As companySharedLinks = companySharedLinks.OPEN
    ''' <summary>
    ''' When this and bIsForDeliverable are both true, getSharedLink returns an authenticated
    ''' content URL instead of creating a shared link.
    ''' </summary>
    Private boxSSO As Boolean = False
    ''' <summary>
    ''' Set by sourceFileDownloadURL and never reset in this class, so once set it affects every
    ''' later getSharedLink call on the same instance.
    ''' </summary>
    Private bIsForDeliverable As Boolean = False

    ''' <summary>
    ''' Counts refresh attempts for the life of the instance. Nothing here resets it, so after two
    ''' attempts every later unauthorized reply makes the calling wrapper give up at once.
    ''' </summary>
    Private accessCodeCounter As Short = 0
    ''' <summary>
    ''' Two-stage refresh: first reload the stored token, which succeeds only if it differs from the
    ''' one in use, then ask BoxToken for a new token and reload again. Example: the first call
    ''' raises the counter to 1, the second to 2, and the third raises it to 3 and returns False
    ''' without trying.
    ''' </summary>
    Private Function getNewAccessCode() As Boolean
        accessCodeCounter += 1
        If accessCodeCounter > 2 Then Return False
        If authenticate() Then Return True
        token.getNewToken()
        Return authenticate()
    End Function

    ''' <summary>
    ''' Every reply of this instance is appended here, followed by a dashed separator line, so the
    ''' text grows for as long as the object lives.
    ''' </summary>
    Private _rawResponse As String = ""
    ''' <summary>
    ''' Holds only the most recent reply from performMoveCopy or updateBoxProperties.
    ''' internalMoveCopy deserializes it to read the name the server assigned.
    ''' </summary>
    Private _latestResponse As String = ""

    ''' <summary>
    ''' Both constructors hand everything to the base class and then set
    ''' ServicePointManager.SecurityProtocol. That setting is process-wide, so the protocol choice
    ''' also applies to other outgoing connections in the same process.
    ''' </summary>
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As System.Web.HttpServerUtility, ByVal serverOptions As WebDAVServerOptions, Optional ByRef response As ASObject = Nothing)
        MyBase.New(userKey, companyKey, server, serverOptions, response)
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls12
    End Sub
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As System.Web.HttpServerUtility, ByRef response As ASObject, ByVal projectKey As Long, ByVal serverOptions As WebDAVServerOptions, Optional ByVal projectNumber As String = "", Optional ByVal projectName As String = "", Optional ByVal clientID As String = "", Optional ByVal clientName As String = "", Optional ByVal projectFilesArchived As Short = -1)
        MyBase.New(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' Reloads the token stored for this server key. It returns False when the loaded token equals
    ''' the one already held, because there is nothing new to retry with, and also when the token is
    ''' empty. Callers therefore retry only when a different, non-empty token is available.
    ''' </summary>
    Protected Overrides Function authenticate() As Boolean
        Dim oldAccessToken As String = accessToken
        token = New BoxToken(serverOptions.webDavServerKey)
        accessToken = token.accessToken
        If accessToken = oldAccessToken Then Return False
        Return accessToken.Length > 0
    End Function

    ''' <summary>
    ''' Lets a caller holding a token obtain a usable one. If the caller's copy equals the current
    ''' token, that token is treated as stale and a refresh is attempted. When the refresh fails, or
    ''' when the copies already differ, the current token is returned unchanged.
    ''' </summary>
    Public Function getCurrentAccessCode(Optional ByVal accessCodeIn As String = "") As String
        If accessToken = accessCodeIn Then
            If getNewAccessCode() Then Return accessToken
        End If
        Return accessToken
    End Function
    ''' <summary>
    ''' Serialized with a fixed date format, then followed by a dashed separator and a blank line so
    ''' that successive replies can be told apart.
    ''' </summary>
    Private Sub addRawResponse(ByVal resp As ASObject)
        Dim ser As New WJsonSerializer()
        _rawResponse &= ser.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss") & vbCrLf & "---------------------------" & vbCrLf & vbCrLf
    End Sub
    Private Sub addLatestResponse(ByVal resp As ASObject)
        Dim ser As New WJsonSerializer()
        _latestResponse = ser.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
    End Sub
    Public Overrides ReadOnly Property rawResponse() As String
        Get
            Return _rawResponse
        End Get
    End Property
    Public ReadOnly Property latestResponse() As String
        Get
            Return _latestResponse
        End Get
    End Property

    ''' <summary>
    ''' Renders the first page of a PDF stored on Box as a PNG and uploads it to a new timestamped
    ''' folder under the attachments folder. The returned item always carries attachmentFolder.
    ''' fileSize, fileName and fileID are added only when a thumbnail exists, and fileName is set to
    ''' empty when none was produced. Any exception goes to appendError and the partly filled item
    ''' is returned.
    ''' </summary>
    Public Overrides Function createPDFThumbnail(ByVal entityKey As Integer, ByVal filePath As String, ByVal fileName As String) As ASObject
        Dim pdcfFo As Aspose.Pdf.Facades.PdfConverter
        Dim tempRoot As String = getTempFolderPath("pdf_thumbnails")
        u.FolderExists(tempRoot, True)
        If filePath.Length > 0 Then filePath = u.EndsWith(filePath, "/")
        Dim arTemp As Array = tempRoot.Split("\")
        Dim thumbnailFolderPath As String = "pdf_thumbnails/" & u.EndsWith(arTemp(arTemp.Length - 1), "\")
        ' Joins the entity key with year, month, day, hour, minute, second and millisecond,
        ' unpadded. Two calls for the same entity in the same millisecond therefore produce the
        ' same folder name.
        Dim tempFolderName As String = "tReviewDeliverable_" & entityKey & "_" & Now.Year.ToString & "_" & Now.Month.ToString & "_" & Now.Day.ToString & "_" & Now.Hour.ToString & "_" & Now.Minute & "_" & Now.Second & "_" & Now.Millisecond.ToString
        Dim item As New ASObject
        item("attachmentFolder") = tempFolderName

        Try
            Dim tempFilePath As String = u.EndsWith(tempRoot, "\") & fileName
            ' The file name comes from the caller. If it resolves outside the temporary root, for
            ' example through ".." segments, nothing is downloaded and only attachmentFolder is
            ' returned.
            If Not isPathInsideFolder(tempRoot, tempFilePath) Then Return item
            Dim thumbnailName As String = IO.Path.GetFileNameWithoutExtension(tempFilePath) & ".png"
            Dim thumbnailName_Resized As String = IO.Path.GetFileNameWithoutExtension(tempFilePath) & "_resized.png"
            Dim tempThumbnailPath As String = u.EndsWith(tempRoot, "\") & thumbnailName
            Dim tempThumbnailPath_Resized As String = u.EndsWith(tempRoot, "\") & thumbnailName_Resized
            Dim boxTempFolderPath As String = u.EndsWith(filePath, "/") & u.EndsWith("attachments", "/") & tempFolderName
            ' The thumbnail folder is created under the attachments folder of the server root,
            ' looked up in absolute mode, not under filePath.
            Dim parentFolder As WebDAVListItem = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("attachments", "/"), False)
            Dim tempFolderID As String = newFolderOnBox(parentFolder.id, tempFolderName)
            Dim fileFolder As WebDAVListItem = getFolderByPath(filePath)
            Dim fileID As String = ""
            ' When the folder is not found, fileID stays empty and the download below is skipped.
            If fileFolder IsNot Nothing Then fileID = getFileID(fileFolder, fileName)
            ' The download and conversion are skipped when u.FileExists already reports a
            ' thumbnail at this path, so an earlier PNG with the same base name is reused.
            If Not u.FileExists(tempThumbnailPath) And u.OverrideBlank(fileID).Length > 0 Then
                Dim client As New Net.WebClient()
                client.Headers.Add(authHeader)
                ' Downloads the file content with the bearer header into the temporary root.
                client.DownloadFile(URL & "/files/" & fileID.ToString & "/content", tempFilePath)
                If u.FileExists(tempFilePath) Then
                    pdcfFo = New Aspose.Pdf.Facades.PdfConverter
                    ' The converter renders pages as images; only the first available page is
                    ' written as the PNG.
                    pdcfFo.BindPdf(tempFilePath)
                    pdcfFo.DoConvert()
                    If pdcfFo.HasNextImage() Then
                        pdcfFo.GetNextImage(u.EndsWith(tempRoot, "\") & thumbnailName, Drawing.Imaging.ImageFormat.Png)
                    End If
                    pdcfFo.Close()
                End If
            End If
            If u.FileExists(tempThumbnailPath) Then
                Dim fInfo As New IO.FileInfo(tempThumbnailPath)
                Dim fSize As Integer = fInfo.Length
                Dim thumbImage As System.Drawing.Image = System.Drawing.Bitmap.FromFile(tempThumbnailPath)
                ' Caps the height at 400 and keeps the aspect ratio. Example: 600 wide by 1000
                ' high gives a ratio of 0.4 and a 240 by 400 image. Images 400 pixels high or less
                ' are uploaded unchanged.
                If thumbImage.Height > 400 Then
                    Dim ratio As Decimal = 400 / thumbImage.Height
                    Dim resizeHeight As Integer = thumbImage.Height * ratio
                    Dim resizeWidth As Integer = thumbImage.Width * ratio
                    Using newimage As New Drawing.Bitmap(resizeWidth, resizeHeight)
                        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(newimage)
                            g.DrawImage(thumbImage, 0, 0, resizeWidth, resizeHeight)
                            g.Dispose()
                        End Using
                        Using MyMemoryStream As New System.IO.MemoryStream
                            ' The resized image is written to a separate file first. The source
                            ' bitmap, opened with FromFile, keeps its file locked until it is
                            ' disposed, so it is disposed before the original is deleted and the
                            ' resized file is moved into its place.
                            newimage.Save(tempThumbnailPath_Resized, Drawing.Imaging.ImageFormat.Png)
                            fInfo = New IO.FileInfo(tempThumbnailPath_Resized)
                            fSize = fInfo.Length
                            thumbImage.Dispose()
                            newimage.Dispose()
                            IO.File.Delete(tempThumbnailPath)
                            IO.File.Move(tempThumbnailPath_Resized, tempThumbnailPath)
                        End Using
                    End Using
                End If
                ' fSize is the final size on disk, measured after resizing when resizing happened.
                item("fileSize") = fSize
                item("fileName") = thumbnailName
            End If
            ' Removes the downloaded PDF. File.Delete does not throw when the file is absent.
            IO.File.Delete(tempFilePath)
            If u.FileExists(tempThumbnailPath) Then
                ' Uploads the PNG, then reads the new file's ID back by listing the temporary
                ' folder and matching the thumbnail name.
                reviewFileUpload(tempFolderID, tempThumbnailPath)
                item("fileID") = getFileID(tempFolderID, thumbnailName)
            Else
                item("fileName") = ""
            End If
            Return item
        Catch ex As Exception
            appendError("Unable to get PDF thumbnail images", "", 0, "")
            Return item
        End Try
    End Function
    ''' <summary>
    ''' Builds the "id|path" form that BoxPath parses. Example: formatPath("/a/b", "123") gives
    ''' "123|/a/b".
    ''' </summary>
    Public Overrides Function formatPath(ByVal path As String, Optional ByVal id As String = "") As String
        Return id & "|" & path
    End Function
    ''' <summary>
    ''' Lists a folder as row objects. Subfolders whose uppercased full path is in the security
    ''' exclusion table are hidden; files are never hidden. A plain path is resolved in relative
    ''' mode, which can create the folder through getFolderByPath. The resolved folder ID is also
    ''' written to response("folderID") when a response object was supplied.
    ''' </summary>
    Public Overrides Function getFolderItems(ByVal path As String, Optional ByVal createMissingFolder As Boolean = True, Optional ByVal ignoreGeneralErrors As Boolean = False) As Array
        Dim parsedPath As New BoxPath(path)
        Dim folder As WebDAVListItem = getFolder(parsedPath)
        Dim open As Boolean
        If folder IsNot Nothing Then
            If response IsNot Nothing Then response("folderID") = folder.id
            Dim htExcluded As Hashtable = secList.getFolderExcludedHashTable(parsedPath.path)
            Dim alItems As New ArrayList()
            If folder.hasChildren Then
                For Each child As WebDAVListItem In folder.children
                    With child
                        If .type = WebDAVListItem.ListItemType.FOLDER Then
                            open = Not htExcluded.Contains((pathEndsWith(parsedPath.path, False) & .name).ToUpper)
                        Else
                            open = True
                        End If
                        If open Then
                            alItems.Add(.getRowObject)
                        End If
                    End With
                Next
            End If
            Return alItems.ToArray
        Else
            ' missingFolderRan is set before the retry, so handleMissingFolder runs at most once
            ' per instance and the recursive call cannot loop. If creation fails or has already
            ' run, an empty array is returned.
            If createMissingFolder Then
                If Not missingFolderRan Then
                    missingFolderRan = True
                    Dim newFolder As String = handleMissingFolder(path)
                    If newFolder.Length > 0 Then
                        Return getFolderItems(path, createMissingFolder)
                    End If
                End If
            End If
            Return New ArrayList().ToArray
        End If
    End Function
    ''' <summary>
    ''' Counts files by walking Box directly, unless the security list has any excluded folders, in
    ''' which case the base implementation is used.
    ''' </summary>
    Public Overrides Function getRecursiveFileCount(ByVal path As String) As Long
        If secList.getFolderExcludedList("").Length > 0 Then Return MyBase.getRecursiveFileCount(path)
        Dim parsedPath As New BoxPath(path)
        Dim folder As WebDAVListItem = getFolder(parsedPath)
        If folder Is Nothing Then Return 0
        Return countFilesInBoxFolder(folder.id)
    End Function
    ''' <summary>
    ''' Resolves the folder, by ID when the path carries one, and asks Box for a zip download URL.
    ''' Returns an empty string on any failure.
    ''' </summary>
    Public Function getFolderZipDownloadUrl(ByVal path As String) As String
        Dim parsedPath As New BoxPath(path)
        Dim folder As WebDAVListItem = getFolder(parsedPath)
        If folder Is Nothing Then Return ""
        Return getFolderZipDownloadUrlByID(folder.id)
    End Function
    ''' <summary>
    ''' Posts {"items":[{"type":"folder","id":...}]} to zip_downloads and returns download_url from
    ''' the reply.
    ''' </summary>
    Private Function getFolderZipDownloadUrlByID(ByVal folderID As String) As String
        Dim params As New ASObject
        Dim items As New ArrayList()
        Dim downloadFolder As New ASObject
        downloadFolder("type") = "folder"
        downloadFolder("id") = folderID
        items.Add(downloadFolder)
        params("items") = items
        Dim downloadLink As BoxResponse = callServer(URL & "zip_downloads", params, HTTPService.HTTPMethod.HTTP_POST, authHeader)
        addRawResponse(downloadLink.resp)
        If downloadLink.unauthorized Then
            If Not getNewAccessCode() Then Return ""
            Return getFolderZipDownloadUrlByID(folderID)
        Else
            If downloadLink.hasError Then Return ""
            Return u.OverrideBlank(downloadLink.resp("download_url"))
        End If
    End Function
    ''' <summary>
    ''' Counts files under a folder recursively, reading 1000 entries per request. Subfolders are
    ''' counted from offset 0. When a page returns 1000 or more entries, the next page is requested
    ''' at offset plus the entries read. Example: 2300 entries are read as pages at offsets 0, 1000
    ''' and 2000, and the last page of 300 ends the chain.
    ''' </summary>
    Private Function countFilesInBoxFolder(ByVal folderID As String, Optional ByVal offset As Long = 0) As Long
        Dim bResp As BoxResponse = callServer(URL & "folders/" & folderID & "?limit=1000&offset=" & offset.ToString & "&fields=id,name,type,item_collection", , HTTPService.HTTPMethod.HTTP_GET, authHeader, , True, , "https://dl.boxcloud.com")
        addRawResponse(bResp.resp)
        ' hasError is tested before unauthorized, so the refresh-and-retry path is reached only
        ' for replies where hasError is False. An error counts as zero files and does not stop the
        ' rest of the walk.
        If bResp.hasError Then Return 0
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return 0
            Return countFilesInBoxFolder(folderID, offset)
        End If
        Dim fileCount As Long = 0
        Dim itemCollection As ASObject = bResp.resp("item_collection")
        If itemCollection IsNot Nothing Then
            Dim entries As Array = itemCollection("entries")
            If entries IsNot Nothing Then
                For Each item As ASObject In entries
                    If u.OverrideBlank(item("type"), "file") = "folder" Then
                        fileCount += countFilesInBoxFolder(u.OverrideBlank(item("id")))
                    Else
                        fileCount += 1
                    End If
                Next
                If entries.Length >= 1000 Then
                    fileCount += countFilesInBoxFolder(folderID, offset + entries.Length)
                End If
            End If
        End If
        Return fileCount
    End Function
    ''' <summary>
    ''' Builds a file item from the files endpoint, including the parent ID when the reply has one.
    ''' If the file has no shared link yet, getSharedLink issues a PUT that creates one, so reading
    ''' file info can change sharing on Box.
    ''' </summary>
    Private Overloads Function getFileInfo(ByVal fileID As String) As WebDAVListItem
        Dim bResp As BoxResponse = callServer(URL & "files/" & fileID & "?fields=id,name,type,size,modified_at,item_collection,shared_link,parent", , HTTPService.HTTPMethod.HTTP_GET, authHeader, , True, , "https://dl.boxcloud.com")
        addRawResponse(bResp.resp)
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return Nothing
            Return getFileInfo(fileID)
        End If
        Dim responseItem As ASObject = bResp.resp
        Dim bListItem As New WebDAVListItem
        With bListItem
            .id = u.OverrideBlank(responseItem("id"))
            .name = u.OverrideBlank(responseItem("name"))
            .type = WebDAVListItem.ListItemType.FILE
            .size = u.OverrideBlank(responseItem("size"), 0L, "")
            .lastModified = responseItem("modified_at")
            .downloadURL = getDownloadURLFromSharedLink(responseItem("shared_link"))
            If .downloadURL.Length = 0 Then
                .downloadURL = getSharedLink(.id)
            End If
            If responseItem("parent") IsNot Nothing Then
                .parentID = responseItem("parent")("id")
            End If
        End With
        Return bListItem
    End Function
    ''' <summary>
    ''' With a folderID, the file is found by scanning that folder's children, which covers only the
    ''' first 1000 entries fetched by getFolderFromBox. Without one, the file is fetched by its ID.
    ''' Returns Nothing when the item, the folder or the file is missing.
    ''' </summary>
    Public Overrides Function getFileInfo(ByVal item As ASObject) As ASObject
        If item Is Nothing Then Return Nothing
        Dim folderID As String = u.OverrideBlank(item("folderID"))
        Dim fileID As String = u.OverrideBlank(item("ID"))
        If folderID.Length > 0 Then
            Dim folder As WebDAVListItem = getFolderFromBox(folderID)
            If folder Is Nothing OrElse Not folder.hasChildren Then Return Nothing
            For Each child As WebDAVListItem In folder.children
                With child
                    If .type = WebDAVListItem.ListItemType.FILE Then
                        If fileID = .id Then
                            Return .getRowObject
                        End If
                    End If
                End With
            Next
        Else
            Return getFileInfo(fileID).getRowObject
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a flat list that starts with a root entry, labelled "[Root]" when useRootLabel is
    ''' set, whose ID is the folder at the empty relative path. The entries that
    ''' buildFolderPathStrings generates from the hierarchy follow it. Errors are reported through
    ''' appendError and the log.
    ''' </summary>
    Public Overrides Function getFolderList(Optional ByVal path As String = "", Optional ByVal extraSpace As Boolean = False, Optional ByVal useRootLabel As Boolean = False) As Array
        Try
            ' Despite its name, this array holds the folder hierarchy from getFolderHierarchy, not
            ' an exclusion table.
            Dim htExcludedFolders As Array = getFolderHierarchy(path)
            Dim asList As New ArrayList
            Dim rootFolder As New ASObject
            rootFolder.Item("Path") = IIf(useRootLabel, "[Root]", "")
            rootFolder.Item("Value") = ""
            rootFolder("ID") = getFolderByPath("").id
            asList.Add(rootFolder)
            buildFolderPathStrings(asList, "", htExcludedFolders, extraSpace)
            Return asList.ToArray
        Catch ex As Exception
            appendError("Unable to build folder list for: " & path, "", 0, "")
            writeToLog("Error in getFolderList: " & ex.Message & "; Call Stack: " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Recursively collects subfolders as row objects and attaches each one's own subfolders under
    ''' "children". Child lookups go through formatPath with the child's ID, so BoxPath carries the
    ''' ID and getFolder fetches by ID instead of walking the path again. Excluded folders have
    ''' already been removed by getFolderItems.
    ''' </summary>
    Protected Overrides Function getFolderHierarchy(ByVal path As String) As Array
        Dim alFolders As New ArrayList
        Dim parsedPath As New BoxPath(path)
        Try
            For Each item As ASObject In getFolderItems(path, True, True)
                If item("Type") = "folder" Then
                    alFolders.Add(item)
                    Dim children As Array = getFolderHierarchy(formatPath(pathEndsWith(parsedPath.path, False) & u.OverrideBlank(item("Name")), u.OverrideBlank(item("ID"))))
                    If children.Length > 0 Then
                        item("children") = children
                    End If
                End If
            Next
            Return alFolders.ToArray
        Catch ex As Exception
            appendError("Unable to get folder hierarchy for: " & path, "", 0, "")
            writeToLog("Error in getFolderHierarchy: " & ex.Message & "; Call Stack: " & ex.StackTrace)
        End Try
    End Function
    ''' <summary>
    ''' Finds or creates each folder of a path and returns the ID of the last one. Fast path: when
    ''' the stored lookup knows the parent path, only the last segment is created under it. Example:
    ''' "a/b/c/" splits into "a", "b", "c" and an empty node; the empty node and "c" are removed,
    ''' "a/b" is looked up, and "c" is created under the stored ID.
    ''' </summary>
    Private Function handleMissingFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True, Optional ByVal startFolderID As String = "0") As String
        Dim parsedPath As New BoxPath(path)
        Dim treeFolder As WebDAVListItem = getFolderFromBox(startFolderID)
        Dim targetPath As String = getFullPath(parsedPath.path, relativePath)
        ' An empty full path means the start folder itself is the target.
        If targetPath.Length = 0 Then Return startFolderID
        Dim parentID As String = "0"
        Dim newFolderID As String
        Dim i As Long
        Dim j As Integer
        Dim nodes() As String = targetPath.Split("/")
        Dim plOld As ArrayList = New ArrayList()
        plOld.AddRange(nodes)
        Dim missingFolderName As String = ""
        If plOld.Item(plOld.Count - 1) = "" Then
            missingFolderName = plOld.Item(plOld.Count - 2)
            plOld.RemoveAt(plOld.Count - 1)
            plOld.RemoveAt(plOld.Count - 1)
        Else
            missingFolderName = plOld.Item(plOld.Count - 1)
            plOld.RemoveAt(plOld.Count - 1)
        End If
        Dim folderPath As String = ""
        folderPath = String.Join("/", plOld.ToArray)
        Dim folderID As String
        folderID = getFolderIDFromDB(folderPath)

        If folderID.Length > 0 Then
            newFolderID = newFolderOnBox(folderID, missingFolderName)
            ' An empty or "-1" result means the fast-path creation did not produce a folder, so
            ' the full walk below is tried instead.
            If newFolderID.Length > 0 And newFolderID <> "-1" Then
                Return newFolderID
            End If
        End If

        Dim managedTotal As Integer
        ' Walks the path segment by segment from the start folder, skipping empty segments. Each
        ' name is searched in the current page of children. When it is missing and the page holds
        ' 1000 or more children, the next page is fetched at the running offset i; when the page
        ' is smaller, the folder is created there. The loop gives up after 101 iterations or once
        ' the offset passes 100000.
        For intCounter As Integer = 0 To nodes.Length() - 1
            If nodes(intCounter).Length > 0 Then
                newFolderID = ""
                i = 0
                j = 0
                Do While newFolderID.Length = 0 And i <= 100000 And j <= 100
                    j += 1
                    newFolderID = getFolderID(treeFolder, nodes(intCounter))
                    If newFolderID.Length = 0 Then
                        If treeFolder.children IsNot Nothing Then
                            managedTotal = treeFolder.children.Length
                        Else
                            managedTotal = 0
                        End If
                        If managedTotal >= 1000 Then
                            i += managedTotal
                            treeFolder = getFolderFromBox(parentID, , i)
                        Else
                            newFolderID = newFolderOnBox(treeFolder.id, nodes(intCounter))
                            Exit Do
                        End If
                    End If
                Loop
                ' The resolved segment becomes the current folder. If that folder cannot be
                ' fetched, the walk ends with an empty string.
                parentID = newFolderID
                treeFolder = getFolderFromBox(parentID)
                If treeFolder Is Nothing Then Return ""
            End If
        Next
        Return treeFolder.id
    End Function
    ''' <summary>
    ''' A non-negative ID from "id|path" takes precedence over the path. Otherwise getFolderByPath
    ''' resolves the path in its default relative mode, which can create missing folders.
    ''' </summary>
    Private Function getFolder(ByVal bPath As BoxPath) As WebDAVListItem
        With bPath
            If .id >= 0 Then
                Return getFolderFromBox(.id)
            Else
                Return getFolderByPath(.path)
            End If
        End With
    End Function
    ''' <summary>
    ''' A node in an in-memory tree that mirrors folder names along paths. folder holds the resolved
    ''' item for the path ending at this node, and stays Nothing for nodes created only as
    ''' intermediate steps.
    ''' </summary>
    Private Class CacheItem
        Public children As Hashtable
        Public folderName As String
        Public folder As WebDAVListItem
        Public Sub New()
            children = New Hashtable()
        End Sub
        ''' <summary>
        ''' Returns the existing child or creates and stores an empty one, so even a lookup grows
        ''' the tree. containsChild tests for a child without inserting one. Keys are compared
        ''' case-sensitively.
        ''' </summary>
        Public Function getChild(ByVal folderName As String) As CacheItem
            If children.Contains(folderName) Then
                Return children(folderName)
            End If
            Dim item As New CacheItem
            item.folderName = folderName
            children.Add(folderName, item)
            Return item
        End Function
        Public Function containsChild(ByVal folderName As String) As Boolean
            Return children.Contains(folderName)
        End Function
    End Class
    ''' <summary>
    ''' Off by default. getReviewRoundFileURL switches it on, and it then stays on for the rest of
    ''' the instance's life.
    ''' </summary>
    Public cacheFolders As Boolean = False
    Private folderIDCache As New CacheItem()
    ''' <summary>
    ''' Walks the cache tree along pathNodes(0..stackIndex), creating nodes as needed and skipping
    ''' empty segments, then stores folder on the last node. Example: nodes "a", "b", "c" with
    ''' stackIndex 1 set the folder on the node for a/b. Nothing happens when stackIndex is past the
    ''' end of the array.
    ''' </summary>
    Private Sub addFolderIDToCache(ByVal pathNodes() As String, ByVal stackIndex As Integer, ByVal folder As WebDAVListItem)
        If stackIndex < pathNodes.Length Then
            Dim folderName As String = ""
            Dim cItem As CacheItem = folderIDCache
            For i As Integer = 0 To stackIndex
                If pathNodes(i).Length > 0 Then
                    folderName = pathNodes(i)
                    cItem = cItem.getChild(folderName)
                    If cItem IsNot Nothing Then
                        If i = stackIndex Then
                            cItem.folder = folder
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Resolves a path to a folder. In relative mode it first asks the stored lookup for the full
    ''' path; when there is no entry, it calls handleMissingFolder, which creates missing folders,
    ''' and records the result. Otherwise it walks from root "0": consecutive cached segments are
    ''' reused, later segments are looked up on Box page by page, and an unknown segment returns
    ''' Nothing without creating anything.
    ''' </summary>
    Public Function getFolderByPath(ByVal path As String, Optional ByVal relativePath As Boolean = True) As WebDAVListItem
        ' The root is fetched on every call, even when the result is not needed, which costs one
        ' request each time.
        Dim treeFolder As WebDAVListItem = getFolderFromBox("0")
        Dim targetPath As String = getFullPath(path, relativePath)
        Dim nodes() As String = targetPath.Split("/")
        If targetPath.Length = 0 Then Return treeFolder
        Dim newFolderID As String
        Dim parentID As String
        If relativePath Then
            parentID = getFolderIDFromDB(targetPath)
            If parentID.Length > 0 Then
                ' A stored ID whose folder can no longer be fetched falls through to the walk
                ' below.
                Dim tmpFolder As WebDAVListItem = getFolderFromBox(parentID)
                If tmpFolder IsNot Nothing Then Return tmpFolder
            Else
                newFolderID = handleMissingFolder(path, relativePath)
                If newFolderID.Length > 0 And newFolderID <> "-1" Then
                    Dim folder As WebDAVListItem = getFolderFromBox(newFolderID)
                    ' Index of the last real segment. "a/b/" splits into three nodes with an empty
                    ' last one, so the index is 1, not 2.
                    Dim folderDepth As Integer = nodes.Count - 1
                    If nodes(nodes.Count - 1) = "" Then folderDepth = nodes.Count - 2
                    addFolderIDToCache(nodes, folderDepth, folder)
                    saveFolderIDToDB(nodes, folderDepth, folder.id)
                    Return folder
                End If
            End If
        End If
        ' The walk always starts from the root and uses the segments of the full path, whatever
        ' relativePath was.
        parentID = "0"
        Dim i As Long
        Dim j As Integer = 0
        Dim folderCache As CacheItem = folderIDCache
        Dim useCache As Boolean = cacheFolders
        For intCounter As Integer = 0 To nodes.Length() - 1
            If nodes(intCounter).Length > 0 Then
                newFolderID = ""
                i = 0
                j = 0
                ' The cache is used only for an unbroken run of hits from the first segment. After
                ' one miss, useCache stays False, because folderCache no longer advances along the
                ' path.
                If useCache And folderCache.containsChild(nodes(intCounter)) AndAlso folderCache.getChild(nodes(intCounter)).folder IsNot Nothing Then
                    folderCache = folderCache.getChild(nodes(intCounter))
                    treeFolder = folderCache.folder
                    parentID = treeFolder.id
                Else
                    useCache = False
                    Dim managedTotal As Integer
                    Do While newFolderID.Length = 0 And i <= 100000 And j <= 100
                        j += 1
                        newFolderID = getFolderID(treeFolder, nodes(intCounter))
                        If newFolderID.Length = 0 Then
                            If treeFolder.children IsNot Nothing Then
                                managedTotal = treeFolder.children.Length
                            Else
                                managedTotal = 0
                            End If
                            If managedTotal >= 1000 Then
                                i += managedTotal
                                treeFolder = getFolderFromBox(parentID, , i)
                            Else
                                Return Nothing
                            End If
                        End If
                    Loop
                    ' Each segment found on Box is recorded both in the cache and in the stored
                    ' lookup, keyed by the path up to and including that segment.
                    parentID = newFolderID
                    treeFolder = getFolderFromBox(parentID)
                    addFolderIDToCache(nodes, intCounter, treeFolder)
                    saveFolderIDToDB(nodes, intCounter, treeFolder.id)
                End If
            End If
        Next
        Return treeFolder
    End Function
    ''' <summary>
    ''' Returns an empty string when getItem finds no folder of that name under the given item.
    ''' </summary>
    Public Function getFolderID(ByRef folder As WebDAVListItem, ByVal name As String) As String
        Return getItemID(folder, name, WebDAVListItem.ListItemType.FOLDER)
    End Function
    ''' <summary>
    ''' Returns the folder ID stored for this company and path, or an empty string. The path goes
    ''' through pathEndsWith in the same way as in saveFolderIDToDB, so keys written there and read
    ''' here are formed alike.
    ''' </summary>
    Private Function getFolderIDFromDB(ByVal path As String) As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@Path", pathEndsWith(path, False), 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptBoxFolderIDGet")
        If dr IsNot Nothing Then
            Return u.OverrideNull(dr("FolderID"))
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Joins pathNodes(0..stackIndex), adding a slash after each node. Example: nodes "Root", "a",
    ''' "b" with stackIndex 1 give "Root/a/" before pathEndsWith. Empty nodes are kept, so "/a"
    ''' splits into an empty node and "a" and yields "/a/".
    ''' </summary>
    Private Sub saveFolderIDToDB(ByVal pathNodes() As String, ByVal stackIndex As Integer, ByVal folderID As String)
        Dim path As String = ""
        For i As Integer = 0 To stackIndex
            path &= pathNodes(i) & "/"
        Next
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@Path", pathEndsWith(path, False), 0, 0)
        d.AddParameter("@FolderID", folderID, 0, 0)
        d.ExecNonQuery("sptBoxFolderIDUpdate")

    End Sub
    ''' <summary>
    ''' Fetches the folder, which loads only its first page of children, and searches it by file
    ''' name.
    ''' </summary>
    Public Function getFileID(ByVal folderID As String, ByVal name As String) As String
        Dim folder As WebDAVListItem = getFolderFromBox(folderID)
        If folder IsNot Nothing Then
            Return getFileID(folder, name)
        End If
        Return ""
    End Function
    Private Function getFileID(ByVal folder As WebDAVListItem, ByVal name As String) As String
        Return getItemID(folder, name, WebDAVListItem.ListItemType.FILE)
    End Function
    Private Function getItemID(ByRef folder As WebDAVListItem, ByVal name As String, ByVal type As WebDAVListItem.ListItemType) As String
        Dim item As WebDAVListItem = getItem(folder, name, type)
        If item IsNot Nothing Then
            Return item.id
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Prefixes the server root path to the project path produced by the base class.
    ''' </summary>
    Public Overrides Function setPath(ByVal path As String) As String
        Return u.EndsWith(serverOptions.rootPath, "/") & MyBase.setPath(path)
    End Function
    ''' <summary>
    ''' Removes the instance rootPath from a path that starts with it; other paths are returned
    ''' unchanged.
    ''' </summary>
    Public Overrides Function getRelativePath(ByVal path As String) As String
        If rootPath.Length > 0 AndAlso path.StartsWith(rootPath) Then
            Return path.Replace(rootPath, "")
        End If
        Return path
    End Function
    ''' <summary>
    ''' Fetches one page of up to 1000 children starting at offset. The reply is turned into an item
    ''' by createFolderItem, which may create shared links for files. An error returns Nothing
    ''' before the unauthorized check runs.
    ''' </summary>
    Private Function getFolderFromBox(ByVal folderID As String, Optional ByVal deep As Boolean = False, Optional ByVal offset As Long = 0) As WebDAVListItem
        Dim bResp As BoxResponse = callServer(URL & "folders/" & folderID & "?limit=1000&offset=" & offset.ToString & "&fields=id,name,type,size,modified_at,item_collection,shared_link", , HTTPService.HTTPMethod.HTTP_GET, authHeader, , True, , "https://dl.boxcloud.com")
        addRawResponse(bResp.resp)
        If bResp.hasError() Then Return Nothing
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return Nothing
            Return getFolderFromBox(folderID, deep, offset)
        End If
        Return createFolderItem(bResp.resp, deep)
    End Function
    ''' <summary>
    ''' Reads the user's rights and sets the shared-link access level and the SSO flag from the
    ''' company customizations.
    ''' </summary>
    Public Sub loadSession()
        Dim rights As New Rights(userKey, companyKey, True)
        userSessionLoaded = True
        If rights.hasCustomization("boxcompanylinks") Then sharedLinkOption = companySharedLinks.COMPANY
        If rights.hasCustomization("boxcollaboratorlinks") Then sharedLinkOption = companySharedLinks.COLLABORATORS
        If rights.hasCustomization("boxsso") Then boxSSO = True
    End Sub
    ''' <summary>
    ''' Returns a download URL for a file. For a deliverable with SSO on, it returns the content
    ''' endpoint and the bearer header joined by "|" in one string. Otherwise it uses a PUT to set
    ''' the file's shared link to the configured access level and returns that link's download_url,
    ''' or an empty string when the reply has none.
    ''' </summary>
    Private Function getSharedLink(ByVal fileID As String) As String
        If Not userSessionLoaded Then loadSession()
        If bIsForDeliverable And boxSSO Then
            Return URL & "/files/" & fileID.ToString & "/content|Authorization: Bearer " & token.accessToken
        End If

        Dim params As New ASObject
        params("shared_link") = New ASObject
        Dim optionName As String = "open"
        Select Case sharedLinkOption
            Case companySharedLinks.COMPANY
                optionName = "company"
            Case companySharedLinks.COLLABORATORS
                optionName = "collaborators"
            Case Else
                optionName = "open"
        End Select

        params("shared_link")("access") = optionName
        Dim ser As New WJsonSerializer()
        Dim bResp As BoxResponse = callServer(URL & "files/" & fileID, params, HTTPService.HTTPMethod.HTTP_PUT, authHeader)
        addRawResponse(bResp.resp)
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return ""
            Return getSharedLink(fileID)
        End If
        Return getDownloadURLFromSharedLink(bResp.resp("shared_link"))
    End Function
    Private Function getDownloadURLFromSharedLink(ByVal sharedLink As ASObject) As String
        If sharedLink Is Nothing Then Return ""
        Return u.OverrideBlank(sharedLink("download_url"))
    End Function
    ''' <summary>
    ''' Every download link comes from getSharedLink; forEmail and forProjectFiles are not used
    ''' here.
    ''' </summary>
    Public Overrides Function getDownloadLink(ByVal fileID As String, Optional ByVal forEmail As Boolean = False, Optional ByVal forProjectFiles As Boolean = False) As String
        Return getSharedLink(fileID)
    End Function
    ''' <summary>
    ''' Concatenates UPLOAD_URL, the token, a slash and the folder ID, in that order.
    ''' </summary>
    Public Function uploadURL(ByVal authToken As String, ByVal folderID As String) As String
        Return UPLOAD_URL & authToken & "/" & folderID
    End Function
    ''' <summary>
    ''' Converts a folder JSON node into a WebDAVListItem. Subfolders are built shallowly from the
    ''' entry data, unless deep is set; then each is fetched again with its own children, one level
    ''' only. A file with no shared link gets one through getSharedLink, so listing a folder can
    ''' issue one PUT per such file. children stays Nothing for an empty folder.
    ''' </summary>
    Private Function createFolderItem(ByVal folderNode As ASObject, Optional ByVal deep As Boolean = False) As WebDAVListItem
        Dim bListItem As New WebDAVListItem
        With bListItem
            .id = u.OverrideBlank(folderNode("id"))
            .name = u.OverrideBlank(folderNode("name"))
            .type = WebDAVListItem.ListItemType.FOLDER
        End With
        Dim alChildren As New ArrayList
        Dim itemCollection As ASObject = folderNode("item_collection")
        If itemCollection IsNot Nothing Then
            Dim entries As Array = itemCollection("entries")
            If entries IsNot Nothing Then
                Dim childFolderID As String = ""
                For Each item As ASObject In entries
                    If u.OverrideBlank(item("type"), "file") = "folder" Then
                        If deep Then
                            childFolderID = u.OverrideBlank(item("id"))
                            If childFolderID <> "0" Then
                                alChildren.Add(getFolderFromBox(childFolderID))
                            End If
                        Else
                            alChildren.Add(createFolderItem(item))
                        End If
                    Else
                        Dim bChildListItem As New WebDAVListItem
                        With bChildListItem
                            .id = u.OverrideBlank(item("id"))
                            .name = u.OverrideBlank(item("name"))
                            .type = WebDAVListItem.ListItemType.FILE
                            .size = u.OverrideBlank(item("size"), 0L, "")
                            .lastModified = item("modified_at")
                            .downloadURL = getDownloadURLFromSharedLink(item("shared_link"))
                            If .downloadURL.Length = 0 Then
                                .downloadURL = getSharedLink(.id)
                            End If
                        End With
                        alChildren.Add(bChildListItem)
                    End If
                Next
            End If
        End If
        If alChildren.Count > 0 Then
            bListItem.children = CType(alChildren.ToArray(GetType(WebDAVListItem)), WebDAVListItem())
        End If
        Return bListItem
    End Function
    ''' <summary>
    ''' Only the ID part of the "id|path" string is used; the path and relativePath are ignored.
    ''' </summary>
    Public Overrides Function newFolder(ByVal path As String, ByVal folderName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal ignoreError As Boolean = False) As String
        Dim bPath As New BoxPath(path)
        Return newFolderOnBox(bPath.id, folderName)
    End Function
    ''' <summary>
    ''' POSTs {"name":..., "parent":{"id":...}} and returns the new folder's ID from the reply, or
    ''' "-1" when the token cannot be refreshed. getRoundFolder and handleMissingFolder treat "-1"
    ''' as a failed creation.
    ''' </summary>
    Private Function newFolderOnBox(ByVal parentFolderID As Long, ByVal folderName As String) As String
        Dim params As New ASObject
        params("name") = folderName
        params("parent") = New ASObject
        params("parent")("id") = parentFolderID
        Dim bResp As BoxResponse = callServer(URL & "folders", params, HTTPService.HTTPMethod.HTTP_POST, authHeader)
        addRawResponse(bResp.resp)
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return "-1"
            Return newFolderOnBox(parentFolderID, folderName)
        End If
        Return u.OverrideBlank(bResp.resp("id"), "-1")
    End Function
    ''' <summary>
    ''' Copies one selected item from this project's folder into the destination project's folder. A
    ''' folder item is created under the destination, and its contents are copied by path through
    ''' copyFilesInFolders. A file item is copied by ID, replacing any file of the same name.
    ''' Returns False only when an exception is thrown.
    ''' </summary>
    Public Overrides Function copyProjectFolderDialogNextItem(ByRef destWebDAV As WebDAV, ByRef item As ASObject) As Boolean
        Try
            writeToLog("Beginning copyProjectFolderDialogNextItem")
            destWebDAV.getFolderItems("", "", True, False)
            writeToLog("copyProjectFolderDialogNextItem after destWebDAV.getFolderItems")
            Dim sPath As String = getFullPath("", True)
            Dim dPath As String = destWebDAV.getFullPath("", True)
            writeToLog("copyProjectFolderDialogNextItem: srcPath = " & sPath)
            writeToLog("copyProjectFolderDialogNextItem: destPath = " & dPath)

            Dim itemName As String = u.OverrideBlank(item("Name"))
            Dim itemID As String = u.OverrideBlank(item("ID"))
            Dim dFolderID As String = ""
            Dim sFolderID As String = ""

            ' Both folders are resolved in absolute mode, so looking them up never creates
            ' folders.
            Dim destFolder As WebDAVListItem = getFolderByPath(dPath, False)
            If destFolder IsNot Nothing Then dFolderID = destFolder.id
            Dim srcFolder As WebDAVListItem = getFolderByPath(sPath, False)
            If srcFolder IsNot Nothing Then sFolderID = srcFolder.id

            If u.OverrideBlank(item("Type")) = "folder" Then
                writeToLog("copyProjectFolderDialogNextItem: before copyFolder: " & u.EndsWith(sPath, "/") & itemName & "; " & dPath)
                newFolderOnBox(dFolderID, itemName)
                If srcFolder.hasChildren Then
                    For Each child As WebDAVListItem In srcFolder.children
                        With child
                            If child.type = WebDAVListItem.ListItemType.FOLDER AndAlso child.name = itemName Then
                                copyFilesInFolders(u.EndsWith(sPath, "/") & child.name, u.EndsWith(dPath, "/") & child.name)
                            End If
                        End With
                    Next
                End If
                writeToLog("copyProjectFolderDialogNextItem: after copyFolder")
            Else
                writeToLog("copyProjectFolderDialogNextItem: before copyFile: " & sPath & "; " & itemName & "; " & dPath)
                copyFile(formatPath(sPath, itemID), itemName, formatPath(dPath, dFolderID), WebDAV.OverwriteOption.REPLACE, False)
                writeToLog("copyProjectFolderDialogNextItem: after copyFile")
            End If
        Catch ex As Exception
            writeToLog("Error in copyProjectFolderDialogNextItem: " & ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Recursively copies a folder's files by ID into the matching destination folder. Each
    ''' subfolder is created under the destination before the method descends into it by path. Only
    ''' the first 1000 children of each source folder are loaded.
    ''' </summary>
    Public Sub copyFilesInFolders(ByVal srcPath As String, ByVal destPath As String)
        Dim dFolderID As String = ""
        Dim dFolder As WebDAVListItem = getFolderByPath(destPath, False)
        If dFolder IsNot Nothing Then dFolderID = dFolder.id
        Dim sFolder As WebDAVListItem = getFolderByPath(srcPath, False)
        If sFolder.hasChildren Then
            For Each child As WebDAVListItem In sFolder.children
                With child
                    If child.type = WebDAVListItem.ListItemType.FILE Then
                        copyFile(formatPath(srcPath, child.id), child.name, formatPath(destPath, dFolderID), WebDAV.OverwriteOption.REPLACE, False)
                    Else
                        newFolderOnBox(dFolderID, child.name)
                        copyFilesInFolders(srcPath & "/" & child.name, destPath & "/" & child.name)
                    End If
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Makes sure the attachments folder exists, then creates folderName inside it by ID and
    ''' returns the new folder's ID.
    ''' </summary>
    Public Function createAttachmentFolder(ByVal folderName As String, Optional ByVal relativePath As Boolean = True) As String
        Dim attachmentFolder As WebDAVListItem = getFolderByPath("attachments", relativePath)
        If attachmentFolder Is Nothing Then
            handleMissingFolder("attachments", relativePath)
            attachmentFolder = getFolderByPath("attachments", relativePath)
        End If
        Dim fPath As String = formatPath("attachments", attachmentFolder.id)
        Return newFolder(fPath, folderName, False)
    End Function
    ''' <summary>
    ''' Makes a single Box copy or move call. A copy POSTs to files/{id}/copy; a move PUTs the new
    ''' parent onto files/{id}. Both store the reply in latestResponse. Returns "in_use" for HTTP
    ''' 409, an empty string for other errors, and "s_copy_node" on success in both modes, which
    ''' moveCopyStatusOK accepts.
    ''' </summary>
    Private Function performMoveCopy(ByVal mode As moveCopyMode, ByVal type As String, ByVal srcID As String, ByVal newID As String) As String
        Dim params As New ASObject
        params("parent") = New ASObject
        params("parent")("id") = newID
        If mode = moveCopyMode.COPY Then
            Dim bResp As BoxResponse = callServer(URL & "files/" & srcID & "/copy", params, HTTPService.HTTPMethod.HTTP_POST, authHeader)
            addRawResponse(bResp.resp)
            addLatestResponse(bResp.resp)
            If bResp.unauthorized Then
                If Not getNewAccessCode() Then Return ""
                Return performMoveCopy(mode, type, srcID, newID)
            Else
                If bResp.statusCode = 409 Then
                    Return "in_use"
                Else
                    ' Status codes of 300 and above are logged before the hasError check, with the
                    ' token masked in the log line.
                    If bResp.statusCode >= 300 Then
                        appendError("Box error code during Copy operation: " & u.OverrideBlank(bResp.statusCode), "", 0, "")
                        writeToLog(Now.ToString & "-Box error code during Copy operation:  " & u.OverrideBlank(bResp.statusCode) & "-" & bResp.resp.ToString)
                        writeToLog(Now.ToString & "-Calling callServer (COPY):  " & URL & "files/" & srcID & "/copy  " & "Authorization: Bearer [hidden]")
                    End If
                    Return IIf(bResp.hasError, "", "s_copy_node")
                End If
            End If
        Else
            Dim bResp As BoxResponse = callServer(URL & "files/" & srcID, params, HTTPService.HTTPMethod.HTTP_PUT, authHeader)
            addRawResponse(bResp.resp)
            addLatestResponse(bResp.resp)
            If bResp.unauthorized Then
                If Not getNewAccessCode() Then Return ""
                Return performMoveCopy(mode, type, srcID, newID)
            Else
                If bResp.statusCode = 409 Then
                    Return "in_use"
                Else
                    If bResp.statusCode >= 300 Then
                        appendError("Box error code during Move operation: " & u.OverrideBlank(bResp.statusCode), "", 0, "")
                        writeToLog(Now.ToString & "-Box error code during Move operation:  " & u.OverrideBlank(bResp.statusCode) & "-" & bResp.resp.ToString)
                        writeToLog(Now.ToString & "-Calling callServer (MOVE):  " & URL & "files/" & srcID & "/copy  " & "Authorization: Bearer [hidden]")
                    End If
                    Return IIf(bResp.hasError, "", "s_copy_node")
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Moves, copies or renames a file or folder. Folders take one updateBoxProperties call that
    ''' sets the parent. Files go through performMoveCopy with handling for name collisions. Source
    ''' and destination may be "id|path" strings or plain paths, which are resolved to IDs first.
    ''' Completion events receive paths with the source and destination base paths removed.
    ''' </summary>
    Protected Overrides Function internalMoveCopy(ByVal mode As moveCopyMode, ByVal type As String, ByVal srcPath As String, ByVal newPath As String, Optional ByVal itemName As String = "", Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal deep As Boolean = True, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As InternalMoveCopyResponse
        If type = "folder" Then
            Dim method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_PUT
            Dim bPath As New BoxPath(srcPath)
            Dim srcID As String = bPath.id
            ' Clears the instance rootPath before resolving, which also changes how later paths
            ' are resolved on this instance.
            rootPath = ""
            If srcID = -1 Then
                srcID = getFolderByPath(srcPath, relativePath).id
            End If
            Dim tBPath As New BoxPath(newPath)
            Dim nParentID As String = tBPath.id
            If nParentID = -1 Then
                nParentID = getFolderByPath(newPath, relativePath).id
            End If
            Dim params As New ASObject
            params("id") = nParentID
            If mode = moveCopyMode.COPY Then
                ' For a copy, the endpoint becomes folders/{id}/copy and the method becomes POST.
                ' Since params is sent as the "parent" property, the body is
                ' {"parent":{"id":...}}.
                srcID &= "/copy"
                method = HTTPService.HTTPMethod.HTTP_POST
            End If
            If updateBoxProperties(srcID, "folder", params, "parent", method) Then
                Dim folderResp As New ASObject
                Dim ser As New WJsonSerializer
                ' The reply that updateBoxProperties stored gives the folder's resulting name.
                folderResp = ser.DeserializeObject(latestResponse)
                If mode = moveCopyMode.COPY Or mode = moveCopyMode.MOVE Then
                    ' When the destination path is empty, the event reports the new folder name
                    ' instead.
                    If u.OverrideBlank(tBPath.path) = "" Then
                        raiseMoveCopyComplete(WebDAVListItem.ListItemType.FOLDER, mode, bPath.path, u.OverrideBlank(folderResp("name")))
                    Else
                        raiseMoveCopyComplete(WebDAVListItem.ListItemType.FOLDER, mode, bPath.path, tBPath.path)
                    End If
                Else
                    ' Any mode other than copy or move is treated as a rename.
                    raiseRenameComplete(WebDAVListItem.ListItemType.FOLDER, bPath.path.Replace(srcBasePath, ""), u.OverrideBlank(folderResp("name")))
                End If
                Return New InternalMoveCopyResponse(True, "")
            Else
                Return New InternalMoveCopyResponse(False, "")
            End If
        Else
            ' A plain source path together with itemName is turned into "fileID|path" by finding
            ' that file in the folder.
            If srcPath.IndexOf("|") < 0 And itemName.Length > 0 Then
                srcPath = getFileID(getFolderByPath(srcPath, False), itemName) & "|" & srcPath
            End If
            Dim bPath As New BoxPath(srcPath)
            Dim srcID As String = bPath.id
            Dim tBPath As New BoxPath(newPath)
            Dim nParentID As String = tBPath.id
            If nParentID = -1 Then
                nParentID = getFolderByPath(newPath, False).id
            End If
            ' The original name drives the collision checks and the KEEP_BOTH renaming below.
            Dim fileInfo_Orig As WebDAVListItem = getFileInfo(srcID)
            Dim fileToDelete As WebDAVListItem = Nothing

            ' With DO_NOT_OVERWRITE, an exception is thrown when a file of the same name is among
            ' the destination's first 1000 children; with REPLACE, that file is deleted first.
            ' KEEP_BOTH skips this check and relies on the 409 handling below.
            If overwrite = WebDAV.OverwriteOption.DO_NOT_OVERWRITE Or overwrite = WebDAV.OverwriteOption.REPLACE Then
                Dim destFolder As WebDAVListItem = getFolderFromBox(nParentID)
                If destFolder.hasChildren Then
                    For Each child As WebDAVListItem In destFolder.children
                        With child
                            If child.type = WebDAVListItem.ListItemType.FILE And fileInfo_Orig.name = child.name Then
                                If overwrite = WebDAV.OverwriteOption.REPLACE Then
                                    fileToDelete = child
                                    Exit For
                                Else
                                    Throw New Exception("Item already exists")
                                End If
                            End If
                        End With
                    Next
                End If
            End If
            If fileToDelete IsNot Nothing Then
                deleteItemFromBox(fileToDelete.id, "resource")
            End If


            Dim moveSuccess As Boolean = False
            Dim moveAttempts As Short = 1
            Dim targetName As String = fileInfo_Orig.name
            ' Makes up to 20 attempts. On a 409 with KEEP_BOTH, the source itself is renamed to a
            ' numbered name, copied or moved, then renamed back to its original name. Example:
            ' "plan.pdf" becomes "plan (1).pdf" on the first attempt and "plan (2).pdf" on the
            ' second; "readme" becomes "readme (1)". Without KEEP_BOTH, a 409 fails at once.
            While moveAttempts <= 20 And moveSuccess = False
                Dim moveCopyStatus As String = performMoveCopy(mode, type, srcID, nParentID)
                If moveCopyStatus.IndexOf("in_use") >= 0 Then
                    If overwrite = WebDAV.OverwriteOption.KEEP_BOTH Then
                        'Increment the file name
                        If type = "folder" Then
                            targetName &= " (" & moveAttempts.ToString & ")"
                        Else
                            Dim iDotLoc As Short = fileInfo_Orig.name.LastIndexOf(".")
                            Dim nm As String
                            If iDotLoc >= 0 And iDotLoc < fileInfo_Orig.name.Length Then
                                nm = fileInfo_Orig.name.Substring(0, iDotLoc)
                            Else
                                nm = fileInfo_Orig.name
                            End If
                            targetName = nm & " (" & moveAttempts.ToString & ")" & If(iDotLoc >= 0, fileInfo_Orig.name.Substring(iDotLoc), "")
                        End If
                        If updateBoxProperties(srcID, "resource", targetName) Then
                            Dim moveCopyStatus_Copy As String = performMoveCopy(mode, type, srcID, nParentID)
                            If moveCopyStatusOK(moveCopyStatus_Copy) Then
                                If updateBoxProperties(srcID, "resource", fileInfo_Orig.name, "name") Then
                                    moveSuccess = True
                                Else
                                    appendError("Unable to move item", "", 0, "")
                                    Return New InternalMoveCopyResponse(False, "")
                                End If
                            End If
                        End If
                    Else
                        appendError("The item " & targetName & " already exists at that location", "", 0, "")
                        Return New InternalMoveCopyResponse(False, targetName)
                    End If
                Else
                    If Not moveCopyStatusOK(moveCopyStatus) Then
                        appendError("Unable to move item", "", 0, "")
                        Return New InternalMoveCopyResponse(False, "")
                    Else
                        'Get the new file name
                        Dim params As New ASObject
                        Dim ser As New WJsonSerializer
                        params = ser.DeserializeObject(latestResponse)
                        targetName = params("name")
                        moveSuccess = True
                    End If
                End If
                moveAttempts += 1
            End While
            Dim oldItemName As String
            Dim newItemName As String
            oldItemName = pathEndsWith(bPath.path, False) & itemName
            If srcBasePath.Length > 0 Then
                oldItemName = (pathEndsWith(bPath.path, False) & itemName).Replace(srcBasePath, "")
            End If
            newItemName = pathEndsWith(tBPath.path, False) & targetName
            If destBasePath.Length > 0 Then
                newItemName = (pathEndsWith(tBPath.path, False) & targetName).replace(destBasePath, "")
            End If
            raiseMoveCopyComplete(WebDAVListItem.ListItemType.FILE, mode, oldItemName, newItemName)
            Return New InternalMoveCopyResponse(True, targetName)
        End If
    End Function
    ''' <summary>
    ''' Both success strings are accepted, although performMoveCopy returns "s_copy_node" for moves
    ''' too.
    ''' </summary>
    Private Function moveCopyStatusOK(ByVal status As String) As Boolean
        Return (status = "s_move_node" Or status = "s_copy_node")
    End Function
    ''' <summary>
    ''' Copies an attachment file by ID into a project folder, replacing any file of the same name.
    ''' The listing at the start can create the project folder once through getFolderItems. If
    ''' destPath still does not resolve, handleMissingFolder("") is tried and its result is fetched.
    ''' </summary>
    Public Overrides Function copyAttachmentToProject(ByVal fileID As String, ByVal fileName As String, Optional ByVal fileID_NotUsed As String = "", Optional ByVal destPath As String = "") As Boolean
        getFolderItems("", True)
        Dim destFolder As WebDAVListItem = getFolderByPath(destPath)
        If destFolder Is Nothing Then
            Dim newFolder As String = handleMissingFolder("", True)
            If newFolder.Length > 0 Then
                destFolder = getFolderFromBox(newFolder)
            End If
        End If
        If destFolder IsNot Nothing Then
            Dim imcResp As InternalMoveCopyResponse = internalMoveCopy(moveCopyMode.COPY, "resource", formatPath("", fileID), formatPath("", destFolder.id), , WebDAV.OverwriteOption.REPLACE, , , False)
            Return imcResp.success
        End If
        Return False
    End Function
    ''' <summary>
    ''' Deletes by the ID in "id|path"; the path is used only for the completion event.
    ''' </summary>
    Public Overrides Function deleteFile(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Dim bPath As New BoxPath(path)
        If deleteItemFromBox(bPath.id, "resource") Then
            raiseDeleteComplete(WebDAVListItem.ListItemType.FILE, bPath.path)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Resolves the folder ID from the path when the ID is missing. It then refuses the root folder
    ''' and the active and archive folders directly under it, compared case-insensitively, before
    ''' deleting recursively.
    ''' </summary>
    Public Overrides Function deleteFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Dim bPath As New BoxPath(path)
        Dim targetPath As String = IIf(relativePath, getFullPath(bPath.path, relativePath), u.EndsWith(serverOptions.rootPath, "/") & bPath.path)
        If bPath.id < 0 Then
            Dim bFolder As WebDAVListItem = getFolderByPath(targetPath, False)
            If bFolder IsNot Nothing Then
                bPath.id = bFolder.id
            Else
                appendError("File not found on Box.com", "", 0, "")
                Return False
            End If
        End If
        If targetPath.ToLower = serverOptions.rootPath.ToLower Then
            appendError("Unable to delete root folder", "", 0, "")
            Return False
        End If
        If pathEndsWith(targetPath, False).ToLower = pathEndsWith(pathEndsWith(serverOptions.rootPath, False) & WebDAV.ACTIVE_FOLDER, False).ToLower Or pathEndsWith(targetPath, False).ToLower = pathEndsWith(pathEndsWith(serverOptions.rootPath, False) & "archive", False).ToLower Then
            appendError("Unable to delete active or archive folder", "", 0, "")
            Return False
        End If
        If deleteItemFromBox(bPath.id, "folder") Then
            raiseDeleteComplete(WebDAVListItem.ListItemType.FOLDER, bPath.path)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Folders are deleted with recursive=true, so non-empty folders are removed too. Success is
    ''' any 2xx status. callServer reports 200 for a normal reply and, on an exception, the code
    ''' parsed from the error message.
    ''' </summary>
    Private Function deleteItemFromBox(ByVal itemID As String, ByVal type As String) As Boolean
        Dim endpoint As String = IIf(type = "folder", "folders/" & itemID & "?recursive=true", "files/" & itemID)
        Dim bResp As BoxResponse = callServer(URL & endpoint, , HTTPService.HTTPMethod.HTTP_DELETE, authHeader, , True, , "https://dl.boxcloud.com")
        addRawResponse(bResp.resp)
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return False
            Return deleteItemFromBox(itemID, type)
        Else
            Return bResp.statusCode >= 200 And bResp.statusCode < 300
        End If
    End Function
    ''' <summary>
    ''' Sends {prop: newName} to files/ or folders/ plus itemID with the given method. newName is an
    ''' Object so that a nested ASObject, such as a parent reference, can be sent. itemID may carry
    ''' a suffix such as "/copy". The reply is stored in latestResponse.
    ''' </summary>
    Private Function updateBoxProperties(ByVal itemID As String, ByVal type As String, ByVal newName As Object, Optional ByVal prop As String = "name", Optional ByVal method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_PUT) As Boolean
        Dim params As New ASObject
        params(prop) = newName
        Dim endpoint As String = IIf(type = "folder", "folders/", "files/")
        Dim bResp As BoxResponse = callServer(URL & endpoint & itemID, params, method, authHeader)
        addRawResponse(bResp.resp)
        addLatestResponse(bResp.resp)
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return False
            Return updateBoxProperties(itemID, type, newName, prop, method)
        Else
            Return Not bResp.hasError
        End If
    End Function
    ''' <summary>
    ''' Uses only the ID from "id|path"; the path is passed to the rename event after the source
    ''' base path is removed.
    ''' </summary>
    Public Overrides Function renameFile(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
        Dim bPath As New BoxPath(path)
        If updateBoxProperties(bPath.id, "resource", newName) Then
            raiseRenameComplete(WebDAVListItem.ListItemType.FILE, bPath.path.Replace(srcBasePath, ""), newName)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Without an ID, the folder is found by path under the server root, and only in that case is a
    ''' trailing slash on newName dropped.
    ''' </summary>
    Public Overrides Function renameFolder(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
        Dim bPath As New BoxPath(path)
        If bPath.id < 0 Then
            Dim bFldr As New WebDAVListItem
            If newName.EndsWith("/") Then newName = newName.Substring(0, newName.Length - 1)
            bFldr = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & path, False)
            If bFldr Is Nothing Then Return False
            bPath.id = bFldr.id
        End If
        If updateBoxProperties(bPath.id, "folder", newName) Then
            raiseRenameComplete(WebDAVListItem.ListItemType.FOLDER, bPath.path.Replace(srcBasePath, ""), newName)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Renames the client folder in both the active tree and the archive tree, wherever it exists.
    ''' </summary>
    Public Overrides Sub renameClient(ByVal oldClientNode As String, ByVal newClientNode As String)
        Dim clientPath_Active As String = u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith(WebDAV.ACTIVE_FOLDER, "/") & oldClientNode
        Dim fFolder As WebDAVListItem = getFolderByPath(clientPath_Active, False)
        If fFolder IsNot Nothing Then
            renameFolder(formatPath(clientPath_Active, fFolder.id), newClientNode, False)
        End If
        Dim clientPath_Archive As String = u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("archive", "/") & oldClientNode
        fFolder = getFolderByPath(clientPath_Archive, False)
        If fFolder IsNot Nothing Then
            renameFolder(formatPath(clientPath_Archive, fFolder.id), newClientNode, False)
        End If
    End Sub

    ''' <summary>
    ''' Fills in IDs and thumbnail fields for the non-URL entries in files. For the source folder,
    ''' each round folder named by RoundFolderID is searched for a "source" subfolder, and the last
    ''' file checked decides which result is kept; the fallback is reviews/deliverable/round/source.
    ''' Otherwise each file is found under its own parent path. files is changed in place and
    ''' returned.
    ''' </summary>
    Public Overrides Function getReviewThumbnailIDs(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByRef files As Array, ByVal fromReviewSourceFolder As Boolean) As Array
        Dim roundFolderID As String
        Dim roundFolder As WebDAVListItem
        Dim sourceFolder As WebDAVListItem = Nothing
        For Each file As ASObject In files
            If u.OverrideBlank(file("IsURL"), 0L, "") = 0 Then
                roundFolderID = u.OverrideBlank(file("RoundFolderID"))
                If roundFolderID.Length > 0 Then
                    roundFolder = getFolderFromBox(roundFolderID)
                    If roundFolder IsNot Nothing Then
                        If fromReviewSourceFolder Then
                            If roundFolder.hasChildren Then
                                sourceFolder = getItem(roundFolder, "source", WebDAVListItem.ListItemType.FOLDER)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        If fromReviewSourceFolder Then
            Dim reviewRoundFolder As WebDAVListItem
            If sourceFolder Is Nothing Then
                reviewRoundFolder = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString & "/source", False)
            Else
                reviewRoundFolder = sourceFolder
            End If

            If reviewRoundFolder IsNot Nothing Then
                If reviewRoundFolder.hasChildren Then
                    For Each file As ASObject In files
                        If u.OverrideBlank(file("IsURL"), 0L, "") = 0 Then
                            Dim fPath As String = u.OverrideBlank(file("FilePath"))
                            Dim posSlash As String = fPath.LastIndexOf("/")
                            Dim fName As String
                            If posSlash < 0 Or posSlash >= fPath.Length Then
                                fName = fPath
                            Else
                                fName = fPath.Substring(posSlash + 1)
                            End If
                            ' Files are matched by the name after the last slash of FilePath, so
                            ' subfolder parts are ignored here.
                            Dim foundFile As WebDAVListItem = getItem(reviewRoundFolder, fName, WebDAVListItem.ListItemType.FILE)
                            If foundFile IsNot Nothing Then
                                With foundFile
                                    file("ID") = .id
                                    file("SmallThumbnail") = .smallThumbnail
                                    file("MediumThumbnail") = .mediumThumbnail
                                    file("LargeThumbnail") = .largeThumbnail
                                End With
                            End If
                        End If
                    Next
                End If
            End If
        Else
            Dim fPath As String
            Dim fParent As String
            Dim fName As String
            Dim posSlash As String
            For Each file As ASObject In files
                If u.OverrideBlank(file("IsURL"), 0L, "") = 0 Then
                    fPath = u.OverrideBlank(file("FilePath"))
                    posSlash = fPath.LastIndexOf("/")
                    If posSlash < 0 Or posSlash >= fPath.Length Then
                        fParent = ""
                        fName = fPath
                    Else
                        fParent = fPath.Substring(0, posSlash)
                        fName = fPath.Substring(posSlash + 1)
                    End If
                    Dim parentFolder As WebDAVListItem = getFolderByPath(fParent)
                    If parentFolder IsNot Nothing Then
                        Dim rFile As WebDAVListItem = getItem(parentFolder, fName, WebDAVListItem.ListItemType.FILE)
                        If rFile IsNot Nothing Then
                            With rFile
                                file("SmallThumbnail") = .smallThumbnail
                                file("MediumThumbnail") = .mediumThumbnail
                                file("LargeThumbnail") = .largeThumbnail
                            End With
                        End If
                    End If
                End If
            Next
        End If
        Return files
    End Function
    ''' <summary>
    ''' Deletes a review's Box folder. With a round key, the round's stored folder ID is used. If
    ''' the record has none, a round folder, and if needed a deliverable folder under reviews, is
    ''' created and recorded before the path fallback and the delete. Without a round key, the whole
    ''' deliverable folder is found by path and deleted.
    ''' </summary>
    Public Overrides Sub clearReviewFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long)
        Dim reviewFolder As WebDAVListItem = Nothing
        If reviewRoundKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
            With d.ExecuteDataset("sptReviewRoundGet")
                If .Tables.Count > 0 Then
                    If .Tables(0).Rows.Count > 0 Then
                        Dim dr As DataRow = .Tables(0).Rows(0)
                        Dim deliverableFolderID As String = ""
                        Dim roundFolderID As String = ""
                        deliverableFolderID = u.OverrideNull(dr("DeliverableFolderID"))
                        roundFolderID = u.OverrideNull(dr("FolderID"))
                        If roundFolderID.Length > 0 Then
                            reviewFolder = getFolderFromBox(roundFolderID)
                        Else
                            If deliverableFolderID.Length > 0 Then
                                roundFolderID = newFolderOnBox(deliverableFolderID, reviewRoundKey.ToString)
                                If roundFolderID.Length > 0 Then
                                    Dim sql As String
                                    sql = "UPDATE tReviewRound SET FolderID = @FolderID WHERE ReviewRoundKey = " & reviewRoundKey.ToString
                                    d.RemoveParameters(False)
                                    d.AddParameter("@FolderID", roundFolderID, 0, 0)
                                    d.ExecNonQuery(CommandType.Text, sql, True)
                                    reviewFolder = getFolderFromBox(roundFolderID)
                                End If
                            Else
                                'Get the deliverable folder
                                Dim projectFolder As WebDAVListItem = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/"), False)
                                If projectFolder IsNot Nothing Then
                                    deliverableFolderID = newFolderOnBox(projectFolder.id, reviewDeliverableKey.ToString)
                                    If deliverableFolderID.Length > 0 Then
                                        Dim sql As String
                                        sql = "UPDATE tReviewDeliverable SET FolderID = @FolderID WHERE ReviewDeliverableKey = " & reviewDeliverableKey.ToString
                                        d.RemoveParameters(False)
                                        d.AddParameter("@FolderID", deliverableFolderID, 0, 0)
                                        d.ExecNonQuery(CommandType.Text, sql, True)
                                        roundFolderID = newFolderOnBox(deliverableFolderID, reviewRoundKey.ToString)
                                        If roundFolderID.Length > 0 Then
                                            sql = "UPDATE tReviewRound SET FolderID = @FolderID WHERE ReviewRoundKey = " & reviewRoundKey.ToString
                                            d.RemoveParameters(False)
                                            d.AddParameter("@FolderID", roundFolderID, 0, 0)
                                            d.ExecNonQuery(CommandType.Text, sql, True)
                                            reviewFolder = getFolderFromBox(roundFolderID)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            If reviewFolder Is Nothing Then
                reviewFolder = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString, False)
            End If
        Else
            reviewFolder = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString, False)
        End If
        If reviewFolder IsNot Nothing Then
            deleteItemFromBox(reviewFolder.id, "folder")
        End If
    End Sub
    ''' <summary>
    ''' Delegates to WebDAVReview, which calls back into this object through IReview.
    ''' </summary>
    Public Overrides Function generateReviewFile(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal filePath As String, ByVal isURL As Boolean, ByVal reviewRoundFileKey As Long, ByVal prevResponse As GenerateReviewResponse) As GenerateReviewResponse
        Dim wdar As New WebDAVReview(Me)
        Return wdar.generateReviewFile(reviewDeliverableKey, reviewRoundKey, filePath, isURL, reviewRoundFileKey, prevResponse, generateImages)
    End Function
    ''' <summary>
    ''' Finds or creates the Box folder for a review round. It tries, in order: the stored round
    ''' folder ID; the stored deliverable folder, where a round folder named by the round key is
    ''' found or created; a new deliverable folder under reviews with a new round folder; and
    ''' finally a path walk with creation. New folder IDs are written back to the review records.
    ''' </summary>
    Public Function getRoundFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long) As WebDAVListItem Implements IReview.getRoundFolder
        Dim deliverableFolderID As String = ""
        Dim roundFolderID As String = ""
        d.RemoveParameters(False)
        d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptReviewRoundGetFolderID")
        If dr IsNot Nothing Then
            deliverableFolderID = u.OverrideNull(dr("DeliverableFolderID"))
            roundFolderID = u.OverrideNull(dr("RoundFolderID"))
        End If
        If roundFolderID.Length > 0 Then
            Dim bPath As New BoxPath(formatPath("", roundFolderID))
            Dim roundFolder As WebDAVListItem = getFolder(bPath)
            If roundFolder IsNot Nothing Then
                Return roundFolder
            End If
        End If
        If deliverableFolderID.Length > 0 Then
            Dim roundFolderExisted As Boolean = False
            Dim bPathDeliverable As New BoxPath(formatPath("", deliverableFolderID))
            Dim deliverableFolder As WebDAVListItem = getFolder(bPathDeliverable)
            roundFolderID = getFolderID(deliverableFolder, reviewRoundKey.ToString)
            If roundFolderID.Length = 0 Then
                roundFolderID = newFolder(formatPath("", deliverableFolderID), reviewRoundKey.ToString)
            Else
                roundFolderExisted = True
            End If
            Dim bPathRound As New BoxPath(formatPath("", roundFolderID))
            Dim roundFolder As WebDAVListItem = If(bPathRound.id >= 0, getFolder(bPathRound), Nothing)
            If roundFolder IsNot Nothing Then
                ' A round folder that already existed is returned without updating the record.
                If Not roundFolderExisted Then
                    d.RemoveParameters(False)
                    d.AddParameter("@FolderID", roundFolderID, 0, 0)
                    d.ExecNonQuery(CommandType.Text, "UPDATE tReviewRound SET FolderID = @FolderID WHERE ReviewRoundKey = " & reviewRoundKey, True)
                End If
                Return roundFolder
            End If
        End If
        Dim projectFolder As WebDAVListItem = getFolderByPath(u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/"), False)
        If projectFolder IsNot Nothing Then
            deliverableFolderID = newFolder(formatPath("", projectFolder.id), reviewDeliverableKey, True)
            If deliverableFolderID.Length > 0 Then
                ' A "-1" result is handled by looking for an existing folder named after the
                ' deliverable key under reviews.
                If deliverableFolderID = "-1" Then
                    deliverableFolderID = getFolderID(projectFolder, reviewDeliverableKey)
                    If deliverableFolderID.Length = 0 Then Return Nothing
                End If
                d.RemoveParameters(False)
                d.AddParameter("@FolderID", deliverableFolderID, 0, 0)
                d.ExecNonQuery(CommandType.Text, "UPDATE tReviewDeliverable SET FolderID = @FolderID WHERE ReviewDeliverableKey = " & reviewDeliverableKey, True)
                roundFolderID = newFolder(formatPath("", deliverableFolderID), reviewRoundKey.ToString)
                Dim bPathRound As New BoxPath(formatPath("", roundFolderID))
                Dim roundFolder As WebDAVListItem = If(bPathRound.id >= 0, getFolder(bPathRound), Nothing)
                If roundFolder IsNot Nothing Then
                    d.RemoveParameters(False)
                    d.AddParameter("@FolderID", roundFolderID, 0, 0)
                    d.ExecNonQuery(CommandType.Text, "UPDATE tReviewRound SET FolderID = @FolderID WHERE ReviewRoundKey = " & reviewRoundKey, True)
                    Return roundFolder
                End If
            End If
        End If
        ' Last resort: the conventional reviews/deliverable/round path under the server root,
        ' created when missing.
        Dim path As String = u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString
        Dim roundfolder_return As WebDAVListItem = getFolderByPath(path, False)
        If roundfolder_return Is Nothing Then
            If handleMissingFolder(path, False).Length > 0 Then
                roundfolder_return = getFolderByPath(path, False)
            End If
        End If
        Return roundfolder_return
    End Function
    ''' <summary>
    ''' Returns the ID of the round folder's "source" subfolder, creating that subfolder when it is
    ''' absent.
    ''' </summary>
    Public Function createSourceFolder(ByVal roundFolder As WebDAVListItem) As String Implements IReview.createSourceFolder
        Dim sourceFolderID As String = getFolderID(roundFolder, "source")
        If sourceFolderID.Length = 0 Then
            Return newFolderOnBox(roundFolder.id, "source")
        Else
            Return sourceFolderID
        End If
    End Function
    ''' <summary>
    ''' Copies a project file into the round's source folder and records the new file's ID on the
    ''' round file record. The file's parent path is found or created by handleMissingFolder
    ''' starting from the source folder, and the copy replaces any file of the same name there.
    ''' Returns the new ID, or an empty string on failure.
    ''' </summary>
    Public Function copyReviewFileToSource(ByVal filePath As String, ByVal sourceFolderID As String, ByVal reviewRoundFileKey As Long) As String Implements IReview.copyReviewFileToSource
        Dim parentFolderPath As String = ""
        Dim fileName As String = ""
        Dim posSlash As Integer = filePath.LastIndexOf("/")
        If posSlash >= 0 And posSlash < filePath.Length Then
            parentFolderPath = filePath.Substring(0, posSlash)
            fileName = filePath.Substring(posSlash + 1)
        Else
            fileName = filePath
        End If
        Dim fileFolder As WebDAVListItem = getFolderByPath(parentFolderPath)
        Dim fileID As String = getFileID(fileFolder, fileName)
        sourceFolderID = handleMissingFolder(parentFolderPath, False, sourceFolderID)
        If sourceFolderID.Length > 0 Then
            Dim imcResp As InternalMoveCopyResponse = internalMoveCopy(moveCopyMode.COPY, "resource", formatPath("", fileID), formatPath("", sourceFolderID), , WebDAV.OverwriteOption.REPLACE, , , False)
            If imcResp.success Then
                ' The folder is fetched again so that the new copy is among its children, then the
                ' copy is found by name.
                Dim sourceFolder As WebDAVListItem = getFolderFromBox(sourceFolderID)
                Dim sourceFileID As String = getFileID(sourceFolder, fileName)
                d.RemoveParameters(False)
                d.AddParameter("@FileID", sourceFileID, 0, 0)
                d.ExecNonQuery(CommandType.Text, "UPDATE tReviewRoundFile SET FileID = @FileID WHERE ReviewRoundFileKey = " & reviewRoundFileKey.ToString, True)
                Return sourceFileID
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Copies a source file into the round folder, then renames the copy to newFileName. The round
    ''' folder is fetched again after the copy so that the copy, still under the source's name, can
    ''' be found.
    ''' </summary>
    Public Sub copySourceFileToRound(ByVal roundFolder As WebDAVListItem, ByVal sourceFileID As String, ByVal newFileName As String) Implements IReview.copySourceFileToRound
        internalMoveCopy(moveCopyMode.COPY, "resource", formatPath("", sourceFileID), formatPath("", roundFolder.id), , WebDAV.OverwriteOption.REPLACE, , , False)
        Dim oldFile As WebDAVListItem = getFileInfo(sourceFileID)
        roundFolder = getFolderFromBox(roundFolder.id)
        Dim roundFileID As String = getFileID(roundFolder, oldFile.name)
        updateBoxProperties(roundFileID, "resource", newFileName)
    End Sub
    Public Function sourceFileDownloadURL(ByVal sourceFileID As String, Optional ByVal isForDeliverable As Boolean = False) As String Implements IReview.sourceFileDownloadURL
        ' The flag stays set after this call and affects later shared-link requests on the
        ' instance.
        bIsForDeliverable = isForDeliverable
        Return getDownloadLink(sourceFileID)
    End Function
    Public Function sourceFileDownload(ByVal sourceFileID As String, ByVal localFilePath As String) As Boolean Implements IReview.sourceFileDownload
        'This is intentionally empty
        Return True
    End Function
    ''' <summary>
    ''' Paired with the empty sourceFileDownload above.
    ''' </summary>
    Public ReadOnly Property classPerformsDownload() As Boolean Implements IReview.classPerformsDownload
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Paired with reviewFileUpload, which sends files straight to Box.
    ''' </summary>
    Public ReadOnly Property classPerformsUpload() As Boolean Implements IReview.classPerformsUpload
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Uploads a local file to a Box folder as multipart form data with the bearer header. The file
    ''' name is the part after the last backslash, so a path without a backslash uploads nothing.
    ''' Returns True in every case.
    ''' </summary>
    Public Function reviewFileUpload(ByVal roundFolderID As String, ByVal localFilePath As String) As Boolean Implements IReview.reviewFileUpload
        'Adds the uploadFileName to the roundPath
        'ex: C:\fileX.pdf to C:\roundPath\deliverablePath\fileX.pdf
        Dim filename As String = ""
        Dim posSlash As Integer = localFilePath.LastIndexOf("\")
        If posSlash >= 0 And posSlash < localFilePath.Length Then
            filename = localFilePath.Substring(posSlash + 1)
        End If

        If filename.Length > 0 Then
            Dim wu As New nsoftware.IPWorksSSL.Webuploads
            wu.RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE"
            With wu
                .Authorization = authHeader
                .URL = UPLOAD_URL
                .AddFormVar("filename", "@" & filename)
                .AddFormVar("parent_id", roundFolderID)
                .AddFileVar("file", localFilePath)
                .Upload()
            End With
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns an empty string for any folder.
    ''' </summary>
    Public Function reviewFileUploadURL(ByVal roundfolderID As String) As String Implements IReview.reviewFileUploadURL
        Return ""
    End Function
    Public Sub appendReviewError(ByVal message As String) Implements IReview.appendReviewError
        appendError(message, "", 0, "")
    End Sub
    ''' <summary>
    ''' Returns a download URL for a review file. It tries a locally downloaded PDF (source folder,
    ''' PDF extension, the request check passes); the FileID on the round file record for source
    ''' files; a name search in the round's stored folder for round files; then metadata("fileID").
    ''' Last resort: reviews/deliverable/round[/source][/subfolder], resolved by metadata folder IDs
    ''' or by path, with the folder ID recorded in metadata for later calls.
    ''' </summary>
    Public Overrides Function getReviewRoundFileURL(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal fileName As String, Optional ByVal inSourceFolder As Boolean = False, Optional ByVal includeExtension As Boolean = False, Optional ByRef metadata As ASObject = Nothing) As String

        Dim fileID As String
        Dim roundFolder As WebDAVListItem = Nothing

        Dim fileExt As String = ""
        ' The extension is computed only when includeExtension is set, so both local PDF branches
        ' are reachable only then.
        If includeExtension Then
            Dim posDot As Integer = fileName.LastIndexOf(".")
            If posDot >= 0 And posDot < fileName.Length Then
                fileExt = fileName.Substring(posDot)
            End If
        End If
        If inSourceFolder Then
            If fileExt.ToLower = ".pdf" And u.isRequestFromPlatinum() Then
                Dim sourceFolderPath As String = ""
                ' Path segments become backslash-separated. Example: "sub/a.pdf" becomes
                ' "sub\a.pdf", and "a.pdf" stays "a.pdf". A name starting with "/" is used as is.
                If fileName.IndexOf("/") <> 0 Then
                    Dim fullPathToString As New List(Of String)(fileName.Split("/"))
                    For p_intCounter As Integer = 0 To fullPathToString.Count - 1
                        sourceFolderPath = sourceFolderPath & "\" & fullPathToString.Item(p_intCounter)
                    Next
                    sourceFolderPath = sourceFolderPath.Substring(1)
                Else
                    sourceFolderPath = fileName
                End If
                Dim localRoundFolder As String = u.EndsWith(u.GetAppSetting("BoxDownloadPath"), "\") & companyKey & "\" & reviewDeliverableKey.ToString & "\" & reviewRoundKey.ToString
                Dim localDownloadPath As String = localRoundFolder & "\" & sourceFolderPath

                Try
                    ' Only a file inside the round's local folder is served. Otherwise, and on any
                    ' exception, Nothing is returned without trying Box.
                    If isPathInsideFolder(localRoundFolder, localDownloadPath) AndAlso System.IO.File.Exists(localDownloadPath) Then
                        Return getLocalDownloadURL(localDownloadPath)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                d.RemoveParameters(False)
                d.AddParameter("@FilePath", fileName, 0, 0)
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT FileID FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = " & reviewRoundKey.ToString & " AND FilePath = @FilePath")
                If dr IsNot Nothing Then
                    fileID = u.OverrideNull(dr("FileID"))
                    If fileID.Length > 0 Then
                        Return getDownloadLink(fileID)
                    End If
                End If
            End If
        Else
            d.RemoveParameters(False)
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT FolderID FROM tReviewRound (nolock) WHERE ReviewRoundKey = " & reviewRoundKey.ToString)
            If dr IsNot Nothing Then
                Dim roundFolderID As String = u.OverrideNull(dr("FolderID"))
                roundFolder = getFolderFromBox(roundFolderID)
                If roundFolder IsNot Nothing Then
                    fileID = getItemID(roundFolder, fileName, WebDAVListItem.ListItemType.FILE)
                    If fileID.Length > 0 Then
                        Return getDownloadLink(fileID)
                    End If
                    ' Cleared so that the path-based lookup below is not skipped.
                    roundFolder = Nothing
                End If
            End If
        End If
        If inSourceFolder And metadata IsNot Nothing Then
            fileID = u.OverrideBlank(metadata("fileID"))
            If fileID.Length > 0 Then
                Return getDownloadLink(fileID)
            End If
        End If

        Dim fullFolderPath As String = u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString
        If inSourceFolder Then
            fullFolderPath = fullFolderPath & "/source"
        End If
        Dim folderPath As String = ""
        Dim posSlash As Integer = fileName.LastIndexOf("/")
        ' A subfolder part of fileName is appended to the folder path and resolved now, leaving
        ' only the name in fileName.
        If posSlash >= 0 And posSlash < fileName.Length Then
            folderPath = fileName.Substring(0, posSlash)
            fileName = fileName.Substring(posSlash + 1)
            fullFolderPath = fullFolderPath & "/" & folderPath
            roundFolder = getFolderByPath(fullFolderPath, False)
        End If
        ' Turns on folder caching for this path walk and for all later ones on the instance.
        cacheFolders = True
        ' Folder IDs remembered in metadata from an earlier call avoid the path walk.
        If metadata IsNot Nothing And roundFolder Is Nothing Then
            Dim folderID As String = ""
            If inSourceFolder Then
                folderID = u.OverrideBlank(metadata("sourceFolderID"))
            Else
                folderID = u.OverrideBlank(metadata("roundFolderID"))
            End If
            If folderID.Length > 0 Then
                roundFolder = getFolderFromBox(folderID)
            End If
        End If
        If roundFolder Is Nothing Then roundFolder = getFolderByPath(fullFolderPath, False)
        If roundFolder IsNot Nothing Then
            If metadata IsNot Nothing Then
                If inSourceFolder Then
                    metadata("sourceFolderID") = roundFolder.id
                Else
                    metadata("roundFolderID") = roundFolder.id
                End If
            End If
            ' This local PDF branch uses only the name after the last slash, unlike the earlier
            ' branch, which kept the subfolders.
            If inSourceFolder And fileExt.ToLower = ".pdf" And u.isRequestFromPlatinum() Then

                Dim localRoundFolder As String = u.EndsWith(u.GetAppSetting("BoxDownloadPath"), "\") & companyKey & "\" & reviewDeliverableKey.ToString & "\" & reviewRoundKey.ToString
                Dim localDownloadPath As String = localRoundFolder & "\" & fileName
                Try
                    If isPathInsideFolder(localRoundFolder, localDownloadPath) AndAlso System.IO.File.Exists(localDownloadPath) Then
                        Return getLocalDownloadURL(localDownloadPath)
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            Else
                Return getDownloadLink(getFileID(roundFolder, fileName))
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Resolves both paths with GetFullPath and checks, ignoring case, that the file path starts
    ''' with the base followed by a separator. Example: base C:\tmp and file C:\tmp\..\x.pdf resolve
    ''' to C:\tmp\ and C:\x.pdf, so the check fails. The trailing separator keeps C:\tmp2\x.pdf from
    ''' matching C:\tmp.
    ''' </summary>
    Private Function isPathInsideFolder(ByVal baseFolder As String, ByVal filePath As String) As Boolean
        Dim fullBase As String = IO.Path.GetFullPath(u.EndsWith(baseFolder, "\"))
        If Not fullBase.EndsWith(IO.Path.DirectorySeparatorChar) Then fullBase &= IO.Path.DirectorySeparatorChar
        Return IO.Path.GetFullPath(filePath).StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Builds a link to downloadDeliverableFile.aspx that carries a non-expiring ticket for this
    ''' user, company and file path. The base of the link comes from an app setting.
    ''' </summary>
    Private Function getLocalDownloadURL(ByVal downloadPath As String) As String
        Dim authTicketValue As String = u.getAuthTicket(userKey, companyKey, "webdav", AuthTicket.NO_EXPIRY, downloadPath, u.getLegacyAuthToken(userKey, companyKey, 5, downloadPath))
        Return u.EndsWith(u.OverrideBlank(u.GetAppSetting("PlatinumPath"), "../../"), "/") & "downloadDeliverableFile.aspx?QS=" & authTicketValue
    End Function
    ''' <summary>
    ''' Downloads a review file from Box into the local folder for the company, deliverable and
    ''' round, keeping its subfolders, and returns a local download URL. The file ID comes from the
    ''' round file record, or else from the path under reviews. Returns an empty string when the
    ''' file is not found or on any error.
    ''' </summary>
    Public Function downloadFileToOurServer(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal fileName As String, Optional ByVal inSourceFolder As Boolean = False) As String
        Dim downloadLocation As String = u.EndsWith(u.GetAppSetting("BoxDownloadPath"), "\") & companyKey & "\" & reviewDeliverableKey.ToString & "\" & reviewRoundKey.ToString
        Dim fileID As String = ""
        d.RemoveParameters(False)
        d.AddParameter("@FilePath", fileName, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT FileID FROM tReviewRoundFile (nolock) WHERE ReviewRoundKey = " & reviewRoundKey.ToString & " AND FilePath = @FilePath")
        If dr IsNot Nothing Then
            fileID = u.OverrideNull(dr("FileID"))
        End If
        If fileID.Length = 0 Then
            Dim fullFolderPath As String = u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString
            If inSourceFolder Then
                fullFolderPath = fullFolderPath & "/source"
            End If
            Dim folderPath As String = ""
            Dim posSlash As Integer = fileName.LastIndexOf("/")
            If posSlash >= 0 And posSlash < fileName.Length Then
                folderPath = fileName.Substring(0, posSlash)
                fileName = fileName.Substring(posSlash + 1)
            End If
            If folderPath.Length > 0 Then
                fullFolderPath = fullFolderPath & "/" & folderPath
            End If
            Dim roundFolder As WebDAVListItem = getFolderByPath(fullFolderPath, False)
            If roundFolder IsNot Nothing Then
                fileID = getFileID(roundFolder, fileName)
            End If
        End If
        If fileID.Length > 0 Then
            Try
                Dim downloadPath As String = downloadLocation
                ' Rejects file names that would resolve outside the round's local folder.
                If Not isPathInsideFolder(downloadLocation, downloadLocation & "\" & fileName.Replace("/", "\")) Then Return ""
                ' Creates the local subfolders, one for every segment but the last. Example:
                ' "a/b/c.pdf" creates ...\a\b and saves the file as ...\a\b\c.pdf.
                If fileName.IndexOf("/") <> 0 Then
                    Dim fullPathToString As New List(Of String)(fileName.Split("/"))
                    For p_intCounter As Integer = 0 To fullPathToString.Count - 2
                        downloadPath = downloadPath & "\" & fullPathToString.Item(p_intCounter)
                    Next
                End If

                u.FolderExists(downloadPath, True)
                Dim webClient As New Net.WebClient()
                webClient.Headers.Add(authHeader)
                webClient.DownloadFile(URL & "/files/" & fileID.ToString & "/content", downloadLocation & "\" & fileName.Replace("/", "\"))
                Return getLocalDownloadURL(downloadLocation & "\" & fileName.Replace("/", "\"))
            Catch ex As Exception
                Return ""
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the project path without the server root, lowercased so that search can compare it
    ''' with lowercased Box paths.
    ''' </summary>
    Public Function getProjectPath(Optional ByVal path As String = "") As String
        Return MyBase.setPath(path).ToLower
    End Function
    ''' <summary>
    ''' Runs a Box search and keeps only results in the active or archive trees below the server
    ''' root, and in the current project unless searchAllProjects is set. A hit without a shared
    ''' link gets one through getSharedLink, so a search can issue one PUT per such result. The kept
    ''' results go through filterSearchResults.
    ''' </summary>
    Public Overrides Function search(ByVal searchText As String, Optional ByVal searchAllProjects As Boolean = False) As Array
        Dim bResp As BoxResponse = callServer(URL & "search?query=" & Uri.EscapeDataString(searchText), , HTTPService.HTTPMethod.HTTP_GET, authHeader, , True, , "https://dl.boxcloud.com")
        addRawResponse(bResp.resp)
        If bResp.unauthorized Then
            If Not getNewAccessCode() Then Return New ArrayList().ToArray
            Return search(searchText, searchAllProjects)
        End If
        If bResp.hasError() Then Return New ArrayList().ToArray

        Dim id As String
        Dim name As String
        Dim size As Integer
        Dim bModifiedAt As Date
        Dim fullPath As String = ""
        Dim modifiedPath As String
        Dim entries As ASObject = bResp.resp
        Dim resultArray As Array = CType(entries("entries"), Array)

        Dim filteredArray As New ArrayList

        Dim match As Boolean
        For Each item As ASObject In resultArray
            match = False
            modifiedPath = ""
            id = u.OverrideBlank(item("id"))
            name = u.OverrideBlank(item("name"))
            size = u.OverrideBlank(item("size"), 0L, "")
            bModifiedAt = item("modified_at")
            Dim downloadURL As String = getDownloadURLFromSharedLink(item("shared_link"))
            If downloadURL.Length = 0 Then
                downloadURL = getSharedLink(id)
            End If
            ' Rebuilds each result's path from its ancestor list. The Box root (ID "0") is
            ' skipped, names up to and including the server root folder are dropped, and the later
            ' names are joined with slashes. Example: with root "Projects", the ancestors root,
            ' "Projects", "X", "Y" give "X/Y". With an empty root path, every ancestor except the
            ' Box root is kept.
            Dim folderList As ASObject = item("path_collection")
            If folderList IsNot Nothing Then
                Dim folderEntries As Array = folderList("entries")
                If folderEntries IsNot Nothing Then
                    Dim metFolderName As Boolean = False
                    For Each fldrItem As ASObject In folderEntries
                        Dim fName As String = u.OverrideBlank(fldrItem("name"))
                        If u.OverrideBlank(fldrItem("id")) <> "0" Then
                            If Not metFolderName Then
                                If serverOptions.rootPath.Length = 0 Then metFolderName = True
                            End If
                            If metFolderName Then
                                If modifiedPath.Length > 0 Then modifiedPath &= "/"
                                modifiedPath &= fName
                            Else
                                If fName.ToLower = serverOptions.rootPath.ToLower Then
                                    metFolderName = True
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            If modifiedPath.Length > 0 Then
                modifiedPath = modifiedPath.ToLower
                ' Matching is by substring anywhere in the lowercased path.
                If modifiedPath.IndexOf(WebDAV.ACTIVE_FOLDER.ToLower) >= 0 Or modifiedPath.IndexOf("archive".ToLower) >= 0 Then
                    If searchAllProjects Then
                        match = True
                    Else
                        ' The trailing slash is dropped so that the project path can be compared
                        ' as a prefix.
                        Dim modifiedProjectPath As String = getProjectPath("")
                        If modifiedProjectPath.EndsWith("/") Then
                            If modifiedProjectPath.Length > 1 Then modifiedProjectPath = modifiedProjectPath.Substring(0, modifiedProjectPath.Length - 1)
                        End If
                        If modifiedPath.StartsWith(modifiedProjectPath) Then match = True
                    End If
                End If
            End If
            If match Then
                Dim result As New ASObject
                result("Name") = name
                result("ID") = id
                result("Type") = "resource"
                result("FullPath") = fullPath
                ' Removes the leading active or archive segment so that Path is relative to that
                ' tree.
                If modifiedPath.StartsWith(WebDAV.ACTIVE_FOLDER & "/") Then
                    If modifiedPath.Length >= WebDAV.ACTIVE_FOLDER.Length + 1 Then
                        modifiedPath = modifiedPath.Substring(WebDAV.ACTIVE_FOLDER.Length + 1)
                    End If
                End If
                If modifiedPath.StartsWith("archive" & "/") Then
                    If modifiedPath.Length >= "archive".Length + 1 Then
                        modifiedPath = modifiedPath.Substring("archive".Length + 1)
                    End If
                End If
                result("Path") = modifiedPath
                filteredArray.Add(result)
            End If
        Next
        Return filterSearchResults(filteredArray.ToArray)
    End Function

    ''' <summary>
    ''' With a file ID, the link comes straight from that ID. Otherwise the attachments subfolder at
    ''' path is listed and the first file with a matching name is used.
    ''' </summary>
    Public Overrides Function getAttachmentURL(ByVal path As String, ByVal fileName As String, ByVal fileID As String) As String
        If fileID.Length > 0 Then Return getDownloadLink(fileID)
        Dim RefreshArray As Array = getFolderItems(pathEndsWith("attachments", False) & path)
        For Each item As ASObject In RefreshArray
            If item("Type") = "resource" Then
                If item("Name") = fileName Then
                    Return getDownloadLink(item("ID"))
                End If
            End If
        Next
        Return ""
    End Function
    Public Overrides Function getAttachmentList(Optional ByVal entity As String = "", Optional ByVal entityKey As String = "") As Array
        Return Nothing
    End Function
    ''' <summary>
    ''' Back-fills missing Box IDs. For attachment records without a FileID, the attachments folder
    ''' is read page by page; each page's child folder names are matched case-insensitively against
    ''' attachment Path values, and the first file inside a matching folder supplies the FileID.
    ''' Then each review deliverable without a FolderID gets the ID of reviews/{key}. Any exception
    ''' returns False.
    ''' </summary>
    Public Overrides Function syncAttachments() As Boolean
        Try
            Dim htFolderEntries As New Hashtable
            Dim sql As String
            sql = "SELECT * FROM tAttachment (nolock) WHERE CompanyKey = " & companyKey & " AND FileID IS NULL"
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
            ' The first query only decides whether any record needs work; the rows that are
            ' actually updated come from the per-page query below.
            If d.Populated Then
                Dim parentFolder As WebDAVListItem
                Dim attachmentsFolder As WebDAVListItem = getFolderByPath(setPath("attachments"), False)
                If attachmentsFolder IsNot Nothing Then
                    Dim folder As WebDAVListItem
                    Dim targetItem As WebDAVListItem
                    Dim startCount As Integer = 0
                    Dim pageCount As Integer = 0
                    Dim lookupList As String
                    Dim paramIndex As Integer
                    Dim fName As String
                    Dim attkey As Long
                    ' Pages advance by the number of children read. The loop stops on a page with
                    ' no children or after 101 pages.
                    Do
                        folder = getFolderFromBox(attachmentsFolder.id, , startCount)
                        If folder IsNot Nothing Then
                            If folder.children IsNot Nothing Then
                                lookupList = ""
                                paramIndex = 0
                                d.RemoveParameters(False)
                                For Each j As WebDAVListItem In folder.children
                                    If lookupList.Length > 0 Then lookupList &= ","
                                    ' One named parameter per child. Example: three children give
                                    ' "@Path0,@Path1,@Path2" inside the IN list.
                                    lookupList &= "@Path" & paramIndex.ToString
                                    d.AddParameter("@Path" & paramIndex.ToString, j.name.ToUpper, 0, 0)
                                    paramIndex += 1
                                Next
                                sql = "SELECT * FROM tAttachment (nolock) WHERE UPPER(Path) IN (" & lookupList & ") AND FileID IS NULL"
                                dv = d.ExecuteDataView(CommandType.Text, sql)
                                For Each row As DataRowView In dv
                                    attkey = u.OverrideNull(row("AttachmentKey"), 0L)
                                    fName = u.OverrideNull(row("Path")).ToUpper
                                    For Each i As WebDAVListItem In folder.children
                                        If i.name.ToUpper = fName Then
                                            parentFolder = getFolderFromBox(i.id)
                                            If parentFolder IsNot Nothing Then
                                                If parentFolder.hasChildren Then
                                                    ' Only the first child of the matched folder is
                                                    ' taken as the attachment's file.
                                                    targetItem = parentFolder.children(0)
                                                    sql = "UPDATE tAttachment SET FileID = @FileID WHERE AttachmentKey = " & attkey
                                                    d.RemoveParameters(False)
                                                    d.AddParameter("@FileID", targetItem.id.ToString, 0, 0)
                                                    d.ExecNonQuery(CommandType.Text, sql, True)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                                pageCount += 1
                                startCount += folder.children.Length
                            End If
                        End If
                    Loop While folder.children IsNot Nothing And pageCount <= 100
                End If
            End If
            For Each entry As DictionaryEntry In htFolderEntries
                deleteItemFromBox(entry.Key, "folder")
            Next
            'Now check the ReviewDeliverable table
            sql = "SELECT ReviewDeliverableKey, FolderID FROM tReviewDeliverable WHERE CompanyKey = " & companyKey & " AND FolderID IS NULL"
            dv = d.ExecuteDataView(CommandType.Text, sql)
            If d.Populated Then
                Dim reviewDeliverableKey As Long
                Dim pathToFind As String
                Dim rFolder As WebDAVListItem
                For Each row As DataRowView In dv
                    reviewDeliverableKey = u.OverrideNull(row("ReviewDeliverableKey"), 0L)
                    ' Deliverable folders are located by the conventional reviews/{key} path under
                    ' the server root, in absolute mode, so nothing is created here.
                    pathToFind = u.EndsWith(serverOptions.rootPath, "/") & u.EndsWith("reviews", "/") & reviewDeliverableKey.ToString
                    rFolder = getFolderByPath(pathToFind, False)
                    If rFolder IsNot Nothing Then
                        sql = "UPDATE tReviewDeliverable SET FolderID = @FolderID WHERE ReviewDeliverableKey = " & reviewDeliverableKey.ToString
                        d.RemoveParameters(False)
                        d.AddParameter("@FolderID", rFolder.id, 0, 0)
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Dim returnValue As String = ""
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Serializes the body to JSON with the same date format as the response logs and sends it as
    ''' application/json; redirects are followed automatically.
    ''' </summary>
    Private Shared Function callServer(ByVal fullURL As String, ByVal jsonData As ASObject, Optional ByVal method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_POST, Optional ByVal header As String = "") As BoxResponse
        Dim ser As New WJsonSerializer()
        Return callServer(fullURL, ser.SerializeASObject(jsonData, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), method, header, "application/json")
    End Function

    ''' <summary>
    ''' Sends one request through HTTPService and wraps the parsed JSON in a BoxResponse with status
    ''' 200. With allowAutoRedirect off, the returned text is treated as a redirect location:
    ''' locations that do not start with expectedRedirectPrefix are followed up to maxRedirects, and
    ''' a matching one is returned as {"location": ...}. On an exception the status comes from the
    ''' text after "CODE:"; if that fails, an empty reply with status 200 is returned.
    ''' </summary>
    Private Shared Function callServer(fullURL As String, Optional postData As String = "", Optional method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_GET, Optional header As String = "", Optional contentType As String = "", Optional allowAutoRedirect As Boolean = True, Optional redirectCount As Integer = 0, Optional expectedRedirectPrefix As String = "https://dl.boxcloud.com") As BoxResponse
        log("Server Call: " & fullURL)
        Try
            Dim ser As New WJsonSerializer()
            Dim response As String = HTTPService.Send(fullURL, postData, method, contentType, header, False, "", "", False, allowAutoRedirect, True, True, False, "")
            If Not allowAutoRedirect Then
                If redirectCount > maxRedirects Then
                    Return New BoxResponse(ser.DeserializeObject(response), 200)
                End If
                If Not response.ToLower.StartsWith(expectedRedirectPrefix.ToLower) Then
                    Return callServer(response, postData, method, header, contentType, False, redirectCount + 1)
                End If
                Dim redirectResp As New ASObject
                redirectResp("location") = response
                Return New BoxResponse(redirectResp, 200)
            End If
            Return New BoxResponse(ser.DeserializeObject(response), 200)
        Catch ex As Exception
            log("Error in Server Call: " & fullURL & ". Message: " & ex.Message)
            Dim ix As Integer = ex.Message.IndexOf("CODE:")
            ' Example: a message ending in "CODE: 404" yields 404. A "CODE:" at index 0 is not
            ' parsed, because the test is ix > 0.
            If ix > 0 Then
                Try
                    Dim util As New Utilities()
                    Return New BoxResponse(Nothing, util.OverrideBlank(ex.Message.Substring(ix + 5).Trim, 0L, ""))
                Catch ex2 As Exception

                End Try
            End If
        End Try
        Return New BoxResponse(Nothing, 200)
    End Function

    ''' <summary>
    ''' Parses the "id|path" form. Example: "123|/a/b" gives id 123 and path "/a/b"; "/a/b" gives id
    ''' -1 and the whole path. A string with two pipes splits into three parts, so it keeps id -1
    ''' and an empty path.
    ''' </summary>
    Private Class BoxPath
        Private u As New Utilities()
        Public path As String = ""
        Public id As Long = -1
        Public Sub New(ByVal path As String)
            If path.IndexOf("|") >= 0 Then
                Dim pathArray() As String = path.Split("|")
                If pathArray.Length = 2 Then
                    id = u.OverrideBlank(pathArray(0), -1L, "")
                    Me.path = u.OverrideBlank(pathArray(1))
                End If
            Else
                Me.path = path
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Exchanges an OAuth authorization code for tokens and passes the reply to a new BoxToken for
    ''' this server key. Success means the resulting refresh token is non-empty.
    ''' </summary>
    Public Shared Function validateAuthCode(ByVal serverKey As Long, ByVal authCode As String) As Boolean
        Dim json As ASObject = callServer(TOKEN_URL, "grant_type=authorization_code&code=" & authCode & "&client_id=" & CLIENT_ID & "&client_secret=" & CLIENT_SECRET, HTTPService.HTTPMethod.HTTP_POST).resp
        Dim newToken As New BoxToken(serverKey, json)
        If newToken.refreshToken.Length > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Sends the refresh-token grant and returns the raw token reply, which may be Nothing when the
    ''' request failed.
    ''' </summary>
    Public Shared Function refreshAccessCode(ByVal refreshToken As String) As ASObject
        Return callServer(TOKEN_URL, "grant_type=refresh_token&refresh_token=" & refreshToken & "&client_id=" & CLIENT_ID & "&client_secret=" & CLIENT_SECRET, HTTPService.HTTPMethod.HTTP_POST).resp
    End Function

    ''' <summary>
    ''' Counts files under each named subfolder of path. A failure for one name records 0 for it and
    ''' the remaining names are still counted.
    ''' </summary>
    Public Overrides Function getFolderCounts(path As String, folderNames() As String) As ASObject
        Dim counts As New ASObject
        For Each folderName In folderNames
            Try
                counts(folderName) = countFilesRecursive(pathEndsWith(path, False) & folderName, 0)
            Catch ex As Exception
                counts(folderName) = 0
            End Try
        Next

        Return counts
    end function

    ''' <summary>
    ''' Depth cap for countFilesRecursive: folders more than 25 levels below the start add nothing.
    ''' </summary>
    Const MAX_FOLDER_COUNT_DEPTH as integer = 25
    ''' <summary>
    ''' Adds the folder's fileCount to the counts of its subfolders, resolving each subfolder by
    ''' path. getFolder calls getFolderByPath in relative mode, so a path missing from the stored
    ''' lookup goes through handleMissingFolder and can be created while counting.
    ''' </summary>
    Private Function countFilesRecursive(path As String, depth As Integer) As Integer
        If depth > MAX_FOLDER_COUNT_DEPTH Then Return 0

        Dim parsedPath As New BoxPath(path)

        Dim boxFolder As WebDAVListItem = getFolder(parsedPath)

        ' Bail early if nothing is found...
        If boxFolder Is Nothing Then Return 0
        Dim fileCount As Integer = 0
        fileCount = boxFolder.fileCount
        If boxFolder.hasChildren Then
            For Each child As WebDAVListItem In boxFolder.children
                If child.type = WebDAVListItem.ListItemType.FOLDER Then
                    fileCount += countFilesRecursive(pathEndsWith(path, False) & child.name, depth + 1)
                End If
            Next
        End If
        Return fileCount
    End Function
End Class
