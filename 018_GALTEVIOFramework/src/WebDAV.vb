' Wraps one file-storage back end, chosen by a server-options type, behind a single object that
' the rest of the program calls for listing, moving, copying, renaming, deleting, attachment and
' review work. Each constructor resolves the options, either from a passed option string or from
' the database by company and, for projects, by office. It then builds the matching WebDAVBase
' subclass into wd and writes any construction failure into the caller's response object instead
' of throwing. Nearly every public member then runs its path through wd.formatPath and delegates
' to wd. The back end's completion events come back through the wd_ handlers into FileHistory,
' gated by processFileHistory, so file history follows the storage. Shared helpers clean up file
' names and classify server types.
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Public Class WebDAV

    ''' <summary>
    ''' The back end that every delegating member calls, with no null check. It stays Nothing when
    ''' the chosen back-end constructor threw (the message goes to response) or when the type
    ''' matches no case, for example NetGain (5) or INVALID_SERVER (-1). A member called after that
    ''' dereferences Nothing and throws a NullReferenceException. WithEvents lets the wd_ handlers
    ''' at the end of the class receive its completion events.
    ''' </summary>
    Public WithEvents wd As WebDAVBase

    ''' <summary>
    ''' Runs at the start of every constructor. Because _ACTIVE_FOLDER is Shared, a non-empty
    ''' CustomActiveFolder value changes the folder name for all instances in the process, not only
    ''' this one. When the value that OverrideBlank returns is empty, the previous name stays, which
    ''' is initially "active".
    ''' </summary>
    Private Sub setCustomActiveFolder()
        Dim customActive As String = u.OverrideBlank(u.GetAppSetting("CustomActiveFolder"))
        If customActive.Length > 0 Then
            _ACTIVE_FOLDER = customActive
        End If
    End Sub

#Region " Constructors "
    ''' <summary>
    ''' set the webDAV. 
    ''' </summary>
    ''' <param name="userKey">key of user to generate webDAV for</param>
    ''' <param name="companyKey">Webdav domain company.  For users that need to access other client's files, this is their own company key and the client's clientID will be used as the folder.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As HttpServerUtility, Optional ByRef response As ASObject = Nothing, Optional ByVal webDAVOptionString As String = "")
        ' Stored before any back end is built so that appendError can record failures from the Try
        ' blocks below.
        Me.response = response
        setCustomActiveFolder()
        ' An explicit option string wins. Otherwise company-level options are looked up with
        ' office key 0, since this constructor has no project to take an office from.
        If webDAVOptionString.Length > 0 Then
            serverOptions = New WebDAVServerOptions(webDAVOptionString)
        Else
            serverOptions = f.GetWebDAVServerOptions(companyKey, 0L)
        End If
        ' Alias members of ServerType share numbers with these cases, so WebDAV, host or Generic
        ' (all 0) take the DORLEMEX branch and Box (1) takes the BOX_NET branch. Each branch
        ' catches the back end's exception, so a failed connection leaves wd Nothing and the
        ' constructor returns normally with the message in response.
        Select Case serverOptions.type
            Case ServerType.DORLEMEX
                Try
                    wd = New DORLEMEXWebDAV(userKey, companyKey, server, serverOptions, response)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.BOX_NET
                Try
                    wd = New BoxWebDav(userKey, companyKey, server, serverOptions, response)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.DROPBOX
                Try
                    wd = New DropBoxWebDAV(userKey, companyKey, server, serverOptions, response)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.MAC
                Try
                    wd = New MacWebDAV(userKey, companyKey, server, serverOptions, response)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case Else
                ' AMAZON (4) and every value from 100 up, including SharePoint, Wasabi and
                ' S3Compatible, go to AmazonWebDAV.getAmazonWD, which returns the instance to use.
                ' Anything else, such as RACKSPACE (12) or INVALID_SERVER (-1), builds nothing and
                ' records no error.
                If serverOptions.type = ServerType.AMAZON Or serverOptions.type >= ServerType.DORLEMEX_AMAZON_BASE Then
                    Try
                        wd = AmazonWebDAV.getAmazonWD(userKey, companyKey, server, serverOptions, response)
                    Catch ex As Exception
                        appendError(ex.Message)
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Project-scoped constructor for callers that already hold the project's number, name, client
    ''' fields and archive flag, so no database lookup happens. The option string is always parsed
    ''' here and there is no fallback to stored options.
    ''' </summary>
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As HttpServerUtility, ByRef response As ASObject, ByVal projectKey As Long, ByVal projectNumber As String, ByVal projectName As String, ByVal clientID As String, ByVal clientName As String, ByVal webDAVOptionString As String, projectFilesArchived As Short, Optional ByVal srcProjectKey As Integer = 0)
        Me.response = response
        setCustomActiveFolder()
        serverOptions = New WebDAVServerOptions(webDAVOptionString)
        Select Case serverOptions.type
            Case ServerType.DORLEMEX
                ' Unlike the other branches this one has no Try, so a DORLEMEX construction
                ' failure propagates to the caller instead of landing in response.
                wd = New DORLEMEXWebDAV(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
            Case ServerType.BOX_NET
                Try
                    wd = New BoxWebDav(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.DROPBOX
                Try
                    wd = New DropBoxWebDAV(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.MAC
                Try
                    wd = New MacWebDAV(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case Else
                If serverOptions.type = ServerType.AMAZON Or serverOptions.type >= ServerType.DORLEMEX_AMAZON_BASE Then
                    Try
                        wd = AmazonWebDAV.getAmazonWD(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
                    Catch ex As Exception
                        appendError(ex.Message)
                    End Try
                End If
        End Select
        ' FileHistory gets the project, company and user keys after the back end is built, whether
        ' or not wd was created.
        With fh
            .projectKey = projectKey
            .companyKey = companyKey
            .userKey = userKey
        End With
    End Sub

    ''' <summary>
    ''' set the webDAV using cached / stored project info, rather than having to query for it each time we instantiate the class.
    ''' </summary>
    ''' <param name="userKey">key of user to retrieve files for</param>
    ''' <param name="companyKey">Webdav domain company.  For users that need to access other client's files, this is their own company key and the client's clientID will be used as the folder.</param>
    ''' <param name="projectKey">key of project to load webdav for</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As HttpServerUtility, ByRef response As ASObject, ByVal projectKey As Long, Optional ByVal webDAVOptionString As String = "", Optional ByVal srcProjectKey As Long = 0)
        If response IsNot Nothing Then
            Me.response = response
        End If
        setCustomActiveFolder()
        ' An explicit option string is parsed first. When it is empty, serverOptions stays Nothing
        ' until the project row or the company fallback below fills it.
        If webDAVOptionString.Length > 0 Then
            serverOptions = New WebDAVServerOptions(webDAVOptionString)
        End If
        Dim projectNumber As String = ""
        Dim projectName As String = ""
        Dim clientID As String = ""
        Dim clientName As String = ""
        Dim filesArchived As Short

        'This bit retrieves the project information necessary to set up the
        'server access for this WebDAV class.
        Dim dal1 As New DAL
        dal1.RemoveParameters(False)
        dal1.AddParameter("@ProjectKey", projectKey, 0, 0)
        ' A missing row leaves the project strings empty and fh without keys, and the back end is
        ' then built with blank project details.
        Dim row As DataRow = f.GetWebDavProjectFolderRow(projectKey)
        If row IsNot Nothing Then
            If webDAVOptionString.Length = 0 Then
                ' Options are looked up by the project's office. A null OfficeKey becomes 0L,
                ' which is the same company-level lookup the first constructor uses.
                serverOptions = f.GetWebDAVServerOptions(companyKey, u.OverrideNull(row("OfficeKey"), 0L))
            End If
            ' Each WebDav* column overrides the project's own column, which is used only when the
            ' override is null. For example, WebDavProjectNumber null and ProjectNumber "P-17"
            ' give "P-17".
            projectNumber = u.OverrideNull(row("WebDavProjectNumber"), u.OverrideNull(row("ProjectNumber")))
            projectName = u.OverrideNull(row("WebDavProjectName"), u.OverrideNull(row("ProjectName")))
            clientID = u.OverrideNull(row("WebDavClientID"), u.OverrideNull(row("CustomerID")))
            clientName = u.OverrideNull(row("WebDavCompanyName"), u.OverrideNull(row("CompanyName")))
            ' Placeholders replace blank client fields, so a row with no customer gives clientID
            ' "None" and clientName "No Client". When the row is missing these stay empty.
            If clientID.Length = 0 Then clientID = "None"
            If clientName.Length = 0 Then clientName = "No Client"
            ' A null FilesArchived becomes 0 before it is stored in the Short.
            filesArchived = u.OverrideNull(row("FilesArchived"), 0L)
            ' Keys are set only when the row exists, and only this constructor also records
            ' srcProjectKey.
            With fh
                .projectKey = projectKey
                .srcProjectKey = srcProjectKey
                .companyKey = companyKey
                .userKey = userKey
            End With
        End If
        ' Reached when no option string was given and no row was found. Company-level options with
        ' office key 0 are used so the Select below has options to read.
        If serverOptions Is Nothing Then
            serverOptions = f.GetWebDAVServerOptions(companyKey, 0L)
        End If

        'depending on the server that the client is using we will use the proper class to initiate the connection
        Select Case serverOptions.type
            Case ServerType.DORLEMEX
                ' As in the constructor above, a DORLEMEX construction failure is not caught
                ' and propagates to the caller.
                wd = New DORLEMEXWebDAV(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, filesArchived)
            Case ServerType.BOX_NET
                Try
                    wd = New BoxWebDav(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, filesArchived)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.DROPBOX
                Try
                    wd = New DropBoxWebDAV(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, filesArchived)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case ServerType.MAC
                Try
                    wd = New MacWebDAV(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, filesArchived)
                Catch ex As Exception
                    appendError(ex.Message)
                End Try
            Case Else
                If serverOptions.type = ServerType.AMAZON Or serverOptions.type >= ServerType.DORLEMEX_AMAZON_BASE Then
                    Try
                        wd = AmazonWebDAV.getAmazonWD(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, filesArchived)
                    Catch ex As Exception
                        appendError(ex.Message)
                    End Try
                End If
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' These read-only properties read straight from wd, so they need a constructed back end.
    ''' webDAVServerURL alone reads serverOptions instead.
    ''' </summary>
    Public ReadOnly Property mode() As String
        Get
            Return wd.mode
        End Get
    End Property
    Public ReadOnly Property projectKey() As Long
        Get
            Return wd.projectKey
        End Get
    End Property

    Public ReadOnly Property projectNumber() As String
        Get
            Return wd.projectNumber
        End Get
    End Property
    Public ReadOnly Property projectName() As String
        Get
            Return wd.projectName
        End Get
    End Property
    Public ReadOnly Property clientID() As String
        Get
            Return wd.clientID
        End Get
    End Property
    Public ReadOnly Property clientName() As String
        Get
            Return wd.clientName
        End Get
    End Property
    Public ReadOnly Property filesArchived() As Boolean
        Get
            Return wd.filesArchived
        End Get
    End Property
    Public ReadOnly Property webDAVServerURL() As String
        Get
            Return IIf(serverOptions IsNot Nothing, serverOptions.serverURL, "")
        End Get
    End Property
    Public ReadOnly Property secList() As WebDAVSecurityList
        Get
            Return wd.secList
        End Get
    End Property
    Public ReadOnly Property rawResponse() As String
        Get
            Return wd.rawResponse
        End Get
    End Property
    ''' <summary>
    ''' Lists the server folder through the formatted path, then the file-history records for the
    ''' unformatted path, and merges the two. mergeFileInfo receives "Name", "Type" and
    ''' ITEM_TYPE_RESOURCE. createMissingFolder (default True) and ignoreGeneralErrors go to the
    ''' back end unchanged.
    ''' </summary>
    Public Function getFolderItems(Optional ByVal path As String = "", Optional folderID As String = "", Optional ByVal createMissingFolder As Boolean = True, Optional ByVal ignoreGeneralErrors As Boolean = False) As Array
        Dim aFolderList As Array = wd.getFolderItems(wd.formatPath(path, folderID), createMissingFolder, ignoreGeneralErrors)
        Dim aFileList As Array = fh.getList(path)
        Return fh.mergeFileInfo(aFolderList, aFileList, "Name", "Type", WebDAV.ITEM_TYPE_RESOURCE)
    End Function
    ''' <summary>
    ''' Folder-only listing, with no file-history merge, unlike getFolderItems.
    ''' </summary>
    Public Function getFolderList(Optional ByVal path As String = "", Optional ByVal extraSpace As Boolean = False, Optional ByVal useRootLabel As Boolean = False) As Array
        Return wd.getFolderList(wd.formatPath(path, ""), extraSpace, useRootLabel)
    End Function
    Public Function getRecursiveFileCount(ByVal path As String) As Long
        Return wd.getRecursiveFileCount(wd.formatPath(path, ""))
    End Function
    Public Function getFolderCounts(ByVal path As String, folderNames() As String) As ASObject
        Return wd.getFolderCounts(wd.formatPath(path, ""), folderNames)
    End Function
    Public Function getFileInfo(ByVal item As ASObject) As ASObject
        Return wd.getFileInfo(item)
    End Function
    ''' <summary>
    ''' The three overloads differ only in defaults: forEmail and forProjectFiles fall back to
    ''' False. The path is passed as given, without formatPath.
    ''' </summary>
    Public Function getDownloadLink(ByVal path As String) As String
        Return wd.getDownloadLink(path, False, False)
    End Function
    Public Function getDownloadLink(ByVal path As String, forEmail As Boolean) As String
        Return wd.getDownloadLink(path, forEmail, False)
    End Function
    Public Function getDownloadLink(ByVal path As String, forEmail As Boolean, forProjectFiles As Boolean) As String
        Return wd.getDownloadLink(path, forEmail, forProjectFiles)
    End Function
    Public Function getRelativePath(ByVal path As String) As String
        Return wd.getRelativePath(path)
    End Function
    Public Function createPDFThumbnail(ByVal entityKey As Integer, ByVal filePath As String, ByVal fileName As String) As ASObject
        Return wd.createPDFThumbnail(entityKey, filePath, fileName)
    End Function
    Public Function getDropboxThumbnail(ByVal path As String, ByVal item As ASObject, ByVal iconSize As String) As String
        ' TryCast returns Nothing for any other back end, so on non-Dropbox storage the caller
        ' gets an empty string rather than an error.
        Dim dropboxDav As DropBoxWebDAV = TryCast(wd, DropBoxWebDAV)
        If dropboxDav IsNot Nothing Then
            Return dropboxDav.getThumbnailURLs(path, item, iconSize)
        Else
            Return ""
        End If
    End Function
    Public Function getDropboxUploadURL(ByVal path As String, ByVal file As String) As String
        ' Same type test as getDropboxThumbnail: any other back end yields an empty string.
        Dim dropboxDav As DropBoxWebDAV = TryCast(wd, DropBoxWebDAV)
        If dropboxDav IsNot Nothing Then
            Return dropboxDav.getUploadURL(path)
        Else
            Return ""
        End If
    End Function
    Public Function getFolderZipDownloadUrl(ByVal path As String) As String
        ' Only the Box back end serves zip links. Every other type, and a wd of Nothing, gets "".
        Dim boxDav As BoxWebDav = TryCast(wd, BoxWebDav)
        If boxDav IsNot Nothing Then
            Return boxDav.getFolderZipDownloadUrl(path)
        Else
            Return ""
        End If
    End Function
    Public Function deleteFile(ByVal path As String, itemID As String, Optional relativePath As Boolean = True) As Boolean

        ' Delete, rename, move and copy each pass path and item ID together through formatPath, so
        ' each back end builds its own address from them. relativePath defaults to True. The back
        ' end's DeleteComplete, MoveCopyComplete and RenameComplete events are handled at the end
        ' of the class.
        Return wd.deleteFile(wd.formatPath(path, itemID), relativePath)
    End Function
    Public Function deleteFolder(ByVal path As String, Optional itemID As String = "", Optional relativePath As Boolean = True) As Boolean
        Return wd.deleteFolder(wd.formatPath(path, itemID), relativePath)
    End Function
    Public Function renameFile(ByVal path As String, itemID As String, ByVal newName As String, Optional relativePath As Boolean = True) As Boolean

        ' renameFile fixes the fourth argument to False, while renameFolder lets the caller supply
        ' skipLogging in that position.
        Return wd.renameFile(wd.formatPath(path, itemID), newName, relativePath, False)
    End Function
    Public Function renameFolder(ByVal path As String, itemID As String, ByVal newName As String, Optional relativePath As Boolean = True, Optional skipLogging As Boolean = False) As Boolean
        Return wd.renameFolder(wd.formatPath(path, itemID), newName, relativePath, skipLogging)
    End Function
    Public Function moveFile(ByVal srcPath As String, itemID As String, ByVal fileName As String, ByVal newPath As String, ByVal newFolderID As String, Optional ByVal overwrite As OverwriteOption = OverwriteOption.DO_NOT_OVERWRITE, Optional relativePath As Boolean = True) As Boolean
        ' Source and destination are formatted separately, each with its own ID. overwrite
        ' defaults to DO_NOT_OVERWRITE.
        Return wd.moveFile(wd.formatPath(srcPath, itemID), fileName, wd.formatPath(newPath, newFolderID), overwrite, relativePath)
    End Function
    Public Function moveFolder(ByVal srcPath As String, itemID As String, ByVal folderName As String, ByVal newPath As String, ByVal newFolderID As String, Optional ByVal overwrite As OverwriteOption = OverwriteOption.DO_NOT_OVERWRITE, Optional relativePath As Boolean = True) As Boolean
        ' moveFolder passes a fixed False after relativePath, which moveFile does not pass.
        Return wd.moveFolder(wd.formatPath(srcPath, itemID), folderName, wd.formatPath(newPath, newFolderID), overwrite, relativePath, False)
    End Function
    Public Function copyFile(ByVal srcPath As String, itemID As String, ByVal fileName As String, ByVal newPath As String, ByVal newFolderID As String, Optional ByVal overwrite As OverwriteOption = OverwriteOption.DO_NOT_OVERWRITE, Optional relativePath As Boolean = True) As Boolean

        Return wd.copyFile(wd.formatPath(srcPath, itemID), fileName, wd.formatPath(newPath, newFolderID), overwrite, relativePath)
    End Function
    Public Function copyFolder(ByVal srcPath As String, itemID As String, ByVal folderName As String, ByVal newPath As String, ByVal newFolderID As String, Optional ByVal overwrite As OverwriteOption = OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal deep As Boolean = False, Optional relativePath As Boolean = True) As Boolean
        ' copyFolder passes deep (default False) between overwrite and relativePath.
        Return wd.copyFolder(wd.formatPath(srcPath, itemID), folderName, wd.formatPath(newPath, newFolderID), overwrite, deep, relativePath)
    End Function

    ''' <summary>
    ''' Copies the contents of one project to another
    ''' </summary>
    ''' <param name="srcWebDAV">WebDAV of the source project to copy from</param>
    ''' <returns>Boolean indicating success</returns>
    Public Function copyProjectFolder(ByRef srcWebDAV As WebDAV) As Boolean
        Return wd.copyProjectFolder(srcWebDAV)
    End Function
    ''' <summary>
    ''' Initializes the contents of a project copy, used for controlling background threads that will copy projects
    ''' </summary>
    ''' <param name="destWebDAV">WebDAV of the destination project to copy files too</param>
    ''' <returns>Array of items to copy</returns>
    Public Function copyProjectFolderDialogInit(ByRef destWebDAV As WebDAV) As Array
        ' Init returns the array of items, and copyProjectFolderDialogNextItem then takes one item
        ' per call with the same destination wrapper.
        Return wd.copyProjectFolderDialogInit(destWebDAV)
    End Function
    ''' <summary>
    ''' Copies the next folder to a project
    ''' </summary>
    ''' <param name="destWebDAV">WebDAV of the destination project to copy files too</param>
    ''' <param name="item">Database item detailing the folder to copy</param>
    ''' <returns>Boolean indicating success</returns>
    Public Function copyProjectFolderDialogNextItem(ByRef destWebDAV As WebDAV, ByRef item As ASObject) As Boolean
        Return wd.copyProjectFolderDialogNextItem(destWebDAV, item)
    End Function

    Public Function copyAttachmentToProject(ByVal path As String, ByVal fileName As String, Optional fileID As String = "", Optional ByVal destPath As String = "") As Boolean
        ' Turns off the wd_ handlers so that any MoveCopyComplete the back end raises during the
        ' copy is not logged. A single COPY entry is written below instead, with destination
        ' project key 0.
        processFileHistory = False
        ' For back ends other than AmazonWebDAV, a non-empty fileID is the source address;
        ' otherwise the formatted path is. IIf evaluates both arguments and And does not
        ' short-circuit, so formatPath runs in every case.
        Dim success As Boolean = wd.copyAttachmentToProject(IIf(fileID.Length > 0 And TypeOf wd IsNot AmazonWebDAV, fileID, wd.formatPath(path, "")), fileName, fileID, destPath)

        If success Then
            ' Logged paths join folder and file name with "/". For example, path "docs" and
            ' fileName "a.pdf" give "docs/a.pdf", and an empty destPath gives "/a.pdf".
            fh.moveCopy(WebDAVListItem.ListItemType.FILE, WebDAVBase.moveCopyMode.COPY, path & "/" & fileName, destPath & "/" & fileName, 0)
        End If
        ' Sets the flag to True rather than back to its unset default, so from then on history is
        ' recorded even when projectKey is 0.
        processFileHistory = True
        Return success
    End Function

    Public Function newFolder(ByVal path As String, ByVal folderName As String, Optional ByVal folderID As String = "", Optional ByVal relativePath As Boolean = True, Optional ByVal ignoreError As Boolean = False) As String
        Return wd.newFolder(wd.formatPath(path, folderID), folderName, relativePath, ignoreError)
    End Function
    Public Function getTotalSize() As ASObject
        Return wd.getTotalSize()
    End Function
    Public Function getAttachmentFolders(ByVal entityList As Hashtable, ByVal deleteDate As Date, allTypes As Boolean) As Array
        Return wd.getAttachmentFolders(entityList, deleteDate, allTypes)
    End Function
    Public Function getAttachmentFolderSize(ByVal folder As String) As Long
        Return wd.getAttachmentFolderSize(folder)
    End Function
    Public Function getAttachmentList(Optional ByVal entity As String = "", Optional ByVal entityKey As String = "") As Array
        Return wd.getAttachmentList(entity, entityKey)
    End Function
    Public Function syncAttachments() As Boolean
        Return wd.syncAttachments()
    End Function
    Public Function getAttachmentURL(ByVal path As String, ByVal fileName As String, ByVal fileID As String) As String
        Return wd.getAttachmentURL(path, fileName, fileID)
    End Function
    Public Function getServerFolderOptions() As WebDAVServerOptions
        Return wd.getServerFolderOptions()
    End Function
    Public Function getServerVersion() As String
        Return wd.getServerVersion()
    End Function
    Public Function testMac() As String
        Try
            ' CType throws for a non-Mac back end. Any exception from the cast or from testServer
            ' turns into the string "error".
            Dim macServer As MacWebDAV = CType(wd, MacWebDAV)
            Return macServer.testServer()
        Catch ex As Exception
            Return "error"
        End Try
    End Function
    Public Sub clearReviewFolder(ByVal reviewDeliverableKey As Long, Optional ByVal reviewRoundKey As Long = 0)
        wd.clearReviewFolder(reviewDeliverableKey, reviewRoundKey)
    End Sub
    Public Function generateReviewFile(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal filePath As String _
                                       , ByVal isURL As Boolean, reviewRoundFileKey As Long, prevResponse As GenerateReviewResponse) As GenerateReviewResponse

        ' The wrapper's generateImages flag is copied onto the back end before every call, so a
        ' change to it takes effect on the next review file.
        wd.generateImages = generateImages
        Return wd.generateReviewFile(reviewDeliverableKey, reviewRoundKey, filePath, isURL, reviewRoundFileKey, prevResponse)

    End Function
    Public Function getReviewThumbnailIDs(ByVal reviewDeliverableKey As Long _
                                          , ByVal reviewRoundKey As Long, ByVal files As Array, ByVal fromReviewSourceFolder As Boolean) As Array
        Return wd.getReviewThumbnailIDs(reviewDeliverableKey, reviewRoundKey, files, fromReviewSourceFolder)
    End Function
    Public Function getReviewRoundFileURL(ByVal reviewDeliverableKey As Long _
                                          , ByVal reviewRoundKey As Long, ByVal fileName As String, Optional inSourceFolder As Boolean = False, Optional includeExtension As Boolean = False, Optional metadata As ASObject = Nothing) As String
        Return wd.getReviewRoundFileURL(reviewDeliverableKey, reviewRoundKey, fileName, inSourceFolder, includeExtension, metadata)
    End Function
    Public Function search(ByVal searchText As String, Optional searchAllProjects As Boolean = False) As Array
        Return wd.search(searchText, searchAllProjects)
    End Function
    Public Function projectChanged(ByVal newProjectNumber As String, ByVal newProjectName As String, Optional newClientKey As Long = -1) As Boolean
        Return wd.projectChanged(newProjectNumber, newProjectName, newClientKey)
    End Function
    Public Sub clientChanged(ByVal oldClientID As String, ByVal newClientID As String, ByVal oldClientName As String, ByVal newClientName As String)
        wd.clientChanged(oldClientID, newClientID, oldClientName, newClientName)
    End Sub
    Public Sub renameClient(ByVal oldClientNode As String, ByVal newClientNode As String)
        wd.renameClient(oldClientNode, newClientNode)
    End Sub
    Public Function archiveToggle() As Boolean
        ' The back end's archiveToggle always receives False from here.
        Return wd.archiveToggle(False)
    End Function
    Private Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional errorType As String = "")
        ' Without a response object errors are dropped, which is the case for constructors called
        ' without one.
        If response Is Nothing Then
            Return
        End If
        ' The list is created on first use, and later errors append to the same list. An existing
        ' "errors" entry must hold an ArrayList for the assignment below.
        If Not response.ContainsKey("errors") Then
            response.Item("errors") = New ArrayList
        End If
        ' Each entry carries four keys. The constructors supply only the message, so entity is "",
        ' rowIndex 0 and errorType "".
        Dim errorItem As New ASObject
        Dim errorList As ArrayList = response.Item("errors")
        errorItem.Add("message", message)
        errorItem.Add("entity", entity)
        errorItem.Add("rowIndex", rowindexOrKey)
        errorItem.Add("errorType", errorType)
        errorList.Add(errorItem)
    End Sub
    Public Function setPath(ByVal path As String) As String
        Return wd.setPath(path)
    End Function
    Public Function getFullPath(ByVal path As String, Optional relativePath As Boolean = True) As String
        Return wd.getFullPath(path, relativePath)
    End Function
    Public Function pathEndsWith(ByVal path As String, Optional ByVal extraSpace As Boolean = False) As String
        Return wd.pathEndsWith(path, extraSpace)
    End Function
    Public Shared Function getAttachmentFolder(ByVal entity As String, ByVal entityKey As String) As String
        ' Builds a folder name from entity, key and local time with no zero padding. For example,
        ' entity "Task" and key "42" at 9:05:03.007 give a name starting "Task_42_" and ending
        ' "_9_5_3_7". Two calls with the same entity and key in the same millisecond return the
        ' same name.
        Dim t As Date = Now
        Return entity & "_" & entityKey & "_" & t.Year.ToString & "_" & t.Month.ToString & "_" & t.Day.ToString & "_" & t.Hour.ToString _
                & "_" & t.Minute & "_" & t.Second & "_" & t.Millisecond.ToString
    End Function

    ''' <summary>
    ''' The caller's ASObject. appendError adds to it, so errors appear in the object the caller
    ''' passed in.
    ''' </summary>
    Private response As ASObject
    ''' <summary>
    ''' Returns the shared name, which is "active" until some constructor's setCustomActiveFolder
    ''' replaces it.
    ''' </summary>
    Public Shared ReadOnly Property ACTIVE_FOLDER As String
        Get
            Return _ACTIVE_FOLDER
        End Get
    End Property
    Public Const REQUIRED_SERVER_VERSION As String = "1.0.4.8"
    Public Const MODE_NORMAL As String = "normal"
    Public Const MODE_PROJECT As String = "project"
    Public Const ITEM_TYPE_FOLDER As String = "folder"
    Public Const ITEM_TYPE_RESOURCE As String = "resource"
    Public Const ITEM_TYPE_VERSION As String = "version"
    Public Const ROOT_PATH_LABEL As String = "[Root]"
    Public Const ITEM_EXISTS_EXCEPTION As String = "Item already exists"
    Public Const ARCHIVE_FOLDER As String = "archive"
    Public Const ATTACHMENT_FOLDER As String = "attachments"
    Public Const REVIEW_FOLDER As String = "reviews"
    Public Const TOTAL_SIZE_FIELD As String = "TotalSize"
    Public Const ATTACHMENT_SIZE_FIELD As String = "AttSize"

    Private Shared _ACTIVE_FOLDER As String = "active"

    Private session As ITHit.WebDAV.Client.WebDavSession
    Private f As New Functions
    Private u As New Utilities
    ''' <summary>
    ''' Gets its keys from the second and third constructors, is read by getFolderItems, and is
    ''' written by copyAttachmentToProject and the wd_ event handlers.
    ''' </summary>
    Private fh As New FileHistory
    Private userKey As Long
    Private companyKey As Long
    Public rootPath As String = ""
    Private missingFolderRan As Boolean = False

    Public serverOptions As WebDAVServerOptions
    ''' <summary>
    ''' Copied into wd by generateReviewFile.
    ''' </summary>
    Public generateImages As Boolean = True
    ''' <summary>
    ''' Every move and copy method here defaults to DO_NOT_OVERWRITE.
    ''' </summary>
    Public Enum OverwriteOption
        DO_NOT_OVERWRITE
        REPLACE
        KEEP_BOTH
    End Enum
    ''' <summary>
    ''' The constructors and usingDORLEMEXAmazon compare with &gt;= DORLEMEX_AMAZON_BASE. So
    ''' every value from 100 up selects the Amazon back end, and values 5 to 99 select none.
    ''' </summary>
    Public Enum ServerType
        ''' <summary>
        ''' The first five members take the implicit values 0 to 4, which the constructors' Select
        ''' Case and requiresDialog compare against.
        ''' </summary>
        DORLEMEX
        BOX_NET
        DROPBOX
        MAC
        AMAZON
        DORLEMEX_AMAZON_BASE = 100
        DORLEMEX_AMAZON_ELEVEN = 101
        DORLEMEX_AMAZON_TWELVE = 102
        ''' <summary>
        ''' INVALID_SERVER matches no case and is below 100, so no back end is built for it.
        ''' </summary>
        INVALID_SERVER = -1
        WebDAV = DORLEMEX
        Box = BOX_NET
        MacLocal = MAC
        AmazonS3 = AMAZON
        ''' <summary>
        ''' SharePoint (103), Wasabi (104) and S3Compatible (105) lie in the 100-and-up range, so
        ''' the constructors send them to getAmazonWD and usingDORLEMEXAmazon returns True for them.
        ''' </summary>
        SharePoint = 103
        Wasabi = 104
        WJFile = DORLEMEX_AMAZON_BASE
        AmazonOne = DORLEMEX_AMAZON_BASE
        WebDAVRW = DORLEMEX
        NetGain = 5
        WebDAVRO = 6
        XML = 7
        FileStorageWebservice = 8
        FileStorageDB = 9
        Other = 10
        S3Compatible = 105
        host = DORLEMEX
        ''' <summary>
        ''' DropBox_Dev is 11, not DROPBOX's 2, so it does not select the Dropbox back end.
        ''' </summary>
        DropBox_Dev = 11
        Custom = DORLEMEX_AMAZON_BASE
        WebDAVBasic = DORLEMEX_AMAZON_BASE
        OnDemand = DORLEMEX
        OnPremise = MAC
        Macserver = MAC
        Generic = DORLEMEX
        ' The company's own document server, whose version the system-info page checks.
        WorkamajigDocuBase = DORLEMEX
        ' Storage read and written through the file browser (the company's own file storage); the review comment upload lists it there.
        fileBrowser = DORLEMEX_AMAZON_BASE
        ' Names the attachment download page uses: the product's own WebDAV server, a Rackspace store served the same
        ' way (by its server URL), and the first of the AWS-hosted types (100 and above).
        WJWebDAV = DORLEMEX
        ''' <summary>
        ''' RACKSPACE (12) falls in the range that builds no back end.
        ''' </summary>
        RACKSPACE = 12
        FTP100 = DORLEMEX_AMAZON_BASE
        ' The WebDAV attachment upload page's name for the plain WebDAV server (no other storage chosen).
        [Nothing] = DORLEMEX
    End Enum
    ''' <summary>
    ''' Collapses a run of dots to one. For "a...b", stInd is 1, the loop stops at index 4, dotCount
    ''' is 3, and Replace("...", ".") gives "a.b". Only the length of the first run is used: in
    ''' "a..b...c" dotCount is 2, and replacing ".." yields "a.b..c".
    ''' </summary>
    Private Shared Function replaceMultipleDots(ByVal fileName As String) As String

        Dim stInd As Integer = fileName.IndexOf("..")
        If stInd < 0 Then
            Return fileName
        End If
        ' When the run reaches the end of the string the loop finds no non-dot and endInd stays at
        ' Length. For example, "a.." gives dotCount 2 and "a.".
        Dim endInd As Integer = fileName.Length
        Dim dotCount As Integer

        For i = stInd To fileName.Length - 1
            If fileName.Substring(i, 1) <> "." Then
                endInd = i
                Exit For
            End If
        Next

        dotCount = endInd - stInd
        Dim replaceStr As New String(".", dotCount)
        Return fileName.Replace(replaceStr, ".")

    End Function
    ''' <summary>
    ''' With useSafeFileName set, every character outside letters, digits, underscore, dot and
    ''' hyphen becomes "_", and then dot runs collapse. For example, "my file#1..pdf" becomes
    ''' "my_file_1.pdf". Otherwise the name comes back unchanged.
    ''' </summary>
    Public Shared Function safeFileName(ByVal fileName As String, ByVal opt As WebDAVServerOptions) As String
        If opt.useSafeFileName Then
            'replaces any special characters with an underscore
            Return replaceMultipleDots(System.Text.RegularExpressions.Regex.Replace(fileName, "[^a-zA-Z0-9_.-]", "_"))
        Else
            Return fileName
        End If
    End Function
    ''' <summary>
    ''' True only for AMAZON, BOX_NET and DROPBOX. The DORLEMEX_AMAZON_BASE range (100 and up),
    ''' DORLEMEX and MAC return False, as does a missing options object.
    ''' </summary>
    Public Shared Function requiresDialog(ByVal serverOptions As WebDAVServerOptions) As Boolean
        If serverOptions Is Nothing Then Return False
        With serverOptions
            Return .type = ServerType.AMAZON Or .type = ServerType.BOX_NET Or .type = ServerType.DROPBOX
        End With
    End Function
    ''' <summary>
    ''' Every value from 100 upward counts, not only DORLEMEX_AMAZON_BASE itself.
    ''' </summary>
    Public Shared Function usingDORLEMEXAmazon(ByVal serverOptions As WebDAVServerOptions) As Boolean
        If serverOptions Is Nothing Then Return False
        ' Besides the aliases of 100, this also covers DORLEMEX_AMAZON_ELEVEN and
        ' DORLEMEX_AMAZON_TWELVE.
        Return serverOptions.type >= ServerType.DORLEMEX_AMAZON_BASE
    End Function

    ''' <summary>
    ''' These handlers mirror completed back-end operations into FileHistory, and only while
    ''' processFileHistory is True. File deletes pass an empty second argument to fh.deleteFile.
    ''' </summary>
    Private Sub wd_DeleteComplete(ByVal type As WebDAVListItem.ListItemType, ByVal path As String) Handles wd.DeleteComplete
        If Not processFileHistory Then
            Exit Sub
        End If
        Select Case type
            Case WebDAVListItem.ListItemType.FILE
                fh.deleteFile(path, "")
            Case WebDAVListItem.ListItemType.FOLDER
                fh.deleteFolder(path)
        End Select
    End Sub
    Private Sub wd_MoveCopyComplete(ByVal type As WebDAVListItem.ListItemType, ByVal mode As WebDAVBase.moveCopyMode, ByVal srcPath As String, ByVal destPath As String, Optional ByVal destProjectKey As Integer = 0) Handles wd.MoveCopyComplete
        If Not processFileHistory Then
            Exit Sub
        End If
        ' The event's destProjectKey is forwarded unchanged.
        fh.moveCopy(type, mode, srcPath, destPath, destProjectKey)
    End Sub
    ''' <summary>
    ''' Items of any other ListItemType are ignored, here and in wd_DeleteComplete.
    ''' </summary>
    Private Sub wd_RenameComplete(ByVal type As WebDAVListItem.ListItemType, ByVal path As String, ByVal newName As String) Handles wd.RenameComplete
        If Not processFileHistory Then
            Exit Sub
        End If
        Select Case type
            Case WebDAVListItem.ListItemType.FILE
                fh.renameFile(path, newName)
            Case WebDAVListItem.ListItemType.FOLDER
                fh.renameFolder(path, newName)
        End Select
    End Sub
    ''' <summary>
    ''' Stored as a TriState so that "never set" can be told apart from False. The setter converts
    ''' True to TriState.True (-1) and False to TriState.False (0), and the getter converts back,
    ''' with any nonzero value meaning True.
    ''' </summary>
    Private _processFileHistory As TriState = TriState.UseDefault
    Public Property processFileHistory As Boolean
        Set(value As Boolean)
            Me._processFileHistory = value
        End Set
        Get
            If _processFileHistory <> TriState.UseDefault Then
                Return _processFileHistory
            Else
                ' Until a caller sets the flag, history is recorded only for project-scoped
                ' instances. projectKey reads wd.projectKey, so a back end with key 0 gives False.
                Return projectKey > 0
            End If
        End Get
    End Property
End Class
