' Renders an approval summary page from an approval key, a user key, a company key and an action
' code. Page_Load checks those keys and GetData loads the approval header into fields. An action
' code then picks the message and edit link, and GetList binds the approval's items to PageList.
' The DataRowView functions turn one item row each into HTML table rows, and OtherComments depends
' on mbViewOtherComments, which GetData sets. The shared data object d has its parameters cleared
' before every query.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System
Imports System.Web
Imports System.Text
Imports System.Drawing.Color

Namespace ProjectReview

Public Class email_review
	Inherits Page

	Protected mlApprovalKey As Long
	Protected miMode As Short

	Protected msSourceName As String
	Protected msApprovalComments As String
	Protected msProjectName As String
	Protected msSubject As String
	Protected mdteDueDate As String
	Protected msDescription As String
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected mlProjectKey As Long
	Protected mlUserKey As Long
	Protected mlCompanyKey As Long
	''' <summary>
	''' Stays empty unless the action is 1 or 3.
	''' </summary>
	Protected msEditLink As String
	Protected msMessage As String
	''' <summary>
	''' Action code from the link: 1 revise, 2 recalled, 3 approved.
	''' </summary>
	Protected miAction As Long
	''' <summary>
	''' Stays False when no approval row is found, which turns OtherComments off.
	''' </summary>
	Protected mbViewOtherComments As Boolean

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
		' keys are read from that link alone, never from a plain query string or a post.
		If IsPostBack Then Exit Sub
		' Cleared before the QS reads below so that they use this setting.
		DualModeQS = False
		mlUserKey = u.OverrideBlank(QS("UserKey", False), 0L, "")
		mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0L, "")
		mlApprovalKey = u.OverrideBlank(QS("ApprovalKey", False), 0L, "")
		miAction = u.OverrideBlank(QS("Action", False), 0L, "")

		' Any missing or zero key stops the page here, so the fields stay blank and no list is
		' bound.
		If mlUserKey = 0 Or mlCompanyKey = 0 Or mlApprovalKey = 0 Then Exit Sub

		s.Load("user", mlUserKey, False)
		' The approval is read only when the company in the link matches the company loaded for
		' the user.
		If mlCompanyKey <> s.CompanyKey Then Exit Sub

		' Runs before the action switch because case 3 puts mlProjectKey into its link.
		GetData()

		' Action codes other than 1 to 3 leave both the message and the link empty.
		Select Case miAction
			Case 1 'revise
				' With ApprovalKey 42 the inner query is
				' "ContentSource=../approval/approve_digitalart.aspx&ApprovalKey=42".
				msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../approval/approve_digitalart.aspx&ApprovalKey=" & mlApprovalKey, False)
				msMessage = "The following items have been sent to you for your approval"
			Case 2 ' recalled
				msMessage = "The following Digital Art Review has been recalled"
			Case 3 'approved
				msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../projectreview/review_detail.aspx&ProjectKey=" & mlProjectKey & "&ApprovalKey=" & mlApprovalKey, False)
				msMessage = "The following Digital Art Review has been completed"
		End Select

		' FormatLink uses mlTheme in its icon path, so it is set before the list is bound.
		mlTheme = s.Theme
		msStyle = "../styles.aspx?CK=" & s.CompanyKey
		GetList()
	End Sub

	Private Sub GetData()
		' Clears parameters left on d by an earlier query.
		d.RemoveParameters(False)
		d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
		row = d.ExecuteDataRow("sptApprovalGet")
		If d.Populated Then

			mlProjectKey = u.OverrideNull(row("ProjectKey"), 0L)
			' If both parts are null, the result is " - ".
			msProjectName = u.OverrideNull(row("ProjectNumber"), "") & " - " & u.OverrideNull(row("ProjectName"), "")
			msSubject = u.OverrideNull(row("Subject"), "")
			mdteDueDate = u.OverrideNull(row("DueDate"), "")
			msDescription = u.OverrideNull(row("Description"), "").Trim
			mbViewOtherComments = u.DBBool(u.OverrideNull(row("ViewOtherComments"), 0L))

		End If
	End Sub

	Private Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@ApprovalKey", mlApprovalKey, 0, 0)
		' The item list is fetched by the same approval key as the header.
		PageList.DataSource = d.ExecuteDataView("sptApprovalItemGetList")
		PageList.DataBind()
	End Sub

	Protected Function FormatDescription(ByVal row As DataRowView) As String
		If u.OverrideNull(row("Description")).Length > 0 Then
			' Encoding comes before the CRLF replacement, so only the inserted breaks are markup.
			' For example, "A<B" CRLF "C" becomes "A&lt;B<br>C".
			Return "<tr><td class=""formlabel"">" & Replace(HttpUtility.HtmlEncode(row("Description")), Chr(13) & Chr(10), "<br>") & "</td></tr>"
		Else
			Return ""
		End If
	End Function

	Protected Function FormatLink(ByVal row As DataRowView) As String
		Dim sb As String = ""
		'If the file is an image, show a thumbnail of it
		If u.OverrideNull(row("AttachmentKey"), 0L) > 0 Then
			' Upper-casing lets "photo.jpg" match JPG. Attachments with other extensions add
			' nothing.
			Dim sExt As String = UCase(u.FileExtension(row("FileName")))
			Select Case sExt
				Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
					sb &= "<tr><td class=""formlabel"">"
					sb &= "<img border=0 src=""" & u.BuildLink("../commonpages/attachment_thumbnail.aspx", "CompanyKey=" & s.CompanyKey & "&AttachmentKey=" & row("AttachmentKey"), False) & """>"
					sb &= "</td></tr>"
			End Select
		End If

		'Build the link	below the image
		If u.OverrideNull(row("URL")).Length > 0 Then
			sb &= "<tr><td class=""formlabel"" height=30>"

			'Add a protocol if one is not included
			If InStr(row("URL"), "://") = 0 Then
				sb &= "<a href=""http://"
			Else
				sb &= "<a href="""
			End If

			'Add the rest
			sb &= HttpUtility.HtmlEncode(row("URL")) & """ target=""_new""><img src=""../images/" & mlTheme & "/icon_view.gif"" border=0 align=absmiddle>&nbsp;&nbsp;" & HttpUtility.HtmlEncode(row("URLName")) & "</a>"
			sb &= "</td></tr>"
		End If
		' Returns an empty string when the row has neither an image attachment nor a URL.
		Return sb
	End Function

	Protected Function OtherComments(ByVal row As DataRowView) As String
		If mbViewOtherComments Then
			Dim dv As DataView
			Dim sb As New StringBuilder
			Dim r As DataRowView

			' Get current reply listing

			d.RemoveParameters(False)
			' Runs one query per item row.
			d.AddParameter("@ApprovalItemKey", row("ApprovalItemKey"), 0, 0)
			dv = d.ExecuteDataView("sptApprovalItemReplyGetList")

			If d.Populated Then
				For Each r In dv
					'Show the user's comments (if any) and their status
					If u.OverrideNull(r("Comments")).Length > 0 Or r("Status") > 0 Then
						If sb.Length > 0 Then sb.Append("<BR>")
						sb.Append("<b>" & r("UserName") & "</b> (" & ReplyStatusName(r("Status")) & ")")
						If u.OverrideNull(r("Comments")).Length > 0 Then sb.Append("<br>" & u.ToHTML(r("Comments"), Nothing))
					End If
				Next r

				If sb.Length > 0 Then
					OtherComments = "<tr><td class=""formlabel"">" & sb.ToString & "</td></tr>"
				End If
			Else
				OtherComments = ""
			End If
		Else
			OtherComments = ""
		End If
	End Function

	''' <summary>
	''' Values outside 0 to 4 match no case and return Nothing.
	''' </summary>
	Public Function ReplyStatusName(ByVal lStatusFlag As Long) As String
		Select Case lStatusFlag
			Case 0 'Awaiting Response
				Return "Awaiting Response"
			Case 1 'Approved As Is (default)
				Return "Approved As Is"
			Case 2 'Approved With Comments
				Return "Approved With Comments"
			Case 3 'See Comments and Resubmit
				Return "See Comments and Resubmit"
			Case 4 'Rejected
				Return "Rejected"
		End Select
	End Function

End Class

End Namespace
