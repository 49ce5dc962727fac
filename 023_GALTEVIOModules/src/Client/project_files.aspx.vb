' Lists one project's files for a client user, and searches them. It works in one of two modes:
' users with the client_dafilesupload right browse the folder given by FolderKey, and other users
' browse the client folder given by ClientFolderKey. Page_Load picks the mode and reads the sort
' and thumbnail choice from the posted form or from the session. On a Search post it calls
' GetFileList, which collects matching files in two temporary tables and reads them back through a
' stored procedure. The resulting DataView is bound to FileList or ThumbnailList. The sort,
' thumbnail choice and folder keys are then written to the session and to hidden fields for the
' next post-back.
Option Explicit On

	Namespace Client
Partial Class project_files

	Inherits GALTEVIO.Framework.DAPage

	Protected msSort As String
	Protected msFolderPath As String
	Protected msFolderActions As String
	Protected msFolderDescription As String
	''' <summary>
	''' 0 and 1 both bind FileList, and 0 also calls FileList.RemoveItem(0). 2 binds ThumbnailList
	''' instead; ThumbnailDD labels the three values as none, small and large.
	''' </summary>
	Protected miShowThumbnails As Short
	Protected msProjectNumber As String

	Protected msFileNameIn As String
	''' <summary>
	''' msFileNameIn with every "*" turned into the SQL wildcard "%", so "plan*.pdf" becomes
	''' "plan%.pdf" for the LIKE clauses.
	''' </summary>
	Protected msFileName As String
	Protected mbFileWildCard As Boolean
	''' <summary>
	''' 1-based position of the first "*" returned by InStr; 0 means the name has no wildcard.
	''' </summary>
	Protected miWildCardPos As Long
	Protected msSearchText As String = ""
	Protected mbWholeWords As Boolean
	''' <summary>
	''' Holds kExactPhrase, kAnyWord or kAllWords, and decides how msSearchText is joined in both
	''' the full-text and description queries.
	''' </summary>
	Protected miSearchType As Short
	''' <summary>
	''' kCurrentProject limits the search to this project, and kAllProjects widens it to the whole
	''' company.
	''' </summary>
	Protected miLookIn As Short
	Protected msSQL As String
	Protected mdvFiles As DataView
	''' <summary>
	''' Set only on a Search post, before GetFileList needs it for the full-text scope and the
	''' key-matching procedure.
	''' </summary>
	Protected msRootPath As String
	Private Const kDblQuote As String = """"
	Private Const kExactPhrase As Integer = 1
	Private Const kAnyWord As Integer = 2
	Private Const kAllWords As Integer = 3
	Private Const kCurrentProject As Integer = 1
	Private Const kAllProjects As Integer = 2
	Private Const kFilesFolder As String = "files" & gsSlash
	Protected msMode As String = "List"
	''' <summary>
	''' 1 when the user holds the upload right. It selects folder mode: FolderKey, the AllowRead
	''' filter and the upload-new-version link.
	''' </summary>
	Protected miClientUpload As Short = 0
#Region " Web Form Designer Generated Code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
		DualModeQS = True
		ClientVendorAllowed = True
		InitPage("client_dafiles")
		tdRecord.Visible = False
		tbOptions.Visible = False
		If s.Right("client_dafilesupload") = True Then
			miClientUpload = 1
		End If
		'Setup the page.
		glProjectKey = u.OverrideBlank(QS("ProjectKey"), 0)
		' Without a project key there is nothing to list, so the user goes back to the project
		' list and the rest of the load does not run.
		If glProjectKey = 0 Then Response.Redirect("project_list.aspx")
		' Carried as a hidden field so post-backs stay on the same project.
		AddField("ProjectKey", CStr(glProjectKey))
		msProjectNumber = f.GetProjectNumber(glProjectKey)
		LoadProjectHeader("project")
		GetButton("Save")
		If miClientUpload = 1 Then
			mlFolderKey = u.OverrideBlank(QS("FolderKey"), 0)
			If IsPostBack And msCommandButton = "Search" Then
				LoadObjects(True)
			Else
				LoadObjects
			End If
			LoadClientSideNav(0, True)
		Else
			mlClientFolderKey = u.OverrideBlank(QS("ClientFolderKey"), 0)
			' In client-folder mode the folder object is created here and its folder list is
			' loaded before the side navigation is built.
			moCFolder = New GALTEVIO.Modules.DigitalAssets.ClientFolder(s)
			mdvClientFolders = moCFolder.GetFolders(glProjectKey)
			LoadClientSideNav(0)
		End If

		'Setup form tabs.
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
			.AddCrumb("Project - " & msProjectNumber)
		End With

		' Setup other values and variables.
		If IsPostBack = True Then

			' Reads the hidden _sort field that the previous load wrote at its end.
			msSort = u.OverrideBlank(Request.Form.Item("_sort"), "FileName")
			miShowThumbnails = CShort(u.OverrideBlank(Request.Form.Item("ShowThumbnails"), 0))
			If msCommandButton = "Search" Then
				msMode = "Search"
				' A blank name defaults to "*", which becomes "%" below, so a text-only search
				' still matches every file name.
				msFileNameIn = u.DBSafe(u.OverrideBlank(Request.Form.Item("SearchFileName"), "*"))
				miWildCardPos = InStr(1, msFileNameIn, "*")
				If miWildCardPos > 0 Then
					mbFileWildCard = True
					msFileName = Replace(msFileNameIn, "*", "%")
				Else
					msFileName = msFileNameIn
				End If
				' For company key 7 this gives FileRoot, a slash, "7", a slash and "files", with a
				' trailing slash.
				msRootPath = u.EndsWith(u.GetAppSetting("FileRoot"), gsSlash) & s.CompanyKey & gsSlash & kFilesFolder
				msSearchText = u.DBSafe(u.OverrideBlank(Request.Form.Item("SearchText")))
				mbWholeWords = u.DBBool(Request.Form.Item("WholeWords"))
				miSearchType = CShort(u.OverrideBlank(Request.Form.Item("SearchType"), kExactPhrase))
				miLookIn = CShort(u.OverrideBlank(Request.Form.Item("LookIn"), kCurrentProject))
				' Unlike the read above, a Search post defaults to 1 when no thumbnail choice was
				' posted.
				miShowThumbnails = CShort(u.OverrideBlank(Request.Form.Item("ShowThumbnails"), 1))
				' Needs at least one search criterion. When both are blank an error is added and
				' GetFileList is skipped.
				If msFileName.Length = 0 And msSearchText.Length = 0 Then
					u.ErrorAdd("You must supply at a file name or search text")
				Else
					GetFileList()
					' Folder mode keeps only readable rows, as the plain folder listing does.
					If miClientUpload = 1 Then mdvFiles.RowFilter = "AllowRead = 1"
					mdvFiles.Sort = msSort
				End If
			Else
				' A non-search post-back lists the current folder again.
				If miClientUpload = 1 Then
					mdvFiles = moFile.GetFolderFiles(mlFolderKey, s.UserKey)
					mdvFiles.RowFilter = "AllowRead = 1"
				Else
					mdvFiles = moCFolder.GetFiles(mlClientFolderKey)
				End If
			End If
			If mdvFiles.Count > 0 Then
				tdRecord.Visible = True
				tbOptions.Visible = True
			Else
				tdRecord.Visible = False
				tbOptions.Visible = False
			End If
		Else
			' On first load the sort and thumbnail choice come from the session values saved by
			' earlier requests.
			msSort = u.OverrideBlank(s.Session("DAFileSort"), "FileName")
			If miClientUpload = 1 Then
				mdvFiles = moFile.GetFolderFiles(mlFolderKey, s.UserKey)
				mdvFiles.RowFilter = "AllowRead = 1"
			Else
				mdvFiles = moCFolder.GetFiles(mlClientFolderKey)
			End If
			miShowThumbnails = CShort(s.Session("DAShowThumbnails", 0))
			msSort = u.OverrideBlank(s.Session("DAFileSort"), "FileName")
		End If
		' The session is saved only when the thumbnail choice has changed.
		If miShowThumbnails <> s.Session("DAShowThumbnails", 0) Then
			s.SetValue("DAShowThumbnails", miShowThumbnails, False)
			s.Save()
		End If
		' With no folder selected, the load stops before binding, so the session sort and the
		' hidden fields below are not written on this request.
		If miClientUpload = 1 Then
			If mlFolderKey = 0 Then Exit Sub
		Else
			If mlClientFolderKey = 0 Then Exit Sub
		End If
		If miClientUpload = 1 Then
			msFolderDescription = u.ToHTML(moFolder.CurrentFolderDescription)
		Else
			moCFolder.CurrentFolderKey = mlClientFolderKey
			msFolderDescription = moCFolder.FolderDescription
		End If
		' Time zones must be loaded before one is picked by the user's index.
		f.LoadTimeZones
		FileList.TimeZone = f.TimeZone(CInt(s.TimeZoneIndex))
		Select Case miShowThumbnails

			Case 0
				ThumbnailList.Visible = False
				FileList.Visible = True
				FileList.RemoveItem(0)
				FileList.DataSource = mdvFiles
				FileList.Sort = msSort
				FileList.s = s
				FileList.Theme = mlTheme
				FileList.DataBind()
				FileList.Dispose()
			Case 1
				ThumbnailList.Visible = False
				FileList.Visible = True
				FileList.DataSource = mdvFiles
				FileList.Sort = msSort
				FileList.s = s
				FileList.Theme = mlTheme
				FileList.DataBind()
				FileList.Dispose()
			' ThumbnailList is given no Sort here, so the view itself is sorted before binding.
			Case 2
				ThumbnailList.Visible = True
				FileList.Visible = False
				mdvFiles.Sort = msSort
				ThumbnailList.DataSource = mdvFiles
				ThumbnailList.DataBind()
				ThumbnailList.Dispose()

		End Select
		If mdvFiles.Count > 0 Then
			tdRecord.Visible = True
			tbOptions.Visible = True
		Else
			tdRecord.Visible = False
			tbOptions.Visible = False
		End If
		' The view is disposed only after binding and after the Count check above.
		If Not IsNothing(mdvFiles) Then
			mdvFiles.Dispose()
		End If

		' The sort is saved for the next first load and posted back through _sort.
		s.SetValue("DAFileSort", msSort, False)
		s.Save()
		AddField("_sort", msSort)
		AddField("ClientFolderKey", CStr(mlClientFolderKey))
		AddField("FolderKey", CStr(mlFolderKey))
	End Sub

	''' <summary>
	''' Builds the search results on one open connection. AutoCloseConnection is off so the #temp
	''' tables live across commands. The order is: create the tables, run the optional full-text
	''' insert followed by sptDAFileSearchFTSetFileKey, run the description/name insert, run the
	''' attribute insert, then read the results and drop the tables.
	''' </summary>
	Private Sub GetFileList()
		Dim sSQL As String
		d.AutoCloseConnection = False
		d.RemoveParameters()
		' Holds both full-text hits (name, path, rank, size, hit count) and database matches,
		' which fill only FileKey.
		sSQL = "create table #tFileSearch (FileName varchar(255),Path varchar(255),Rank int,Size decimal(19,0),HitCount int, FileKey int)"
		d.ExecNonQuery(CommandType.Text, sSQL)
		sSQL = "create table #tFileSearchAttr (FileKey int)"
		d.ExecNonQuery(CommandType.Text, sSQL)
		If msSearchText.Length > 0 Then
			Try
				sSQL = BuildFTSQL()
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, sSQL)
				' A full-text query that records errors is reported as too generic. A thrown
				' exception is caught, so the database search below still runs.
				If d.Errors.Count > 0 Then
					u.ErrorAdd("Your search is too generic, please use more specific search terms")
				Else
					d.RemoveParameters()
					d.AddParameter("@FileRoot", msRootPath)
					d.ExecNonQuery("sptDAFileSearchFTSetFileKey")
				End If
			Catch ex As Exception
				u.ErrorAdd(ex.Message)
			End Try
		End If
		sSQL = BuildSQL()
		d.ExecNonQuery(CommandType.Text, sSQL)

		' Returns an empty string when no attribute is ticked, and the insert is then skipped.
		sSQL = BuildAttributeSQL()
		If sSQL.Length > 0 Then
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sSQL)
		End If
		d.RemoveParameters()
		d.AddParameter("@UserKey", s.UserKey)
		If miClientUpload = 1 Then
			mdvFiles = d.ExecuteDataView("sptDAFileSearchGetFiles")
		Else
			mdvFiles = d.ExecuteDataView("sptDAFileSearchGetClientFiles")
		End If
		' FileList is shown only when the read returned rows.
		FileList.Visible = d.Populated
		sSQL = "drop table #tFileSearch"
		d.ExecNonQuery(CommandType.Text, sSQL)
		sSQL = "drop table #tFileSearchAttr"
		d.ExecNonQuery(CommandType.Text, sSQL)

	End Sub


	''' <summary>
	''' Returns the three thumbnail options with the current miShowThumbnails value selected.
	''' </summary>
	Protected Function ThumbnailDD() As String

		Dim sHTML As String

		sHTML = "<option value='0'>No Thumbnails</option>" & _
		 "<option value='1'>Small Thumbnails</option>" & _
		 "<option value='2'>Large Thumbnails</option>"

		Return u.DDSetSelected(sHTML, CStr(miShowThumbnails))

	End Function

	''' <summary>
	''' Builds an insert fed by OpenQuery against the linked server named in the DAFileIndex
	''' setting. The inner query is itself a string literal, so its quotes are doubled. For an exact
	''' phrase "site plan" without whole words, the clause is contains(Contents, '' "site plan*"
	''' '').
	''' </summary>
	Private Function BuildFTSQL() As String

		Dim sSQL As String
		Dim sRoot As String

		sSQL = "insert into #tFileSearch (FileName,Path,Rank,Size,HitCount) select * from OpenQuery(" & u.GetAppSetting("DAFileIndex") & ",'select FileName, "
		sSQL &= "Path, Rank, Size, HitCount from scope(''deep traversal of "

		Select Case miLookIn

			Case kCurrentProject
				' This scope uses s.ProjectKey, while BuildSQL uses glProjectKey.
				sRoot = msRootPath & s.ProjectKey
			Case kAllProjects
				sRoot = msRootPath
		End Select
		sSQL &= """" & sRoot & """ '') "
		sSQL &= "where "
		If msSearchText.Length > 0 Then
			Select Case miSearchType
				Case kExactPhrase
					If mbWholeWords = True Then
						sSQL &= "contains(Contents, '' """ & FTQueryText(msSearchText) & """ '') "
					Else
						sSQL &= "contains(Contents, '' """ & FTQueryText(msSearchText) & "*"" '') "
					End If
				Case kAnyWord
					sSQL &= "contains(Contents, '' " & FormatFTAnyWordSearch()
				Case kAllWords
					sSQL &= "contains(Contents, '' " & FormatFTAllWordSearch()
			End Select
		End If
		' The name filter is prefixed with "and" only when a contents clause comes before it.
		If msFileName.Length > 0 Then
			If msSearchText.Length > 0 Then
				sSQL &= "and FileName like ''" & FTQueryText(msFileName) & "'' "
			Else
				sSQL &= "FileName like ''" & FTQueryText(msFileName) & "'' "
			End If
		End If
		' Keeps only index paths containing "Files" and drops any path that contains "~".
		sSQL &= "and Path like ''%Files%'' and Path not like ''%~%'' "
		sSQL &= " ')"
		Return sSQL

	End Function

	''' <summary>
	''' Doubles single quotes so the value can sit inside the OpenQuery string literal.
	''' </summary>
	Private Function FTQueryText(ByVal sValue As String) As String

		Return Replace(sValue, "'", "''")

	End Function

	''' <summary>
	''' Splits the text on single spaces and joins the terms with "or". For "roof drain" without
	''' whole words it gives "roof*" or "drain*" followed by the closing '') of the contains call.
	''' </summary>
	Private Function FormatFTAnyWordSearch() As String

		Dim aryWords() As String
		Dim iCounter As Long
		Dim sSQL As String

		aryWords = Split(FTQueryText(msSearchText), " ")
		For iCounter = 0 To UBound(aryWords)
			If mbWholeWords = True Then
				If iCounter = 0 Then
					sSQL &= """" & aryWords(iCounter) & """"
				Else
					sSQL &= " or """ & aryWords(iCounter) & """"
				End If
			Else
				If iCounter = 0 Then
					sSQL &= """" & aryWords(iCounter) & "*"""
				Else
					sSQL &= " or """ & aryWords(iCounter) & "*"""
				End If
			End If
		Next
		sSQL &= " '') "
		Return sSQL

	End Function

	''' <summary>
	''' Same as the any-word form but joins the terms with "and", so every word must occur.
	''' </summary>
	Private Function FormatFTAllWordSearch() As String

		Dim aryWords() As String
		Dim iCounter As Long
		Dim sSQL As String

		aryWords = Split(FTQueryText(msSearchText), " ")
		For iCounter = 0 To UBound(aryWords)
			If mbWholeWords = True Then
				If iCounter = 0 Then
					sSQL &= """" & aryWords(iCounter) & """"
				Else
					sSQL &= " and """ & aryWords(iCounter) & """"
				End If
			Else
				If iCounter = 0 Then
					sSQL &= """" & aryWords(iCounter) & "*"""
				Else
					sSQL &= " and """ & aryWords(iCounter) & "*"""
				End If
			End If
		Next
		sSQL &= " '') "

		Return sSQL

	End Function

	''' <summary>
	''' Inserts the FileKey of files whose folder belongs to this project, or to any project of the
	''' company. In exact-phrase mode the description is compared with LIKE without added "%", so it
	''' must match the whole description. Names are lower-cased on both sides, so "Plan*" matches
	''' "plan.pdf".
	''' </summary>
	Private Function BuildSQL() As String

		Dim sSQL As String

		sSQL = "insert into #tFileSearch (FileKey) Select FileKey from"
		sSQL &= " tDAFile inner join tDAFolder on tDAFile.FolderKey = tDAFolder.FolderKey"
		sSQL &= " inner join tProject on tDAFolder.ProjectKey = tProject.ProjectKey Where"
		If miLookIn = kCurrentProject Then
			sSQL &= " tProject.ProjectKey = " & CStr(glProjectKey)
		Else
			sSQL &= " tProject.CompanyKey = " & CStr(s.CompanyKey)
		End If

		If msSearchText.Length > 0 Then
			Select Case miSearchType
				Case kExactPhrase
					sSQL &= " and tDAFile.Description like '" & msSearchText & "'"
				Case kAnyWord
					sSQL &= " and " & FormatAnyWordSearch()
				Case kAllWords
					sSQL &= " and " & FormatAllWordSearch()
			End Select
		End If
		If msFileName.Length > 0 Then
			sSQL &= " and lower(FileName) like '" & LCase(msFileName) & "' "
		End If

		Return sSQL

	End Function

	''' <summary>
	''' Wraps the or-terms in parentheses so they stay inside the preceding "and". "roof drain"
	''' gives ( tDAFile.Description like '%roof%' or tDAFile.Description like '%drain%').
	''' </summary>
	Private Function FormatAnyWordSearch() As String

		Dim aryWords() As String
		Dim iCounter As Long
		Dim sSQL As String

		aryWords = Split(msSearchText, " ")
		sSQL &= "("
		For iCounter = 0 To UBound(aryWords)
			If iCounter = 0 Then
				sSQL &= " tDAFile.Description like '%" & aryWords(iCounter) & "%'"
			Else
				sSQL &= " or tDAFile.Description like '%" & aryWords(iCounter) & "%'"
			End If
		Next
		sSQL &= ")"
		Return sSQL

	End Function

	''' <summary>
	''' Needs no parentheses, because every term is joined with "and".
	''' </summary>
	Private Function FormatAllWordSearch() As String

		Dim aryWords() As String
		Dim iCounter As Long
		Dim sSQL As String

		aryWords = Split(msSearchText, " ")
		For iCounter = 0 To UBound(aryWords)
			If iCounter = 0 Then
				sSQL &= " tDAFile.Description like '%" & aryWords(iCounter) & "%'"
			Else
				sSQL &= " and tDAFile.Description like '%" & aryWords(iCounter) & "%'"
			End If
		Next
		Return sSQL

	End Function

	''' <summary>
	''' Loads the company's file attribute values and checks the form field "Attribute" plus each
	''' value key. If keys 4 and 9 are ticked, the result ends with "in (4, 9)". It returns "" when
	''' no attributes exist or none is ticked.
	''' </summary>
	Private Function BuildAttributeSQL() As String

		Dim sSQL As String = ""
		Dim dv As DataView
		Dim drv As DataRowView
		Dim sValueList As String = ""

		d.RemoveParameters()
		d.AddParameter("@AttributeEntity", "File")
		d.AddParameter("@AttributeEntityKey", s.CompanyKey)
		d.AddParameter("@Entity", "File")
		d.AddParameter("@EntityKey", 0)
		dv = d.ExecuteDataView("sptAttributeEntityValueGetEditList")
		If d.Populated = True Then
			sSQL = "insert into #tFileSearchAttr (FileKey) Select EntityKey from"
			sSQL &= " tAttributeEntityValue Where Entity = 'File' and AttributeValueKey in ("
			For Each drv In dv
				If u.DBBool(Request.Form.Item("Attribute" & drv("AttributeValueKey"))) = True Then
					If sValueList.Length = 0 Then
						sValueList = CStr(drv.Item("AttributeValueKey"))
					Else
						sValueList &= ", " & drv.Item("AttributeValueKey")
					End If
				End If
			Next
			sSQL &= sValueList & ")"
			dv.Dispose()
			dv = Nothing
			drv = Nothing
		End If
		If sValueList.Length > 0 Then
			Return sSQL
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' The download icon appears only for unlocked files; otherwise an empty 16-pixel cell keeps
	''' the columns aligned. In folder mode an upload link is added for files the user may change
	''' that are neither checked out nor locked.
	''' </summary>
	Protected Function FileLinks(ByVal row As DataRowView) As String

		FileLinks = "<table cellpadding=0 cellspacing=0 border=0><tr>"

		If row.Item("LockFile") = 0 Then
			FileLinks &= "<td width=16><a target=""_top"" href=""" & u.BuildLink("../da/file_download.aspx", "FileKey=" & row.Item("FileKey"), False) & """><img alt=""Download File"" src=""../images/" & CStr(mlTheme) & "/da_list_download.gif"" align=absmiddle border=""0""></a></td>"
		Else
			FileLinks &= "<td width=16>&nbsp;</td>"
		End If
		If miClientUpload <> 0 Then
			If u.DBBool(row.Item("AllowChange")) And row.Item("CheckedOutByKey") = 0 And row.Item("LockFile") = 0 Then
				FileLinks &= "<td width=16><a href=""" & u.BuildLink("file_newversion.aspx", "ProjectKey=" & CStr(glProjectKey) & "&FileKey=" & row.Item("FileKey"), False) & """><img alt=""Upload New Version"" src=""../images/" & CStr(mlTheme) & "/da_list_upload.gif"" align=absmiddle border=""0""></a></td>"
			End If
		End If

		FileLinks &= "</tr></table>"

	End Function

	Protected Function FormatDescription(ByVal row As DataRowView) As String

		Return u.ToHTML(u.OverrideNull(row("Description")))

	End Function

	''' <summary>
	''' Uses decimal units. 2,500,000 gives 2.50 MB, exactly 1,000,000 gives 1,000 KB, and 400
	''' rounds to 0 KB.
	''' </summary>
	Protected Function FormatSize(ByVal Size As Long) As String

		If Size > 1000000 Then
			Return FormatNumber(Size / 1000000, 2) & " MB"
		Else
			Return FormatNumber(Size / 1000, 0) & " KB"
		End If

	End Function

	''' <summary>
	''' Image types get a thumbnail link at the given Size. Other files show nothing in small mode
	''' (1) and "No Preview" otherwise.
	''' </summary>
	Protected Function FormatPicture(ByVal row As DataRowView, ByVal Size As Long) As String

		Select Case u.FileExtension(row.Item("FileName")).ToUpper()

			Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
				Return "<image src='" & u.BuildLink("../da/file_thumbnail.aspx", "FileKey=" & row.Item("FileKey") & "&Size=" & Size, False) & "'>"

			Case Else

				If miShowThumbnails = 1 Then
					Return "&nbsp;"
				Else
					Return "<b>No Preview</b>"
				End If

		End Select

	End Function

End Class
	End Namespace
