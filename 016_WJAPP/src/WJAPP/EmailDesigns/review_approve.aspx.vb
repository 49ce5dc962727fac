' Builds the HTML email that reports an action on a review step: approval, 'changes needed', a
' cancelled or completed round, or a new step. Page_Load puts the requested round keys in a
' session temp table and loads the matching deliverable, round, step and assignee rows into arr.
' It then picks the message text from messageType. The other methods read fields from row.
' generateFileURLs must run before getComments, because it is the only place that sets the shared
' comments view.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports System.Array
Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns

Public Class review_approve
	Inherits EmailBase

#Region "Members"

	''' <summary>
	''' Read from the request in Page_Load. A value of 6 adds the 'changes needed' note to the
	''' approve message.
	''' </summary>
	Dim moveStatus As Integer = 0

	''' <summary>
	''' Both this key and emailUserKey must be above zero before renderUserAction runs its query.
	''' </summary>
	Protected approvalStepKey As Long
	''' <summary>
	''' Rows from the step query. If neither the emailUserKey lookup nor the userKey lookup finds a
	''' row, the response is ended.
	''' </summary>
	Protected arr As ArrayList
	Protected message As String
	Protected allPages As ArrayList
	''' <summary>
	''' Set only by generateFileURLs, and only when the comment procedure returns more than two
	''' tables. getComments narrows it per file.
	''' </summary>
	Protected comments As DataView
	Protected messageType As String
	''' <summary>
	''' True only for the approve and reject message types.
	''' </summary>
	Protected showApproveUserSection As Boolean = False
	Protected emailUserKey As Long
	Protected emailUserName As String
	''' <summary>
	''' Seeded from the rights of emailUserKey. While it is 0, renderComment falls back to the row's
	''' TimeZoneIndex, then to timeZoneIndex.
	''' </summary>
	Private notifyUserTimeZoneIndex As Integer

