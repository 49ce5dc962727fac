' Defines the base class for a file-storage back end. Subclasses implement the storage operations:
' listing, delete, rename, move/copy, new folder, review files, search and logging. On top of
' those, this class builds shared features: recursive file counts, folder trees for dropdowns,
' attachment-folder archival scans, copying project folders between back ends, renaming project
' and client folders, toggling archive status and rendering PDF thumbnails. Errors reach callers
' through the shared response object, via appendError, and through writeToLog. In project mode,
' the constructor must set the archive status before it builds rootPath, because rootPath begins
' with statusFolder.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.IO
Imports Aspose.Pdf.Devices
Imports Aspose.Pdf

''' <summary>
''' Every public move, copy and rename helper here ends in a subclass's internalMoveCopy,
''' renameFolder or newFolder, so path handling (relative versus absolute) is decided by each
''' subclass's setPath and formatPath.
''' </summary>
Public MustInherit Class WebDAVBase

	''' <summary>
	''' Optional response object that collects error records; when it is Nothing, appendError
	''' quietly does nothing and errorsExist returns False.
	''' </summary>
	Protected response As ASObject
	Protected f As New Functions
	Protected u As New Utilities
	''' <summary>
	''' Security helper initialised with the user and company in the constructor; its projectKey is
	''' set by the project constructor and overwritten row by row inside filterSearchResults.
	''' </summary>
	Protected sec As New WebDAVSecurity
	Protected serverOptions As WebDAVServerOptions
	Protected server As HttpServerUtility
	Protected userKey As Long
	Protected companyKey As Long
	''' <summary>
	''' Stays empty in normal mode; in project mode setRootPath fills it with status folder, client
	''' node and project node.
	''' </summary>
	Public rootPath As String = ""
	''' <summary>
	''' Subclasses cannot raise these events directly (Visual Basic only allows RaiseEvent in the
	''' declaring class), so they call the protected raise helpers below.
	''' </summary>
	Public Event MoveCopyComplete(ByVal type As WebDAVListItem.ListItemType, ByVal mode As WebDAVBase.moveCopyMode, ByVal srcPath As String, ByVal destPath As String)
	Public Event DeleteComplete(ByVal type As WebDAVListItem.ListItemType, ByVal path As String)
	Public Event RenameComplete(ByVal type As WebDAVListItem.ListItemType, ByVal path As String, ByVal newName As String)
	Public MustOverride Function createPDFThumbnail(ByVal entityKey As Integer, ByVal filePath As String, ByVal fileName As String) As ASObject

	Protected srcBasePath As String = ""
	Protected destBasePath As String = ""
	Protected missingFolderRan As Boolean = False
	Public mode As String = "normal" 'normal = user is browsing the server without a project attached. project = user has entered the project management module
	Public projectKey As Long 'Only used if in project mode
	Public projectNumber As String = "" 'Only used if in project mode
	Public projectName As String = "" 'Only used if in project mode
	Public clientID As String = "" 'Only used if in project mode
	Public clientName As String = ""
	''' <summary>
	''' Set from the projectFilesArchived setter; archiveToggle reads it to decide which way to move
	''' the project folder.
	''' </summary>
	Public filesArchived As Boolean = False
	Public generateImages As Boolean = True
	''' <summary>
	''' Holds "archive/" or the active folder name plus "/"; the trailing slash matters because
	''' setRootPath and archiveToggle append the client node straight after it.
	''' </summary>
	Protected statusFolder As String

#Region " Abstract Declarations "
	''' <summary>
	''' These three wrappers exist so derived back ends can fire the base-class events after they
	''' finish an operation.
	''' </summary>
	Protected Sub raiseMoveCopyComplete(ByVal type As WebDAVListItem.ListItemType, ByVal mode As WebDAVBase.moveCopyMode, ByVal srcPath As String, ByVal destPath As String)
		RaiseEvent MoveCopyComplete(type, mode, srcPath, destPath)
	End Sub

	Protected Sub raiseDeleteComplete(ByVal type As WebDAVListItem.ListItemType, ByVal path As String)
		RaiseEvent DeleteComplete(type, path)
	End Sub

	Protected Sub raiseRenameComplete(ByVal type As WebDAVListItem.ListItemType, ByVal path As String, ByVal newName As String)
		RaiseEvent RenameComplete(type, path, newName)
	End Sub

	Public MustOverride Function formatPath(ByVal path As String, Optional ByVal id As String = "") As String
	Public MustOverride Function getFolderItems(ByVal path As String, Optional ByVal createMissingFolder As Boolean = True, Optional ByVal ignoreGeneralErrors As Boolean = False) As Array 'Needs implemented uniquely for each webdav type
	Public MustOverride Function deleteFile(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
	Public MustOverride Function deleteFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean
	Public MustOverride Function renameFile(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
	Public MustOverride Function renameFolder(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
	''' <summary>
	''' Single implementation point for moveFile, moveFolder, copyFile and copyFolder; those
	''' wrappers only pass on its success flag and discard newItemName.
	''' </summary>
	Protected MustOverride Function internalMoveCopy(ByVal mode As WebDAVBase.moveCopyMode, ByVal type As String, ByVal srcPath As String, ByVal newPath As String, Optional ByVal itemName As String = "", Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal deep As Boolean = True, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As InternalMoveCopyResponse
	Public MustOverride Function newFolder(ByVal path As String, ByVal folderName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal ignoreError As Boolean = False) As String
	Public MustOverride Function getAttachmentList(Optional ByVal entity As String = "", Optional ByVal entityKey As String = "") As Array
	Public MustOverride Function getAttachmentURL(ByVal path As String, ByVal fileName As String, ByVal fileID As String) As String
	Public MustOverride Sub clearReviewFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long)
	Public MustOverride Function generateReviewFile(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal filePath As String, ByVal isURL As Boolean, ByVal reviewRoundFileKey As Long, ByVal prevResponse As GenerateReviewResponse) As GenerateReviewResponse
	Public MustOverride Function getReviewRoundFileURL(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal fileName As String, Optional ByVal inSourceFolder As Boolean = False, Optional ByVal includeExtension As Boolean = False, Optional ByRef metadata As ASObject = Nothing) As String
	Public MustOverride Function search(ByVal searchText As String, Optional ByVal searchAllProjects As Boolean = False) As Array
	Public MustOverride Sub renameClient(ByVal oldClientNode As String, ByVal newClientNode As String)
	Protected MustOverride Sub writeToLog(ByVal msg As String)

#End Region

	''' <summary>
	''' Used by getFullPath whenever a relative path must be turned into the back end's full path.
	''' </summary>
	Public MustOverride Function setPath(ByVal path As String) As String

