' Prepares a review invitation for one or more review rounds. The round keys are loaded into a
' session temp table, which is then joined to deliverable, round, approval step and step-user data
' to fill arr. If that finds nothing, a second query without step users, pinned to
' approvalStepKey, is tried, and the response ends when it also returns nothing. The link,
' reviewer, notify-list and due-date functions each read the current row and each issue their own
' call on d.
Namespace WJAPP.EmailDesigns
Public Class review_initial_invite
	Inherits EmailBase

#Region "Variable Declarations"
	''' <summary>
	''' Computed when the page object is created, five days after now, and used only when the
	''' payload supplies no expDate.
	''' </summary>
	Dim expiresTime As String = Now.AddDays(5).ToString()

#End Region


#Region "Page Attributes"

	Protected arr As ArrayList
	Protected message As String
	Protected approvalStepKey As Long
	Protected emailUserKey As Long
	Protected expDate As String

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		Dim c As com.TheSilentGroup.Fluorine.ASObject
		' A "filler" value of "X" in io selects io itself as the source of message and keys;
		' otherwise emailData is used.
		If u.OverrideBlank(io("filler")) = "X" Then
			c = io
		Else
			c = emailData
		End If

		Me.message = u.OverrideBlank(c("message"))

		approvalStepKey = u.OverrideBlank(c("approvalStepKey"), 0, "")
		emailUserKey = u.OverrideBlank(c("emailUserKey"), 0, "")
		expDate = u.OverrideBlank(c("expDate"))

		If Me.expDate = "" Then Me.expDate = Me.expiresTime


		' The connection stays open across commands so that #reviewRoundKeys, a temp table tied to
		' the SQL session, still exists for the insert loop and the joins below. It is set back to
		' True once the queries are done.
		d.AutoCloseConnection = False

		' Keys may be separated by pipes or commas: "12|15,20" becomes three keys. Here they are
		' read from io even when c points at emailData.
		Dim roundKeys As Array = u.OverrideBlank(io("roundKeys")).Replace("|", ",").Split(",")
		Dim sql As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, sql)

		For Each roundKey In roundKeys
			d.RemoveParameters()
			' Each key is inserted as its own parameterized row, and a blank entry such as one
			' from a trailing separator is inserted as 0.
			d.AddParameter("@rrKey", u.OverrideBlank(roundKey, 0, ""))
			sql = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
			d.ExecNonQuery(CommandType.Text, sql)
		Next

		' The time zone comes from the assigned user and defaults to 35 when that user has none.
		' The step must belong to a review round.
		sql = "SELECT d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, su.AssignedUserKey,  " & _
			   "s.LoginRequired, r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, su.DueDate As StepUserDueDate , " & _
			   "ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, s.ApprovalStepKey "
		sql &= " FROM tReviewDeliverable d (NOLOCK) "
		sql &= " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey "
		sql &= " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey "
		sql &= " INNER JOIN tApprovalStepUser su (NOLOCK) on su.ApprovalStepKey = s.ApprovalStepKey "
		sql &= " LEFT OUTER JOIN tUser u (NOLOCK) on su.AssignedUserKey = u.UserKey "
		sql &= " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey "
		sql &= " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
		sql &= " AND s.Entity = 'tReviewRound'"
		' When a positive emailUserKey is given, only rows for that assignee are returned.
		If emailUserKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@emailUserKey", emailUserKey)
			sql &= " AND su.AssignedUserKey = @emailUserKey"
		End If
		arr = d.ExecuteArrayList(CommandType.Text, sql)
		' With no matching step users, the fallback pins the result to approvalStepKey and reports
		' the page's own timeZoneIndex for every row.
		If arr.Count = 0 Then
			d.RemoveParameters()
			d.AddParameter("@timeZoneIndex", timeZoneIndex)
			d.AddParameter("@approvalStepKey", approvalStepKey)
			sql = "Select d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey,s.LoginRequired, " & _
					"r.RoundName, r.Files, p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate,s.ApprovalStepKey, " & _
					"@timeZoneIndex AS TimeZoneIndex"
			sql &= " From tReviewDeliverable d (NOLOCK)  "
			sql &= "INNER Join tReviewRound r (NOLOCK) On r.ReviewDeliverableKey = d.ReviewDeliverableKey "
			sql &= "INNER Join tApprovalStep s(NOLOCK) On s.EntityKey = r.ReviewRoundKey "
			sql &= " Left OUTER JOIN tProject p (NOLOCK) On p.ProjectKey = d.ProjectKey "
			sql &= " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
			sql &= " WHERE s.Entity = 'tReviewRound'"
			sql &= " And s.ApprovalStepKey = @approvalStepKey"
			arr = d.ExecuteArrayList(CommandType.Text, sql)
			If arr.Count = 0 Then responseEnd()
		End If
		d.AutoCloseConnection = True

	End Sub

#End Region

#Region "Page Functions"

	''' <summary>
	''' When the current row's LoginRequired is 0, the link carries emailUserKey and the row's
	''' CompanyKey. Otherwise it passes -1 and 0 in those positions. Both branches use the same
	''' route, round key and expDate.
	''' </summary>
	Protected Function getEditLink() As String

		If u.OverrideBlank(row("LoginRequired"), 0, "") = 0 Then
			Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0, ""),
							  "", emailUserKey, u.OverrideBlank(row("CompanyKey"), 0, ""), expDate, "")
		Else
			Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0, ""),
							  "", -1, 0, expDate, "")
		End If

	End Function

	''' <summary>
	''' RoutingOrder = 1 is added only when the row has routing enabled; otherwise the procedure
	''' receives just the round key. The first table of the result is returned as a view.
	''' </summary>
	Protected Function getReviewers() As DataView
		d.RemoveParameters()

		d.AddParameter("ReviewRoundKey", u.OverrideBlank(row("ReviewRoundKey"), 0, ""))
		If u.OverrideBlank(row("EnableRouting"), 0, "") = 1 Then
			d.AddParameter("RoutingOrder", 1)
		End If


		With d.ExecuteDataset("sptReviewRoundGetReviewers")
			Return .Tables(0).DefaultView

		End With
	End Function


	''' <summary>
	''' Returns the stored procedure's rows for the current round and approval step as an array.
	''' </summary>
	Protected Function getNotifyList() As Array
		d.RemoveParameters()

		d.AddParameter("ReviewRoundKey", u.OverrideBlank(row("ReviewRoundKey"), 0, ""))
		d.AddParameter("ApprovalStepKey", u.OverrideBlank(row("ApprovalStepKey"), 0, ""))

		With d.ExecuteArrayList("sptReviewRoundGetStepNofityList")
			Return .ToArray
		End With
	End Function


	''' <summary>
	''' Returns the active reviewer's DueDate as text, or an empty string when no active reviewer
	''' row comes back.
	''' </summary>
	Protected Function getDueDate() As String
		Dim dueDate As String = ""
		d.RemoveParameters()

		d.AddParameter("ReviewRoundKey", u.OverrideBlank(row("ReviewRoundKey"), 0, ""))
		Dim activeReviewer As DataRow = d.ExecuteDataRow("sptReviewRoundGetActiveReviewer")
		If Not activeReviewer Is Nothing Then
			dueDate = u.OverrideBlank(activeReviewer("DueDate"))
		End If
		Return dueDate
	End Function

#End Region

End Class
End Namespace
