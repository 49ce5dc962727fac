' Exposes a directory on disk as a WebDAV folder that can be listed, created, copied, moved and
' deleted, applying path and delete checks from the DORLEMEX object taken from the engine. The
' create methods and MoveTo return LockedResponse when ClientHasToken is false, and they refuse
' any name that does not resolve to a direct child of the target. Copy and move walk the tree
' through CopyFoldersStructure and MoveFoldersStructure. These create each subfolder through
' CreateFolder, hand each file to Resource and gather item results into multistatus responses.
' After a successful copy, move or delete, the project security entry for the path is copied,
' moved or removed through DORLEMEX so that it follows the files.
Imports ITHit.WebDAV.Server
Imports ITHit.WebDAV.Server.Response
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports System.Drawing

Imports System.Data.SqlClient
Imports ITHit.WebDAV.Server.Paths
Imports System.Web
Imports ITHit.WebDAV.Logger


''' <summary>
''' WebDAV folder over a DirectoryInfo. Takes DORLEMEX from the engine for path, delete and security
''' checks.
''' </summary>
Public Class Folder
    Inherits HierarchyItem
    Implements IFolder, IFolderLock

#Region " Properties "

    ''' <summary>
    ''' Assigned once in the constructor from the engine. Children, CreateFolder, Delete, MoveTo,
    ''' CopyTo and the security helpers read the DAV root, the company key and project paths through
    ''' it.
    ''' </summary>
    Private DORLEMEX As DORLEMEXInterface
    Public Sub New(ByVal directory As DirectoryInfo, ByVal engine As WDEngine)
        MyBase.New(directory, engine)
        Me.DORLEMEX = engine.DORLEMEX
    End Sub

#End Region


#Region " IFolder Members "

    ''' <summary>
    ''' Returns hierarchy items stored (physically) in this folder.
    ''' </summary>
    ''' <returns>Array of hierarchy items.</returns>
    Public ReadOnly Property Children() As ITHit.WebDAV.Server.IHierarchyItem() Implements ITHit.WebDAV.Server.IFolder.Children
        Get
            ' At the DAV root of a company that Common.isOpenCompany rejects, only the active
            ' folder and a folder named archive are listed. Files at the root are never listed for
            ' any company. Below the root, every subfolder becomes a Folder and every file a
            ' Resource.
            Dim childItems As New List(Of IHierarchyItem)
            Dim dir As DirectoryInfo = CType(MyBase.fileSystemInfo, DirectoryInfo)
            Dim u As New Utilities
            ' Both sides are lower-cased before comparing, so the root test ignores letter case.
            Dim isProjectRoot As Boolean = (u.EndsWith(dir.FullName, "\").ToLower = u.EndsWith(Common.DAVFilePath(DORLEMEX), "\").ToLower)
            For Each item As System.IO.FileSystemInfo In dir.GetFileSystemInfos
                If TypeOf (item) Is DirectoryInfo Then
                    If isProjectRoot And (Not Common.isOpenCompany(DORLEMEX.companyKey)) Then
                        If (item.Name.ToLower = Common.ACTIVE_FOLDER.ToLower Or item.Name.ToLower = "archive".ToLower) Then
                            childItems.Add(New Folder(item, Me.engine))
                        End If
                    Else
                        childItems.Add(New Folder(item, Me.engine))
                    End If
                ElseIf Not isProjectRoot Then
                    childItems.Add(New Resource(item, Me.engine))
                End If
            Next
            Return childItems.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Creates new <see cref="Resource" /> (File).
    ''' </summary>
    ''' <param name="name">Name of the new resource.</param>
    ''' <returns>WebDAV response.</returns>
    Public Function CreateResource(ByVal name As String) As ITHit.WebDAV.Server.Response.WebDAVResponse Implements ITHit.WebDAV.Server.IFolder.CreateResource
        ' Nothing is created without the client's lock token. Path.Combine with a name that holds
        ' separators, .. or a rooted path could point outside this folder, so isDirectChild
        ' rejects any result that is not exactly one level below it.
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If
        Me.writeMessage("CreateResource fileSystemInfo.FullName: " & fileSystemInfo.FullName, LogLevel.Debug)
        Dim fileName As String = System.IO.Path.Combine(MyBase.fileSystemInfo.FullName, name)
        Me.writeMessage("CreateResource fileName: " & fileName, LogLevel.Debug)
        If Not isDirectChild(MyBase.fileSystemInfo.FullName, fileName) Then
            Return New NotAllowedResponse()
        End If
        ' FileMode.CreateNew throws IOException when the file already exists rather than
        ' truncating it. The stream is closed at once, which leaves an empty file and no open
        ' handle.
        Dim stream As FileStream = New FileStream(fileName, FileMode.CreateNew)
        stream.Close()

        Return New CreatedResponse()
    End Function

    ''' <summary>
    ''' Creates new subfolder.
    ''' </summary>
    ''' <param name="name">Name of the new folder.</param>
    ''' <returns>WebDAV response.</returns>
    Public Function CreateFolder(ByVal name As String) As ITHit.WebDAV.Server.Response.WebDAVResponse Implements ITHit.WebDAV.Server.IFolder.CreateFolder
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If

        Dim dir As DirectoryInfo = CType(MyBase.fileSystemInfo, DirectoryInfo)
        Dim u As New Utilities

        Dim fullPath As String = dir.FullName.ToLower
        Me.writeMessage("CreateFolder fullPath: " & fullPath, LogLevel.Debug)
        ' When Common.pathIsAllowed refuses the parent, only four fixed folders directly under the
        ' DAV root may still be made: the active folder, archive, attachments and reviews. The new
        ' path and every candidate are lower-cased, so matching ignores case. Any other name
        ' returns NotAllowedResponse before anything touches the disk.
        If Not Common.pathIsAllowed(fullPath, DORLEMEX) Then
            Dim newFolderPath As String = u.EndsWith(fullPath, "\") & name
            newFolderPath = newFolderPath.ToLower
            Me.writeMessage("CreateFolder newFolderPath: " & newFolderPath, LogLevel.Debug)
            Dim activeFolder As String = u.OverrideBlank(u.EndsWith(Common.DAVFilePath(DORLEMEX), "\") & Common.ACTIVE_FOLDER).ToLower
            Dim archiveFolder As String = u.OverrideBlank(u.EndsWith(Common.DAVFilePath(DORLEMEX), "\") & "archive").ToLower
            Dim attachmentsFolder As String = u.OverrideBlank(u.EndsWith(Common.DAVFilePath(DORLEMEX), "\") & "attachments").ToLower
            Dim reviewsFolder As String = u.OverrideBlank(u.EndsWith(Common.DAVFilePath(DORLEMEX), "\") & "reviews").ToLower

            If newFolderPath = activeFolder Or newFolderPath = archiveFolder Or newFolderPath = attachmentsFolder Or newFolderPath = reviewsFolder Then
                Me.writeMessage("OK to create the folder: " & newFolderPath, LogLevel.Debug)
            Else
                Me.writeMessage("Not allowed to create the folder: " & newFolderPath, LogLevel.Debug)
                Return New NotAllowedResponse()
            End If
        End If

        ' CreateSubdirectory does nothing when the folder already exists, so an existing name
        ' still yields CreatedResponse.
        dir.CreateSubdirectory(name)
        Return New CreatedResponse()
    End Function


    ''' <summary>
    ''' Create new LOCK null file.
    ''' </summary>
    ''' <param name="name">Name of the new file.</param>
    ''' <param name="lockInfo">Lock information to add to the new file.</param>
    ''' <returns>WebDAV response.</returns>
    Public Function CreateLockNull(ByVal name As String, ByRef lockInfo As LockInfo) As ITHit.WebDAV.Server.Response.WebDAVResponse Implements ITHit.WebDAV.Server.IFolderLock.CreateLockNull
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If

        ' The empty file is created first because the lock is applied through a Resource that
        ' wraps it. File.Create truncates an existing file of that name, unlike the CreateNew used
        ' by CreateResource.
        Dim filePath As String = System.IO.Path.Combine(MyBase.fileSystemInfo.FullName, name)
        If Not isDirectChild(MyBase.fileSystemInfo.FullName, filePath) Then
            Return New NotAllowedResponse()
        End If

        Dim stream As FileStream = File.Create(filePath)
        stream.Close()

        Dim ressource As New Resource(New FileInfo(filePath), Me.engine)
        ressource.Lock(lockInfo)

        Return New CreatedResponse()
    End Function

    ''' <summary>
    ''' Unlike the create methods, Delete does not test ClientHasToken first. Lock tokens are
    ''' checked item by item inside DeletePartial, and Common.deleteIsAllowed is the only gate
    ''' before any work starts.
    ''' </summary>
    Public Overrides Function Delete() As ITHit.WebDAV.Server.Response.WebDAVResponse
        Dim clientLocks As StringCollection = MyBase.engine.Request.ClientLockTokens
        Dim fullPath As String = fileSystemInfo.FullName
        If Not Common.deleteIsAllowed(fullPath, DORLEMEX) Then
            MyBase.writeMessage("Returning Not Allowed: FolderClass Delete()", LogLevel.Debug)
            Return New NotAllowedResponse
        End If

        Dim u As New Utilities
        ' When the BackupDeletedAttachmentFolder setting evaluates true and the folder lies under
        ' the company's attachment path, a deep copy named after this folder is made in
        ' folderBackup under the DAV root before anything is removed. Any exception in this step
        ' is caught and ignored, so the delete goes on regardless.
        If (u.OverrideBlank(u.GetAppSetting("BackupDeletedAttachmentFolder"), False, "")) Then
            Try
                If (fullPath.StartsWith(Common.attachmentFilePath(DORLEMEX.companyKey))) Then
                    Dim backupFolderPath As String = u.EndsWith(Common.DAVFilePath(DORLEMEX), "\") & "folderBackup"
                    If u.FolderExists(backupFolderPath, True) Then
                        Dim dir As New DirectoryInfo(backupFolderPath)
                        Dim folder As New Folder(dir, Me.engine)
                        ' CopyTo applies its own checks here, including pathIsAllowed on the
                        ' backup path. Its response is not inspected.
                        Me.CopyTo(folder, Me.Name, True)
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        ' DeletePartial returns only locked or failed items, so an empty array means everything
        ' went and the request ends with 204 No Content.
        Dim responses As ItemResponse() = DeletePartial(Me, clientLocks).ToArray()
        If (responses.Length > 0) Then
            Dim result As New MultistatusResponse()
            result.AddResponses(responses)

            ' With a non-empty list, the security entry is dropped only when the multistatus
            ' reports success. The multistatus is returned either way.
            If (result.IsSuccess) Then
                deleteSecurityPath(GetFullPath)
            End If

            Return result
        End If

        deleteSecurityPath(GetFullPath)
        Return New ITHit.WebDAV.Server.Response.NoContentResponse()
    End Function

    ''' <summary>
    ''' Moves the folder to the specified destination. 
    ''' Destination path includes the new folder name.
    ''' </summary>
    ''' <param name="folder">The target folder.</param>
    ''' <param name="destName">Destination Name.</param>
    ''' <returns>Returns WebDAV NO CONTENT (204) if the item was moved successfully or WebDAV MULTI STATUS (207) if a part of the folder structure was moved.</returns>
    Public Overrides Function MoveTo(ByVal folder As ITHit.WebDAV.Server.IFolder, ByVal destName As String) As ITHit.WebDAV.Server.Response.WebDAVResponse
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If

        ' CType throws InvalidCastException when the target is some other IFolder implementation.
        ' CopyTo uses TryCast and throws ArgumentNullException instead.
        Dim destFolder As Folder = CType(folder, Folder)
        Dim destFileOrFolder As String = System.IO.Path.Combine(destFolder.GetFullPath(), destName)

        Dim destFullPathUrl As String = destFolder.GetHierarchyPath() & "/" & destName
        If Not isDirectChild(destFolder.GetFullPath(), destFileOrFolder) Then
            Return New NotAllowedResponse()
        End If

        ' pathIsAllowed receives the lower-cased file-system path of the destination, not a URL,
        ' despite the variable name.
        Dim fullPathUrl As String = destFileOrFolder.ToLower
        Me.writeMessage("Folder MoveTo fullPath: " & fullPathUrl, LogLevel.Debug)
        If Not Common.pathIsAllowed(fullPathUrl, DORLEMEX) Then
            Me.writeMessage("Returning Not Allowed: FolderClass MoveTo()", LogLevel.Debug)
            Return New NotAllowedResponse()
        End If

        Dim result As New MultistatusResponse()
        Dim itemResponse As WebDAVResponse

        ' A file that holds the destination name is deleted and a folder created in its place. A
        ' failed create is recorded here, and the next block then tries CreateFolder again because
        ' no directory exists.
        If File.Exists(destFileOrFolder) Then
            File.Delete(destFileOrFolder)
            itemResponse = folder.CreateFolder(destName)
            If Not itemResponse.IsSuccess Then
                result.AddResponses(New ItemResponse() {New ItemResponse(destFullPathUrl, itemResponse)})
            End If
        End If

        ' An existing directory is merged into rather than replaced. NoContentResponse serves as
        ' the success value so that the contents still move. After a successful replacement in the
        ' block above, this branch is the one taken.
        If Not Directory.Exists(destFileOrFolder) Then
            itemResponse = folder.CreateFolder(destName)
            If Not itemResponse.IsSuccess Then
                result.AddResponses(New ItemResponse() {New ItemResponse(destFullPathUrl, itemResponse)})
            End If
        Else
            itemResponse = New NoContentResponse()
        End If

        If itemResponse.IsSuccess Then
            Dim folderInfo As DirectoryInfo = TryCast(fileSystemInfo, DirectoryInfo)
            ' The security entry is moved before the source is deleted, because Delete drops the
            ' entry kept at the source path.
            updateSecurityPath(GetFullPath(), destFileOrFolder, False)
            ' MoveFoldersStructure moves files and subfolders one level at a time, and it deletes
            ' the source through Delete only if nothing failed.
            result.AddResponses(MoveFoldersStructure(folderInfo, New DirectoryInfo(destFileOrFolder)))
        End If

        ' The multistatus is returned only when it holds failures. Otherwise the last single
        ' response is returned: 201 from a newly created folder, or 204 when the folder already
        ' existed.
        If result.Responses.Length > 0 Then
            Return result
        Else
            Return itemResponse
        End If
    End Function

    ''' <summary>
    ''' Copies complete folder structure.
    ''' Files and folders that cannot be copied are skipped.
    ''' Returns <see cref="MultistatusResponse" /> with errors.
    ''' </summary>
    ''' <param name="folder">The target folder to copy to.</param>
    ''' <param name="destName">Destination folder name.</param>
    ''' <param name="deep">Whether subfolders are copied too.</param>
    ''' <returns>WebDAV Multi-Status response with errors.</returns>
    Public Overrides Function CopyTo(ByVal folder As ITHit.WebDAV.Server.IFolder, ByVal destName As String, ByVal deep As Boolean) As ITHit.WebDAV.Server.Response.WebDAVResponse
        Me.writeMessage("Begin CopyTo", LogLevel.Debug)
        ' TryCast yields Nothing for any target that is not a Folder, so the ArgumentNullException
        ' covers that case as well as a missing target.
        Dim destFolder As Folder = TryCast(folder, Folder)
        If destFolder Is Nothing Then
            Throw New ArgumentNullException
        End If

        Dim pathTo As String = System.IO.Path.Combine(destFolder.GetFullPath(), destName)
        If Not isDirectChild(destFolder.GetFullPath(), pathTo) Then
            Return New NotAllowedResponse()
        End If
        Dim pathToUrl As String = ""
        ' Any failure while building the hierarchy path leaves pathToUrl empty. It is used only as
        ' the href of the folder-creation response.
        Try
            pathToUrl = destFolder.GetHierarchyPath() & "/" & destName
        Catch ex As Exception
        End Try

        Dim fullPathUrl As String = pathTo.ToLower
        Me.writeMessage("Folder CopyTo fullPath: " & fullPathUrl, LogLevel.Debug)
        If Not Common.pathIsAllowed(fullPathUrl, DORLEMEX) Then
            Me.writeMessage("Returning Not Allowed: FolderClass CopyTo()", LogLevel.Debug)
            Return New NotAllowedResponse()
        End If

        Dim result As New MultistatusResponse()
        Dim srcFullPath As String = GetFullPath()
        ' When the destination lies inside the source and ends in the same name, the tree is first
        ' deep-copied to a GUID-named folder under DAVTempPath, and that copy is then moved into
        ' place. This keeps the recursive copy from reading folders it is creating. For example,
        ' copying C:\Dav\P\Docs to C:\Dav\P\Docs\Docs takes this path. Responses from the
        ' temporary copy and the move are not added to result.
        If copyOntoSelf(srcFullPath, pathTo) Then
            Dim u As New Utilities
            Dim tempName As String = Guid.NewGuid.ToString
            Dim davTemp As String = u.GetAppSetting("DAVTempPath")
            Dim dir As New DirectoryInfo(u.EndsWith(davTemp, "\"))
            Dim tempFolder As New Folder(dir, Me.engine)
            Me.CopyTo(tempFolder, tempName, True)
            dir = New DirectoryInfo(u.EndsWith(u.EndsWith(davTemp, "\") & tempName, "\"))
            tempFolder = New Folder(dir, Me.engine)
            tempFolder.MoveTo(destFolder, destName)
        Else
            If Not Directory.Exists(pathTo) Then
                ' The CreateFolder response is added whether or not it succeeded, unlike MoveTo,
                ' which records only failures.
                result.AddResponses(New ItemResponse() {New ItemResponse(pathToUrl, folder.CreateFolder(destName))})
            End If

            Dim sourceDirectory As DirectoryInfo = TryCast(fileSystemInfo, DirectoryInfo)
            If sourceDirectory IsNot Nothing Then
                ' deep selects full recursion. Otherwise only the files directly in this folder
                ' are copied into the new folder.
                If deep Then
                    result.AddResponses(CopyFoldersStructure(sourceDirectory, New DirectoryInfo(pathTo)))
                Else
                    result.AddResponses(CopyAllFilesFromFolder(sourceDirectory, New DirectoryInfo(pathTo)))
                End If
            End If
        End If

        ' The security entry is copied (isCopy True) to the new path only when the whole copy
        ' reports success.
        If result.IsSuccess Then
            updateSecurityPath(GetFullPath(), pathTo, True)
        End If

        Me.writeMessage("End copyTo", LogLevel.Debug)

        Return result
    End Function


#End Region

#Region " Additional Functionality "
    ''' <summary>
    ''' Both paths are normalised by Path.GetFullPath, which resolves .. segments, and their
    ''' trailing separators are dropped. The target must start with the base plus one separator,
    ''' ignoring case, must be longer than that and must hold no further separator. Example: with
    ''' base C:\A, the path C:\A\b passes, while C:\A\b\c, C:\A itself and C:\AB all fail.
    ''' </summary>
    Private Shared Function isDirectChild(ByVal baseFolder As String, ByVal path As String) As Boolean
        Dim basePath As String = System.IO.Path.GetFullPath(baseFolder).TrimEnd("\"c, "/"c) & System.IO.Path.DirectorySeparatorChar
        Dim target As String = System.IO.Path.GetFullPath(path).TrimEnd("\"c, "/"c)
        If Not target.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then Return False
        If target.Length <= basePath.Length Then Return False
        Return target.IndexOf(System.IO.Path.DirectorySeparatorChar, basePath.Length) < 0
    End Function

    ''' <summary>
    ''' True only when dest lies below src (a case-insensitive prefix followed by a backslash) and
    ''' the last non-empty backslash segment of each path matches, ignoring case. The two loops skip
    ''' empty trailing segments left by a final backslash. Example: src C:\P\Docs with dest
    ''' C:\P\Docs\Sub\Docs gives True. With dest C:\P\Docs\Sub it gives False, since Sub differs
    ''' from Docs.
    ''' </summary>
    Private Function copyOntoSelf(ByVal src As String, ByVal dest As String) As Boolean
        If Not dest.ToLower.StartsWith(src.ToLower & "\") Then Return False
        Dim srcToArr As String() = src.Split("\")
        Dim destToArr As String() = dest.Split("\")
        Dim index As Integer = srcToArr.Length - 1
        Dim current As String
        Dim srcLastElement As String = ""
        While index >= 0
            current = srcToArr(index)
            If current.Length > 0 Then
                srcLastElement = current
                Exit While
            End If
            index = index - 1
        End While

        index = destToArr.Length - 1
        Dim destLastElement As String = ""
        While index >= 0
            current = destToArr(index)
            If current.Length > 0 Then
                destLastElement = current
                Exit While
            End If
            index = index - 1
        End While

        If srcLastElement.ToLower = destLastElement.ToLower Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Both paths are switched to forward slashes and resolved to a project number and an
    ''' in-project path. The entry is moved or copied only when both lie in the same project, with
    ''' the numbers compared ignoring case. Any exception is logged at debug level and otherwise
    ''' ignored, so a security update never fails the WebDAV operation.
    ''' </summary>
    Private Sub updateSecurityPath(ByVal originalPath As String, ByVal newPath As String, ByVal isCopy As Boolean)
        Try
            Dim origProjPath As ProjectPath = DORLEMEX.getProjectPath(originalPath.Replace("\", "/"))
            Dim newProjPath As ProjectPath = DORLEMEX.getProjectPath(newPath.Replace("\", "/"))
            If origProjPath.projectNumber.ToLower = newProjPath.projectNumber.ToLower Then
                Me.writeMessage("About to call updateSecurityPath", LogLevel.Debug)
                ' newPath already ends in the destination name; sec.updatePath would append the source's name to it.
                DORLEMEX.updateSecurityPath(origProjPath.projectNumber, origProjPath.path, newProjPath.path, isCopy)
            Else
                Me.writeMessage("Projects are different, will not call updateSecurityPath", LogLevel.Debug)
            End If
        Catch ex As Exception
            Me.writeMessage("Error in updateSecurityPath: " & ex.Message, LogLevel.Debug)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception is swallowed without a log entry, unlike updateSecurityPath.
    ''' </summary>
    Private Sub deleteSecurityPath(ByVal path As String)
        Try
            Dim projectPath As ProjectPath = DORLEMEX.getProjectPath(path.Replace("\", "/"))
            DORLEMEX.sec.deletePath(projectPath.projectNumber, projectPath.path)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Files of the current level are copied first. Then each subfolder is created at the
    ''' destination through CreateFolder, which applies the token check and pathIsAllowed, and the
    ''' method recurses into it. Every result is kept, success or failure. The subfolder list is
    ''' read before any copying begins.
    ''' </summary>
    Private Function CopyFoldersStructure(ByVal sourceFolder As DirectoryInfo, ByVal destFolder As DirectoryInfo) As ItemResponse()
        Me.writeMessage("Begin CopyFoldersStructure", LogLevel.Debug)
        Dim responses As New List(Of ItemResponse)()
        Dim folders As DirectoryInfo() = sourceFolder.GetDirectories()
        responses.AddRange(CopyAllFilesFromFolder(sourceFolder, destFolder))
        Dim dir As Folder = New Folder(destFolder, Me.engine)
        For Each folder As DirectoryInfo In folders
            Dim pathTo As String = System.IO.Path.Combine(destFolder.FullName, folder.Name)

            Dim pathToUrl As String
            pathToUrl = dir.GetHierarchyPath() & "/" & folder.Name

            ' create new folder on the destination.
            responses.Add(New ItemResponse(pathToUrl, dir.CreateFolder(folder.Name)))

            ' copy the rest of the folder.
            responses.AddRange(CopyFoldersStructure(folder, New DirectoryInfo(pathTo)))
        Next
        Me.writeMessage("End CopyFoldersStructure", LogLevel.Debug)
        Return responses.ToArray()
    End Function

    ''' <summary>
    ''' Each file is copied by Resource.CopyTo under its own name with deep False. The href reported
    ''' is the source file's path, not the destination's.
    ''' </summary>
    Private Function CopyAllFilesFromFolder(ByVal sourceFolder As DirectoryInfo, ByVal destFolder As DirectoryInfo) As ItemResponse()
        Me.writeMessage("Begin CopyAllFilesFromFolder", LogLevel.Debug)
        Dim responses As New List(Of ItemResponse)()
        Dim files As FileInfo() = sourceFolder.GetFiles()
        Dim dir As Folder = New Folder(destFolder, Me.engine)
        For Each file As FileInfo In files
            Dim doc As Resource = New Resource(file, Me.engine)
            responses.Add(New ItemResponse(doc.GetHierarchyPath(), doc.CopyTo(dir, file.Name, False)))
        Next
        Me.writeMessage("End CopyAllFilesFromFolder", LogLevel.Debug)
        Return responses.ToArray()
    End Function

    ''' <summary>
    ''' Files move first, then each subfolder is created at the destination and moved recursively,
    ''' so deletions of emptied source folders run bottom-up. Only failures are collected.
    ''' </summary>
    Private Function MoveFoldersStructure(ByVal sourceFolder As DirectoryInfo, ByVal destFolder As DirectoryInfo) As ItemResponse()
        Dim responses As New List(Of ItemResponse)()
        Dim folders As DirectoryInfo() = sourceFolder.GetDirectories()
        responses.AddRange(MoveAllFilesFromFolder(sourceFolder, destFolder))
        Dim dir As Folder = New Folder(destFolder, Me.engine)

        For Each folder As DirectoryInfo In folders
            Dim pathTo As String = System.IO.Path.Combine(destFolder.FullName, folder.Name)

            Dim pathToUrl As String
            pathToUrl = dir.GetHierarchyPath() & "/" & folder.Name

            Dim itemResponse As WebDAVResponse = dir.CreateFolder(folder.Name) ' Create new folder on the destination.
            If Not itemResponse.IsSuccess Then
                responses.Add(New ItemResponse(pathToUrl, itemResponse))
            End If
            responses.AddRange(MoveFoldersStructure(folder, New DirectoryInfo(pathTo))) ' Move the rest of the folder.
        Next

        ' Every entry added above is a failure, so hasError is true exactly when the list is
        ' non-empty.
        Dim hasError As Boolean = False
        For Each response As ItemResponse In responses
            If Not response.Response.IsSuccess Then
                hasError = True
            End If
        Next

        If Not hasError Then
            ' If no errors occured, delete the source folder.
            Dim folderToDelete As New Folder(sourceFolder, Me.engine)
            ' Delete applies deleteIsAllowed and DeletePartial to the emptied source folder and
            ' also drops its security entry.
            Dim deleteResult As WebDAVResponse = folderToDelete.Delete()

            If Not deleteResult.IsSuccess Then
                responses.Add(New ItemResponse(folderToDelete.GetHierarchyPath(), deleteResult))
            End If
        End If

        Return responses.ToArray()
    End Function

    Private Function MoveAllFilesFromFolder(ByVal sourceFolder As DirectoryInfo, ByVal destFolder As DirectoryInfo) As ItemResponse()
        Dim responses As New List(Of ItemResponse)()
        Dim files As FileInfo() = sourceFolder.GetFiles()
        Dim dir As Folder = New Folder(destFolder, Me.engine)
        For Each file As FileInfo In files
            Dim doc As Resource = New Resource(file, Me.engine)
            ' The href is read before the move, while doc still points at the source file.
            Dim href As String = doc.GetHierarchyPath()
            Dim itemResponse As WebDAVResponse = doc.MoveTo(dir, file.Name)
            If Not itemResponse.IsSuccess Then
                responses.Add(New ItemResponse(href, itemResponse))
            End If
        Next

        Return responses.ToArray()
    End Function

    ''' <summary>
    ''' Deletes the folder or the folder structure partially.
    ''' Items that failed to delete are reported via the list of Web DAV responses.
    ''' </summary>
    ''' <param name="folder">Item to delete.</param>
    ''' <param name="clientLockTokens">List of lock tokens submitted by the client.</param>
    Private Function DeletePartial(ByVal folder As Folder, ByVal clientLockTokens As StringCollection) As List(Of ItemResponse)

        ' Walks depth-first. A file is kept and reported as Locked unless it has no locks or the
        ' client sent every one of its tokens. Only those Locked entries and the failed results of
        ' fileItem.Delete are returned.
        Me.writeMessage("Begin DeletePartial", LogLevel.Debug)
        Dim itemResponses As New List(Of ItemResponse)()
        For Each item As IHierarchyItem In folder.Children
            Dim folderItem As Folder = TryCast(item, Folder)
            If folderItem IsNot Nothing Then

                ' *** If Folder.
                '------------------
                Dim folderResponses As List(Of ItemResponse) = DeletePartial(folderItem, clientLockTokens)
                itemResponses.AddRange(folderResponses)
                Continue For
                '------------------

            End If

            ' *** If File.
            '------------------
            Dim fileItem As HierarchyItem = DirectCast(item, HierarchyItem)
            Dim activeLocks As LockInfo() = fileItem.ActiveLocks

            If activeLocks.Length = 0 OrElse ClientHasLocks(activeLocks, clientLockTokens) Then
                Dim deleteResponse As WebDAVResponse = fileItem.Delete()
                If Not deleteResponse.IsSuccess Then
                    itemResponses.Add(New ItemResponse(fileItem.GetHierarchyPath(), deleteResponse))
                End If
            Else
                itemResponses.Add(New ItemResponse(fileItem.GetHierarchyPath(), New LockedResponse()))
            End If
            '------------------

        Next

        ' The folder itself is removed only when the client holds all of its lock tokens and
        ' Children, read again after the deletions above, comes back empty. A folder that still
        ' holds locked or failed items stays in place without a response of its own.
        Dim locks As LockInfo() = folder.ActiveLocks

        If locks.Length = 0 OrElse ClientHasLocks(locks, clientLockTokens) Then
            If folder.Children.Length = 0 Then
                folder.fileSystemInfo.Delete()
            End If
        Else
            itemResponses.Add(New ItemResponse(folder.GetHierarchyPath(), New LockedResponse()))
        End If

        Me.writeMessage("End DeletePartial", LogLevel.Debug)
        Return itemResponses
    End Function

    ''' <summary>
    ''' Checks that client passed all active locks for the item.
    ''' </summary>
    ''' <param name="locks">Array of active locks.</param>
    ''' <param name="clientLockTokens">List of lock tokens submitted by the client.</param>
    Private Shared Function ClientHasLocks(ByVal locks() As LockInfo, ByVal clientLockTokens As StringCollection) As Boolean
        ' Every active lock's token must appear among the client's tokens. A single missing token
        ' returns False. Example: locks a and b with client tokens b only fails on a. An empty
        ' locks array returns True.
        For Each lockInfo As LockInfo In locks
            Dim clientHasLock As Boolean = False
            Dim clientLock As StringEnumerator = clientLockTokens.GetEnumerator()
            While clientLock.MoveNext()
                If clientLock.Current = lockInfo.Token Then
                    clientHasLock = True
                    Exit While
                End If
            End While
            If Not clientHasLock Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

End Class
