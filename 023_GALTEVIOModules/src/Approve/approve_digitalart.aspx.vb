' Runs one reviewer's pass over a digital art review. On each request it loads the approval header
' and the company's labels for the four status choices. On postback it removes an attachment,
' saves comments without checks, or validates and saves each item's status; on "Complete Review"
' it then finalizes and sends notification mail. Last, it binds the reply rows to PageList, and
' the Protected functions that take a DataRowView return the HTML for each row. miAllowApproval,
' mbAllSelected and mbItemRejected are set by GetData and Update and read later in the same
' request, so the call order in Page_Load matters.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient

Namespace Approve
Public Class approve_digitalart
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Comes from the ApprovalKey query value, with blank read as 0. Every query and every hidden
	''' field on this page is keyed by it.
	''' </summary>
	Protected mlApprovalKey As Long
	Protected miMode As Short
	Protected msSourceName As String
	Protected msApprovalComments As String = ""
	Protected msProjectName As String = ""
	Protected msSubject As String = ""
	Protected mdteDueDate As String = ""
	Protected msDescription As String = ""
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected mlUserKey As Long
	Protected mlCompanyKey As Long
	Protected msEditLink As String
	Protected msMessage As String
	Protected miAction As Long
	''' <summary>
	''' Copied from the approval's ViewOtherComments column. When False, FormatOtherComments returns
	''' an empty string without querying.
	''' </summary>
	Protected mbViewOtherComments As Boolean
	Protected mdvReplies As DataView
	Protected miApprovalOrderType As Short
	Protected mbMobile As Boolean
	''' <summary>
	''' Update sets this to True and clears it if any visible item has status 0. Its default is
	''' False, so FinalizeApproval does nothing unless Update has run first in the same request.
	''' </summary>
	Private mbAllSelected As Boolean
	''' <summary>
	''' Taken from the AllowApproval column. A value of 1 lets Update run and shows the Save
	''' Comments and Complete Review buttons. It stays 0 when GetData finds no row or a completed
	''' review, and 0 adds the "not the current approver" error.
	''' </summary>
	Protected miAllowApproval As Short
	protected usingWebDAV As Boolean = False

	''' <summary>
	''' These defaults hold unless GetDARApprovalOptions finds a company string for the matching
	''' option. Options 1 to 4 match status values 1 to 4 in ActionDD and ReplyStatusName.
	''' </summary>
	Protected msDARApprovalOption1 As String = "Approved As Is"
	Protected msDARApprovalOption2 As String = "Approved With Comments"
	Protected msDARApprovalOption3 As String = "See Comments and Resubmit"
	Protected msDARApprovalOption4 As String = "Rejected"
	''' <summary>
	''' Set by Update when any item is given status 4. FinalizeApproval then changes the email
	''' subject and skips the next-approver notice.
	''' </summary>
	Private mbItemRejected As Boolean

	#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	#End Region

	''' <summary>
	''' GetData and GetDARApprovalOptions run before the postback block because Update needs
	''' miAllowApproval. GetList runs after it, so the grid shows what was just saved.
	''' </summary>
	Private Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs) Handles MyBase.Load
		Me.ClientVendorAllowed = True

		InitPage("","")

		' A missing or blank mobile value becomes 0, which converts to False.
		mbMobile = u.OverrideBlank(Request.QueryString("mobile"), 0, "")
		mlApprovalKey = u.OverrideBlank(QS("ApprovalKey", False), 0, "")

		usingWebDAV = f.usingWebDAV( s.CompanyKey )

		GetData()
		GetDARApprovalOptions()
		' GetButton is passed the "Save" default and the "CommandButton" field name;
		' msCommandButton is then tested against the command names below.
		If IsPostBack Then
			GetButton("Save", "CommandButton")
			Select Case msCommandButton
				Case "RemoveAttachment"
					RemoveAttachment()
				Case "Save Comments"
					UpdateComments()
				' A plain "Save" command matches here and does nothing; the page is only rebuilt.
				Case "Save"
				' Any other command, "Complete Review" included, saves the statuses when the user
				' may approve. Only "Complete Review" then tries to finalize, and FinalizeApproval
				' itself refuses if Update found a missing status or comment.
				Case Else
					If miAllowApproval = 1 Then
						Update()
						If msCommandButton = "Complete Review" Then FinalizeApproval()
					End If
			End Select
		End If

		GetList()

		With ctlFormTabs
			If mbMobile Then
				.Visible = False
			Else
				.Theme = mlTheme
				' The section follows whether the session is a client/vendor login or staff.
				.CCSection = If(s.ClientVendorLogin, GALTEVIO.Framework.Controls.CCSection.Client, GALTEVIO.Framework.Controls.CCSection.Staff)
				.AddCrumb("Digital Art Review","")
			End If
		End With

		If miAllowApproval = 0 Then u.ErrorAdd("You are not the current approver of this review")

		'update the FormButtons control
		With ctlFormButtons
			' FinalizeApproval sets msStatus to "(Approved)" in the same request, so a finished
			' review renders without action buttons even though miAllowApproval is still 1.
			If miAllowApproval = 1 And msStatus <> "(Approved)" Then
				.AddButton("Save Comments")
				.AddButton("Complete Review")
			End If
			.StatusMsg = msStatus
		End With

		AddSecondButton()

		'hidden fields
		AddField("ApprovalKey", mlApprovalKey)
		' RemoveAttachment reads this field back on postback. It renders as 0, so a deletion only
		' targets an attachment if another value is posted in its place.
		AddField("AttachmentKey", 0)
	End Sub
	
	''' <summary>
	''' Called when no data is found, when the review is already complete, and after finalizing. It
	''' queues script that closes the browser window.
	''' </summary>
	Private Sub CloseForm()
		AddScript("WindowClose", "window.close();")
	End Sub	

	''' <summary>
	''' Applies four RowFilters in turn to the one view returned for sptStringCompanyGetList. For
	''' each StringID that matches, the first row's StringSingular replaces the default label; an ID
	''' with no row keeps its default.
	''' </summary>
	Private Sub GetDARApprovalOptions()
		'get the approval Dropdown Options Defined for the company
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		Dim dv As DataView = d.ExecuteDataView("sptStringCompanyGetList")
		If d.Populated Then

			dv.RowFilter = "StringID ='DARApprovalOption1' "
			If dv.Count > 0 Then msDARApprovalOption1 = dv.Item(0).Item("StringSingular")

			dv.RowFilter = "StringID ='DARApprovalOption2' "
			If dv.Count > 0 Then msDARApprovalOption2 = dv.Item(0).Item("StringSingular")

			dv.RowFilter = "StringID ='DARApprovalOption3' "
			If dv.Count > 0 Then msDARApprovalOption3 = dv.Item(0).Item("StringSingular")

			dv.RowFilter = "StringID ='DARApprovalOption4' "
			If dv.Count > 0 Then msDARApprovalOption4 = dv.Item(0).Item("StringSingular")

		End If
	End Sub

	''' <summary>
	''' Loads the header for this approval and user. A completed review or a missing row only sets
	''' msStatus and closes the window. In that case miAllowApproval stays 0, so no buttons are
	''' added and the approver error is also raised.
	''' </summary>
	Private Sub GetData()
		d.RemoveParameters(False)
		d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		row = d.ExecuteDataRow("sptApprovalGet")

		If d.Populated Then
			If u.OverrideNull(row.Item("Completed"), 0) = 1 Then
				msStatus = "Review Complete"
				CloseForm()
			Else
				' Both parts keep the separator even when null; for example, ProjectNumber "P12"
				' with a null name gives "P12 - ".
				msProjectName = u.OverrideNull(row.Item("ProjectNumber"), "") & " - " & u.OverrideNull(row.Item("ProjectName"), "")
				msSubject = u.OverrideNull(row.Item("Subject"), "")
				mdteDueDate = u.OverrideNull(row.Item("DueDate"), "")
				msDescription = u.OverrideNull(row.Item("Description"), "").Trim()
				mbViewOtherComments = u.DBBool(u.OverrideNull(row.Item("ViewOtherComments"), 0))
				' A null ApprovalOrderType becomes 1. Only the value 2 makes FinalizeApproval mail
				' the approvers listed by sptApprovalGetEmails.
				miApprovalOrderType = u.OverrideNull(row.Item("ApprovalOrderType"), 1)
				miAllowApproval = u.OverrideNull(row.Item("AllowApproval"), 0)
			End If
		Else
			msStatus = "No Data Returned"
			CloseForm()
		End If
	End Sub

	''' <summary>
	''' Binds every row from sptApprovalGetReply. Unlike Update and UpdateComments, it applies no
	''' Visible filter. DataBind still runs when nothing is returned, after the window-close script
	''' has been queued.
	''' </summary>
	Private Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)

		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataSource = d.ExecuteDataView("sptApprovalGetReply")

		If Not d.Populated Then
			msStatus = "No Data Returned"
			CloseForm()
		End If

		PageList.DataBind()
	End Sub

	''' <summary>
	''' Draft save: each visible row gets its posted comment and status with no checks. A status of
	''' 0 is stored as 0, whereas Update would store -1.
	''' </summary>
	Private Sub UpdateComments()
		Dim sComments As String
		Dim iStatus As Integer
		Dim bDataPopulated As Boolean

		d.RemoveParameters(False)
		d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		mdvReplies = d.ExecuteDataView("sptApprovalGetReply")

		' Only rows with Visible = 1 are written; other reply rows keep their stored values.
		mdvReplies.RowFilter = "Visible = 1"

		bDataPopulated = d.Populated

		If bDataPopulated Then

			For Each row As DataRowView In mdvReplies
				' Form fields are named after the reply key; for reply key 57 the fields are
				' Comments_57 and Reply_57.
				sComments = u.OverrideBlank(Request.Form.Item("Comments_" & row.Item("ApprovalItemReplyKey"))) ' Removed ToHTML because the save to the database adds html breaks.
				sComments = sComments.Trim()
				iStatus = u.OverrideBlank(Request.Form.Item("Reply_" & row.Item("ApprovalItemReplyKey")), 0, "")
				d.RemoveParameters(False)
				d.AddParameter("@ApprovalItemReplyKey", SqlDbType.Int, row.Item("ApprovalItemReplyKey"))
				d.AddParameter("@Status", SqlDbType.SmallInt, iStatus)
				d.AddParameter("@Comments", SqlDbType.Text, sComments.Length, sComments, 0, 0)
				d.ExecNonQuery("sptApprovalItemReplyUpdate")
			Next

		End If
	End Sub

	''' <summary>
	''' Validates and saves every visible row. Each row is always written: valid rows get the chosen
	''' status, and invalid rows get -1 with their comment text so that text is kept. Errors are
	''' raised through u.ErrorAdd, and FinalizeApproval checks them through u.ErrorCount.
	''' </summary>
	Private Sub Update()
		Dim iStatus as Integer
		Dim sComments As String
		Dim bSaveItem as Boolean

		d.RemoveParameters(False)
		d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
		d.AddParameter("@UserKey", s.UserKey, 0, 0)
		mdvReplies = d.ExecuteDataView("sptApprovalGetReply")

		mdvReplies.RowFilter = "Visible = 1"

		If d.Populated Then
			mbAllSelected = True

			For Each row As DataRowView In mdvReplies


				' A missing Reply_ field becomes 0, the "Select an approval status" choice.
				iStatus = u.OverrideBlank(Request.Form.Item("Reply_" & row.Item("ApprovalItemReplyKey")), 0, "")
				sComments = u.OverrideBlank(Request.Form.Item("Comments_" & row.Item("ApprovalItemReplyKey"))) ' Removed ToHTML because the save to the database adds html breaks.
				sComments = sComments.Trim()
				bSaveItem = True

				' Statuses 2 and 3 (options 2 and 3) need a comment. For example, status 3 with a
				' blank or all-space comment is stored as -1 and adds an error, but mbAllSelected
				' stays True.
				If iStatus = 2 Or iStatus = 3 Then
					If sComments.Length = 0 Then
						bSaveItem = False
						u.ErrorAdd("An item was found without a comment which is required for the approval status you selected.")
					End If
				End If

				' An unselected row blocks finalizing through mbAllSelected, and its status is
				' stored as -1.
				If iStatus = 0 Then
					bSaveItem = False
					mbAllSelected = False
				End If

				' A rejection is still saved normally; it only sets the flag that FinalizeApproval
				' reads.
				If iStatus = 4 Then
					mbItemRejected = True
				End If

				If bSaveItem Then
					d.RemoveParameters(False)
					d.AddParameter("@ApprovalItemReplyKey", SqlDbType.Int, row.Item("ApprovalItemReplyKey"))
					d.AddParameter("@Status", SqlDbType.SmallInt, iStatus)
					d.AddParameter("@Comments", SqlDbType.Text, sComments.Length, sComments, 0, 0)
					d.ExecNonQuery("sptApprovalItemReplyUpdate")
				Else
					d.RemoveParameters(False)
					d.AddParameter("@ApprovalItemReplyKey", SqlDbType.Int, row.Item("ApprovalItemReplyKey"))
					d.AddParameter("@Status", SqlDbType.SmallInt, -1)
					d.AddParameter("@Comments", SqlDbType.Text, sComments.Length, sComments, 0, 0)
					d.ExecNonQuery("sptApprovalItemReplyUpdate")
				End If

			Next
		End If

		' Added once after the loop, however many rows were left unselected.
		If mbAllSelected = False Then u.ErrorAdd("You must select an approval status for each item")
	End Sub

	''' <summary>
	''' Runs only after Update in the same request, and only if every item had a status and no
	''' validation error was raised. It then updates the approval status and mails the update list.
	''' If nothing was rejected and the order type is 2, it also mails the approvers.
	''' </summary>
	Private Sub FinalizeApproval()
		Dim dv As DataView
		Dim drv As DataRowView
		Dim oRow As DataRow
		Dim moSMTP As GALTEVIO.Framework.SMTP
		Dim sProjectNumber As String = ""
		Dim sProjectName As String = ""
		Dim sOriginatorEmail As String = ""
		Dim sOriginatorName As String = ""

		If (mbAllSelected = True) And (u.ErrorCount = 0) Then

				' Fetched again with only the approval key, to get the project name and number for
				' subjects. When nothing is returned, both stay empty and the subject ends in " -
				' - ".
				d.RemoveParameters(False)
				d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
				oRow=d.ExecuteDataRow("sptApprovalGet")
				If d.Populated Then
					sProjectName=u.OverrideBlank(oRow.Item("ProjectName"))
					sProjectNumber=u.OverrideBlank(oRow.Item("ProjectNumber"))
				End If


			d.RemoveParameters(False)
			d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
			d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
			d.ExecNonQuery("sptApprovalUpdateStatus")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
			dv=d.ExecuteDataView("sptApprovalUpdateListGetList")
			' Only list entries with SendUpdateTo above 0 and an email address receive the
			' completion mail.
			dv.RowFilter="SendUpdateTo > 0 And Email IS NOT NULL "
			If dv.Count > 0 Then
				moSMTP=new GALTEVIO.Framework.SMTP(s, Nothing)

				' The body is rendered from email_review.aspx with ShowComments=1 and Action=3. If
				' GetBodyFromPage returns False, no completion mail is sent.
				If moSMTP.GetBodyFromPage(s.CompanyKey, "projectreview",  u.BuildLink("email_review.aspx", "ShowComments=1&UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&ApprovalKey=" & mlApprovalKey & "&Action=3", False), False, True) Then

						For Each drv In dv
							moSMTP.AddTo(u.OverrideNull(drv.Item("Email")), "")
						Next

						If mbItemRejected Then
							moSMTP.Subject="One or more review items have been rejected for " & sProjectNumber & " - " & sProjectName
						Else
							moSMTP.Subject="A Review has been completed for " & sProjectNumber & " - " & sProjectName
						End If

						' Uses the current user's email, or the system sender when that is blank.
						moSMTP.From=u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
						moSMTP.SendMail("", "", 0)

				End If

			End If

			If Not mbItemRejected Then
				' A new SMTP object is created, so the update-list recipients do not carry over
				' into the approver notice.
				moSMTP=New GALTEVIO.Framework.SMTP(s, Nothing)

				If miApprovalOrderType = 2 Then
					Dim dvApprovers As DataView
					d.RemoveParameters(False)
					d.AddParameter("@ApprovalKey", SqlDbType.Int, mlApprovalKey)
					dvApprovers=d.ExecuteDataView("sptApprovalGetEmails")
					If d.Populated Then
						' This notice uses Action=1 and no ShowComments, and each recipient is
						' addressed by first and last name.
						If moSMTP.GetBodyFromPage(s.CompanyKey, "projectreview", u.BuildLink("email_review.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&ApprovalKey=" & mlApprovalKey & "&Action=1", False), False, True) Then

							For Each drv In dvApprovers
								moSMTP.AddTo(u.OverrideNull(drv.Item("Email")), u.OverrideNull(drv.Item("FirstName"))  & " " & u.OverrideNull(drv.Item("LastName")))
							Next

							moSMTP.From = u.OverrideBlank(s.SystemEmail("system@mail.example"))
							moSMTP.Subject = "For Your Review - " & sProjectNumber & " - " & sProjectName
							moSMTP.SendMail("", "", 0)

						End If
					End If
				End If
			End IF

			' Read by Page_Load after this returns, so no action buttons are rendered.
			msStatus="(Approved)"

			CloseForm()

		End If

	End Sub

	''' <summary>
	''' Encodes the text before turning CRLF into &lt;br&gt;, so the inserted tags are not escaped.
	''' An empty description gives no table row at all.
	''' </summary>
	Protected Function FormatDescription(ByVal row As DataRowView) As String

		If u.OverrideNull(row.Item("Description")).Length > 0 Then
			Return  "<tr><td class=""formlabel"">" & Replace(HttpUtility.HtmlEncode(row.Item("Description")), vbCrLf, "<br>") & "</td></tr>"
		End If

		Return ""

	End Function

	''' <summary>
	''' Chooses the link style from the row. A non-empty URL forces type 1; otherwise FileType is
	''' used, defaulting to 2. With WebDAV active and type above 1, links point at attachment
	''' downloads or WebDAV paths; otherwise each FileType gets its own popup or page. Image
	''' extensions get a thumbnail row before the name row. Any exception returns an empty string.
	''' </summary>
	Protected Function FormatLink(ByVal row As DataRowView) As String

		Dim sOutput As String
		Dim iFileType As Integer = 2	' default = file
		Dim sItemTypeString As String = ""

		Try
			If u.OverrideNull(row.Item("URL")).Length > 0 Then
				iFileType = 1
			Else
				iFileType = u.OverrideNull(row.Item("FileType"), 2)	' default is 2 = File
			End If

			' Null sizes become 0 and are passed as-is to OpenWindow for types 2 to 4.
			Dim lWindowHeight As Long = u.OverrideNull(row.Item("WindowHeight"), 0)
			Dim lWindowWidth As Long = u.OverrideNull(row.Item("WindowWidth"), 0)

			'New DAM code
			If usingWebDAV And iFileType > 1 Then
				' An AttachmentType of 0 keeps the attachment download pages; any other value
				' builds a WebDAV file link.
				If u.OverrideNull(row.Item("AttachmentType"), 0) = 0 Then

					Select Case UCase(u.FileExtension(row.Item("FileName")))
						Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"

							sOutput = sOutput & "<tr><td colspan=2 class=""formlabel"">"
							sOutput = sOutput & "<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row.Item("AttachmentKey"), False) & """ target=""_new"">"
							sOutput = sOutput & "<img border=0 src=""" & ThumbnailPage(row) & """></a>"
							sOutput = sOutput & "</td></tr>"

						Case Else
					End Select

					sOutput = sOutput & "<tr><td  colspan=2 class=""formlabel"" height=30>"
					sOutput = sOutput & "<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row.Item("AttachmentKey"), False) & """ target=""_new"">"
					sOutput = sOutput & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(row.Item("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("ItemName")) & "</a>"
					sOutput = sOutput & "</td></tr>"
					
				Else

					Dim webdav As New GALTEVIO.Framework.WebDAV(s.UserKey, s.CompanyKey, Server, Nothing, u.OverrideNull(row.Item("ProjectKey"), 0), "", 0)
					' The link is the item's WebDAV folder path plus the file name made safe for
					' the server. It carries an a= query value with the encrypted
					' "UserKey|CompanyKey" pair.
					Dim sNewLink as String = webdav.pathEndsWith( webdav.getFullPath( u.OverrideNull( row.Item("WebDavRelativePath") ), True ), False ) & _
						GALTEVIO.Framework.WebDAV.safeFileName( u.OverrideNull( row.Item("FileName") ), webdav.serverOptions ) & _
						"?a=" & u.Encrypt( s.UserKey & "|" & s.CompanyKey, True, False, False )

					Select Case UCase(u.FileExtension(row.Item("FileName")))

						Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
							' sNewLink already carries a query string, so the size values are
							' appended with &.
							Dim thumbnailurl As String = sNewLink & "&width=200&height=200"


							sOutput = sOutput & "<tr><td colspan=2 class=""formlabel"">"
							sOutput = sOutput & "<a href=""" & HttpUtility.HtmlAttributeEncode(sNewLink) & """ target=""_new"">"
							sOutput = sOutput & "<img border=0 src=""" & HttpUtility.HtmlAttributeEncode(thumbnailurl) & """></a>"
							sOutput = sOutput & "</td></tr>"

						Case Else
					End Select

					sOutput = sOutput & "<tr><td  colspan=2 class=""formlabel"" height=30>"
					sOutput = sOutput & "<a href=""" & HttpUtility.HtmlAttributeEncode(sNewLink) & """ target=""_new"">"
					sOutput = sOutput & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(row.Item("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("ItemName")) & "</a>"
					sOutput = sOutput & "</td></tr>"

				End If

			Else

				' Type 1 opens the URL in a 600 by 800 popup. Types 2 and 3 differ only in that 2
				' downloads from the name link while 3 opens the viewer. Type 4 opens a popup
				' without scrollbars and no thumbnail, and type 5 opens attachment_view.aspx. Any
				' other value matches no case, so sOutput is returned unassigned.
				Select Case iFileType
					Case 1
						sOutput = sOutput & "<tr><td  colspan=1  class=""formlabel"" height=30>"
						If InStr(u.OverrideNull(row.Item("URL")), "://") = 0 Then
							sOutput = sOutput & "<a href=""javascript:OpenWindow(600, 800, 'http://"
						Else
							sOutput = sOutput & "<a href=""javascript:OpenWindow(600, 800, '"
						End If
						sOutput = sOutput & ScriptArgument(u.OverrideNull(row.Item("URL"))) & "');"">" & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("URLName")) & "</a>"
						sOutput = sOutput & "</td></tr>"
						sOutput = sOutput & "<tr><td colspan=2 class=""formlabel"">" & Replace(HttpUtility.HtmlEncode(row.Item("ItemName")), vbCrLf, "<br>") & "</td></tr>"
					Case 2
						Select Case UCase(u.FileExtension(row.Item("FileName")))
							Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
								sOutput = sOutput & "<tr><td colspan=2 class=""formlabel"">"
								sOutput = sOutput & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & ViewItemPage(row) & "');"">"
								sOutput = sOutput & "<img border=0 src=""" & ThumbnailPage(row) & """></a>"
								sOutput = sOutput & "</td></tr>"
							Case Else
						End Select
						sOutput = sOutput & "<tr><td  colspan=1 class=""formlabel"" height=30>"
						sOutput = sOutput & "<a href=""" & DownloadPage(row) & """ target=""_new"">"
						sOutput = sOutput & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(row.Item("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("ItemName")) & "</a>"
						sOutput = sOutput & "</td></tr>"
					Case 3
						Select Case UCase(u.FileExtension(row.Item("FileName")))
							Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
								sOutput = sOutput & "<tr><td colspan=2 class=""formlabel"">"
								sOutput = sOutput & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & ViewItemPage(row) & "');"">"
								sOutput = sOutput & "<img border=0 src=""" & ThumbnailPage(row) & """></a>"
								sOutput = sOutput & "</td></tr>"
							Case Else
						End Select
						sOutput = sOutput & "<tr><td  colspan=2 class=""formlabel"" height=30>"
						sOutput = sOutput & "<a href=""javascript:OpenWindow(" & lWindowHeight & ", " & lWindowWidth & ", '" & ViewItemPage(row) & "');"">"
						sOutput = sOutput & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(row.Item("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("ItemName")) & "</a>"
						sOutput = sOutput & "</td></tr>"
					Case 4
						sOutput = sOutput & "<tr><td  colspan=1 class=""formlabel"" height=30>"
						sOutput = sOutput & "<a href=""javascript:OpenWindowNoScrollbar(" & lWindowHeight & ", " & lWindowWidth & ", '" & ViewItemPage(row) & "');"">"
						sOutput = sOutput & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(row.Item("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("ItemName")) & "</a>"
						sOutput = sOutput & "</td></tr>"
					Case 5
						sOutput = sOutput & "<tr><td  colspan=1 class=""formlabel"" height=30>"
						sOutput = sOutput & "<a href=""" & u.BuildLink("../commonpages/attachment_view.aspx", "AttachmentKey=" & row.Item("AttachmentKey"), False) & """ target=""_new"">"
						sOutput = sOutput & "<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(row.Item("FileName"), "")) & "&nbsp;&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row.Item("ItemName")) & "</a>"
						sOutput = sOutput & "</td></tr>"
				End Select

			End If

			Return sOutput

		Catch ex As Exception
			Return ""

		End Try
	End Function

	''' <summary>
	''' The value ends up inside a javascript: URL inside an href attribute. It is escaped in
	''' reverse of how the browser decodes it: JavaScript string escaping first, then % as %25 so
	''' URL decoding cannot change it, then attribute encoding. For example, "a%20b" is written as
	''' "a%2520b" and reaches OpenWindow as "a%20b".
	''' </summary>
	Private Function ScriptArgument(ByVal sValue As String) As String
		Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(sValue).Replace("%", "%25"))
	End Function

	''' <summary>
	''' Rows with an AttachmentKey above 0 use the attachment thumbnail. Otherwise the row's
	''' FileVersionKey is compared with the file's CurrentVersionKey: a mismatch links to that exact
	''' version, and a match links by FileKey. For example, version 40 when the current version is
	''' 42 gives FileVersionKey=40. ViewItemPage and DownloadPage use the same rule.
	''' </summary>
	Private Function ThumbnailPage(ByRef row As DataRowView) As String
		If u.OverrideNull(row("AttachmentKey"), 0) > 0 Then
			ThumbnailPage = u.BuildLink("../commonpages/attachment_thumbnail.aspx", "AttachmentKey=" & row.Item("AttachmentKey"), False)
		Else
			Dim file As New GALTEVIO.Modules.DigitalAssets.File(s)
			Dim lFileVersionKey As Long = u.OverrideNull(row.Item("FileVersionKey"), 0)
			Dim lFileKey As Long = u.OverrideNull(row.Item("FileKey"), 0)
			file.GetFileVersion(lFileVersionKey, s.UserKey)
			If file.CurrentVersionKey <> lFileVersionKey Then
				ThumbnailPage = u.BuildLink("../da/file_thumbnail.aspx", "FileVersionKey=" & lFileVersionKey, False)
			Else
				ThumbnailPage = u.BuildLink("../da/file_thumbnail.aspx", "FileKey=" & lFileKey, False)
			End If
		End If
	End Function

	''' <summary>
	''' Same choice as ThumbnailPage, but every link also carries the ApprovalItemKey.
	''' </summary>
	Private Function ViewItemPage(ByRef row As DataRowView) As String
		If u.OverrideNull(row("AttachmentKey"), 0) > 0 Then
			ViewItemPage = u.BuildLink("../projectreview/view_item.aspx", "ApprovalItemKey=" & row.Item("ApprovalItemKey"), False)
		Else
			Dim file As New GALTEVIO.Modules.DigitalAssets.File(s)
			Dim lFileVersionKey As Long = u.OverrideNull(row.Item("FileVersionKey"), 0)
			Dim lFileKey As Long = u.OverrideNull(row.Item("FileKey"), 0)
			file.GetFileVersion(lFileVersionKey, s.UserKey)
			If file.CurrentVersionKey <> lFileVersionKey Then
				ViewItemPage = u.BuildLink("../da/file_view.aspx", "FileVersionKey=" & lFileVersionKey & "&ApprovalItemKey=" & row.Item("ApprovalItemKey"), False)
			Else
				ViewItemPage = u.BuildLink("../da/file_view.aspx", "FileKey=" & lFileKey & "&ApprovalItemKey=" & row.Item("ApprovalItemKey"), False)
			End If
		End If
	End Function

	Private Function DownloadPage(ByRef row As DataRowView) As String
		If u.OverrideNull(row.Item("AttachmentKey"), 0) > 0 Then
			DownloadPage = u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & row.Item("AttachmentKey"), False)
		Else
			Dim file As New GALTEVIO.Modules.DigitalAssets.File(s)
			Dim lFileVersionKey As Long = u.OverrideNull(row.Item("FileVersionKey"), 0)
			Dim lFileKey As Long = u.OverrideNull(row.Item("FileKey"), 0)
			file.GetFileVersion(lFileVersionKey, s.UserKey)
			If file.CurrentVersionKey <> lFileVersionKey Then
				DownloadPage = u.BuildLink("../da/file_download.aspx", "FileVersionKey=" & lFileVersionKey, False)
			Else
				DownloadPage = u.BuildLink("../da/file_download.aspx", "FileKey=" & lFileKey, False)
			End If
		End If
	End Function

	''' <summary>
	''' Builds the "Comments From Others" section from this item's replies, leaving out the current
	''' user's. Only replies with a comment or a status above 0 are included, separated by two line
	''' breaks, each with its attachments. When none qualify, sResults is never assigned and Nothing
	''' is returned.
	''' </summary>
	Protected Function FormatOtherComments(ByVal row As DataRowView) As String
		Dim sReply As StringBuilder
		Dim sResults As String
		Dim dv As DataView
		Dim drv As DataRowView

		If mbViewOtherComments Then
			sReply = New StringBuilder()
			d.RemoveParameters(False)
			d.AddParameter("@ApprovalItemKey", row.Item("ApprovalItemKey"), 0, 0)
			dv = d.ExecuteDataView("sptApprovalItemReplyGetList")
			If d.Populated Then

				dv.RowFilter = "UserKey <> " & s.UserKey

				For Each drv In dv

					If u.OverrideNull(drv.Item("Comments")).Length > 0 Or drv.Item("Status") > 0 Then
						If sReply.Length > 0 Then sReply.Append("<BR><BR>")
						' The status label comes from ReplyStatusName, so company labels appear
						' here as well.
						sReply.Append("<b>" & HttpUtility.HtmlEncode(drv.Item("UserName")) & " (" & ReplyStatusName(drv.Item("Status")) & ")</b>")

						If u.OverrideNull(drv.Item("Comments")).Length > 0 Then
							sReply.Append("<br>" & u.ToHTML(drv.Item("Comments"), Nothing))
						End If

						sReply.Append(FormatClientAttachments(drv.Item("ApprovalItemReplyKey")))
					End If

				Next

				If sReply.Length > 0 Then
					sResults = "<tr><td class='formsectionheader' height='20'>Comments From Others</td></tr>" & _
					  "<tr><td class=""formlabel"">" & sReply.ToString() & "</td></tr>"
				End If

			Else
				sResults = ""
			End If

		Else
			sResults = ""
		End If

		Return sResults

	End Function

	''' <summary>
	''' A read-only attachment list for another user's reply: a download icon and name per file,
	''' each after a &lt;BR&gt;. An empty string is returned when there are none.
	''' </summary>
	Protected Function FormatClientAttachments(ByVal lApprovalItemReplyKey As Long) As String

		Dim sResults As New StringBuilder
		Dim dvAttachments As DataView
		Dim drvAttachments As DataRowView

		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", "ApprovalItemReply", 0, 0)
		d.AddParameter("@EntityKey", lApprovalItemReplyKey, 0, 0)
		dvAttachments = d.ExecuteDataView("sptAttachmentGetEntityList")
		If d.Populated Then
			' they have attachments so lets list them
			For Each drvAttachments In dvAttachments
				sResults.Append("<BR>")
				sResults.Append("<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & drvAttachments.Item("AttachmentKey"), False) & """>")
				sResults.Append("<img src=""../images/" & mlTheme & "/da_list_download.gif"" border=0 align=absmiddle></a>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(drvAttachments.Item("FileName"), "")))
			Next

		End If

		Return sResults.ToString()
	End Function

	''' <summary>
	''' The current user's attachment cell. The "Add My Own Attachment" link is always present, and
	''' each existing file gets a delete icon that calls RemoveAttachment with its key, followed by
	''' a download link.
	''' </summary>
	Protected Function FormatAttachments(ByVal row As DataRowView) As String

		Dim sResults As New StringBuilder
		Dim dv As DataView

		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", "ApprovalItemReply", 0, 0)
		d.AddParameter("@EntityKey", row.Item("ApprovalItemReplyKey"), 0, 0)
		dv = d.ExecuteDataView("sptAttachmentGetEntityList")

		sResults.Append("<a class=""ul"" href='javascript:AddAttachment(" & row.Item("ApprovalItemReplyKey") & ")'>Add My Own Attachment</a>")

		If d.Populated Then
			sResults.Append ("<BR>")

			For Each drv As DataRowView In dv
				sResults.append ("<BR>")
				sResults.append("<a href='javascript:RemoveAttachment(" & drv.Item("AttachmentKey") & ")'>")
				sResults.append("<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0 align=absmiddle></a>&nbsp;")

				sResults.append("<a href=""" & u.BuildLink("../commonpages/attachment_download.aspx", "AttachmentKey=" & drv.Item("AttachmentKey"), False) & """ target=""_new"">")
				sResults.append("<img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(u.OverrideNull(drv.Item("FileName"), "")) & "</a>")
			Next
		End If

		Return "<tr><td class=""formlabel"">" & sResults.ToString() & "</td></tr>"

	End Function

	Protected Sub RemoveAttachment()
		Dim lAttachmentKey As Long
		' A blank posted key becomes 0 before it is passed on with the company and user keys.
		lAttachmentKey = u.OverrideBlank(Request.Form("AttachmentKey"), 0, "")
		f.DeleteAttachment(lAttachmentKey, s.CompanyKey, s.UserKey)
	End Sub

	''' <summary>
	''' Maps stored status 0 to 4 to a label. Other values, such as the -1 that Update stores for
	''' invalid items, match no case and return Nothing.
	''' </summary>
	Public Function ReplyStatusName(ByVal lStatusFlag As Long) As String

		Select Case lStatusFlag
			Case 0
				Return "Awaiting Response"
			Case 1
				Return msDARApprovalOption1
			Case 2
				Return msDARApprovalOption2
			Case 3
				Return msDARApprovalOption3
			Case 4
				Return msDARApprovalOption4
		End Select

	End Function

	''' <summary>
	''' Builds the status dropdown options 0 to 4, using the same labels as ReplyStatusName. The
	''' markup and the row's ReplyStatus (0 when null) are then passed to u.DDSetSelected.
	''' </summary>
	Protected Function ActionDD(ByVal row As DataRowView) As String

		Dim sOutput As String

		sOutput = "<option value=0>Select an approval status</option>"
		sOutput = sOutput &	"<option value='1'>" & msDARApprovalOption1 & "</option>" 'Approved As Is
		sOutput = sOutput & "<option value='2'>" & msDARApprovalOption2 & "</option>" 'Approved With Comments
		sOutput = sOutput & "<option value='3'>" & msDARApprovalOption3 & "</option>" 'See Comments and Resubmit
		sOutput = sOutput & "<option value='4'>" & msDARApprovalOption4 & "</option>" 'Rejected

		Return u.DDSetSelected(sOutput, u.OverrideNull(row.Item("ReplyStatus"), 0))
	End Function
End Class
End Namespace