#End Region

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		'we want to keep these items on the page to a minimum

		If Not Me.initRequest(True) Then
			Me.setResponseAccessDenied()
			responseEnd()
			Return
		End If

		' #reviewRoundKeys is a session-scoped SQL Server temp table. The connection must stay
		' open from CREATE TABLE through the SELECTs, or the inserts and joins would not see it.
		' The setting is restored at the end of Page_Load.
		d.AutoCloseConnection = False

		' Both '|' and ',' are accepted as separators. For example, "12|15,20" becomes "12,15,20"
		' and splits into three keys.
		Dim roundKeys As Array = u.OverrideBlank(io("roundKeys")).Replace("|", ",").Split(",")
		Dim s As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, s)

		' One parameterized INSERT per key, each with a fallback of 0 given to OverrideBlank.
		For Each element In roundKeys
			d.RemoveParameters()
			d.AddParameter("@rrKey", u.OverrideBlank(element, 0))
			s = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
			d.ExecNonQuery(CommandType.Text, s)
		Next

		Me.approvalStepKey = u.OverrideBlank(io("approvalStepKey"), 0)
		Me.emailUserKey = u.OverrideBlank(io("emailUserKey"), 0)
		Me.moveStatus = u.OverrideBlank(io("moveStatus"), 0)

		Dim r As New Rights(Me.emailUserKey)
		notifyUserTimeZoneIndex = r.TimeZoneIndex

		'we want to see if we can get the current reviewer's info (active user)
		d.RemoveParameters()
		d.AddParameter("@emailUserKey", Me.emailUserKey)

		' Aliasing the two DueDate columns keeps the step and step-user values apart. Only step
		' users assigned to emailUserKey on approval steps of the listed rounds are returned.
		s = "  SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey, " & _
				" s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "

		s += " FROM tReviewDeliverable d (NOLOCK) "
		s += " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey "
		s += " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey "
		s += " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey "
		s += " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey "
		s += " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey "
		s += " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
		s += " AND s.Entity = 'tReviewRound'"
		s += " AND su.AssignedUserKey = @emailUserKey"
		Me.arr = d.ExecuteArrayList(CommandType.Text, s)

		' Same query, keyed on the logged-in userKey instead of emailUserKey.
		If arr.Count = 0 Then
			'if we did NOT find it.. it's most likely because they want to use the COMPLETED template
			'try to get ANYTHING they might have a right to see 
			'all we want from this old code is the list of reviewer(s)
			d.RemoveParameters()
			d.AddParameter("@userKey", Me.userKey)
			s = "  SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey, " & _
				" s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "

			s += " FROM tReviewDeliverable d (NOLOCK) "
			s += " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey "
			s += " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey "
			s += " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey "
			s += " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey "
			s += " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey "
			s += " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
			s += " AND s.Entity = 'tReviewRound'"
			s += " AND su.AssignedUserKey = @userKey"
			Me.arr = d.ExecuteArrayList(CommandType.Text, s)


			If arr.Count = 0 Then
				responseEnd()
			End If
		End If

		Me.messageType = u.OverrideBlank(io("messageType"))

		' Any other messageType leaves message unset and the user action section hidden.
		Select Case messageType
			Case "approve"
				showApproveUserSection = True 'only show the user action section for this type
				' The name comes from userKey, the user making the request, not from emailUserKey.
				emailUserName = f.GetUserName(Me.userKey)
				Me.message = emailUserName & " approved the step."
				If Me.moveStatus = 6 Then
					Me.message &= "<br/><br/>This step has been marked as 'changes needed' but is still open for comments."
				End If
			Case "cancel"
				Me.message = "This round has been cancelled."
			Case "complete"
				Me.message = "This round has been completed."
			Case "newStep"
				Me.message = "This step has been completed."
			Case "reject"
				showApproveUserSection = True 'only show the user action section for this type
				emailUserName = f.GetUserName(Me.userKey)
				Me.message = emailUserName & " set this step to 'changes needed'."
		End Select

		d.AutoCloseConnection = True

	End Sub

	Protected Function getEditLink() As String
		' When LoginRequired is 0, the link carries emailUserKey and companyKey. Otherwise it
		' passes -1 in that slot and no company.
		If u.OverrideBlank(row("LoginRequired"), 0) = 0 Then
			Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0), , Me.emailUserKey, Me.companyKey)
		Else
			Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0), , -1)
		End If
	End Function

	''' <summary>
	''' Fills allPages with one ASObject per file row from sptReviewRoundFileGet, numbered from 1.
	''' It then loads the comments for the row's AssignedUserKey.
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
			' Rows flagged IsURL = 1 keep their stored path. Other rows get a WebDAV URL built
			' from the deliverable key, the round key and the file path.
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

		' The second table becomes the comments view. With two tables or fewer, comments keeps
		' whatever value it had before.
		If ds.Tables.Count > 2 Then
			comments = ds.Tables(1).DefaultView
		End If


	End Sub


	'this MUST be called before the round files block

	Protected Function getReviewers() As DataView
		' With routing enabled (EnableRouting = 1), RoutingOrder 1 is also sent. Only the first
		' result table is returned.
		d.RemoveParameters()
		d.AddParameter("ReviewRoundKey", row("ReviewRoundKey"))
		If u.OverrideBlank(row("EnableRouting"), 0) = 1 Then
			d.AddParameter("RoutingOrder", 1)
		End If
		Dim ds As DataSet = d.ExecuteDataset("sptReviewRoundGetReviewers")

		Return ds.Tables(0).DefaultView
	End Function

	Protected Sub getComments(ByVal page As ASObject)
		' The view is shared, so each call replaces the filter. For example, a page whose
		' ReviewRoundFileKey is 42 gives "ReviewRoundFileKey = 42".
		comments.RowFilter = "ReviewRoundFileKey = " & u.OverrideBlank(page("ReviewRoundFileKey"), 0)
	End Sub

	''' <summary>
	''' The time zone is resolved on the first call and reused for every later comment. The output
	''' is a name line with the converted DateAdded, then the comment text, both HTML-encoded.
	''' </summary>
	Protected Function renderComment(ByVal r As DataRowView) As String
		If notifyUserTimeZoneIndex = 0 Then notifyUserTimeZoneIndex = u.OverrideBlank(row("TimeZoneIndex"), timeZoneIndex) ' if we have them use that
		Return labelAndValue(Server.HtmlEncode(u.OverrideBlank(r("UserName"))), formatDateTime(u.ToLocalTime(CDate(r("DateAdded")), notifyUserTimeZoneIndex)), False, EmailTextColor.Normal, EmailTextColor.Muted, 3, EmailTextSize.Normal, False, , False) & _
				   labelOnly(Server.HtmlEncode(u.OverrideBlank(r("Comment"))), EmailTextColor.Bold, 3, EmailTextSize.Normal, False, , False)
	End Function

	Protected Function renderUserAction() As String
		Dim action As String = ""

		' The step user is looked up by the logged-in userKey, with IgnoreActiveState 1. Its
		' ActionDescription is shown after emailUserName, which is set only for approve and
		' reject.
		If (Me.approvalStepKey > 0 And Me.emailUserKey > 0) Then
			'Get ApprovalStepUser action 
			d.RemoveParameters()
			d.AddParameter("@ApprovalStepKey", Me.approvalStepKey)
			d.AddParameter("@UserKey", Me.userKey)
			d.AddParameter("@IgnoreActiveState", 1)
			Dim dr As DataRow = d.ExecuteDataRow("sptApprovalStepUserGet")
			If dr IsNot Nothing Then
				Dim asuaction As String = dr.Item("ActionDescription")
				action = asuaction
			End If
		End If

		Return valueOnly(Me.emailUserName) & valueOnly(action)

	End Function

	Protected Function getDueDate() As String
		d.RemoveParameters()
		d.AddParameter("ReviewRoundKey", u.OverrideBlank(row("ReviewRoundKey"), 0))
		' Returns the active reviewer's DueDate, or an empty string when the procedure returns no
		' row.
		Dim dr As DataRow = d.ExecuteDataRow("sptReviewRoundGetActiveReviewer")
		If dr Is Nothing Then Return ""
		Return u.OverrideBlank(dr("DueDate"), "")
	End Function
End Class
End Namespace
