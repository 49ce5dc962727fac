' Lists the current company's attachments with their on-disk sizes, shows the total size of the
' company's file folder, and deletes the attachments whose checkboxes were ticked. On postback,
' ReadForm recovers the pipe-joined key list from the hidden Keys field, and Update deletes each
' key whose CHK_ checkbox is set. This happens before the list is queried again, so deleted rows
' drop out. GetSize fills an added Size column for each row, and FormatLink reads that column to
' choose between a download link and plain text.
Namespace Admin
	Public Class company_files
		Inherits GALTEVIO.Framework.Page

		Protected msDiskSpace As String
		Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		''' <summary>
		''' Attachment keys joined with "|", such as "12|15|20", written to the hidden Keys field so
		''' the next postback knows which CHK_ checkboxes to read.
		''' </summary>
		Protected msKeys As String = ""
		Private dv As DataView

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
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

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			InitPage("adminsetup_acctinfo", "")
			msListingPage = "company_activation.aspx"
			If IsPostBack Then
				ReadForm()
				Select Case msCommandButton
					Case "Cancel"
						Cancel()
					Case Else
						Update()
				End Select
			End If

			Try
				' The folder size in bytes is divided by 1024*1024 to give megabytes, so 5,242,880
				' bytes shows as 5; any failure puts the exception message in its place.
				If u.FolderExists(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & CStr(s.CompanyKey), True) Then
					Dim fs As Object = Server.CreateObject("Scripting.FileSystemObject")
					Dim folder As Object = fs.getfolder(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & CStr(s.CompanyKey))
					Dim DirSize As Double = CDbl(folder.Size)
					msDiskSpace = FormatNumber(DirSize / (1024 * 1024))
				End If
			Catch ex As Exception
				msDiskSpace = ex.Message
			End Try

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			dv = d.ExecuteDataView("sptAttachmentGetCompanyList")
			' Size is a string column so that it can hold either a number of megabytes or the text
			' "File not found".
			dv.Table.Columns.Add("Size", GetType(System.String))

			Dim drv As DataRowView
			msKeys = ""
			For Each drv In dv
				msKeys &= drv("AttachmentKey") & "|"
				GetSize(drv)
			Next

			If msKeys.Length > 0 Then
				' Drops the trailing pipe so that splitting in Update yields no empty key.
				msKeys = Left(msKeys, msKeys.Length - 1)
			End If

			PageList.DataSource = dv
			PageList.DataBind()
			mlRecordCount = PageList.RecordCount

			With ctlFormButtons
				.AddButton("Delete Selected Files", "return confirm('Are you sure you want to delete the selected files?');")
				.AddButton("Cancel")
			End With

			With ctlFormTabs
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
				.Theme = CShort(mlTheme)
				.AddCrumb("Activation History", msListingPage)
				.AddCrumb("Attachment Files", "")
			End With

			AddField("Keys", msKeys)

		End Sub
		Protected Sub GetSize(ByRef row As DataRowView)
			Dim sFileName As String = u.OverrideNull(row("FileName"))
			Dim lAttachmentKey As Int64 = u.OverrideNull(row("AttachmentKey"), 0L)

			Dim sPath As String = u.GetAppSetting("FileRoot")
			Dim lSize As Int64 = 0
			Dim sSize As String

			' The file path is FileRoot\<CompanyKey>\Attachments\<AttachmentKey>.<extension>; if
			' the Attachments folder is missing, the path stays a folder, GetFile fails, and the
			' row is marked "File not found".
			If Not sPath.EndsWith("\") Then sPath &= "\"
			sPath &= CStr(s.CompanyKey) & "\Attachments\"
			If u.FolderExists(sPath) Then
				sPath &= lAttachmentKey.ToString & "." & u.FileExtension(sFileName)
			End If

			Try
				Dim fs As Object = CreateObject("Scripting.FileSystemObject")
				Dim fl As Object = fs.GetFile(sPath)
				lSize = CLng(fl.Size)
				sSize = FormatNumber(lSize / (1048576))    '1024 * 1024
			Catch ex As Exception
				sSize = "File not found"
			End Try
			row.BeginEdit()
			row("Size") = sSize
			row.EndEdit()
		End Sub
		Protected Function FormatLink(ByVal row As DataRowView) As String
			' Matches the exact text that GetSize writes, so changing one requires changing the
			' other; a missing file shows only its encoded name, while other files link to the
			' download page.
			Select Case u.OverrideNull(row("Size"))
				Case "File not found"
					Return Server.HtmlEncode(CStr(u.OverrideNull(row("FileName"))))
				Case Else
					Return "<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & CStr(u.OverrideNull(row("AttachmentKey"), 0L)), False) & """>" & Server.HtmlEncode(CStr(u.OverrideNull(row("FileName")))) & "</a>"
			End Select
		End Function
		Private Sub ReadForm()
			GetButton("Save", "CommandButton")
			msKeys = u.OverrideBlank(Request.Form("Keys"))
		End Sub
		Private Sub Update()
			Dim as_keys() As String = msKeys.Split("|"c)
			Dim sKey As String
			For Each sKey In as_keys
				' Only keys from the hidden field are checked, and a key whose CHK_ field is
				' unticked or absent is skipped.
				If u.CheckBoxBoolVal(Request.Form("CHK_" & sKey)) Then
					f.DeleteAttachment(CLng(sKey), s.CompanyKey, s.UserKey)
				End If
			Next
		End Sub
		Private Sub Cancel()
			Response.Redirect(msListingPage)
		End Sub
	End Class
End Namespace
