' Builds the email sent for one review comment. Page_Load reads the message, the recipient key and
' the comment key from io when its filler field is "X", and from emailData otherwise. It collects
' the users mentioned in the comment as emailRecipients and loads one deliverable and round row
' for the requested rounds through a session temp table. When the comment is a reply, it renders
' that reply and loads the parent comment's text. generateFileURLs must run before getComments,
' which filters the comments view it sets.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports System.Array
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns

Public Class review_each_comment
	Inherits EmailBase

#Region "Members"

	''' <summary>
	''' Computed when the page object is created: five days from now, in server local time, as a
	''' string.
	''' </summary>
	Dim expiresTime As String = DateTime.Now.AddDays(5).ToString
	Dim notifyUserTimeZoneIndex As Integer

	Protected arr As ArrayList
	Protected message As String
	Protected replyMessage As String
	Protected parentMessage As String

	''' <summary>
	''' Used for time zone lookup and in the no-login edit link.
	''' </summary>
	Protected notifyUserKey As Long
	Protected reviewCommentKey As Long
	Protected emailRecipients As Array
	Protected allPages As ArrayList
	Protected comments As DataView

	''' <summary>
	''' Both are loaded only for replies. reviewCommentRow is also loaded for a top-level comment
	''' when the key is above zero.
	''' </summary>
	Private reviewCommentRow As DataRow
	Private parentCommentRow As DataRow

#End Region

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		'we want to keep these items on the page to a minimum

		If Not Me.initRequest(True) Then
			Me.setResponseAccessDenied()
			responseEnd()
			Return
		End If

		'here we need to fix the difference between direct calls from us (emailData)  and  calls from our backend (io)
		Dim x As ASObject
		' Selects which source supplies message, emailUserKey and ReviewCommentKey.
		If u.OverrideBlank(io("filler")) = "X" Then
			x = io
		Else
			x = emailData
		End If

		Me.message = u.OverrideBlank(x("message"))
		Me.notifyUserKey = u.OverrideBlank(x("emailUserKey"), 0)
		Me.reviewCommentKey = u.OverrideBlank(x("ReviewCommentKey"), 0)
		' Runs before the temp table exists. A key of 0 or less yields an empty array.
		Me.emailRecipients = getEmailRecipients(Me.reviewCommentKey)
		Dim r As New Rights(Me.notifyUserKey)
		notifyUserTimeZoneIndex = r.TimeZoneIndex

		' Keeps the connection open so the temp table survives until the final SELECT.
		d.AutoCloseConnection = False

		Dim roundKeys As Array = u.OverrideBlank(io("roundKeys")).Replace("|", ",").Split(",")
		Dim s As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, s)

		For Each element In roundKeys
			d.RemoveParameters()
			d.AddParameter("@rrKey", u.OverrideBlank(element, 0))
			s = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
			d.ExecNonQuery(CommandType.Text, s)
		Next

		' The logged-in userKey is returned as the AssignedUserKey column. generateFileURLs then
		' requests comments for that user. TOP 1 keeps only a single row, and TimeZoneIndex comes
		' from the deliverable owner.
		d.RemoveParameters()
		d.AddParameter("@assignedUserKey", Me.userKey)

		s = " SELECT TOP 1 d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, "
		s += " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, AssignedUserKey = @assignedUserKey"
		s += " FROM tReviewDeliverable d (NOLOCK)  "
		s += " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  "
		s += " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  "
		s += " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  "
		s += " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  "
		s += " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
		s += " AND s.Entity = 'tReviewRound' "

		Me.arr = d.ExecuteArrayList(CommandType.Text, s)

		If arr.Count = 0 Then
			responseEnd()
		End If

		Me.replyMessage = ""
		Me.parentMessage = ""

		' Fetches the comment with its author's TimeZoneIndex.
		If u.OverrideBlank(Me.reviewCommentKey, 0) > 0 Then
			s = "SELECT rc.*, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex from tReviewComment rc (NOLOCK) LEFT OUTER JOIN tUser u (NOLOCK) on rc.UserKey = u.UserKey where  rc.ReviewCommentKey = " & Me.reviewCommentKey.ToString()
			d.RemoveParameters()
			Me.reviewCommentRow = d.ExecuteDataRow(CommandType.Text, s)
			Dim parentCommentKey As Long = 0
			If Me.reviewCommentRow IsNot Nothing Then parentCommentKey = u.OverrideBlank(Me.reviewCommentRow("ParentCommentKey"), 0)
			' A reply is a comment whose ParentCommentKey is above zero and differs from its own
			' key. For example, comment 50 with parent 12 renders comment 50 into replyMessage and
			' puts comment 12's text in parentMessage. Top-level comments leave both empty.
			If parentCommentKey > 0 And parentCommentKey <> Me.reviewCommentKey Then
				Me.replyMessage = renderTopComment(Me.reviewCommentRow)

				s = "SELECT rc.*, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex from tReviewComment rc (NOLOCK) LEFT OUTER JOIN tUser u (NOLOCK) on rc.UserKey = u.UserKey where  rc.ReviewCommentKey = " & parentCommentKey.ToString
				d.RemoveParameters()
				Me.parentCommentRow = d.ExecuteDataRow(CommandType.Text, s)
				Me.parentMessage = u.OverrideBlank(Me.parentCommentRow("Comment"), "")
			End If
		End If

		d.AutoCloseConnection = True

	End Sub

	Protected Function getEditLink() As String
		If u.OverrideBlank(row("LoginRequired"), 0) = 0 Then
			' Uses notifyUserKey, the email's recipient, for the no-login link.
			Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0), , Me.notifyUserKey, Me.companyKey)
		Else
			Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0), , -1)
		End If
	End Function

	''' <summary>
	''' Same file and comment loading as in review_approve. Here row's AssignedUserKey is the
	''' logged-in user.
	''' </summary>
	Protected Sub generateFileURLs()
		Dim officeKey As Long = u.OverrideBlank(row("OfficeKey"), 0)
		Dim options As WebDAVServerOptions = f.GetWebDAVServerOptions(Me.companyKey, officeKey)
		Dim w As New WebDAV(Me.userKey, Me.companyKey, Me.Server, , options.optionsString)
		Dim files As String = u.OverrideBlank(row("Files"))
		Dim checkFiles() As String = files.Split("|")
		Dim index As Integer = 1

		allPages = New ArrayList
		d.RemoveParameters()
		d.AddParameter("@ReviewRoundKey", row("ReviewRoundKey"))
		Dim dt As DataTable = d.ExecuteDataTable("sptReviewRoundFileGet")

		For Each x As DataRow In dt.Rows
			Dim page As New ASObject
			page("PageNum") = index
			page("ReviewRoundFileKey") = x("ReviewRoundFileKey")
			If x("IsURL") = 1 Then
				page("FilePath") = x("FilePath")
			Else
				page("FilePath") = w.getReviewRoundFileURL(row("ReviewDeliverableKey"), row("ReviewRoundKey"), x("FilePath"), True, True)
			End If
			allPages.Add(page)
			index += 1
		Next

		d.RemoveParameters()
		d.AddParameter("ReviewDeliverableKey", row("ReviewDeliverableKey"))
		d.AddParameter("ReviewRoundKey", row("ReviewRoundKey"))
		d.AddParameter("UserKey", row("AssignedUserKey"))
		Dim ds As DataSet = d.ExecuteDataset("sptReviewCommentGet")

		' The second table is used only when more than two tables come back.
		If ds.Tables.Count > 2 Then
			comments = ds.Tables(1).DefaultView
		End If


	End Sub

	Protected Sub getComments(ByVal page As ASObject)
		' Replaces the shared filter with the given page's ReviewRoundFileKey.
		comments.RowFilter = "ReviewRoundFileKey = " & u.OverrideBlank(page("ReviewRoundFileKey"), 0)
	End Sub

	Protected Function renderComment(ByVal r As DataRowView) As String
		' The first call fixes the time zone for all later comments, unless renderTopComment
		' already set it.
		If notifyUserTimeZoneIndex = 0 Then notifyUserTimeZoneIndex = u.OverrideBlank(row("TimeZoneIndex"), timeZoneIndex) ' if we have them use that
		Return labelAndValue(Server.HtmlEncode(u.OverrideBlank(r("UserName"))), formatDateTime(u.ToLocalTime(CDate(r("DateAdded")), notifyUserTimeZoneIndex)), False, EmailTextColor.Normal, EmailTextColor.Muted, 3, EmailTextSize.Normal, False, , False) & _
				   labelOnly(Server.HtmlEncode(u.OverrideBlank(r("Comment"))), EmailTextColor.Bold, 3, EmailTextSize.Normal, False, , False)
	End Function

	Protected Function renderTopComment(ByVal r As DataRow) As String
		' Like renderComment, but there is no date line and it takes a plain DataRow. The time
		' zone is seeded from the comment author's row if it is still 0.
		If notifyUserTimeZoneIndex = 0 Then notifyUserTimeZoneIndex = u.OverrideBlank(r("TimeZoneIndex"), timeZoneIndex) ' if we have them use that
		Return labelAndValue(Server.HtmlEncode(u.OverrideBlank(r("UserName"))), "", False, EmailTextColor.Normal, EmailTextColor.Muted, 3, EmailTextSize.Normal, False, , False) & _
			   labelOnly(Server.HtmlEncode(u.OverrideBlank(r("Comment"))), EmailTextColor.Bold, 3, EmailTextSize.Normal, False, , False)
	End Function

	''' <summary>
	''' Returns the userName of each User mention on this comment within the company. A key of 0 or
	''' less returns an empty array without a query.
	''' </summary>
	Protected Function getEmailRecipients(ByVal forReviewCommentKey As Long) As String()
		If forReviewCommentKey <= 0 Then
			Return New String() {}
		End If

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@EntityKey", forReviewCommentKey)
		d.AddParameter("@Entity", "tReviewComment")
		d.AddParameter("@TargetType", "User")

		Dim dt As DataTable = d.ExecuteDataTable("sptMentionGet")

		Dim userNames As New List(Of String)()

		For Each r As DataRow In dt.Rows
			userNames.Add(u.OverrideBlank(r.Item("userName")))
		Next

		Return userNames.ToArray()
	End Function
End Class
End Namespace