#Region " Constructors "
	''' <summary>
	''' Normal-mode constructor: it stores the context and initialises security, but leaves mode as
	''' "normal", rootPath empty and statusFolder unset.
	''' </summary>
	Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As HttpServerUtility, ByVal serverOptions As WebDAVServerOptions, Optional ByRef response As ASObject = Nothing)
		Me.serverOptions = serverOptions
		Me.response = response
		Me.userKey = userKey
		Me.companyKey = companyKey
		Me.server = server
		Me.sec.init(Me.userKey, Me.companyKey)
	End Sub

	''' <summary>
	''' Project-mode constructor: it chains to the normal constructor, then rejects a zero project
	''' key with an exception before any project state is stored.
	''' </summary>
	Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As HttpServerUtility, ByRef response As ASObject, ByVal projectKey As Long, ByVal serverOptions As WebDAVServerOptions, Optional ByVal projectNumber As String = "", Optional ByVal projectName As String = "", Optional ByVal clientID As String = "", Optional ByVal clientName As String = "", Optional ByVal projectFilesArchived As Short = -1)
		Me.New(userKey, companyKey, server, serverOptions, response)
		If projectKey = 0 Then
			Throw New Exception("Invalid project")
		End If

		Me.projectKey = projectKey
		Me.projectNumber = projectNumber
		Me.projectName = projectName
		Me.clientID = clientID
		Me.clientName = clientName
		' This must run before setRootPath, because the setter chooses statusFolder; the default
		' of -1, like any value other than 1, selects the active folder.
		Me.projectFilesArchived = projectFilesArchived
		Me.sec.projectKey = projectKey
		Me.mode = "project"
		Me.setRootPath()
	End Sub
#End Region

#Region " Properties "
	Public ReadOnly Property webDAVServerURL() As String
		Get
			' Returns an empty string when no server options were supplied, so callers building
			' URLs get a bare relative path instead of an exception.
			Return If(Not Me.serverOptions Is Nothing, Me.serverOptions.serverURL, "")
		End Get
	End Property

	Private _secList As WebDAVSecurityList
	''' <summary>
	''' The security list is loaded once on first access and then cached; later changes to
	''' sec.projectKey do not refresh it.
	''' </summary>
	Public ReadOnly Property secList() As WebDAVSecurityList
		Get
			If Me._secList Is Nothing Then
				Me._secList = Me.sec.getSecurityList()
			End If
			Return Me._secList
		End Get
	End Property
	Public Overridable ReadOnly Property rawResponse() As String
		Get
			Return ""
		End Get
	End Property
#End Region

#Region " Methods "
	''' <summary>
	''' Counts "resource" items and recurses into "folder" items; items of any other type are
	''' ignored. For example, at path "" a folder "A" recurses with "A", and inside it a folder "B"
	''' recurses with "A/B", so no leading slash is produced at the root.
	''' </summary>
	Public Overridable Function getRecursiveFileCount(ByVal path As String) As Long
		Dim count As Long = 0
		For Each Item As ASObject In Me.getFolderItems(path)
			If u.OverrideBlank(Item("Type")) = "folder" Then
				count += Me.getRecursiveFileCount(IIf(path.Length > 0, path & "/" & u.OverrideBlank(Item("Name")), u.OverrideBlank(Item("Name"))))
			ElseIf u.OverrideBlank(Item("Type")) = "resource" Then
				count += 1
			End If
		Next
		Return count
	End Function

	''' <summary>
	''' Produces a flat list for a dropdown: first a root entry (Path "[Root]" or "", Value always
	''' ""), then every folder in depth-first order. On failure it records an error and returns
	''' Nothing.
	''' </summary>
	Public Overridable Function getFolderList(Optional ByVal path As String = "", Optional ByVal extraSpace As Boolean = False, Optional ByVal useRootLabel As Boolean = False) As Array 'Used to populate the copy /move dropdown list
		Try
			Dim folderHierarchy As Array = Me.getFolderHierarchy(path)
			Dim folderStrings As New ArrayList
			Dim rootObject As New ASObject
			rootObject("Path") = IIf(useRootLabel, "[Root]", "")

			rootObject("Value") = ""
			folderStrings.Add(rootObject)
			buildFolderPathStrings(folderStrings, "", folderHierarchy, extraSpace)
			Return folderStrings.ToArray
		Catch ex As Exception
			Me.appendError("Unable to build folder list for: " & path)
			Me.writeToLog("Error in getFolderList: " & ex.Message & "; Call Stack: " & ex.StackTrace)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Pre-order walk that prefixes each folder name with its parent's display path. For example,
	''' "Docs" with child "Plans" yields "Docs" and then "Docs/Plans", or "Docs / Plans" when
	''' extraSpace is set; Value is the same string and ID comes from the folder item.
	''' </summary>
	Protected Sub buildFolderPathStrings(ByRef stringList As ArrayList, ByVal currentPathString As String, ByRef node As Array, Optional ByVal extraSpace As Boolean = False)
		Dim display As String
		Dim item As ASObject
		For Each folder As ASObject In node
			display = Me.pathEndsWith(currentPathString, extraSpace) & u.OverrideBlank(folder("Name"))
			item = New ASObject
			item("Path") = display
			item("Value") = item("Path")
			item("ID") = folder("ID")
			stringList.Add(item)
			' Only folders that had non-empty child arrays were given a "children" key by
			' getFolderHierarchy, so leaf folders end the recursion here.
			If folder.Contains("children") Then
				buildFolderPathStrings(stringList, display, folder("children"), extraSpace)
			End If
		Next
	End Sub

	''' <summary>
	''' Builds a folder tree by listing each level with createMissingFolder and ignoreGeneralErrors
	''' both True and recursing into every folder item. Resource items are dropped from the result.
	''' </summary>
	Protected Overridable Function getFolderHierarchy(ByVal path As String) As Array
		Dim retArr As New ArrayList
		Try
			For Each folder As ASObject In Me.getFolderItems(path, True, True)
				If folder("Type") = "folder" Then
					retArr.Add(folder)
					Dim children As Array = Me.getFolderHierarchy(Me.pathEndsWith(path) & u.OverrideBlank(folder("Name")))
					' A failed nested call returns Nothing, so that folder simply gets no children
					' instead of aborting the whole tree.
					If children IsNot Nothing AndAlso children.Length > 0 Then
						folder("children") = children
					End If
				End If
			Next
			Return retArr.ToArray
		Catch ex As Exception
			Me.appendError("Unable to get folder hierarchy for: " & path)
			Me.writeToLog("Error in getFolderHierarchy: " & ex.Message & "; Call Stack: " & ex.StackTrace)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' The default implementations below return empty results (Nothing, "" or the path unchanged);
	''' back ends that support these features override them.
	''' </summary>
	Public Overridable Function getFileInfo(ByVal item As ASObject) As ASObject
		Return Nothing
	End Function

	Public Overridable Function getDownloadLink(ByVal path As String, Optional ByVal forEmail As Boolean = False, Optional ByVal forProjectFiles As Boolean = False) As String
		Return ""
	End Function

	Public Overridable Function getRelativePath(ByVal path As String) As String
		Return path
	End Function

#Region " Attachment Archival Methods "
	Public Overridable Function getTotalSize() As ASObject
		Return New ASObject 'Should be re-implemented by the WebDAV child entity
	End Function

	''' <summary>
	''' Scans the top-level "attachments" folder. AttachmentProperties parses each subfolder's name
	''' into entity, entity key and date added, and these values are written back onto the folder
	''' item. Any exception yields an empty array.
	''' </summary>
	Public Overridable Function getAttachmentFolders(ByVal entityList As Hashtable, ByVal deleteDate As Date, ByVal allTypes As Boolean) As Array
		Try
			Dim folderList As Array = Me.getFolderItems("attachments")
			If folderList Is Nothing Then
				Return (New ArrayList).ToArray
			End If
			Dim retList As New ArrayList
			Dim props As AttachmentProperties
			For Each folder As ASObject In folderList
				If u.OverrideBlank(folder("Type")) = "folder" Then
					props = New AttachmentProperties(u.OverrideBlank(folder("Name")))
					With props
						folder("Entity") = .entity
						folder("EntityKey") = .entityKey
						folder("DateAdded") = .dateAdded
						' A non-empty entityList takes priority: the lowercased entity must be a
						' key in it and dateAdded must fall strictly before deleteDate. allTypes
						' is consulted only when entityList is empty, and if it is False nothing
						' is returned.
						If entityList.Count > 0 Then
							If entityList.Contains(.entity.ToLower) Then
								If .dateAdded < deleteDate Then
									retList.Add(folder)
								End If
							End If
						ElseIf allTypes Then
							If .dateAdded < deleteDate Then
								retList.Add(folder)
							End If
						End If
					End With
				End If
			Next
			Return retList.ToArray
		Catch ex As Exception
		End Try
		Return (New ArrayList).ToArray
	End Function

	''' <summary>
	''' Sums the Size of resource items directly inside attachments/&lt;folder&gt;; subfolders are
	''' not descended. A missing listing or any error gives 0.
	''' </summary>
	Public Overridable Function getAttachmentFolderSize(ByVal folder As String) As Long
		Try
			Dim folderList As Array = Me.getFolderItems(Me.pathEndsWith("attachments") & folder)
			If folderList Is Nothing Then
				Return 0
			End If
			Dim fileSize As Long = 0
			For Each file As ASObject In folderList
				If u.OverrideBlank(file("Type")) = "resource" Then
					fileSize += u.OverrideBlank(file("Size"), 0, "")
				End If
			Next
			Return fileSize
		Catch ex As Exception
		End Try
		Return 0
	End Function

