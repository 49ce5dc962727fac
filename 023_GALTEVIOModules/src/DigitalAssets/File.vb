' Wraps the stored procedures for files in a folder: listing, loading one file or one version,
' check-out and check-in, adding files and storing new versions. The file content sits on disk
' under the FileRoot setting, then the session's company key, then "Files". GetFile or
' GetFileVersion loads a row into mdrFile, and the file properties, HasRight and UpdateVersion all
' read that row, so one of those loads must run first. Both AddFile overloads go through
' InsertFile, which inserts the row and then calls GetFile with the new key, so mlFileKey and
' mdrFile describe the new file before its content is written. Failures return 0, "" or False and
' queue a message that ErrorCount and ErrorText show until ErrorClear.
Option Explicit On

Imports GALTEVIO.Framework

Namespace DigitalAssets
	Public Class File
		Private d As New DAL
		Private CurFile As DataRowView
		Private mlFolderKey As Long
		''' <summary>
		''' Key from the last GetFile call, kept even when no row came back; UpdateVersion sends it
		''' and both AddFile overloads return it.
		''' </summary>
		Private mlFileKey As Long
		Private mlCurrentVersionKey As Long
		Private mlFileVersionKey As Long
		Private mdvFiles As DataView
		''' <summary>
		''' Row from the latest GetFile or GetFileVersion; the property getters index into it, so
		''' they throw while it is still Nothing.
		''' </summary>
		Private mdrFile As DataRow
		Private mdvFileVersions As DataView
		Private s As Framework.DBSession
		Private u As New Framework.Utilities

		Public Sub New(ByVal oSession As DBSession)
			s = oSession
		End Sub

		Public Function GetFolderFiles(ByVal FolderKey As Long, ByVal UserKey As Long) As DataView
			' Parameters are removed at the start of every query method because the same d
			' instance builds each call in this class.
			d.RemoveParameters(False)
			d.AddParameter("@FolderKey", FolderKey, 0, 0)
			d.AddParameter("@UserKey", UserKey, 0, 0)
			mdvFiles = d.ExecuteDataView("sptDAFileGetFolderList")
			Return mdvFiles
		End Function

		Public Function GetFile(ByVal FileKey As Long, ByVal UserKey As Long) As DataRow
			d.RemoveParameters(False)
			d.AddParameter("@FileKey", FileKey, 0, 0)
			d.AddParameter("@UserKey", UserKey, 0, 0)
			mdrFile = d.ExecuteDataRow("sptDAFileGet")
			' The key is stored before the Populated check, so a missing or forbidden file still
			' leaves mlFileKey set.
			mlFileKey = FileKey
			If Not d.Populated Then
				u.ErrorAdd("The file could not be found or you do not have rights to access the file")
			End If
			Return mdrFile
		End Function

		Public Function GetFileVersions(ByVal FileKey As Long) As DataView
			d.RemoveParameters(False)
			d.AddParameter("@FileKey", FileKey, 0, 0)
			mdvFileVersions = d.ExecuteDataView("sptDAFileVersionGetList")
			Return mdvFileVersions
		End Function

		Public Function GetFileVersion(ByVal FileVersionKey As Long, ByVal UserKey As Long) As DataRow
			d.RemoveParameters(False)
			d.AddParameter("@FileVersionKey", FileVersionKey, 0, 0)
			d.AddParameter("@UserKey", UserKey, 0, 0)
			' The version row replaces the file row in mdrFile, so the file properties then read
			' this version's columns.
			mdrFile = d.ExecuteDataRow("sptDAFileVersionGet")
			Return mdrFile
		End Function

		''' <summary>
		''' Reads the permission flags on the row loaded for the user key given to GetFile; a
		''' FileRight value outside these four cases returns False.
		''' </summary>
		Public Function HasRight(ByVal RightType As FileRight) As Boolean
			Select Case RightType
				Case FileRight.Update
					Return u.DBBool(mdrFile("AllowUpdate"))
				Case FileRight.Change
					Return u.DBBool(mdrFile("AllowChange"))
				Case FileRight.Delete
					Return u.DBBool(mdrFile("AllowDelete"))
				Case FileRight.Read
					Return u.DBBool(mdrFile("AllowRead"))
			End Select
            Return False
        End Function


		Public ReadOnly Property FileKey() As Long
			Get
				Return u.OverrideNull(mdrFile("FileKey"), 0)
			End Get
		End Property

		Public ReadOnly Property FolderKey() As Long
			Get
				Return u.OverrideNull(mdrFile("FolderKey"), 0)
			End Get
		End Property

		Public ReadOnly Property ClientFolderKey() As Long
			Get
				Return u.OverrideNull(mdrFile("ClientFolderKey"), 0)
			End Get
        End Property

        Public ReadOnly Property CurrentVersionKey() As Long
            Get
                Return u.OverrideNull(mdrFile("CurrentVersionKey"), 0)
            End Get
        End Property

		Public ReadOnly Property FileName() As String
			Get
				Return u.OverrideNull(mdrFile("FileName"))
			End Get
		End Property

		Public ReadOnly Property SystemPath() As String
			Get
				' The row keeps only the path below the company's Files folder; the full path is
				' rebuilt here with the same prefix that InsertFile strips before it stores the
				' path.
				Return u.EndsWith(u.GetAppSetting("FileRoot"), "\") & CStr(s.CompanyKey) & "\Files\" & u.OverrideNull(mdrFile("SystemPath"))
			End Get
		End Property

		Public ReadOnly Property TrackRevisions() As Short
			Get
				Return u.OverrideNull(mdrFile("TrackRevisions"), 0)
			End Get
		End Property

		Public ReadOnly Property RevisionsToKeep() As Long
			Get
				Return u.OverrideNull(mdrFile("RevisionsToKeep"), 0)
			End Get
		End Property

		Public ReadOnly Property FileExtension() As String
			Get
				Return u.FileExtension(u.OverrideNull(mdrFile("FileName")))
			End Get
		End Property

		Public ReadOnly Property Description() As String
			Get
				Return u.OverrideNull(mdrFile("Description"))
			End Get
		End Property

		Public ReadOnly Property MimeType() As String
			Get
				Return u.MimeType(u.FileExtension(u.OverrideNull(mdrFile("FileName"))))
			End Get
		End Property

		Public ReadOnly Property CurrentFile() As DataRow
			Get
				Return mdrFile
			End Get
		End Property

		Public ReadOnly Property UserKey() As Long
			Get
				Return s.UserKey
			End Get
		End Property

		Public ReadOnly Property CheckedOut() As Boolean
			Get
				' Any positive CheckedOutByKey counts as checked out, whoever holds it;
				' CheckedOutByUser compares the key with the session user instead.
				If mdrFile("CheckedOutByKey") > 0 Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		Public ReadOnly Property CheckedOutByUser() As Boolean
			Get
				If mdrFile("CheckedOutByKey") = s.UserKey Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property


		Public Function CheckOut(ByVal FileKey As Long, ByVal UserKey As Long, Optional ByVal CheckoutComment As String = "", Optional ByVal LockFile As Short = 0) As Boolean
			d.RemoveParameters(False)
			d.AddParameter("@FileKey", FileKey, 0, 0)
			d.AddParameter("@UserKey", UserKey, 0, 0)
			d.AddParameter("@CheckOutComment", CheckoutComment, 0, 0)
			d.AddParameter("@LockFile", LockFile, 0, 0)
			d.ExecNonQuery("sptDAFileCheckOut")
			' Zero or any positive value is success; -1 queues a message; every other negative
			' value returns False with no message queued.
			Select Case d.ReturnValue
				Case Is >= 0
					Return True
				Case -1 ' This item is currently checked out
					u.ErrorAdd("This file is already checked out")
				Case Else

			End Select
			Return False

		End Function

		Public Function CheckIn(ByVal FileKey As Long, ByVal UserKey As Long) As Boolean
			d.RemoveParameters(False)
			d.AddParameter("@FileKey", FileKey, 0, 0)
			d.AddParameter("@UserKey", UserKey, 0, 0)
			d.ExecNonQuery("sptDAFileCheckIn")
			' Zero or any positive value is success; -1 and -2 queue their messages; any other
			' negative value returns False silently.
			Select Case d.ReturnValue
				Case Is >= 0
					Return True
				Case -1 ' This item has not been checked out
					u.ErrorAdd("This file has not been checked out by you")
				Case -2 ' You cannot check it in because it is check out by another User
					u.ErrorAdd("You can only check in that you have checked out")
				Case Else

			End Select

			Return False
		End Function

		''' <summary>
		''' Puts the version in braces before the extension and drops any folder part, e.g.
		''' "C:\a\b\report.doc" with "12" gives "report{12}.doc".
		''' </summary>
		Public Function RevisionName(ByVal FileName As String, ByVal VersionNumber As String) As String
			Dim Loc As Integer
			Dim Name, ext As String

			Loc = FileName.LastIndexOf("\")
			If Loc = -1 Then
				Name = FileName
			Else
				' LastIndexOf is 0-based and Mid is 1-based, so Loc + 2 starts just after the
				' backslash.
				Name = Mid(FileName, Loc + 2)
			End If

			Loc = Name.LastIndexOf(".")
			If Loc = -1 Then
				Name = Name
				ext = ""
			Else
				ext = Mid(Name, Loc + 2)
				Name = Mid(Name, 1, Loc)
			End If

			' A name with no dot still gets a trailing dot: "readme" with "12" gives
			' "readme{12}.".
			Return Name & "{" & VersionNumber & "}." & ext

		End Function


		''' <summary>
		''' Adds a file to a folder from a path on the server (request attachments). MoveFile moves
		''' the source instead of copying it. Returns the new FileKey, 0 on failure.
		''' </summary>
		Public Function AddFile(ByVal FolderKey As Long, ByVal SourcePath As String, ByVal FileName As String, ByVal MoveFile As Boolean, ByVal ClientFolderKey As Long, ByVal TrackRevisions As Boolean, ByVal RevisionsToKeep As Long, Optional ByVal VersionComments As String = "") As Long
			' The source is checked before InsertFile, so a missing source leaves no row behind.
			If Not System.IO.File.Exists(SourcePath) Then
				u.ErrorAdd("The file " & FileName & " could not be found")
				Return 0
			End If
			' The size is read from the source before it can be moved away.
			Dim sTarget As String = InsertFile(FolderKey, FileName, ClientFolderKey, TrackRevisions, RevisionsToKeep, "", VersionComments, New System.IO.FileInfo(SourcePath).Length)
			If sTarget.Length = 0 Then Return 0
			' The row already exists at this point; File.Move does not overwrite an existing
			' target, unlike the Copy branch with overwrite True.
			If MoveFile Then
				System.IO.File.Move(SourcePath, sTarget)
			Else
				System.IO.File.Copy(SourcePath, sTarget, True)
			End If
			Return mlFileKey
		End Function

		''' <summary>
		''' Adds an uploaded file to a folder. Returns the new FileKey, 0 on failure.
		''' </summary>
		Public Function AddFile(ByVal FolderKey As Long, ByVal oFile As WebSupergoo.ABCUpload6.UploadedFile, ByVal ClientFolderKey As Long, ByVal TrackRevisions As Boolean, ByVal RevisionsToKeep As Long, ByVal Description As String, ByVal VersionComments As String) As Long
			' The upload's WinSafeFileName becomes both the stored name and the last part of the
			' target path.
			Dim sTarget As String = InsertFile(FolderKey, oFile.WinSafeFileName, ClientFolderKey, TrackRevisions, RevisionsToKeep, Description, VersionComments, oFile.ContentLength)
			If sTarget.Length = 0 Then Return 0
			oFile.SaveAs(sTarget)
			Return mlFileKey
		End Function

		''' <summary>
		''' Inserts the file row in the folder's path and loads it. Returns the physical path the file
		''' goes to, "" on failure.
		''' </summary>
		Private Function InsertFile(ByVal FolderKey As Long, ByVal FileName As String, ByVal ClientFolderKey As Long, ByVal TrackRevisions As Boolean, ByVal RevisionsToKeep As Long, ByVal Description As String, ByVal VersionComments As String, ByVal FileSize As Long) As String
			Dim oFolder As New Folder(s)
			' The folder must load for the session user; the same Folder object then supplies the
			' folder's physical path.
			If oFolder.GetFolder(FolderKey, s.UserKey) Is Nothing Then
				u.ErrorAdd("The folder could not be found or you do not have rights to access the folder")
				Return ""
			End If
			Dim sRoot As String = u.EndsWith(u.GetAppSetting("FileRoot"), "\") & CStr(s.CompanyKey) & "\Files\"
			Dim sTarget As String = oFolder.SystemPath(FolderKey) & FileName
			d.RemoveParameters(False)
			d.AddParameter("@FolderKey", FolderKey, 0, 0)
			d.AddParameter("@ClientFolderKey", ClientFolderKey, 0, 0)
			d.AddParameter("@FileName", FileName, 0, 0)
			' Only the part after the company root is stored, e.g. a root of "D:\Files\7\Files\"
			' and a target of "D:\Files\7\Files\Docs\a.txt" store "Docs\a.txt"; Math.Min keeps
			' Substring in range when the target is shorter than the root.
			d.AddParameter("@SystemPath", sTarget.Substring(Math.Min(sRoot.Length, sTarget.Length)), 0, 0)
			d.AddParameter("@Description", Description, 0, 0)
			d.AddParameter("@VersionComments", VersionComments, 0, 0)
			' The Boolean goes to the procedure as 1 or 0.
			d.AddParameter("@TrackRevisions", IIf(TrackRevisions, 1, 0), 0, 0)
			d.AddParameter("@RevisionsToKeep", RevisionsToKeep, 0, 0)
			d.AddParameter("@FileSize", FileSize, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.ExecNonQuery("sptDAFileInsert")
			' -1 means a file of that name is already in the folder.
			Select Case d.ReturnValue
				' A positive value is the new FileKey and falls through to GetFile; 0 and values
				' below -1 fail with the general message.
				Case Is > 0
				Case -1
					u.ErrorAdd("A file with this name already exists in this folder")
					Return ""
				Case Else
					u.ErrorAdd("The file could not be added")
					Return ""
			End Select
			' Loading the new row sets mlFileKey and mdrFile, which AddFile returns and the
			' properties then read.
			GetFile(d.ReturnValue, s.UserKey)
			Return sTarget
		End Function

		''' <summary>
		''' Stores an uploaded file as the new version of the file loaded by GetFile. With revision
		''' tracking on, the old content is kept beside it under RevisionName with its version key.
		''' </summary>
		Public Function UpdateVersion(ByVal oFile As WebSupergoo.ABCUpload6.UploadedFile, ByVal VersionComments As String, ByVal VersionIncrement As Long) As Boolean
			' Path and old version key are taken before the insert and the reload, so they still
			' describe the version being replaced.
			Dim sTarget As String = SystemPath
			Dim lOldVersionKey As Long = CurrentVersionKey
			d.RemoveParameters(False)
			d.AddParameter("@FileKey", mlFileKey, 0, 0)
			d.AddParameter("@VersionComments", VersionComments, 0, 0)
			d.AddParameter("@VersionIncrement", VersionIncrement, 0, 0)
			d.AddParameter("@FileSize", oFile.ContentLength, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.ExecNonQuery("sptDAFileVersionInsert")
			' -1 means the file is checked out by another user.
			Select Case d.ReturnValue
				' Any positive value is success; 0 and values below -1 fail with the general
				' message.
				Case Is > 0
				Case -1
					u.ErrorAdd("This file is checked out by another user")
					Return False
				Case Else
					u.ErrorAdd("The new version could not be added")
					Return False
			End Select
			' The old content is copied before the upload overwrites it, e.g. old key 40 and
			' "Docs\a.txt" keep "Docs\a{40}.txt"; an earlier copy of that name is overwritten.
			If TrackRevisions <> 0 And System.IO.File.Exists(sTarget) Then
				System.IO.File.Copy(sTarget, System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sTarget), RevisionName(sTarget, CStr(lOldVersionKey))), True)
			End If
			oFile.SaveAs(sTarget)
			' Reloading refreshes CurrentVersionKey and the other columns for the new version.
			GetFile(mlFileKey, s.UserKey)
			Return True
		End Function

		''' <summary>
		''' Reflects the last query run through d, whichever method ran it.
		''' </summary>
		Public ReadOnly Property Populated() As Boolean
			Get
				Return d.Populated
			End Get
		End Property

		Public ReadOnly Property ErrorCount() As Long
			Get
				Return u.ErrorCount
			End Get
		End Property

		''' <summary>
		''' Messages build up across calls until ErrorClear is called.
		''' </summary>
		Public ReadOnly Property ErrorText() As String
			Get
				Return u.ErrorGetHTML(False)
			End Get
		End Property

		Public Sub ErrorClear()
			u.ErrorClearAll()
		End Sub

		''' <summary>
		''' Call this last: the methods and properties that use d or u stop working once they are
		''' set to Nothing.
		''' </summary>
		Public Sub CleanUp()
			If Not mdvFiles Is Nothing Then
				mdvFiles.Dispose()
			End If
			d = Nothing
			u = Nothing
		End Sub

	End Class

End Namespace
