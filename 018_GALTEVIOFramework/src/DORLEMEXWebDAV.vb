''' <summary>
''' Project files on the company's own WebDAV server (server type DORLEMEX), reached through the
''' WebDAV client with the user name and password of the server options. Absolute paths are full
''' URLs under serverURL; relative paths are taken below rootPath.
''' </summary>
Public Class DORLEMEXWebDAV
    Inherits WebDAVBase

    ''' <summary>
    ''' One client session per instance, opened by both constructors and used by every server call
    ''' below.
    ''' </summary>
    Protected session As WebDavSession

    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As System.Web.HttpServerUtility, ByVal serverOptions As WebDAVServerOptions, Optional ByRef response As ASObject = Nothing)
        MyBase.New(userKey, companyKey, server, serverOptions, response)
        ' Opened after the base constructor so serverOptions is already set when the credentials
        ' are read.
        openSession()
    End Sub

    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As System.Web.HttpServerUtility, ByRef response As ASObject, ByVal projectKey As Long, ByVal serverOptions As WebDAVServerOptions, Optional ByVal projectNumber As String = "", Optional ByVal projectName As String = "", Optional ByVal clientID As String = "", Optional ByVal clientName As String = "", Optional ByVal projectFilesArchived As Short = -1)
        MyBase.New(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
        openSession()
    End Sub

    Private Sub openSession()
        session = New WebDavSession()
        ' Credentials are attached only when a user ID is configured; with no options or an empty
        ' user ID the session goes out without them.
        If serverOptions IsNot Nothing AndAlso serverOptions.userID.Length > 0 Then
            session.Credentials = New System.Net.NetworkCredential(serverOptions.userID, serverOptions.password)
        End If
    End Sub

#Region " Helpers "

    Protected Function getFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As IFolder
        ' The path is made a full URL by getFullPath and passed through pathEndsWith before
        ' opening; a missing folder surfaces as the client's NotFoundException, which
        ' getFolderItems catches.
        Return session.OpenFolder(pathEndsWith(getFullPath(path, relativePath), False))
    End Function

    Protected Function getItemType(ByVal type As ITHit.WebDAV.Client.ItemType) As String
        ' Only Folder maps to the folder type; every other client item type is reported as a
        ' resource.
        If type = ITHit.WebDAV.Client.ItemType.Folder Then Return WebDAV.ITEM_TYPE_FOLDER
        Return WebDAV.ITEM_TYPE_RESOURCE
    End Function

    ''' <summary>
    ''' Creates every missing folder of the path below the server URL; False when one cannot be
    ''' made.
    ''' </summary>
    Protected Function handleMissingFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Dim fullPath As String = getFullPath(path, relativePath)
        Dim baseURL As String = pathEndsWith(webDAVServerURL, False)
        ' A path outside the server URL (compared ignoring case) cannot be built here and gives
        ' False without touching the server.
        If Not fullPath.StartsWith(baseURL, StringComparison.OrdinalIgnoreCase) Then Return False
        Dim current As String = baseURL
        ' Each segment below the base is opened or created in turn: for base plus Jobs/Acme, base
        ' is opened and Jobs created if absent, then base plus Jobs/ is opened and Acme created.
        ' Empty segments from doubled slashes are skipped.
        For Each part As String In fullPath.Substring(baseURL.Length).Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Try
                Dim folder As IFolder = session.OpenFolder(current)
                If Not folder.ItemExists(part) Then folder.CreateFolder(part)
            Catch ex As Exception
                writeToLog("handleMissingFolder " & current & part & ": " & ex.Message)
                ' The first segment that fails stops the walk; folders made before it stay in
                ' place.
                Return False
            End Try
            current &= part & "/"
        Next
        Return True
    End Function

    Private Function toListItem(ByVal parentPath As String, ByVal item As IHierarchyItem) As WebDAVListItem
        Dim listItem As New WebDAVListItem
        With listItem
            ' The id is the parent path joined with the display name, and parentID is the parent
            ' path as given, so children listed from one folder share a parentID.
            .id = pathEndsWith(parentPath, False) & item.DisplayName
            .name = item.DisplayName
            .type = .getListItemType(getItemType(item.ItemType))
            .lastModified = item.LastModified
            .parentID = parentPath
            ' Size and download URL are filled only for resources; folders leave them unset.
            If TypeOf item Is IResource Then
                .size = CType(item, IResource).ContentLength
                .downloadURL = item.Href.ToString
            End If
        End With
        Return listItem
    End Function

    ''' <summary>
    ''' The folder holding the path and the last name in it.
    ''' </summary>
    Private Sub splitPath(ByVal fullPath As String, ByRef parentPath As String, ByRef name As String)
        Dim trimmed As String = fullPath.TrimEnd("/"c)
        Dim last As Integer = trimmed.LastIndexOf("/"c)
        ' For srv/a/b/ the trailing slash is trimmed, the last slash is found before b, parentPath
        ' becomes srv/a/ and name b. A path with no slash gives an empty parentPath and the whole
        ' text as name.
        parentPath = trimmed.Substring(0, last + 1)
        name = trimmed.Substring(last + 1)
    End Sub

