Option Explicit On

Imports GALTEVIO.Framework

Namespace DigitalAssets
	''' <summary>
	''' Wraps one file row (mdrFile) loaded by GetFile or GetFileVersion. Every property below reads
	''' that row, so one of those calls must run first.
	''' </summary>
	Public Class File
		Private d As New DAL
		Private CurFile As DataRowView
		Private mlFolderKey As Long
		Private mlFileKey As Long
		Private mlCurrentVersionKey As Long
		Private mlFileVersionKey As Long
		Private mdvFiles As DataView
		Private mdrFile As DataRow
		Private mdvFileVersions As DataView
		Private s As Framework.DBSession
		Private u As New Framework.Utilities

		Public Sub New(ByVal oSession As DBSession)
			s = oSession
		End Sub

		Public Function GetFolderFiles(ByVal FolderKey As Long, ByVal UserKey As Long) As DataView
			' The same DAL instance serves every method, so parameters from the previous call are
			' cleared first.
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
			mlFileKey = FileKey
			' A missing or inaccessible file queues an error instead of throwing, and mlFileKey is
			' set either way. Callers must check ErrorCount or Populated.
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
			' This overwrites mdrFile, so the properties then describe the version row instead of
			' the file row.
			mdrFile = d.ExecuteDataRow("sptDAFileVersionGet")
			Return mdrFile
		End Function

		''' <summary>
		''' Rights come from the Allow* columns of the loaded row. Any other right value returns
		''' False.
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
				' Files are stored per company: the FileRoot setting, then the session's company
				' key, then Files, then the row's relative SystemPath.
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
				If mdrFile("CheckedOutByKey") > 0 Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		Public ReadOnly Property CheckedOutByUser() As Boolean
			Get
				' Compares against the session user, not the UserKey passed to CheckOut or
				' CheckIn.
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
			' The procedure's return value decides the result. Any value of zero or more is
			' success and -1 means already checked out. Other negatives return False with no
			' message.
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
			' -1 means not checked out and -2 means checked out by another user. Other negatives
			' return False with no message.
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
		''' Example: "C:\docs\plan.doc" with version "3" gives "plan{3}.doc". A name without an
		''' extension, like "readme", gives "readme{3}." with a trailing dot.
		''' </summary>
		Public Function RevisionName(ByVal FileName As String, ByVal VersionNumber As String) As String
			Dim Loc As Integer
			Dim Name, ext As String

			' LastIndexOf is 0-based and Mid is 1-based, hence the +2 to start just after the
			' separator.
			Loc = FileName.LastIndexOf("\")
			If Loc = -1 Then
				Name = FileName
			Else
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

			Return Name & "{" & VersionNumber & "}." & ext

		End Function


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

		Public ReadOnly Property ErrorText() As String
			Get
				Return u.ErrorGetHTML(False)
			End Get
		End Property

		Public Sub ErrorClear()
			u.ErrorClearAll()
		End Sub

		''' <summary>
		''' Releases the DAL and utilities. Any later data call on this instance fails because d is
		''' Nothing.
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
