' Implements IReview on top of DORLEMEXWebDAV for review files kept under a "reviews" folder on
' the WebDAV server, keyed by deliverable and round. getDeliverablePath builds the review
' locations, getRoundFolder and createSourceFolder read or create a round and its source
' subfolder, and the copy methods move files between them through internalMoveCopy. No file
' transfer happens here: the download and upload members report success or return URLs that carry
' a one-hour auth ticket. testServer and getAttachmentList are separate helpers that talk to the
' same server.
Imports com.TheSilentGroup.Fluorine

Public Class MacWebDAV
  Inherits DORLEMEXWebDAV
  Implements IReview

  Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As System.Web.HttpServerUtility, _
                 ByVal serverOptions As WebDAVServerOptions, Optional ByRef response As ASObject = Nothing)
    MyBase.New(userKey, companyKey, server, serverOptions, response)
  End Sub

  Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As System.Web.HttpServerUtility, ByRef response As ASObject, _
               ByVal projectKey As Long, ByVal serverOptions As WebDAVServerOptions, _
               Optional ByVal projectNumber As String = "", Optional ByVal projectName As String = "", _
               Optional ByVal clientID As String = "", Optional ByVal clientName As String = "", _
               Optional ByVal projectFilesArchived As Int16 = -1)

    MyBase.New(userKey, companyKey, server, response, projectKey, serverOptions, _
              projectNumber, projectName, clientID, clientName, projectFilesArchived)

  End Sub

  ''' <summary>
  ''' Search is not offered here, and the override always returns Nothing.
  ''' </summary>
  Public Overrides Function search(ByVal searchText As String, Optional ByVal searchAllProjects As Boolean = False) As Array
    Dim a As Array = Nothing

    Return a
  End Function

  ''' <summary>
  ''' Lists only the files directly inside path under the server's attachments folder, as ASObjects
  ''' holding just Name; subfolders are skipped.
  ''' </summary>
  Public Function getAttachmentList(ByVal path As String) As Array

    Dim folder As ITHit.WebDAV.Client.IFolder = Me.getFolder(Me.pathEndsWith(webDAVServerURL, False) & pathEndsWith("attachments", False) & path, False)
    Dim children As ITHit.WebDAV.Client.IHierarchyItem() = folder.GetChildren(False)

    Dim fileList As New System.Collections.ArrayList
    Dim ItemHash As ASObject

    For Each children_loopVariable As ITHit.WebDAV.Client.IHierarchyItem In children
      Dim item As ITHit.WebDAV.Client.IHierarchyItem = children_loopVariable
      If item.ItemType = ITHit.WebDAV.Client.ItemType.Resource Then
        ItemHash = New ASObject
        ItemHash("Name") = item.DisplayName
        fileList.Add(ItemHash)
      End If
    Next

    Return fileList.ToArray

  End Function

  ''' <summary>
  ''' Pings the server by setting a Ping property in the dorlemex namespace on the root folder, then
  ''' reads the reply from the error text: the part after "PingResponse=" (13 characters, hence the
  ''' offset) up to "]]". A missing root, a call that succeeds, or an error without that marker all
  ''' give "".
  ''' </summary>
  Public Function testServer() As String

    Dim folder As ITHit.WebDAV.Client.IFolder = Me.getFolder("", True)

    If folder Is Nothing Then
      Return ""
    End If

    Dim props(0) As ITHit.WebDAV.Client.[Property]
    props(0) = New ITHit.WebDAV.Client.[Property](New ITHit.WebDAV.Client.PropertyName("Ping", "dorlemex"), "Test")

    Try
      CType(folder, ITHit.WebDAV.Client.IHierarchyItem).UpdateProperties(props, Nothing)
    Catch ex As Exception
      Dim msg As String = ex.Message

      Dim start As Integer = msg.IndexOf("PingResponse=")
      If start >= 0 Then
        start += 13
        Dim last As Integer = msg.IndexOf("]]")
        Return msg.Substring(start, last - start)
      End If
    End Try

    Return ""

  End Function

  ''' <summary>
  ''' Appends the deliverable key and the round key after "reviews", so keys 12 and 3 give a path
  ''' ending in reviews, 12, 3. A round key still brings in the deliverable key, and when both keys
  ''' are zero or negative the reviews folder itself is returned.
  ''' </summary>
  Private Function getDeliverablePath(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long) As String
    Dim path As String = pathEndsWith(webDAVServerURL, False) & "reviews"
    If reviewRoundKey > 0 Then
      Return pathEndsWith(path, False) & reviewDeliverableKey.ToString & "/" & reviewRoundKey.ToString
    ElseIf reviewDeliverableKey > 0 Then
      Return pathEndsWith(path, False) & reviewDeliverableKey.ToString
    Else
      Return path
    End If
  End Function

  Public Overrides Sub clearReviewFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long)
    ' A zero round key clears the whole deliverable folder, and both keys zero target the reviews
    ' folder.
    deleteFolder(getDeliverablePath(reviewDeliverableKey, reviewRoundKey), False)
  End Sub

  Public Overrides Function generateReviewFile(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal filePath As String, ByVal isURL As Boolean, ByVal reviewRoundFileKey As Long, ByVal prevResponse As GenerateReviewResponse) As GenerateReviewResponse
    Dim review As New WebDAVReview(Me)
    ' Delegates to WebDAVReview built on this object, passing the inherited generateImages
    ' setting.
    Return review.generateReviewFile(reviewDeliverableKey, reviewRoundKey, filePath, isURL, reviewRoundFileKey, prevResponse, generateImages)
  End Function

  ''' <summary>
  ''' Builds the round folder with its direct children as WebDAVListItems whose ids are full paths.
  ''' Resources also carry their size, and children is set only when the folder is not empty.
  ''' </summary>
  Function getRoundFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long) As WebDAVListItem Implements IReview.getRoundFolder
    Dim path As String = getDeliverablePath(reviewDeliverableKey, reviewRoundKey)

    Try
      Dim folder As ITHit.WebDAV.Client.IFolder = getFolder(path, False)
      Dim children As ITHit.WebDAV.Client.IHierarchyItem() = folder.GetChildren(False)

      Dim roundFolder As New WebDAVListItem
      With roundFolder
        .id = path
        .name = folder.DisplayName
        .type = WebDAVListItem.ListItemType.FOLDER
      End With

      Dim childrenList As New ArrayList
      Dim childItem As WebDAVListItem

      For Each children_loopVariable As ITHit.WebDAV.Client.IHierarchyItem In children
        Dim item As ITHit.WebDAV.Client.IHierarchyItem = children_loopVariable

        childItem = New WebDAVListItem

        With childItem
          .id = pathEndsWith(path, False) & item.DisplayName
          .name = item.DisplayName
          .type = .getListItemType(getItemType(item.ItemType))
          If TypeOf item Is ITHit.WebDAV.Client.IResource Then
            Dim resource As ITHit.WebDAV.Client.IResource = item
            .size = resource.ContentLength
          End If
        End With

        childrenList.Add(childItem)
      Next

      If childrenList.Count > 0 Then
        roundFolder.children = childrenList.ToArray(GetType(WebDAVListItem))
      End If

      Return roundFolder
    Catch ex As ITHit.WebDAV.Client.Exceptions.NotFoundException
      ' A missing folder goes to handleMissingFolder only once per object; missingFolderRan stops
      ' the retry from recursing again, and the method falls through to Nothing.
      If Not missingFolderRan Then
        missingFolderRan = True
        If handleMissingFolder(path, False) Then
          Return getRoundFolder(reviewDeliverableKey, reviewRoundKey)
        End If
      End If
    Catch ex As Exception
      ITHit.WebDAV.Client.Logger.FileLogger.WriteMessage("Error in getRoundFolder: " & ex.Message & "; Call Stack: " & ex.StackTrace, ITHit.WebDAV.Client.Logger.LogLevel.[Error])
      ' Other failures are logged and recorded with appendError, and the caller gets Nothing.
      appendError("Unable to get Round folder", "", 0, "")
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns the id of the round's source subfolder and creates the folder when the lookup reports
  ''' it missing. "" means creation recorded an error or the lookup failed for another reason.
  ''' </summary>
  Public Function createSourceFolder(ByVal roundFolder As WebDAVListItem) As String Implements IReview.createSourceFolder

    Dim sourcePath As String = pathEndsWith(roundFolder.id, False) & "source"

    Try
      Dim folder As ITHit.WebDAV.Client.IFolder = getFolder(sourcePath, False)
    Catch ex As ITHit.WebDAV.Client.Exceptions.NotFoundException
      newFolder(pathEndsWith(roundFolder.id, False), "source", False, False)
      If Not errorsExist() Then
        Return sourcePath
      Else
        Return ""
      End If
    Catch ex As Exception
      Return ""
    End Try

    Return sourcePath

  End Function

  Public Function copyReviewFileToSource(ByVal filePath As String, ByVal sourceFolderID As String, ByVal reviewRoundFileKey As Long) As String Implements IReview.copyReviewFileToSource

    Dim folderPath As String = ""
    Dim fileName As String = ""

    Dim last As Integer = filePath.LastIndexOf("/")
    If last >= 0 And last < filePath.Length Then
      folderPath = filePath.Substring(0, last)
      fileName = filePath.Substring(last + 1)
    Else
      fileName = filePath
    End If

    ' The file's own folder part is kept below the source folder: "drafts/a.pdf" is copied without
    ' overwriting into a drafts subfolder, and the returned id ends in drafts and a.pdf; "" means
    ' the copy did not succeed.
    sourceFolderID = pathEndsWith(sourceFolderID, False) & folderPath
    Dim response As InternalMoveCopyResponse = internalMoveCopy(moveCopyMode.COPY, "resource", getFullPath(filePath, True), sourceFolderID, "", WebDAV.OverwriteOption.DO_NOT_OVERWRITE, True, False, False)
    If response.success Then
      Return pathEndsWith(sourceFolderID, False) & fileName
    End If

    Return ""
  End Function

  Public Sub copySourceFileToRound(ByVal roundFolder As WebDAVListItem, ByVal sourceFileID As String, ByVal newFileName As String) Implements IReview.copySourceFileToRound

    ' Replaces any file of the same name in the round, then renames the copy from its original
    ' name (the text after the last "/") to newFileName.
    internalMoveCopy(moveCopyMode.COPY, "resource", sourceFileID, roundFolder.id, "", WebDAV.OverwriteOption.REPLACE, False, False, False)

    Dim last As Integer = sourceFileID.LastIndexOf("/")
    Dim oldFileName As String = sourceFileID.Substring(last + 1)
    renameFile(pathEndsWith(roundFolder.id, False) & oldFileName, newFileName, False, False)

  End Sub

  Public Function sourceFileDownloadURL(ByVal sourceFileID As String, Optional ByVal isForDeliverable As Boolean = False) As String Implements IReview.sourceFileDownloadURL
    ' Appends an a query value holding an auth ticket for "webdav" that lasts one hour and is
    ' bound to the encrypted userKey|companyKey pair.
    Return sourceFileID & "?a=" & u.getAuthTicket(userKey, companyKey, "webdav", TimeSpan.FromHours(1), "", u.Encrypt(userKey & "|" & companyKey, True, False, False))
  End Function
  Public Function sourceFileDownload(ByVal sourceFileID As String, ByVal localFilePath As String) As Boolean Implements IReview.sourceFileDownload
    ' Returns True without transferring anything.
    Return True
  End Function

  'Note: None of this is required for Macs, the client will perform these actions
  Public ReadOnly Property classPerformsDownload As Boolean Implements IReview.classPerformsDownload
    Get
      Return False
    End Get
  End Property
  Public ReadOnly Property classPerformsUpload As Boolean Implements IReview.classPerformsUpload
    Get
      Return False
    End Get
  End Property
  Public Function reviewFileUpload(ByVal roundFolderID As String, ByVal localFilePath As String) As Boolean Implements IReview.reviewFileUpload
    ' Reports success without uploading; reviewFileUploadURL gives the client an authenticated
    ' address instead.
    Return True
  End Function
  Public Function reviewFileUploadURL(ByVal roundfolderID As String) As String Implements IReview.reviewFileUploadURL
    Return roundfolderID & "?a=" & u.getAuthTicket(userKey, companyKey, "webdav", TimeSpan.FromHours(1), "", u.Encrypt(userKey & "|" & companyKey, True, False, False))
  End Function

  Public Sub appendReviewError(message As String) Implements IReview.appendReviewError
    appendError(message, "", 0, "")
  End Sub

  ''' <summary>
  ''' Adds "/source" when inSourceFolder is set, then the file name and the same one-hour ticket:
  ''' keys 12 and 3 with a.pdf give a path ending in 12/3/a.pdf, followed by the ticket.
  ''' </summary>
  Public Overrides Function getReviewRoundFileURL(reviewDeliverableKey As Long, reviewRoundKey As Long, fileName As String, Optional ByVal inSourceFolder As Boolean = False, Optional ByVal includeExtension As Boolean = False, Optional ByRef metadata As ASObject = Nothing) As String
    Dim path As String = getDeliverablePath(reviewDeliverableKey, reviewRoundKey)
    If inSourceFolder Then
      path &= "/source"
    End If
    path &= "/" & fileName
    path &= "?a=" & u.getAuthTicket(userKey, companyKey, "webdav", TimeSpan.FromHours(1), "", u.Encrypt(userKey & "|" & companyKey, True, False, False))
    Return path
  End Function
End Class
