' Connects project file storage to Dropbox's version 1 REST API. It covers folder listings,
' metadata, folder creation, move, copy, rename, delete, share links, signed thumbnail and upload
' URLs, and the review-round folder layout that IReview needs. Every request goes through the
' shared callServer, which signs the URL with OAuth 1.0 HMAC-SHA1 using the app key and secret and
' the user's token pair, then either returns the signed URL unsent or sends it and retries once on
' an exception. JSON replies become ASObjects in resultsToObject and then WebDAVListItem trees in
' createFolderItem or getItem. authenticate must fill the token pair before the instance
' callServer overload can sign for the user.
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Web

Public Class DropBoxWebDAV
    Inherits ThirdPartyWebDAV
    Implements IReview

    Public Const API_VERSION As String = "/1/"
    Public Const DOMAIN As String = "https://api.dropbox.com"
    Public Const URL As String = DOMAIN & API_VERSION
    Public Const CONTENT_DOMAIN As String = "https://api-content.dropbox.com"
    ''' <summary>
    ''' Thumbnail and file upload calls use this content-server base instead of URL.
    ''' </summary>
    Public Const CONTENT_SERVER_URL As String = CONTENT_DOMAIN & API_VERSION
    ''' <summary>
    ''' The consumer key and secret are passed into every signature and, as oauth_consumer_key, into
    ''' every header or signed URL built by callServer.
    ''' </summary>
    Public Const APP_KEY As String = "YOUR_DROPBOX_APP_KEY"
    Public Const APP_SECRET As String = "YOUR_DROPBOX_APP_SECRET"
    ''' <summary>
    ''' Set by both constructors; resultsToObject uses it, so every metadata or fileops reply parsed
    ''' through an instance depends on construction having run.
    ''' </summary>
    Private ser As WJsonSerializer
    ''' <summary>
    ''' The bare oauth_token and oauth_token_secret values parsed by authenticate from the stored
    ''' token string; both stay empty until authenticate has run, and the instance callServer
    ''' overload signs with them.
    ''' </summary>
    Private authToken As String
    Private authTokenSecret As String

    Public Sub New(
                ByVal userKey As Long,
                ByVal companyKey As Long,
                ByRef server As System.Web.HttpServerUtility,
                ByVal serverOptions As WebDAVServerOptions,
                Optional ByRef response As com.TheSilentGroup.Fluorine.ASObject = Nothing)
        MyBase.New(userKey,
             companyKey,
             server,
             serverOptions,
             response)
        ' resultsToObject needs the serializer, so it is created here and not on first use.
        ser = New WJsonSerializer
    End Sub

    Public Sub New(
           ByVal userKey As Long,
           ByVal companyKey As Long,
           ByRef server As System.Web.HttpServerUtility,
           ByRef response As com.TheSilentGroup.Fluorine.ASObject,
           ByVal projectKey As Long,
           ByVal serverOptions As WebDAVServerOptions,
           Optional ByVal projectNumber As String = "",
           Optional ByVal projectName As String = "",
           Optional ByVal clientID As String = "",
           Optional ByVal clientName As String = "",
           Optional ByVal projectFilesArchived As Short = -1)
        MyBase.New(userKey,
                   companyKey,
                   server,
                   response,
                   projectKey,
                   serverOptions,
                   projectNumber,
                   projectName,
                   clientID,
                   clientName,
                   projectFilesArchived)
        ' Same serializer setup as the first constructor; the project-specific values only go to
        ' the base class.
        ser = New WJsonSerializer
    End Sub

    Protected Overrides Function authenticate() As Boolean
        ' The stored token string is a query-string pair such as
        ' "oauth_token_secret=abc&oauth_token=xyz", which parseAuthToken splits into secret "abc"
        ' and token "xyz".
        parseAuthToken(serverOptions.authToken, authToken, authTokenSecret)
        If authToken.Length > 0 Then
            Return True
        Else
            Dim preTokenKey As String
            ' With no usable token, the pre-token saved in this server's row is exchanged for an
            ' access token.
            Dim myRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT PreTokenKey FROM tWebDavServer (nolock) WHERE WebDavServerKey = " & serverOptions.webDavServerKey)
            If myRow IsNot Nothing Then
                preTokenKey = u.OverrideNull(myRow("PreTokenKey"))
                If preTokenKey.Length > 0 Then
                    ' The raw access_token reply is in query-string form, so it is stored whole
                    ' and re-parsed below rather than used directly as the token.
                    authToken = getAuthToken(preTokenKey)
                    If authToken.Length > 0 Then
                        serverOptions.authToken = authToken
                        d.RemoveParameters(False)
                        ' Persisting the full reply lets later instances take the fast path at the
                        ' top of this method instead of repeating the exchange.
                        d.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET AuthToken = '" & authToken.Replace("'", "''") & "' WHERE WebDavServerKey = " & serverOptions.webDavServerKey, True)
                        ' Re-parsing is needed because authToken briefly held the whole reply;
                        ' after this call it holds only the oauth_token value and authTokenSecret
                        ' holds the secret.
                        parseAuthToken(serverOptions.authToken, authToken, authTokenSecret)
                        Return True
                    End If
                End If
            End If
        End If
        ' Reached when there is no server row, no pre-token, or the exchange returned an empty
        ' string.
        Return False
    End Function

    Public Overrides Function createPDFThumbnail(ByVal entityKey As Integer, ByVal filePath As String, ByVal fileName As String) As com.TheSilentGroup.Fluorine.ASObject
        Return Nothing
    End Function


    Public Overrides Function formatPath(ByVal path As String, Optional ByVal id As String = "") As String
        Return path
    End Function

    Public Overrides Function getFolderItems(
        ByVal path As String,
        Optional ByVal createMissingFolder As Boolean = True,
        Optional ByVal ignoreGeneralErrors As Boolean = False) As System.Array
        ' getFolder returns Nothing both when the metadata call fails and when Dropbox marks the
        ' folder as deleted, and both cases take the missing-folder branch below.
        Dim folder As WebDAVListItem = getFolder(path)
        If folder IsNot Nothing Then
            If response IsNot Nothing Then response("folderID") = folder.id
            ' Exclusion keys are compared upper-cased, so the lookup below matches a child
            ' folder's joined path and name regardless of case.
            Dim foldersExcluded As Hashtable = secList.getFolderExcludedHashTable(path)
            Dim result As ArrayList = New ArrayList()
            If folder.hasChildren Then
                For Each item As WebDAVListItem In folder.children
                    With item
                        Dim includeItem As Boolean
                        If .type = WebDAVListItem.ListItemType.FOLDER Then
                            ' Only folders are checked against the exclusion table; files are
                            ' always listed.
                            includeItem = Not foldersExcluded.Contains((pathEndsWith(path, False) & .name).ToUpper())
                        Else
                            includeItem = True
                        End If
                        If includeItem Then
                            result.Add(.getRowObject())
                        End If
                    End With
                Next
            End If
            ' The result holds the row objects from getRowObject, with folders first and then
            ' files, in the order createFolderItem built them.
            Return result.ToArray()
        Else
            If createMissingFolder Then
                ' The inherited missingFolderRan flag allows at most one folder-creation attempt
                ' per instance, so the retry below cannot recurse without end when creation does
                ' not make the folder appear.
                If Not missingFolderRan Then
                    missingFolderRan = True
                    If handleMissingFolder(path) Then
                        ' After the folders are created, the listing is fetched again with
                        ' ignoreGeneralErrors forced to False.
                        Return getFolderItems(path, createMissingFolder, False)
                    End If
                End If
            End If
            ' An empty array, not Nothing, when the folder still cannot be read.
            Return (New ArrayList).ToArray
        End If
    End Function

    Private Function getFileInfo(ByVal path As String) As WebDAVListItem
        Return getItem(path)
    End Function

    Public Function getThumbnailURLs(
           ByVal path As String,
           ByVal item As com.TheSilentGroup.Fluorine.ASObject,
           ByVal iconSize As String) As String
        ' Maps 16 to "small", 48 to "medium" and 96 to "large"; any other value keeps "small".
        Dim iconSizeSetting As String = "small"
        Select Case iconSize
            Case "16"
                iconSizeSetting = "small"
            Case "48"
                iconSizeSetting = "medium"
            Case "96"
                iconSizeSetting = "large"
        End Select
        ' The third argument makes callServer return a signed thumbnail URL for the item named in
        ' item("Name") under the full folder path, without sending any request.
        Return callServer(pathEndsWith(buildURL("thumbnails/sandbox", CONTENT_SERVER_URL), False) & pathEndsWith(getFullPath(path), False) & u.OverrideBlank(item("Name")), , True)
    End Function

    Public Function getUploadURL(ByVal path As String) As String
        ' Returns a signed URL string only; path is used as given and is not widened by
        ' getFullPath.
        Return callServer(pathEndsWith(buildURL("files/sandbox", CONTENT_SERVER_URL), False) & path, , True)
    End Function

    Protected Overrides Function getFolderHierarchy(ByVal path As String) As Array
        Try
            Dim folderHierarchy As New ArrayList()
            ' Lists with createMissingFolder True, so a missing starting folder may be created
            ' before it is walked.
            Dim tmpItems As Array = getFolderItems(path, True, True)
            For Each item As com.TheSilentGroup.Fluorine.ASObject In tmpItems
                If item("Type") = "folder" Then
                    folderHierarchy.Add(item)
                    ' Recurses depth-first into each subfolder; the item is already in
                    ' folderHierarchy, so setting its "children" key afterwards updates the entry
                    ' that is returned.
                    Dim children As Array = getFolderHierarchy(formatPath(pathEndsWith(path, False) & u.OverrideBlank(item("Name")), u.OverrideBlank(item("ID"))))
                    If children.Length > 0 Then
                        item("children") = children
                    End If
                End If
            Next
            Return folderHierarchy.ToArray
        Catch ex As Exception
            ' On any exception the error is recorded and logged, and the method returns Nothing
            ' instead of a partial hierarchy.
            appendError("Unable to get folder hierarchy for: " & path, "", 0L, "")
            writeToLog("Error in getFolderHierarchy: " & ex.Message & "; Call Stack: " & ex.StackTrace)
        End Try
        Return Nothing
    End Function

    Private Function handleMissingFolder(
        ByVal path As String,
        Optional ByVal relativePath As Boolean = True) As Boolean
        ' The walk uses the full path, so segments contributed by getFullPath are checked and
        ' created too.
        path = getFullPath(path, relativePath)
        Dim curPath As String = ""
        Dim folderName As String = ""
        Dim folder As WebDAVListItem
        ' A leading "/" yields an empty first segment, which the length check below skips.
        Dim foldersInPath() As String = path.Split("/"c)
        For Each f As String In foldersInPath
            If f.Length > 0 Then
                ' curPath trails one segment behind, so it is always the parent of segment f when
                ' f's existence is checked and f is created.
                curPath = curPath & folderName
                folderName = pathEndsWith(f, False)
                folder = getFolder(pathEndsWith(curPath, False) & folderName, False)
                If folder Is Nothing Then
                    ' The parent path is already full, so the folder is created with relativePath
                    ' False to stop getFullPath from being applied a second time.
                    newFolder(curPath, f, False, False)
                End If
            End If
        Next
        ' Always True; creation failures are not detected here, and the caller's retry of the
        ' listing is what reveals them.
        Return True
    End Function

    Private Function getFolder(
          ByVal path As String,
          Optional ByVal relativePath As Boolean = True) As WebDAVListItem
        ' The metadata reply for a folder carries a "contents" array that createFolderItem turns
        ' into child items.
        Dim results As com.TheSilentGroup.Fluorine.ASObject = resultsToObject(callServer(buildURL("metadata/sandbox/" & getFullPath(path, relativePath), URL)))
        Return createFolderItem(results)
    End Function

    ''' <summary>
    ''' Reads the same metadata call as getFolder but always builds a FILE item and ignores
    ''' "contents", so it also returns non-Nothing for an existing folder.
    ''' </summary>
    Protected Function getItem(ByVal path As String, Optional ByVal relativePath As Boolean = True) As WebDAVListItem
        Dim results As com.TheSilentGroup.Fluorine.ASObject = resultsToObject(callServer(buildURL("metadata/sandbox/" & getFullPath(path, relativePath), URL)))
        If results IsNot Nothing Then
            With results
                Dim response As New WebDAVListItem
                With response
                    .id = u.OverrideBlank(results("path"))
                    ' Dropbox paths start with "/", so "/reviews/12/3" becomes id "reviews/12/3",
                    ' while the root "/" or a path without a leading slash gives an empty id.
                    If .id.StartsWith("/") And .id.Length > 1 Then
                        .id = .id.Substring(1)
                    Else
                        .id = ""
                    End If
                    ' getObjectName keeps the text after the last slash, so "/reviews/12/3" gets
                    ' the name "3".
                    .name = getObjectName(u.OverrideBlank(results("path")))
                    .type = WebDAVListItem.ListItemType.FILE
                    ' The byte count defaults to 0 when the reply has no "bytes" field.
                    .size = u.OverrideBlank(results("bytes"), 0L, "")
                    .lastModified = results("modified")
                End With
                Return response
            End With
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function setPath(ByVal path As String) As String
        Return u.EndsWith(rootPath, "/") & path
    End Function

    Private Function createFolderItem(ByVal obj As com.TheSilentGroup.Fluorine.ASObject) As WebDAVListItem
        If obj Is Nothing Then
            Return Nothing
        ElseIf u.OverrideBlank(obj("is_deleted"), False, "") Then
            Return Nothing
        End If
        Dim item As New WebDAVListItem
        With item
            .id = u.OverrideBlank(obj("path"))
            If .id.StartsWith("/") And .id.Length > 1 Then
                .id = .id.Substring(1)
            Else
                .id = ""
            End If
            .name = getObjectName(u.OverrideBlank(obj("path")))
            .lastModified = obj("modified")
            .type = WebDAVListItem.ListItemType.FOLDER
        End With
        Dim allChildren As New ArrayList()
        Dim folderList As New ArrayList()
        Dim fileList As New ArrayList()
        ' Only a metadata reply for the folder itself has "contents"; child folder entries lack
        ' it, so their items come back without children.
        Dim contentsArr As Array = obj("contents")
        Dim subItem As WebDAVListItem
        If contentsArr IsNot Nothing Then
            For Each cItem As com.TheSilentGroup.Fluorine.ASObject In contentsArr
                If u.OverrideBlank(cItem("is_dir"), False, "") Then
                    ' Child folders go through this method recursively, which gives each one the
                    ' same id and name handling as its parent.
                    folderList.Add(createFolderItem(cItem))
                Else
                    subItem = New WebDAVListItem
                    With subItem
                        .id = u.OverrideBlank(cItem("path"))
                        If .id.StartsWith("/") And .id.Length > 1 Then
                            .id = .id.Substring(1)
                        Else
                            .id = ""
                        End If
                        .name = getObjectName(u.OverrideBlank(cItem("path")))
                        .type = WebDAVListItem.ListItemType.FILE
                        .size = u.OverrideBlank(cItem("bytes"), 0L, "")
                        .lastModified = cItem("modified")
                    End With

                    fileList.Add(subItem)
                End If
            Next
        End If
        ' Folders are placed before files, and each group keeps the order Dropbox returned.
        allChildren.AddRange(folderList)
        allChildren.AddRange(fileList)
        If allChildren.Count > 0 Then
            ' children is left unset when the folder is empty instead of being set to an empty
            ' array.
            item.children = DirectCast(allChildren.ToArray(GetType(WebDAVListItem)), WebDAVListItem())
        End If
        Return item
    End Function

    Public Overrides Function getDownloadLink(ByVal path As String,
                                     Optional ByVal forEmail As Boolean = False,
                                     Optional ByVal forProjectFiles As Boolean = False
                                     ) As String
        ' The path goes into the shares call as given, without getFullPath or URL encoding, and
        ' the share link is read from the reply's "url" field.
        Dim results As com.TheSilentGroup.Fluorine.ASObject = resultsToObject(callServer(buildURL("shares/sandbox/" & path, URL)))
        Return u.OverrideBlank(results("url"))
    End Function


    Public Overrides Function newFolder(
           ByVal path As String,
           ByVal folderName As String,
           Optional ByVal relativePath As Boolean = True,
           Optional ByVal ignoreError As Boolean = False) As String
        ' Sent with the OAuth parameters in the query string, because the folder path is itself a
        ' query parameter that must be part of the signature; the server's reply is discarded.
        callServer(buildURL("fileops/create_folder", URL) & "?root=sandbox&path=" & OAuthBase.UrlEncode(pathEndsWith(getFullPath(path, relativePath), False) & folderName), , , True)
        ' Always returns an empty string, whether or not the folder was created.
        Return ""
    End Function

    Private Function performMoveCopy(
          ByVal mode As moveCopyMode,
          ByVal type As String,
          ByVal srcPath As String,
          ByVal newPath As String) As Boolean
        Dim cmd As String = IIf(mode = moveCopyMode.MOVE, "fileops/move", "fileops/copy")
        ' Both paths must already be full and are URL-encoded as from_path and to_path.
        Dim results As com.TheSilentGroup.Fluorine.ASObject = resultsToObject(callServer(buildURL(cmd, URL) & "?root=sandbox&from_path=" & OAuthBase.UrlEncode(srcPath) & "&to_path=" & OAuthBase.UrlEncode(newPath), , , True))
        ' Success means only that the reply could be deserialized; an empty reply from callServer
        ' after its failed retries gives False.
        If results IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Overrides Function internalMoveCopy(
           ByVal mode As moveCopyMode,
           ByVal type As String,
           ByVal srcPath As String,
           ByVal newPath As String,
           Optional ByVal itemName As String = "",
           Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE,
           Optional ByVal deep As Boolean = True,
           Optional ByVal relativePath As Boolean = True,
           Optional ByVal skipLogging As Boolean = False) As InternalMoveCopyResponse
        ' newPath becomes the full destination item path, so for example destination
        ' "reviews/12/3" with itemName "a.png" becomes "reviews/12/3/a.png" when joined by
        ' pathEndsWith.
        newPath = pathEndsWith(newPath, False) & itemName
        ' Only DO_NOT_OVERWRITE checks the destination first; any other option goes straight to
        ' the move or copy without deleting what is already there.
        If overwrite = WebDAV.OverwriteOption.DO_NOT_OVERWRITE Then
            Dim existingFolder As WebDAVListItem
            If type = "folder" Then
                existingFolder = getFolder(newPath, relativePath)
            Else
                existingFolder = getItem(newPath, relativePath)
            End If
            If existingFolder IsNot Nothing Then
                ' Raised to the caller rather than reported as a failed response.
                Throw New Exception("Item already exists")
            End If
        End If
        Dim maxAttempts As Short = 20, attempts As Short = 1
        Dim completed As Boolean = False
        Dim newItemName As String = ""
        If type = "resource" Then
            ' A resource's source is given as its parent folder plus itemName, so itemName is
            ' appended to both source and destination.
            srcPath = pathEndsWith(srcPath, False) & itemName
            newItemName = itemName
        Else
            ' For a folder, the returned name is read from the source metadata; it stays empty if
            ' the source cannot be found.
            Dim srcFolder As WebDAVListItem = getFolder(srcPath, relativePath)
            If srcFolder IsNot Nothing Then newItemName = srcFolder.name
        End If
        ' Repeats the request up to 20 times until one reply deserializes, since each failed
        ' attempt returns Nothing from performMoveCopy.
        Do While attempts <= maxAttempts And Not completed
            If performMoveCopy(mode, type, getFullPath(srcPath, relativePath), getFullPath(newPath, relativePath)) Then
                completed = True
            End If
            attempts = attempts + 1
        Loop

        ' completed is False when all 20 attempts failed.
        Return New InternalMoveCopyResponse(completed, newItemName)
    End Function

    Public Overrides Function deleteFile(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Return deleteItemFromDropBox(path, "resource", relativePath)
    End Function

    Public Overrides Function deleteFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Return deleteItemFromDropBox(path, "folder", relativePath)
    End Function

    Private Function deleteItemFromDropBox(
           ByVal path As String,
           ByVal type As String,
           Optional ByVal relativePath As Boolean = True) As Boolean
        ' Files and folders use the same delete endpoint; the path is widened with getFullPath and
        ' URL-encoded.
        Dim results As String = callServer(buildURL("fileops/delete", URL) & "?root=sandbox&path=" & OAuthBase.UrlEncode(getFullPath(path, relativePath)), , , True)
        ' Any non-empty reply counts as success; callServer returns "" after its retries fail.
        Return results.Length > 0

    End Function

    Public Overrides Function renameFile(
               ByVal path As String,
               ByVal newName As String,
               Optional ByVal relativePath As Boolean = True,
               Optional ByVal skipLogging As Boolean = False) As Boolean
        Dim parentFolder As String = ""
        ' The parent folder is everything before the last slash, so "docs/a.txt" renamed to
        ' "b.txt" moves it to "docs/b.txt"; a path without a slash keeps an empty parent.
        Dim idx As String = path.LastIndexOf("/")
        If idx >= 0 And idx < path.Length Then
            parentFolder = path.Substring(0, idx)
        End If
        ' Rename is a move within the same parent, so it shares performMoveCopy's success rule.
        Return performMoveCopy(moveCopyMode.MOVE, "resource", getFullPath(path, relativePath), getFullPath(pathEndsWith(parentFolder, False) & newName, relativePath))
    End Function

    Public Overrides Function renameFolder(
                ByVal path As String,
                ByVal newName As String,
                Optional ByVal relativePath As Boolean = True,
                Optional ByVal skipLogging As Boolean = False) As Boolean
        Dim parentFolder As String = ""
        ' Same parent-folder split as renameFile, but performed as a folder move.
        Dim idx As String = path.LastIndexOf("/")
        If idx >= 0 And idx < path.Length Then
            parentFolder = path.Substring(0, idx)
        End If
        Return performMoveCopy(moveCopyMode.MOVE, "folder", getFullPath(path, relativePath), getFullPath(pathEndsWith(parentFolder, False) & newName, relativePath))
    End Function

    Public Overrides Sub renameClient(
          ByVal oldClientNode As String,
          ByVal newClientNode As String)
    End Sub
#Region "IReview Implementation"
    Public Overrides Function getReviewThumbnailIDs(
            ByVal reviewDeliverableKey As Long,
            ByVal reviewRoundKey As Long,
            ByRef files As System.Array,
            ByVal fromReviewSourceFolder As Boolean) As System.Array
        If fromReviewSourceFolder Then
            ' Built from serverOptions.rootPath and used with relativePath False, giving an
            ' absolute path of the form root/reviews/<deliverable>/<round>/source.
            Dim path As String = pathEndsWith(serverOptions.rootPath, False) & pathEndsWith("reviews", False) & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString & "/source"
            Dim sourceFolder As WebDAVListItem = getFolder(path, False)
            If sourceFolder IsNot Nothing Then

                ' Thumbnails are assigned only when the source folder exists and has children;
                ' otherwise files is returned unchanged.
                If sourceFolder.hasChildren Then
                    Dim fullPath, fileName As String, idx As Integer
                    For Each f As com.TheSilentGroup.Fluorine.ASObject In files
                        ' Entries with IsURL other than 0 are links rather than stored files and
                        ' get no thumbnail.
                        If u.OverrideBlank(f("IsURL"), 0L, "") = 0 Then
                            fullPath = u.OverrideBlank(f("FilePath"))
                            idx = fullPath.LastIndexOf("/")
                            If idx < 0 Or idx >= fullPath.Length Then
                                fileName = fullPath
                            Else
                                fileName = fullPath.Substring(idx + 1)
                            End If
                            ' Only the file name is kept, and it is looked up in the source folder
                            ' whatever folder FilePath named; no request is sent, because
                            ' callServer returns the signed URL.
                            f("SmallThumbnail") = callServer(pathEndsWith(buildURL("thumbnails/sandbox", CONTENT_SERVER_URL), False) & pathEndsWith(path, False) & fileName, , True)
                        End If
                    Next
                End If
            End If
        Else
            For Each f As com.TheSilentGroup.Fluorine.ASObject In files
                If u.OverrideBlank(f("IsURL"), 0L, "") = 0 Then
                    Dim fullPath As String = u.OverrideBlank(f("FilePath"))
                    Dim parentPath, fileName As String, idx As Integer
                    idx = fullPath.LastIndexOf("/")
                    If idx < 0 Or idx >= fullPath.Length Then
                        parentPath = ""
                        fileName = fullPath
                    Else
                        ' FilePath "reviews/5/2/img.png" splits into parent "reviews/5/2" and name
                        ' "img.png", and only the parent is widened by getFullPath.
                        parentPath = fullPath.Substring(0, idx)
                        fileName = fullPath.Substring(idx + 1)
                    End If
                    f("SmallThumbnail") = callServer(pathEndsWith(buildURL("thumbnails/sandbox", CONTENT_SERVER_URL), False) & pathEndsWith(getFullPath(parentPath), False) & fileName, , True)
                End If
            Next
        End If
        ' The ASObjects are changed in place, so the same array that came in is returned with its
        ' SmallThumbnail keys set.
        Return files
    End Function

    Public Overrides Sub clearReviewFolder(
           ByVal reviewDeliverableKey As Long,
           ByVal reviewRoundKey As Long)
        ' Deletes the whole round folder at reviews/<deliverable>/<round>, including its source
        ' subfolder, using an absolute path.
        deleteFolder(pathEndsWith("reviews", False) & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString, False)
    End Sub

    Public Overrides Function generateReviewFile(
        ByVal reviewDeliverableKey As Long,
        ByVal reviewRoundKey As Long,
        ByVal filePath As String,
        ByVal isURL As Boolean,
        ByVal reviewRoundFileKey As Long,
        ByVal prevResponse As GenerateReviewResponse
        ) As GenerateReviewResponse
        Dim rw As New WebDAVReview(Me)
        ' The review work is delegated to WebDAVReview, which receives this instance and the
        ' inherited generateImages setting.
        Return rw.generateReviewFile(reviewDeliverableKey, reviewRoundKey, filePath, isURL, reviewRoundFileKey, prevResponse, generateImages)
    End Function

    Public Function getRoundFolder(
          ByVal reviewDeliverableKey As Long,
          ByVal reviewRoundKey As Long) As WebDAVListItem Implements IReview.getRoundFolder
        Dim path As String = pathEndsWith("reviews", False) & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString
        Dim folder As WebDAVListItem = getFolder(path, False)
        If folder Is Nothing Then
            ' When the round folder is absent, the round is assembled under X-wrapped names first;
            ' for deliverable 12 and round 3 this is "reviews/X12X/X3X".
            Dim importFolderPath As String = pathEndsWith("reviews", False) & "X" & reviewDeliverableKey.ToString & "X/X" & reviewRoundKey.ToString & "X"
            Dim importFolder As WebDAVListItem = getFolder(importFolderPath, False)
            If importFolder Is Nothing Then
                'no folder for the round
                'make sure the deliverable folder exists
                If handleMissingFolder(importFolderPath, False) Then
                    importFolder = getFolder(importFolderPath, False)
                End If
                If importFolder IsNot Nothing Then
                    ' The source subfolder is added while the round still has its staging name, so
                    ' the final round path is reached only after source exists.
                    createSourceFolder(importFolder)
                    ' Renames "reviews/X12X/X3X" to "reviews/X12X/3" in the example above.
                    If renameFolder(importFolderPath, reviewRoundKey.ToString, False, False) Then
                        Dim delieverablePath As String = pathEndsWith("reviews", False) & reviewDeliverableKey.ToString
                        Dim deliverableFolder As WebDAVListItem = getFolder(delieverablePath, False)
                        If deliverableFolder IsNot Nothing Then
                            'deliverable folder already exists, move the round folder from the x-ized folder into it
                            moveFolder(pathEndsWith("reviews", False) & "X" & reviewDeliverableKey.ToString & "X", reviewRoundKey.ToString, delieverablePath, WebDAV.OverwriteOption.REPLACE, False, False)
                            folder = getFolder(path, False)
                        Else
                            'just rename the x-ized folder
                            If renameFolder(pathEndsWith("reviews", False) & "X" & reviewDeliverableKey.ToString & "X", reviewDeliverableKey.ToString, False, False) Then
                                folder = getFolder(path, False)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Nothing unless one of the branches above ends with the folder at its final path.
        Return folder
    End Function

    Public Function createSourceFolder(ByVal roundFolder As WebDAVListItem) As String Implements IReview.createSourceFolder
        ' The round folder's id has its leading slash stripped and is used here as an absolute
        ' path with relativePath False.
        Dim sourcePath As String = pathEndsWith(roundFolder.id, False) & "source"
        Dim sourceFolder As WebDAVListItem = getFolder(sourcePath, False)
        If sourceFolder Is Nothing Then
            newFolder(roundFolder.id, "source", False, False)
        End If
        ' Returns the path even when newFolder fails, because newFolder reports no result.
        Return sourcePath
    End Function

    Public Function copyReviewFileToSource(
           ByVal filePath As String,
           ByVal sourceFolderPath As String,
           ByVal reviewRoundFileKey As Long) As String Implements IReview.copyReviewFileToSource
        Dim sourceFolderName As String = ""
        Dim sourceItemName As String = ""
        Dim idx As Integer = filePath.LastIndexOf("/")
        ' "reviews/12/a.png" splits into folder "reviews/12" and item "a.png"; with no slash the
        ' whole string is the item name and the folder stays empty.
        If idx >= 0 And idx < filePath.Length Then
            sourceFolderName = filePath.Substring(0, idx)
            sourceItemName = filePath.Substring(idx + 1)
        Else
            sourceItemName = filePath
        End If
        ' The source folder is widened with getFullPath before the call and relativePath False is
        ' passed, so internalMoveCopy widens neither path again; the file is copied to
        ' sourceFolderPath plus the item name.
        Dim resp As InternalMoveCopyResponse = internalMoveCopy(moveCopyMode.COPY, "resource", getFullPath(sourceFolderName), sourceFolderPath, sourceItemName, True, True, False)
        If resp.success Then
            Return sourceFolderPath
        Else
            ' An empty string signals that every copy attempt failed.
            Return ""
        End If
    End Function

    Public Sub copySourceFileToRound(
          ByVal roundFolder As WebDAVListItem,
          ByVal sourceFilePath As String,
          ByVal newFileName As String) Implements IReview.copySourceFileToRound
        ' internalMoveCopy appends newFileName to both paths for a resource, so sourceFilePath is
        ' treated as a folder, and the file keeps the name newFileName in both folders.
        internalMoveCopy(moveCopyMode.COPY, "resource", sourceFilePath, roundFolder.id, newFileName, WebDAV.OverwriteOption.REPLACE, True, False)
    End Sub

    Public Function sourceFileDownloadURL(
           ByVal sourceFilePath As String,
           Optional ByVal isForDeliverable As Boolean = False) As String Implements IReview.sourceFileDownloadURL
        ' Returns a Dropbox share link signed with the token stored in serverOptions.
        Return downloadURL(sourceFilePath, serverOptions)
    End Function

    Public Function sourceFileDownload(
           ByVal sourceFileID As String,
           ByVal localFilePath As String) As Boolean Implements IReview.sourceFileDownload
        ' Returns True without transferring anything; classPerformsDownload reports False for this
        ' class.
        Return True
    End Function

    Public ReadOnly Property classPerformsDownload() As Boolean Implements IReview.classPerformsDownload
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property classPerformsUpload() As Boolean Implements IReview.classPerformsUpload
        Get
            Return False
        End Get
    End Property

    Public Function reviewFileUpload(
           ByVal roundFolderID As String,
           ByVal localFilePath As String) As Boolean Implements IReview.reviewFileUpload
        ' Returns True without uploading; classPerformsUpload reports False for this class.
        Return True
    End Function

    Public Function reviewFileUploadURL(
           ByVal roundfolderID As String) As String Implements IReview.reviewFileUploadURL
        ' Returns a signed POST URL on the content server for the round folder without sending a
        ' request.
        Return uploadURL(roundfolderID, serverOptions)
    End Function

    Public Sub appendReviewError(
           ByVal message As String) Implements IReview.appendReviewError
        appendError(message, "", 0L, "")
    End Sub

    Public Overrides Function getReviewRoundFileURL(
           ByVal reviewDeliverableKey As Long,
           ByVal reviewRoundKey As Long,
           ByVal fileName As String,
           Optional ByVal inSourceFolder As Boolean = False,
           Optional ByVal includeExtension As Boolean = False,
           Optional ByRef metadata As com.TheSilentGroup.Fluorine.ASObject = Nothing
           ) As String
        ' The link points at the round folder, or at its source subfolder when inSourceFolder is
        ' set; fileName only supplies the extension.
        Dim path As String = pathEndsWith("reviews", False) & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString
        If inSourceFolder Then
            path = path & "/source"
        End If
        Dim ext As String = ""
        If includeExtension Then
            Dim idx As Integer = fileName.LastIndexOf(".")
            If idx >= 0 And idx < fileName.Length Then
                ' The extension keeps its dot, so "photo.jpg" adds "?type=.jpg" and a name without
                ' a dot adds nothing.
                ext = "?type=" & fileName.Substring(idx)
            End If
        End If
        Return downloadURL(path, serverOptions) & ext
    End Function
#End Region

    Public Overrides Function search(ByVal searchText As String, Optional ByVal searchAllProjects As Boolean = False) As System.Array
        Return Nothing
    End Function

    Public Overrides Function getAttachmentURL(ByVal path As String, ByVal fileName As String, ByVal fileID As String) As String
        ' fileName and fileID do not change the result; only the share link for path is returned.
        Return downloadURL(path, serverOptions)
    End Function

    Public Overrides Function getAttachmentList(Optional ByVal entity As String = "", Optional ByVal entityKey As String = "") As System.Array
        Return Nothing
    End Function


#Region "shared methods"

    ''' <summary>
    ''' A plain concatenation; the action must not start with a slash because both bases already end
    ''' with one.
    ''' </summary>
    Private Shared Function buildURL(ByVal action As String, Optional ByVal urlBase As String = URL) As String
        Return urlBase & action
    End Function

    Private Function callServer(
            ByVal url As String,
            Optional ByVal method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_GET,
            Optional ByVal returnURLStringDoNotCallServer As Boolean = False,
            Optional ByVal authInURLInsteadOfHeader As Boolean = False) As String
        ' Signs with this instance's parsed token pair, so authenticate must have succeeded first
        ' for user-level calls.
        Return callServer(url, authToken, authTokenSecret, method, returnURLStringDoNotCallServer, authInURLInsteadOfHeader)
    End Function

    Private Shared Function callServer(
          ByVal url As String,
          ByVal authToken As String,
          ByVal authTokenSecret As String,
          Optional ByVal method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_GET,
          Optional ByVal returnURLStringDoNotCallServer As Boolean = False,
          Optional ByVal authInURLInsteadOfHeader As Boolean = False,
          Optional ByVal callAttempts As Integer = 0) As String
        ' The first call passes 0 and the retry passes 1, so at most two requests are sent before
        ' an empty string is returned.
        If callAttempts > 1 Then
            Return ""
        End If
        Dim ser As New OAuthBase
        Dim normalizedUrl, normalizedRequestParameters As String
        normalizedUrl = ""
        normalizedRequestParameters = ""
        Dim timeStamp As String = ser.GenerateTimeStamp()
        Dim nonce As String = ser.GenerateNonce()
        ' GenerateSignature also fills normalizedUrl and normalizedRequestParameters, which the
        ' query-string mode below relies on; a fresh timestamp and nonce are used for each call.
        Dim sig As String = ser.GenerateSignature(New Uri(url), APP_KEY, APP_SECRET, authToken, authTokenSecret, IIf(method = HTTPService.HTTPMethod.HTTP_GET, "GET", "POST"), timeStamp, nonce, SignatureTypes.HMACSHA1, normalizedUrl, normalizedRequestParameters)
        If returnURLStringDoNotCallServer Then
            ' Appends the OAuth parameters after a "?", so the URL passed in must not already
            ' contain a query string; the signature is URL-encoded for use in a link.
            Return url & "?oauth_consumer_key=" & APP_KEY & "&oauth_nonce=" & nonce & "&oauth_signature_method=HMAC-SHA1&oauth_timestamp=" & timeStamp & "&oauth_token=" & authToken & "&oauth_version=1.0&oauth_signature=" & OAuthBase.UrlEncode(sig)
        End If
        Dim authHeader As String = ""
        If authInURLInsteadOfHeader Then
            ' Uses the normalized URL and parameter string from the signature step, which carry
            ' the request's own query parameters along with the OAuth ones, and appends the
            ' encoded signature.
            url = normalizedUrl & "?" & normalizedRequestParameters & "&oauth_signature=" & OAuthBase.UrlEncode(sig)
        Else
            authHeader = "Authorization: OAuth realm=""" & OAuthBase.UrlEncode(DOMAIN) & ""","
            authHeader = authHeader & "oauth_consumer_key=""" & APP_KEY & ""","
            ' oauth_token is left out when no token exists, which is the case for the
            ' request_token call made by getTicket.
            If authToken.Length > 0 Then
                authHeader = authHeader & "oauth_token=""" & authToken & ""","
            End If
            authHeader = authHeader & "oauth_signature_method=""HMAC-SHA1"","
            authHeader = authHeader & "oauth_signature=""" & sig & ""","
            authHeader = authHeader & "oauth_timestamp=""" & timeStamp & ""","
            authHeader = authHeader & "oauth_nonce=""" & nonce & ""","
            authHeader = authHeader & "oauth_version=""1.0"""
        End If
        Try
            Return HTTPService.Send(url,
                            "",
                            method,
                            IIf(method = HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded", ""),
                            authHeader,
                            False,
                            "",
                            "",
                            False,
                            True,
                            True,
                            True,
                            False,
                            "")
        Catch ex As Exception
            ' Any exception is logged and the same request is re-signed and retried through
            ' recursion with the attempt count raised.
            log("Error in callServer: " & ex.Message)
            callAttempts = callAttempts + 1
            Return callServer(url, authToken, authTokenSecret, method, returnURLStringDoNotCallServer, authInURLInsteadOfHeader, callAttempts)
        End Try

    End Function

    Private Shared Function callServer(
          ByVal url As String,
          ByVal tokenString As String,
          Optional ByVal method As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_GET,
          Optional ByVal returnURLStringDoNotCallServer As Boolean = False,
          Optional ByVal authInURLInsteadOfHeader As Boolean = False) As String
        Dim authTokenSecret As String = ""
        Dim authToken As String = ""
        ' Splits the stored query-string token before signing, so callers can pass
        ' serverOptions.authToken or a pre-token as stored.
        parseAuthToken(tokenString, authToken, authTokenSecret)
        Return callServer(url, authToken, authTokenSecret, method, returnURLStringDoNotCallServer, authInURLInsteadOfHeader)
    End Function

    Private Shared Sub parseAuthToken(
          ByVal tokenString As String,
          ByRef oAuthToken As String,
          ByRef oAuthTokenSecret As String)
        Dim tokenArr, paramArr As String()
        ' Pieces that do not split into exactly one name and one value are skipped, so a value
        ' containing "=" is dropped, and a later duplicate overrides an earlier one.
        tokenArr = tokenString.Split("&"c)
        ' Both outputs are reset first, so an empty or unrecognised string yields two empty
        ' strings rather than leaving earlier values in place.
        oAuthTokenSecret = ""
        oAuthToken = ""
        For Each param As String In tokenArr
            paramArr = param.Split("="c)
            If paramArr.Length = 2 Then
                Select Case paramArr(0)
                    Case "oauth_token_secret"
                        oAuthTokenSecret = paramArr(1)
                    Case "oauth_token"
                        oAuthToken = paramArr(1)
                End Select
            End If
        Next
    End Sub

    Public Shared Function getTicket() As String
        ' Sent as a POST with no token, since the request_token step happens before the user has
        ' one.
        Return callServer(buildURL("oauth/request_token"), "", HTTPService.HTTPMethod.HTTP_POST)
    End Function

    Public Shared Function getAuthToken(ByVal preTokenKey As String) As String
        ' The pre-token string supplies the request token and secret that sign the exchange; the
        ' raw reply is returned for authenticate to store and parse.
        Return callServer(buildURL("oauth/access_token"), preTokenKey, HTTPService.HTTPMethod.HTTP_POST)
    End Function


    Public Shared Function downloadURL(ByVal path As String, ByVal opt As WebDAVServerOptions) As String
        Dim u As New Utilities
        Dim ser As New WJsonSerializer
        ' Shared, so it can sign with the token string from the options without an authenticated
        ' instance; the share link is read from the reply's "url" field.
        Dim results As com.TheSilentGroup.Fluorine.ASObject = ser.DeserializeObject(callServer(buildURL("shares/sandbox/" & path, URL), opt.authToken))
        Return u.OverrideBlank(results("url"))
    End Function

    Public Shared Function uploadURL(ByVal path As String, ByVal opt As WebDAVServerOptions) As String
        ' Builds only a signed POST URL; the path is appended as given.
        Return callServer(buildURL("files/sandbox/" & path, CONTENT_SERVER_URL), opt.authToken, HTTPService.HTTPMethod.HTTP_POST, True)
    End Function

    Public Function resultsToObject(ByVal results As String) As com.TheSilentGroup.Fluorine.ASObject
        ' Used for every parsed metadata and fileops reply; an empty reply from a failed
        ' callServer reaches this serializer too.
        Return ser.DeserializeObject(results)
    End Function

#End Region

    Private Function getObjectName(ByVal path As String) As String
        ' "/reviews/12/3" gives "3"; a path ending in "/" gives an empty name, and a path with no
        ' slash is returned whole.
        Dim idx As Integer = path.LastIndexOf("/")
        If idx < 0 Or idx >= path.Length Then
            Return path
        End If
        Return path.Substring(idx + 1)
    End Function


End Class