#End Region 'Attachment Archival Methods

#Region "Move / Copy"
	Public Enum moveCopyMode
		MOVE = 0
		COPY = 1
		RENAME = 2
	End Enum

	''' <summary>
	''' Carries the outcome of internalMoveCopy together with the name the item ended up with at the
	''' destination.
	''' </summary>
	Protected Class InternalMoveCopyResponse
		Public success As Boolean
		Public newItemName As String = ""

		Public Sub New(ByVal success As Boolean, ByVal newItemName As String)
			Me.success = success
			Me.newItemName = newItemName
		End Sub

	End Class

	''' <summary>
	''' Moves always pass deep = True; unlike moveFolder, this wrapper has no skipLogging argument,
	''' so file moves use the default of False.
	''' </summary>
	Public Function moveFile(ByVal srcPath As String, ByVal fileName As String, ByVal newPath As String, Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal relativePath As Boolean = True) As Boolean
		Return Me.internalMoveCopy(moveCopyMode.MOVE, "resource", srcPath, newPath, fileName, overwrite, True, relativePath).success
	End Function

	Public Function moveFolder(ByVal srcPath As String, ByVal folderName As String, ByVal newPath As String, Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
		Return Me.internalMoveCopy(moveCopyMode.MOVE, "folder", srcPath, newPath, folderName, overwrite, True, relativePath, skipLogging).success
	End Function

	Public Function copyFile(ByVal srcPath As String, ByVal fileName As String, ByVal newPath As String, Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal relativePath As Boolean = True) As Boolean
		Return Me.internalMoveCopy(moveCopyMode.COPY, "resource", srcPath, newPath, fileName, overwrite, True, relativePath).success
	End Function

	''' <summary>
	''' Folder copies are shallow unless the caller passes deep = True, whereas moves are always
	''' deep.
	''' </summary>
	Public Function copyFolder(ByVal srcPath As String, ByVal folderName As String, ByVal newPath As String, Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal deep As Boolean = False, Optional ByVal relativePath As Boolean = True) As Boolean
		Return Me.internalMoveCopy(moveCopyMode.COPY, "folder", srcPath, newPath, folderName, overwrite, deep, relativePath).success
	End Function
#End Region 'Move / Copy

#Region " Project Create "

	''' <summary>
	''' Here Me is the destination and srcWebDAV the source: every top-level item of the source root
	''' is copied into this back end's root with REPLACE, using absolute paths (relativePath False).
	''' The first exception stops the loop, is logged to both logs and returns False; items already
	''' copied stay in place.
	''' </summary>
	Public Function copyProjectFolder(ByRef srcWebDAV As WebDAV) As Boolean
		Try
			Me.writeToLog("Beginning copyProjectFolder")
			' The destination root is listed first with createMissingFolder at its default of
			' True, before any full paths are computed.
			Me.getFolderItems("")
			Me.writeToLog("copyProjectFolder after destWebDAV.getFolderItems")
			Dim srcItems As Array = srcWebDAV.getFolderItems("", "", True, False)
			Dim srcPath As String = srcWebDAV.getFullPath("", True)
			Dim destPath As String = Me.getFullPath("", True)
			Me.srcBasePath = srcPath
			Me.destBasePath = destPath

			Me.writeToLog("copyProjectFolder: srcItems.Length = " & srcItems.Length)
			Me.writeToLog("copyProjectFolder: srcPath = " & srcPath)
			Me.writeToLog("copyProjectFolder: destPath = " & destPath)

			Dim itemName As String

			For Each Item As ASObject In srcItems
				itemName = u.OverrideBlank(Item("Name"))
				If u.OverrideBlank(Item("Type")) = "folder" Then
					' For these servers the target folder is created first (errors ignored) and
					' the copy targets the full destination path including the item name; other
					' servers receive the destination parent and the item name separately.
					If Me.serverOptions.isAmazon Or Me.serverOptions.isDORLEMEXAmazon Then
						Me.writeToLog("copyProjectFolder: before copyFolder: " & u.EndsWith(srcPath, "/") & itemName & "; " & destPath)
						Me.newFolder(u.EndsWith(destPath, "/"), itemName, False, True)
						Me.copyFolder(u.EndsWith(srcPath, "/") & itemName, itemName, u.EndsWith(destPath, "/") & itemName, WebDAV.OverwriteOption.REPLACE, True, False)
						Me.writeToLog("copyProjectFolder: after copyFolder")
					Else
						Me.writeToLog("copyProjectFolder: before copyFolder: " & u.EndsWith(srcPath, "/") & itemName & "; " & destPath)
						Me.copyFolder(u.EndsWith(srcPath, "/") & itemName, itemName, destPath, WebDAV.OverwriteOption.REPLACE, True, False)
						Me.writeToLog("copyProjectFolder: after copyFolder")
					End If
				Else  'Or is a file
					Me.writeToLog("copyProjectFolder: before copyFile: " & srcPath & "; " & itemName & "; " & destPath)
					Me.copyFile(srcPath, itemName, destPath, WebDAV.OverwriteOption.REPLACE, False)
					Me.writeToLog("copyProjectFolder: after copyFile")
				End If
			Next
		Catch ex As Exception
			Me.writeToLog("Error in copyProjectFolder: " & ex.Message)
			f.LogEvent(Me.userKey, "DORLEMEX-Private", 0, "Error in copyProjectFolder: " & ex.Message, 0, "stackTrace:" & ex.StackTrace, "", "", 0)
			Return False

		End Try
		Return True
	End Function

	''' <summary>
	''' Copies one item per call, with the roles reversed: Me is the source and destWebDAV the
	''' target. A dialog can therefore step through the list returned by copyProjectFolderDialogInit
	''' one item at a time. It returns False when an exception is caught.
	''' </summary>
	Public Overridable Function copyProjectFolderDialogNextItem(ByRef destWebDAV As WebDAV, ByRef item As ASObject) As Boolean
		Try

			Me.writeToLog("Beginning copyProjectFolderDialogNextItem")
			destWebDAV.getFolderItems("", "", True, False)
			Me.writeToLog("copyProjectFolderDialogNextItem after destWebDAV.getFolderItems")

			Dim srcPath As String = Me.getFullPath("", True)
			Dim destPath As String = destWebDAV.getFullPath("", True)

			Me.writeToLog("copyProjectFolderDialogNextItem: srcPath = " & srcPath)
			Me.writeToLog("copyProjectFolderDialogNextItem: destPath = " & destPath)

			Dim itemName As String = u.OverrideBlank(item("Name"))
			Dim itemID As String = u.OverrideBlank(item("ID"))
			Dim destFolderID As String = ""

			' For BoxWebDav, the destination folder's ID is looked up by path through this
			' instance, so that formatPath can address the file copy by ID; other back ends pass
			' an empty ID.
			If TypeOf (Me) Is BoxWebDav Then
				Dim srcInfo As WebDAVListItem = DirectCast(Me, BoxWebDav).getFolderByPath(destPath, False)
				If Not srcInfo Is Nothing Then
					destFolderID = srcInfo.id
				End If
			End If

			If u.OverrideBlank(item("Type")) = "folder" Then
				' Only the destination's isAmazon flag is checked here, unlike copyProjectFolder,
				' which also checks isDORLEMEXAmazon.
				If destWebDAV.serverOptions.isAmazon Then
					Me.writeToLog("copyProjectFolderDialogNextItem: before copyFolder: " & u.EndsWith(srcPath, "/") & itemName & "; " & destPath)
					Me.copyFolder(u.EndsWith(srcPath, "/") & itemName, itemName, u.EndsWith(destPath, "/") & itemName, WebDAV.OverwriteOption.REPLACE, True, False)
					Me.writeToLog("copyProjectFolderDialogNextItem: after copyFolder")
				Else
					Me.writeToLog("copyProjectFolderDialogNextItem: before copyFolder: " & u.EndsWith(srcPath, "/") & itemName & "; " & destPath)
					Me.copyFolder(u.EndsWith(srcPath, "/") & itemName, itemName, destPath, WebDAV.OverwriteOption.REPLACE, True, False)
					Me.writeToLog("copyProjectFolderDialogNextItem: after copyFolder")
				End If
			Else  'Or is a file
				Me.writeToLog("copyProjectFolderDialogNextItem: before copyFile: " & srcPath & "; " & itemName & "; " & destPath)
				Me.copyFile(Me.formatPath(srcPath, itemID), itemName, Me.formatPath(destPath, destFolderID), WebDAV.OverwriteOption.REPLACE, False)
				Me.writeToLog("copyProjectFolderDialogNextItem: after copyFile")
			End If
		Catch ex As Exception
			Me.writeToLog("Error in copyProjectFolderDialogNextItem: " & ex.Message)
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Lists the destination root first, then returns the source root's items, fetched with
	''' createMissingFolder True and ignoreGeneralErrors False, as the work list. On error it
	''' returns an empty array, not Nothing.
	''' </summary>
	Public Function copyProjectFolderDialogInit(ByRef destWebDAV As WebDAV) As Array
		Try

			Me.writeToLog("Beginning copyProjectFolderDialogInit")
			destWebDAV.getFolderItems("", "", True, False)
			Me.writeToLog("copyProjectFolderDialogInit after destWebDAV.getFolderItems")
			Return Me.getFolderItems("", True, False)
		Catch ex As Exception
			Me.writeToLog("Error in copyProjectFolderDialogInit: " & ex.Message)
		End Try
		Return (New ArrayList).ToArray

	End Function

	''' <summary>
	''' The source is an absolute path under the server URL's "attachments/" folder, and the
	''' destination is this project's full root path with destPath appended. The copy uses REPLACE,
	''' so an existing file of the same name is overwritten.
	''' </summary>
	Public Overridable Function copyAttachmentToProject(ByVal path As String, ByVal fileName As String, Optional ByVal fileID As String = "", Optional ByVal destPath As String = "") As Boolean
		'Copies the file from the attachments folder (path) to the current project folder structure
		Try
			Me.getFolderItems("")
			Dim attachmentPath As String = u.EndsWith(Me.webDAVServerURL, "/") & "attachments/" & u.EndsWith(path, "/")

			Me.copyFile(attachmentPath, fileName, Me.getFullPath("", True) & destPath, WebDAV.OverwriteOption.REPLACE, False)
		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function

#End Region 'Project Create

#Region " Project Scripts "
	''' <summary>
	''' Collects every attachment whose Path splits on "_" into at least two parts. For example,
	''' "Invoice_42_x" gives entity "Invoice" and key 42. These rows are loaded into a temporary
	''' table, and then sptWebDavAttachmentSync runs for the company and user. Paths without an
	''' underscore are skipped.
	''' </summary>
	Public Overridable Function syncAttachments() As Boolean
		Dim attachments As New ArrayList
		Try
			Dim item As ASObject
			Dim path As String
			Dim pathArr As String()
			Dim entity As String
			Dim entityKey As Long
			Dim fileName As String

			Dim attachmentList As Array = Me.getAttachmentList()
			For Each att As ASObject In attachmentList
				path = u.OverrideBlank(att("Path"))
				fileName = u.OverrideBlank(att("FileName"))
				pathArr = path.Split(CChar("_"))
				If pathArr.Length >= 2 Then
					entity = u.OverrideBlank(pathArr(0))
					entityKey = u.OverrideBlank(pathArr(1), 0, "")
					item = New ASObject
					item("AssociatedEntity") = entity
					item("EntityKey") = entityKey
					item("FileName") = fileName
					item("Path") = path
					attachments.Add(item)
				End If
			Next

			Dim dal As New DAL
			' The connection is kept open because #attList is a session-scoped SQL Server
			' temporary table; it must survive the CREATE, the INSERTs and the stored procedure
			' call on the same connection.
			dal.AutoCloseConnection = False
			Dim sql As String = "CREATE TABLE #attList (AssociatedEntity varchar(50) NULL, EntityKey int NULL, FileName varchar(300) NULL, Path varchar(2000) NULL, AddAttachment tinyint NULL)"
			dal.RemoveParameters(False)
			dal.ExecNonQuery(CommandType.Text, sql, True)

			For Each att As ASObject In attachments
				sql = "INSERT #attList (AssociatedEntity, EntityKey, FileName, Path) VALUES (@AssociatedEntity, @EntityKey, @FileName, @Path)"
				dal.RemoveParameters(False)
				dal.AddParameter("@AssociatedEntity", u.OverrideBlank(att("AssociatedEntity")), 0, 0)
				dal.AddParameter("@EntityKey", u.OverrideBlank(att("EntityKey"), 0, ""), 0, 0)
				dal.AddParameter("@FileName", u.OverrideBlank(att("FileName")), 0, 0)
				dal.AddParameter("@Path", u.OverrideBlank(att("Path")), 0, 0)
				Try
					dal.ExecNonQuery(CommandType.Text, sql, True)
				Catch ex As Exception
					'swallowing an exception here.  If this happens that means multiple attachments are named the same and ending up in the same folder (bad). This should not kill the script.
				End Try
			Next

			dal.RemoveParameters(False)
			dal.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
			dal.AddParameter("@UserKey", Me.userKey, 0, 0)
			dal.ExecNonQuery("sptWebDavAttachmentSync")
			' Connection auto-close is restored only on the success path; on any exception the
			' method records an error and returns False.
			dal.AutoCloseConnection = True
		Catch ex As Exception
			Me.appendError("An error occurred while synchronizing the attachments")
			Me.writeToLog("Error in syncAttachments: " & ex.Message & "; Call Stack: " & ex.StackTrace)
			Return False
		End Try
		Return True
	End Function

#End Region 'Project Scripts

#Region " Misc Methods "
	''' <summary>
	''' In this base class getAllServerProperties returns an empty object, so these two helpers
	''' yield real values only when a subclass overrides it.
	''' </summary>
	Public Function getServerFolderOptions() As WebDAVServerOptions
		Dim rawResponse As ASObject = Me.getAllServerProperties()
		If u.OverrideBlank(rawResponse("ServerOptions")).Length > 0 Then
			Return New WebDAVServerOptions(rawResponse("ServerOptions"), rawResponse("ServerVersion"))
		Else
			Return Nothing
		End If
	End Function

	Public Function getServerVersion() As String
		Dim rawResponse As ASObject = Me.getAllServerProperties()
		If u.OverrideBlank(rawResponse("ServerVersion")).Length > 0 Then
			Return u.OverrideBlank(rawResponse("ServerVersion"))
		Else
			Return ""
		End If
	End Function

	Protected Overridable Function getAllServerProperties() As ASObject
		Return New ASObject
	End Function

	Public Overridable Function getReviewThumbnailIDs(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByRef files As Array, ByVal fromReviewSourceFolder As Boolean) As Array
		Return Nothing
	End Function

	''' <summary>
	''' Keeps only search rows that the user may view. Admins get the input array back unchanged.
	''' For other users, each row is first split into ProjectNumber and ProjectPath, and then
	''' security is checked per project and path, with results cached.
	''' </summary>
	Protected Function filterSearchResults(ByVal arrResults As Array) As Array
		If f.UserIsAdmin(userKey) Then
			Return arrResults 'Admins can see everything
		End If
		Dim arrNew As New ArrayList
		Dim path, projNum, projPath As String
		Dim projKey As Long
		Dim index As Integer
		For Each row As ASObject In arrResults
			projNum = ""
			path = ""
			projPath = u.OverrideBlank(row("Path"))
			With Me.serverOptions
				' With client folders in use, the first segment is the client node and is dropped.
				' For example, "Acme/1001/Drawings/a.pdf" becomes "1001/Drawings/a.pdf".
				If Not .clientFolder = WebDAVServerOptions.ClientOption.NOT_USED Then
					index = projPath.IndexOf("/")
					If index >= 0 Then
						If projPath.Length >= (index + 1) Then projPath = projPath.Substring(index + 1)
					End If
				End If
			End With
			' Continuing that example gives ProjectNumber "1001" and ProjectPath "Drawings/a.pdf".
			' A path with no slash, such as "1001", becomes the project number with an empty
			' project path.
			index = projPath.IndexOf("/")
			If index >= 0 Then
				If projPath.Length >= index Then projNum = projPath.Substring(0, index)
				If projPath.Length >= (index + 1) Then path = projPath.Substring(index + 1)
			End If
			If projNum.Length = 0 Then
				projNum = projPath
			End If
			row("ProjectNumber") = projNum
			row("ProjectPath") = path
		Next

		Dim prj As New ASObject
		Dim projList As New Hashtable
		Dim path2 As String
		Dim secList As New Hashtable
		Dim sec As WebDAVSecurityItem
		Dim dr As DataRow
		Dim dal As New DAL
		For Each row In arrResults
			projNum = u.OverrideBlank(row("ProjectNumber"))
			path = u.OverrideBlank(row("ProjectPath"))
			' Project lookups are cached by number; a number with no matching project is not
			' cached, so it is queried again for each such row.
			If projList.Contains(projNum) Then
				prj = DirectCast(projList(projNum), ASObject)
				projKey = prj("ProjectKey")
			Else
				prj = New ASObject
				projKey = 0
				dal.RemoveParameters(False)
				dal.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
				dal.AddParameter("@UserKey", 0L, 0, 0)
				dal.AddParameter("@ProjectNumber", projNum, 0, 0)
				dr = dal.ExecuteDataRow("sptProjectGetByNumber")
				If Not dr Is Nothing Then
					projKey = u.OverrideNull(dr("ProjectKey"), 0)
					prj("ProjectKey") = projKey
					projList.Add(projNum, prj)
				End If
			End If
			' Security results are cached under "projectKey|path", so rows in the same folder of
			' the same project share one getSecurityForPath call.
			path2 = CStr(projKey) & "|" & path
			If secList.Contains(path2) Then
				sec = DirectCast(secList(path2), WebDAVSecurityItem)
			Else
				' This changes the shared security helper's project, which stays at the last row's
				' project after the method returns.
				Me.sec.projectKey = prj("ProjectKey")
				sec = Me.sec.getSecurityForPath("", path)
				secList.Add(path2, sec)
			End If

			' Rows that pass also get the security row attached under "secRow" for the caller's
			' use.
			If sec.viewFolder Then
				row("secRow") = sec.row
				arrNew.Add(row)
			End If
		Next
		Return arrNew.ToArray
	End Function
#End Region ' Misc Methods

#Region " Project Methods "
	''' <summary>
	''' Only the value 1 means archived; every other value, including -1, selects the active folder.
	''' </summary>
	Private WriteOnly Property projectFilesArchived() As Short
		Set(ByVal value As Short)
			If value = 1 Then
				Me.filesArchived = True
				Me.statusFolder = "archive/"
			Else
				Me.filesArchived = False
				Me.statusFolder = WebDAV.ACTIVE_FOLDER & "/"
			End If
		End Set
	End Property

	''' <summary>
	''' Builds the project root as statusFolder, then the client node, then the project node; in
	''' normal mode the root stays empty.
	''' </summary>
	Private Sub setRootPath()
		Me.rootPath = ""
		If Me.mode = "project" Then
			Me.rootPath &= Me.statusFolder
			Me.rootPath &= Me.serverOptions.getClientNode(Me.clientID, Me.clientName, True)
			Me.rootPath &= Me.serverOptions.getProjectNode(Me.projectNumber, Me.projectName, True)
		End If
	End Sub

#Region "Rename Methods"

	''' <summary>
	''' Moves the project folder when its client changes and renames it when its project node
	''' changes. The client comes from newClientKey (a negative key keeps the current client) and
	''' the company row's WebDav fields, with a "None"/"No Client" placeholder when no row is found.
	''' It returns False when either project number is empty, when the move fails, or when the
	''' project node name is unchanged.
	''' </summary>
	Public Function projectChanged(ByVal newProjectNumber As String, ByVal newProjectName As String, Optional ByVal newClientKey As Long = -1) As Boolean
		Me.writeToLog("ProjectChanged: projectNumber = " & Me.projectNumber & "; newProjectNumber = " & newProjectNumber & "; newClientKey = " & newClientKey)
		If Me.projectNumber.Length = 0 Or newProjectNumber.Length = 0 Then
			Return False
		End If

		Dim oldProjectName As String = Me.serverOptions.getProjectNode(Me.projectNumber, Me.projectName, True)
		Dim newClientID As String = ""
		Dim newClientName As String = ""
		If Not newClientKey < 0 Then
			Dim dr As DataRow = Me.f.GetCompanyRow(newClientKey)
			If Not dr Is Nothing Then
				newClientID = u.OverrideNull(dr("WebDavClientID"), u.OverrideNull(dr("CustomerID")))
				newClientName = u.OverrideNull(dr("WebDavCompanyName"), u.OverrideNull(dr("CompanyName")))
			Else
				newClientID = "None"
				newClientName = "No Client"
			End If
		Else
			newClientID = Me.clientID
			newClientName = Me.clientName
		End If
		Dim newClientName2 As String = Me.serverOptions.getClientNode(newClientID, newClientName, True)
		' The two Amazon-type back ends take this path without the server URL prefix; all others
		' take it as an absolute URL. It ends at the new client node under the current status
		' folder.
		Dim projectMovedPath As String = IIf(TypeOf (Me) Is AmazonWebDAV Or TypeOf (Me) Is DORLEMEXAmazonWebDAV, "", u.EndsWith(Me.webDAVServerURL, "/")) & Me.statusFolder & newClientName2
		Dim projectMoved As Boolean = False

		' A move is attempted only when client folders are in use and the client ID actually
		' changed; otherwise the project is treated as already in place.
		If Not Me.serverOptions.clientFolder = WebDAVServerOptions.ClientOption.NOT_USED And newClientID <> Me.clientID Then
			Dim oldClientNode As String = Me.serverOptions.getClientNode(Me.clientID, Me.clientName, True)
			' An empty or bare "/" client node means there is no client folder to move out of, so
			' projectMoved stays False.
			If oldClientNode.Length > 0 And oldClientNode <> "/" Then
				Dim path As String
				If TypeOf (Me) Is AmazonWebDAV Or TypeOf (Me) Is DORLEMEXAmazonWebDAV Then
					path = Me.statusFolder & u.EndsWith(oldClientNode, "/") & oldProjectName
					' For the Amazon-type back ends, the move target includes the project folder
					' name itself, so the moved path already ends at the project.
					projectMovedPath = u.EndsWith(projectMovedPath, "/") & oldProjectName
				Else
					path = u.EndsWith(Me.webDAVServerURL, "/") & Me.statusFolder & u.EndsWith(oldClientNode, "/") & oldProjectName
				End If
				' DORLEMEXWebDAV needs the new client folder created first (errors ignored) before
				' a folder can be moved into it.
				If TypeOf (Me) Is DORLEMEXWebDAV Then
					Me.newFolder(u.EndsWith(Me.webDAVServerURL, "/") & Me.statusFolder, newClientName2, False, True)
				End If
				' BoxWebDav receives relative paths, while every other back end receives absolute
				' paths with logging skipped.
				If TypeOf (Me) Is BoxWebDav Then
					projectMoved = Me.moveFolder(path, oldProjectName, projectMovedPath, WebDAV.OverwriteOption.REPLACE, True)
				Else
					projectMoved = Me.moveFolder(path, oldProjectName, projectMovedPath, WebDAV.OverwriteOption.REPLACE, False, True)
				End If
			End If
		Else
			projectMoved = True
		End If

		If projectMoved Then
			Dim newProjectName2 As String = Me.serverOptions.getProjectNode(newProjectNumber, newProjectName, True)
			If oldProjectName <> newProjectName2 Then
				' The subclass hook runs before the folder rename; in this base class it does
				' nothing.
				Me.projectUpdateHeader(newProjectNumber)
				' When an Amazon-type back end has just moved the project, projectMovedPath
				' already points at the project folder; in every other case the old project name
				' is appended to reach it.
				If (TypeOf (Me) Is AmazonWebDAV Or TypeOf (Me) Is DORLEMEXAmazonWebDAV) And Not Me.serverOptions.clientFolder = WebDAVServerOptions.ClientOption.NOT_USED And newClientID <> Me.clientID And oldProjectName <> newProjectName2 Then
					Return Me.renameFolder(Me.pathEndsWith(projectMovedPath, False), newProjectName2, False, True)
				Else
					Return Me.renameFolder(Me.pathEndsWith(projectMovedPath, False) & oldProjectName, newProjectName2, False, True)
				End If
			End If
		Else
			Return False
		End If
		Return False
	End Function

	Protected Overridable Sub projectUpdateHeader(ByVal newProjectNumber As String)
		'Do nothing
	End Sub

	''' <summary>
	''' Returns every configured server. The first entry comes from the application settings when
	''' WebDAVServerURL is set, with type DORLEMEX and key 0. The database list follows, where only
	''' rows with WebDavServerKey above 0 are kept. The company preference's alternate path
	''' overrides the settings value only for the database servers.
	''' </summary>
	Private Function getAllServers() As ArrayList
		Dim retArr As New ArrayList
		Dim options As WebDAVServerOptions
		Dim url As String = ""
		Dim clientNode As String = ""
		Dim clientSep As String = ""
		Dim projectNode As String = ""
		Dim projectSep As String = ""
		Dim alternatePath As String = ""
		Dim serverType As WebDAV.ServerType = WebDAV.ServerType.DORLEMEX
		Dim serverID As String = ""
		Dim serverName As String = ""
		Dim rootPath As String = ""
		Dim authToken As String = ""
		Dim serverKey As Long

		'Check the .config file
		url = u.OverrideBlank(u.GetAppSetting("WebDAVServerURL"))
		clientNode = u.OverrideBlank(u.GetAppSetting("ClientFolderOption"))
		clientSep = u.OverrideBlank(u.GetAppSetting("ClientFolderSeparator"))
		projectNode = u.OverrideBlank(u.GetAppSetting("ProjectFolderOption"))
		projectSep = u.OverrideBlank(u.GetAppSetting("ProjectFolderSeparator"))
		alternatePath = u.OverrideBlank(u.GetAppSetting("WebDAVAlternateDownloadPath"))
		If url.Length > 0 Then
			options = New WebDAVServerOptions(url, clientNode, clientSep, projectNode, projectSep, serverType, alternatePath, serverID, serverName, rootPath, authToken, serverKey)
			retArr.Add(options)
		End If

		'Now get a list of all additional servers in the DB
		Dim prefDR As DataRow = Me.f.GetPreferenceRow(Me.companyKey)
		alternatePath = u.OverrideNull(prefDR("WebDavAlternatePath"), alternatePath)
		Dim dal As New DAL
		dal.RemoveParameters(False)
		dal.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
		Dim dv As DataView = dal.ExecuteDataView("sptWebDavServerGetList")
		If dal.Populated Then
			For Each serverDV As DataRowView In dv
				url = u.OverrideNull(serverDV("URL"))
				clientNode = u.OverrideNull(serverDV("ClientFolder"))
				clientSep = u.OverrideNull(serverDV("ClientSep"))
				projectNode = u.OverrideNull(serverDV("ProjectFolder"))
				projectSep = u.OverrideNull(serverDV("ProjectSep"))
				serverType = u.OverrideNull(serverDV("Type"), 0)
				rootPath = u.OverrideNull(serverDV("RootPath"))
				authToken = u.OverrideNull(serverDV("AuthToken"))
				serverKey = u.OverrideNull(serverDV("WebDavServerKey"), 0)
				If serverKey > 0 Then
					options = New WebDAVServerOptions(url, clientNode, clientSep, projectNode, projectSep, serverType, alternatePath, serverID, serverName, rootPath, authToken, serverKey)
					retArr.Add(options)
				End If
			Next
		End If

		Return retArr
	End Function

	''' <summary>
	''' Renames the client folder on every server that uses client folders. Box and Amazon-type
	''' servers build their nodes without a leading slash. A failure on one server is logged and the
	''' loop moves on to the next.
	''' </summary>
	Public Sub clientChanged(ByVal oldClientID As String, ByVal newClientID As String, ByVal oldClientName As String, ByVal newClientName As String)
		Dim serverList As ArrayList = Me.getAllServers()
		For Each options As WebDAVServerOptions In serverList
			If Not options.clientFolder = WebDAVServerOptions.ClientOption.NOT_USED Then
				Dim prependSlash As Boolean = IIf(options.isBox Or options.isAmazon Or options.isDORLEMEXAmazon, False, True)
				Dim oldClientNode As String = options.getClientNode(oldClientID, oldClientName, prependSlash)
				Dim newClientNode As String = options.getClientNode(newClientID, newClientName, prependSlash)
				' An empty or "/" node ends the whole method, so any servers later in the list are
				' not processed either.
				If oldClientNode.Length = 0 Or oldClientNode = "/" Or newClientNode.Length = 0 Or newClientNode = "/" Then
					Exit Sub
				End If
				If oldClientNode <> newClientNode Then
					Try
						Dim servDAV As New WebDAV(Me.userKey, Me.companyKey, Me.server, Me.response, options.optionsString)
						If servDAV IsNot Nothing Then
							servDAV.renameClient(oldClientNode, newClientNode)
						End If
					Catch ex As Exception
						Me.writeToLog("Error in clientChanged: " & ex.Message & "; Call Stack: " & ex.StackTrace)
					End Try
				End If
			End If
		Next
	End Sub
#End Region

	''' <summary>
	''' Moves the project folder between the active and archive status folders, creating the target
	''' status folder and client folder first. On failure it calls itself once with rollback = True
	''' to move the project back.
	''' </summary>
	Public Overridable Function archiveToggle(Optional ByVal rollback As Boolean = False) As Boolean 'Flips the archival status
		Dim success As Boolean = False
		Try
			Dim folderOption As String
			' In rollback mode the direction is reversed. For example, with filesArchived False,
			' the normal call moves from active to "archive/"; the rollback sets statusFolder to
			' "archive/" and moves back into the active folder.
			If rollback Then
				If Me.filesArchived Then
					folderOption = "archive/"
					Me.statusFolder = WebDAV.ACTIVE_FOLDER & "/"
				Else
					folderOption = WebDAV.ACTIVE_FOLDER & "/"
					Me.statusFolder = "archive/"
				End If
			Else
				If Me.filesArchived Then
					folderOption = WebDAV.ACTIVE_FOLDER & "/"
				Else
					folderOption = "archive/"
				End If
			End If
			Dim newPath As String = u.EndsWith(Me.webDAVServerURL, "/") & folderOption
			Me.newFolder(u.EndsWith(Me.webDAVServerURL, "/"), folderOption, False, True)
			Dim clientNode As String = Me.serverOptions.getClientNode(Me.clientID, Me.clientName, False)
			Dim projectNode As String = Me.serverOptions.getProjectNode(Me.projectNumber, Me.projectName, False)
			If Not Me.serverOptions.clientFolder = WebDAVServerOptions.ClientOption.NOT_USED Then
				Me.newFolder(newPath, clientNode, False, True)
			End If
			' The source is server URL + statusFolder + client node with "/" (empty when there is
			' no client node) + project node; the target is the new status folder plus the client
			' node.
			success = Me.moveFolder(u.EndsWith(Me.webDAVServerURL, "/") & Me.statusFolder & Me.pathEndsWith(clientNode, False) & projectNode, projectNode, newPath & clientNode, WebDAV.OverwriteOption.REPLACE, False, False)
		Catch ex As Exception
			Me.writeToLog("Error in archiveToggle: " & ex.Message & "; Call Stack: " & ex.StackTrace)
			success = False
		End Try
		' Only a non-rollback call triggers the rollback, so a failed rollback cannot recurse
		' further.
		If Not rollback Then
			If Not success Then
				Try
					Me.archiveToggle(True)
				Catch ex As Exception
					'Nothing. Don't let this throw an error
				End Try
			End If
		End If

		Return success
	End Function
#End Region ' Project Methods

#End Region 'Methods

#Region "Private Project Document Sharing"
	''' <summary>
	''' Renders the first page of the temporary PDF to a PNG that fits within 400×400 while keeping
	''' its aspect ratio. For example, a 612×792 page scales by 400/792 to 309×400, and a 1224×792
	''' page scales first to 618×400 and then by 400/618 to 400×259. It returns the public URL of
	''' the PNG, or "" if rendering fails.
	''' </summary>
	Public Function createFilesPDFThumbnail(ByVal item As ASObject, ByVal tempShortPath As String, ByVal tempFolderPath As String, ByVal tempFilePath As String, ByVal path As String, ByVal thumbnailFileName As String) As String
		Dim thumbnailFilePath As String = String.Empty
		Dim document As New Document(tempFilePath)
		Dim requiredHeight As Integer = CInt(document.Pages(1).Rect.Height)
		Dim requiredWidth As Integer = CInt(document.Pages(1).Rect.Width)
		Dim scaleFactor As Decimal
		If requiredHeight > 400 Then
			scaleFactor = 400 / requiredHeight
			requiredHeight = Convert.ToInt32(requiredHeight * scaleFactor)
			requiredWidth = Convert.ToInt32(requiredWidth * scaleFactor)
		End If
		If requiredWidth > 400 Then
			scaleFactor = 400 / requiredWidth
			requiredHeight = Convert.ToInt32(requiredHeight * scaleFactor)
			requiredWidth = Convert.ToInt32(requiredWidth * scaleFactor)
		End If

		Dim resolution As New Resolution(150)
		Dim png As New PngDevice(requiredWidth, requiredHeight, resolution)
		png.RenderingOptions.UseFontHinting = True
		Try
			png.Process(document.Pages(1), u.EndsWith(tempFolderPath, "\") & thumbnailFileName)
			thumbnailFilePath = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & tempShortPath & "/" & thumbnailFileName
		Catch ex As Exception
			File.Delete(u.EndsWith(tempFolderPath, "\") & thumbnailFileName)
			png = Nothing
			Dim document1 As New Document(tempFilePath)
			Dim png1 As New PngDevice(resolution)
			png1.RenderingOptions.UseFontHinting = True
			Try
				png1.Process(document1.Pages(1), u.EndsWith(tempFolderPath, "\") & thumbnailFileName)
				thumbnailFilePath = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & tempShortPath & "/" & thumbnailFileName
			Catch ex1 As Exception
				thumbnailFilePath = ""
				File.Delete(u.EndsWith(tempFolderPath, "\") & thumbnailFileName)
			End Try
		End Try
		' The source PDF is deleted whether or not a thumbnail was produced; if opening the
		' document throws before this point, the exception propagates and the file is left.
		File.Delete(tempFilePath)
		Return thumbnailFilePath
	End Function

	Public Function getFullPath(ByVal path As String, Optional ByVal relativePath As Boolean = True) As String
		' Relative paths go through the subclass's setPath; absolute paths are returned unchanged.
		Return IIf(relativePath, Me.setPath(path), path)
	End Function

	''' <summary>
	''' Returns a per-company, per-project working folder: type plus "_" plus an encrypted
	''' "company_project" string, placed under CommonFilePath\type when that setting exists and
	''' SaveReportsLocal is 0, or else under the application's mapped current directory.
	''' </summary>
	Public Function getTempFolderPath(Optional ByVal type As String = "pdf_thumbnails") As String
		Dim tempFolderPathSuper As String = u.MapPath(".")
		Dim tempFolderPathSuperTwo As String = tempFolderPathSuper
		Dim tempFolderPathShort As String = type & "_" & u.Encrypt(Me.companyKey & "_" & Me.projectKey, True, False, False)
		Dim tempFolderPath As String = ""
		If u.GetAppSetting("CommonFilePath").Length > 0 Then
			If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
				tempFolderPath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & type
			Else
				tempFolderPath = u.EndsWith(tempFolderPathSuperTwo, "\") & type
			End If
		Else
			tempFolderPath = u.EndsWith(tempFolderPathSuperTwo, "\") & type
		End If
		Return u.EndsWith(tempFolderPath, "\") & tempFolderPathShort
	End Function
#End Region

#Region " Response Output "
	''' <summary>
	''' Lazily creates the "errors" list on the shared response and appends one record holding
	''' message, entity, rowIndex and errorType.
	''' </summary>
	Protected Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As Long = 0, Optional ByVal errorType As String = "")
		If Me.response Is Nothing Then
			Exit Sub
		End If
		If Not Me.response.ContainsKey("errors") Then
			Me.response("errors") = New ArrayList
		End If
		Dim tmp As New ASObject
		Dim objList As ArrayList = DirectCast(Me.response.Item("errors"), ArrayList)
		tmp.Add("message", message)
		tmp.Add("entity", entity)
		tmp.Add("rowIndex", rowindexOrKey)
		tmp.Add("errorType", errorType)
		objList.Add(tmp)
	End Sub

	Protected Function errorsExist() As Boolean
		If Me.response Is Nothing OrElse Me.response("errors") Is Nothing Then
			Return False
		End If
		Dim retList As ArrayList = DirectCast(Me.response("errors"), ArrayList)
		Return retList.Count > 0
	End Function
#End Region ' Response Output

#Region " Utility Funcs "
	''' <summary>
	''' An empty path stays empty, so top-level names get no leading separator; extraSpace switches
	''' the separator to " / " for display strings.
	''' </summary>
	Public Function pathEndsWith(ByVal path As String, Optional ByVal extraSpace As Boolean = False) As String
		Dim str As String = path
		If str.Length > 0 Then
			str = u.EndsWith(path, IIf(extraSpace, " / ", "/"))
		End If
		Return str
	End Function
#End Region ' Utility Funcs

	''' <summary>
	''' Default returns an empty object; back ends that report folder counts override it.
	''' </summary>
	Public Overridable Function getFolderCounts(ByVal path As String, ByVal folderNames() As String) As ASObject
		Dim retObj As New ASObject
		Return retObj
	End Function
End Class