#End Region

#Region " Overrides "

    Public Overrides Function setPath(ByVal path As String) As String
        ' Any leading slash on path is dropped, so /Jobs/x and Jobs/x give the same URL below the
        ' server URL and rootPath; a Nothing path gives the root itself.
        Return pathEndsWith(webDAVServerURL, False) & pathEndsWith(rootPath, False) & If(path, "").TrimStart("/"c)
    End Function

    Public Overrides Function formatPath(ByVal path As String, Optional ByVal id As String = "") As String
        Return path
    End Function

    Public Overrides Function createPDFThumbnail(ByVal entityKey As Integer, ByVal filePath As String, ByVal fileName As String) As ASObject
        ' The server makes no thumbnails of its own.
        Return New ASObject
    End Function

    Public Overrides Function getFolderItems(ByVal path As String, Optional ByVal createMissingFolder As Boolean = True, Optional ByVal ignoreGeneralErrors As Boolean = False) As Array
        Dim result As New ArrayList
        Try
            Dim folder As IFolder = getFolder(path)
            Dim foldersExcluded As Hashtable = secList.getFolderExcludedHashTable(path)
            For Each item As IHierarchyItem In folder.GetChildren(False)
                ' Exclusions are looked up by the upper-cased path of each child folder; files are
                ' never excluded.
                If item.ItemType = ITHit.WebDAV.Client.ItemType.Folder AndAlso foldersExcluded.Contains((pathEndsWith(path, False) & item.DisplayName).ToUpper()) Then Continue For
                result.Add(toListItem(path, item).getRowObject())
            Next
        Catch ex As Exceptions.NotFoundException
            ' One attempt per instance to create the missing folder.
            If createMissingFolder AndAlso Not missingFolderRan Then
                missingFolderRan = True
                ' If creation fails or the one attempt was already used, an empty array is
                ' returned and no error is appended.
                If handleMissingFolder(path) Then Return getFolderItems(path, createMissingFolder, ignoreGeneralErrors)
            End If
        Catch ex As Exception
            ' Any other failure leaves the items gathered so far in the result, which is still
            ' returned.
            If Not ignoreGeneralErrors Then appendError("Unable to read folder " & path & ": " & ex.Message)
        End Try
        Return result.ToArray()
    End Function

    Public Overrides Function deleteFile(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Return deleteItem(WebDAVListItem.ListItemType.FILE, path, relativePath)
    End Function

    Public Overrides Function deleteFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
        Return deleteItem(WebDAVListItem.ListItemType.FOLDER, path, relativePath)
    End Function

    Private Function deleteItem(ByVal type As WebDAVListItem.ListItemType, ByVal path As String, ByVal relativePath As Boolean) As Boolean
        Try
            ' The item is opened and deleted the same way for file or folder; the type only feeds
            ' the completion event, which fires after a successful delete and carries the path as
            ' given, not the full URL.
            session.OpenItem(getFullPath(path, relativePath)).Delete()
            raiseDeleteComplete(type, path)
            Return True
        Catch ex As Exception
            appendError("Unable to delete " & path & ": " & ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Function renameFile(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
        Return renameItem(WebDAVListItem.ListItemType.FILE, path, newName, relativePath)
    End Function

    Public Overrides Function renameFolder(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
        Return renameItem(WebDAVListItem.ListItemType.FOLDER, path, newName, relativePath)
    End Function

    Private Function renameItem(ByVal type As WebDAVListItem.ListItemType, ByVal path As String, ByVal newName As String, ByVal relativePath As Boolean) As Boolean
        Try
            Dim fullPath As String = getFullPath(path, relativePath)
            Dim parentPath As String = "", name As String = ""
            splitPath(fullPath, parentPath, name)
            ' A rename is a move into the same parent under the new name with overwrite off, so an
            ' existing item of that name makes it fail and return False.
            session.OpenItem(fullPath).MoveTo(session.OpenFolder(parentPath), newName, False)
            raiseRenameComplete(type, path, newName)
            Return True
        Catch ex As Exception
            appendError("Unable to rename " & path & ": " & ex.Message)
            Return False
        End Try
    End Function

    Protected Overrides Function internalMoveCopy(ByVal mode As WebDAVBase.moveCopyMode, ByVal type As String, ByVal srcPath As String, ByVal newPath As String, Optional ByVal itemName As String = "", Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal deep As Boolean = True, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As InternalMoveCopyResponse
        Try
            Dim fullSrc As String = getFullPath(pathEndsWith(srcPath, False) & itemName, relativePath)
            ' With no itemName, srcPath itself names the item; otherwise the item is itemName
            ' inside the srcPath folder.
            If itemName.Length = 0 Then fullSrc = getFullPath(srcPath, relativePath)
            Dim item As IHierarchyItem = session.OpenItem(fullSrc)
            Dim destination As IFolder = getFolder(newPath, relativePath)
            Dim name As String = item.DisplayName
            If overwrite = WebDAV.OverwriteOption.KEEP_BOTH Then
                ' "a.pdf" becomes "a (1).pdf", "a (2).pdf" ... until the name is free.
                Dim baseName As String = IO.Path.GetFileNameWithoutExtension(name), extension As String = IO.Path.GetExtension(name)
                Dim n As Integer = 1
                ' Numbering starts at 1 and rises until the destination has no item of that name;
                ' with other options the original name is kept.
                While destination.ItemExists(name)
                    name = baseName & " (" & n & ")" & extension
                    n += 1
                End While
            End If
            If mode = moveCopyMode.COPY Then
                ' Only REPLACE passes overwrite as True; DO_NOT_OVERWRITE and KEEP_BOTH pass
                ' False, the latter having already found a free name.
                item.CopyTo(destination, name, deep, overwrite = WebDAV.OverwriteOption.REPLACE)
            Else
                item.MoveTo(destination, name, overwrite = WebDAV.OverwriteOption.REPLACE)
            End If
            ' Any type other than the folder constant is reported as a file; the event gets full
            ' URLs for source and target, and the response returns the final name used.
            raiseMoveCopyComplete(If(type = WebDAV.ITEM_TYPE_FOLDER, WebDAVListItem.ListItemType.FOLDER, WebDAVListItem.ListItemType.FILE), mode, fullSrc, pathEndsWith(getFullPath(newPath, relativePath), False) & name)
            Return New InternalMoveCopyResponse(True, name)
        Catch ex As Exception
            appendError("Unable to " & mode.ToString.ToLower & " " & srcPath & ": " & ex.Message)
            Return New InternalMoveCopyResponse(False, "")
        End Try
    End Function

    Public Overrides Function newFolder(ByVal path As String, ByVal folderName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal ignoreError As Boolean = False) As String
        Try
            Dim parent As IFolder = getFolder(path, relativePath)
            ' An existing folder is not an error; the returned path joins the path as given with
            ' the name, not the full URL, and is empty on failure.
            If Not parent.ItemExists(folderName) Then parent.CreateFolder(folderName)
            Return pathEndsWith(path, False) & folderName
        Catch ex As Exception
            If Not ignoreError Then appendError("Unable to create folder " & folderName & ": " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The files of the entity's attachment folder (attachments/entity_entityKey).
    ''' </summary>
    Public Overrides Function getAttachmentList(Optional ByVal entity As String = "", Optional ByVal entityKey As String = "") As Array
        Dim path As String = pathEndsWith(webDAVServerURL, False) & WebDAV.ATTACHMENT_FOLDER & "/" & entity & "_" & entityKey
        Dim result As New ArrayList
        Try
            ' Only resources are listed, not subfolders; a missing attachment folder yields an
            ' empty array, while other errors are not caught here.
            For Each item As IHierarchyItem In session.OpenFolder(path & "/").GetChildren(False)
                If TypeOf item Is IResource Then result.Add(toListItem(path, item).getRowObject())
            Next
        Catch ex As Exceptions.NotFoundException
        End Try
        Return result.ToArray()
    End Function

    Public Overrides Function getAttachmentURL(ByVal path As String, ByVal fileName As String, ByVal fileID As String) As String
        ' path is relative to the attachment folder under the server URL; no server request is
        ' made.
        Return pathEndsWith(webDAVServerURL, False) & WebDAV.ATTACHMENT_FOLDER & "/" & pathEndsWith(path, False) & fileName
    End Function

    Private Function getReviewPath(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long) As String
        Dim path As String = pathEndsWith(webDAVServerURL, False) & WebDAV.REVIEW_FOLDER
        ' Keys of zero or less are left out, except that a positive round also brings in the
        ' deliverable key: deliverable 12 and round 0 give the review folder/12, deliverable 0 and
        ' round 5 give /0/5, both 0 give the review folder itself.
        If reviewDeliverableKey > 0 OrElse reviewRoundKey > 0 Then path &= "/" & reviewDeliverableKey
        If reviewRoundKey > 0 Then path &= "/" & reviewRoundKey
        Return path
    End Function

    Public Overrides Sub clearReviewFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long)
        ' The review path is already a full URL, so relativePath is False; with both keys zero the
        ' whole review folder is deleted.
        deleteFolder(getReviewPath(reviewDeliverableKey, reviewRoundKey), False)
    End Sub

    ''' <summary>
    ''' Review renditions need a back end that takes part in the review steps (IReview).
    ''' </summary>
    Public Overrides Function generateReviewFile(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal filePath As String, ByVal isURL As Boolean, ByVal reviewRoundFileKey As Long, ByVal prevResponse As GenerateReviewResponse) As GenerateReviewResponse
        ' Only a subclass that also implements IReview gets renditions; for any other instance a
        ' response carrying the message below is returned.
        If TypeOf Me Is IReview Then
            Return New WebDAVReview(CType(Me, IReview)).generateReviewFile(reviewDeliverableKey, reviewRoundKey, filePath, isURL, reviewRoundFileKey, prevResponse, generateImages)
        End If
        Return New GenerateReviewResponse("", "Review files are not available on this server", 0, reviewRoundFileKey)
    End Function

    Public Overrides Function getReviewRoundFileURL(reviewDeliverableKey As Long, reviewRoundKey As Long, fileName As String, Optional ByVal inSourceFolder As Boolean = False, Optional ByVal includeExtension As Boolean = False, Optional ByRef metadata As ASObject = Nothing) As String
        ' inSourceFolder inserts a source folder between the review path and the file name.
        Return getReviewPath(reviewDeliverableKey, reviewRoundKey) & If(inSourceFolder, "/source", "") & "/" & fileName
    End Function

    ''' <summary>
    ''' Names containing the text, in the project (or, with searchAllProjects, the whole server).
    ''' </summary>
    Public Overrides Function search(ByVal searchText As String, Optional ByVal searchAllProjects As Boolean = False) As Array
        Dim result As New ArrayList
        ' The search starts at the server URL or at the project folder resolved from an empty
        ' relative path.
        Dim root As String = If(searchAllProjects, pathEndsWith(webDAVServerURL, False), getFullPath("", True))
        Try
            ' GetChildren(True) walks the whole tree below root, matching names by substring
            ' without regard to case; each hit's parent is taken from its own Href, since matches
            ' come from many levels.
            For Each item As IHierarchyItem In session.OpenFolder(pathEndsWith(root, False)).GetChildren(True)
                If item.DisplayName.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Dim parentPath As String = "", name As String = ""
                    splitPath(item.Href.ToString, parentPath, name)
                    result.Add(toListItem(parentPath, item).getRowObject())
                End If
            Next
        Catch ex As Exception
            ' A failure part-way keeps the matches found before it.
            appendError("Search failed: " & ex.Message)
        End Try
        Return result.ToArray()
    End Function

    Public Overrides Sub renameClient(ByVal oldClientNode As String, ByVal newClientNode As String)
        ' The old client folder sits under statusFolder on the server URL and is renamed in place,
        ' so the path is passed as a full one.
        renameFolder(pathEndsWith(webDAVServerURL, False) & statusFolder & oldClientNode, newClientNode, False)
    End Sub

    Protected Overrides Sub writeToLog(ByVal msg As String)
        ' Messages go to the WebDAV client library's file logger.
        ITHit.WebDAV.Client.Logger.FileLogger.WriteMessage(msg)
    End Sub

#End Region

End Class
