' Prepares an email inviting further people to review one or more rounds. It follows the same
' temp-table flow as the initial invite, but runs a single TOP 1 query that reports the current
' userKey as the assignee and takes the time zone from the deliverable's owner. The response ends
' when no row matches.
Namespace WJAPP.EmailDesigns
Public Class review_invite_others
	Inherits EmailBase

#Region "Variable Declarations"
	Dim expiresTime As String = Now.AddDays(5).ToString()

#End Region


#Region "Page Attributes"

	Protected arr As ArrayList
	Protected message As String
	Protected expDate As String


#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()
		Dim c As com.TheSilentGroup.Fluorine.ASObject
		If u.OverrideBlank(io("filler")) = "X" Then
			c = io
		Else
			c = emailData
		End If

		Me.message = u.OverrideBlank(c("message"))
		expDate = u.OverrideBlank(c("expDate"))

		If Me.expDate = "" Then Me.expDate = Me.expiresTime


		d.AutoCloseConnection = False


		' Unlike the initial invite, the round keys are read from the selected source c, split on
		' pipes or commas.
		Dim roundKeys As Array = u.OverrideBlank(c("roundKeys")).Replace("|", ",").Split(",")
		Dim sql As String = "CREATE TABLE #reviewRoundKeys (ReviewRoundKey int NULL)"
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, sql)

		For Each roundKey In roundKeys
			d.RemoveParameters()
			d.AddParameter("@rrKey", u.OverrideBlank(roundKey, 0, ""))
			sql = " INSERT #reviewRoundKeys (ReviewRoundKey) VALUES (@rrKey)"
			d.ExecNonQuery(CommandType.Text, sql)
		Next

		d.RemoveParameters()
		' The current user is fed into the select list as a constant AssignedUserKey, not used as
		' a filter.
		d.AddParameter("@assignedUserKey", userKey)

		' TOP 1 keeps only one row even when several rounds are listed, so the email describes a
		' single round.
		sql = " SELECT TOP 1 d.*, p.ProjectNumber, p.ProjectName, s.Instructions, r.ReviewRoundKey, s.LoginRequired, r.RoundName, r.Files, "
		sql &= " p.OfficeKey, s.EnableRouting, s.DueDate As StepDueDate, ISNULL(u.TimeZoneIndex,35) As TimeZoneIndex, AssignedUserKey = @assignedUserKey"
		sql &= " FROM tReviewDeliverable d (NOLOCK)  "
		sql &= " INNER JOIN tReviewRound r (NOLOCK) ON r.ReviewDeliverableKey = d.ReviewDeliverableKey  "
		sql &= " INNER JOIN tApprovalStep s(NOLOCK) on s.EntityKey = r.ReviewRoundKey  "
		sql &= " LEFT OUTER JOIN tUser u (NOLOCK) on d.OwnerKey = u.UserKey  "
		sql &= " LEFT OUTER JOIN tProject p (NOLOCK) on p.ProjectKey = d.ProjectKey  "
		sql &= " INNER JOIN #reviewRoundKeys ON r.ReviewRoundKey = #reviewRoundKeys.ReviewRoundKey"
		sql &= " AND s.Entity = 'tReviewRound' "
		arr = d.ExecuteArrayList(CommandType.Text, sql)
		If arr.Count = 0 Then responseEnd()

		d.AutoCloseConnection = True

	End Sub

#End Region

#Region "Page Functions"

	''' <summary>
	''' Always links with 0 and the page's companyKey, whatever the round's LoginRequired setting
	''' is.
	''' </summary>
	Protected Function getEditLink() As String
		Return appLink("projects.deliverables.rounds.review", u.OverrideBlank(row("ReviewRoundKey"), 0, ""),
							  "", 0, Me.companyKey, expDate, "")
	End Function

	''' <summary>
	''' Yields "" when there is no active reviewer; otherwise it returns the reviewer's DueDate,
	''' with blank also becoming "".
	''' </summary>
	Protected Function getDueDate() As String
		d.RemoveParameters()
		d.AddParameter("ReviewRoundKey", u.OverrideBlank(row("ReviewRoundKey"), 0, ""))
		Dim dr As System.Data.DataRow = d.ExecuteDataRow("sptReviewRoundGetActiveReviewer")
		If dr Is Nothing Then Return ""
		With dr
			getDueDate = u.OverrideBlank(.Item("DueDate"), "")
		End With
	End Function

#End Region

End Class
End Namespace
