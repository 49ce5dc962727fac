' Each function answers one lookup request and follows the same steps. It calls initRequest and
' returns the existing response if that fails. It reads optional parameters from parms through
' u.OverrideBlank, then builds a SELECT in the shared sql field scoped to companyKey. Filters are
' appended, and the name or ID filter is an exact match on dbSafeUpperValue when validateInput is
' set and a substring LIKE otherwise. execQuery takes no arguments, so sql must be complete before
' it runs, and setResponse then produces the returned object.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.CommonFunctions.utils


Namespace CommonFunctions
Partial Public Class Lookup
	Inherits RemoteObjectHandler

#Region "Module Level Declarations"
#End Region

	''' <summary>
	''' Lists the company's labor budgets. The name filter is appended even when value is blank,
	''' unlike the value.Trim checks used by layout and later lookups.
	''' </summary>
	Function laborBudget(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")

		sql = "Select lb.LaborBudgetKey, lb.BudgetName FROM tLaborBudget lb (nolock)"
		sql &= " WHERE lb.CompanyKey=" & companyKey

		If activeOnly Then sql &= " AND lb.Active = 1"

		' Both sides of the comparison are upper-cased, so the case stored in BudgetName does not
		' matter. Validation needs an equal name, while searching accepts the text anywhere in the
		' name.
		If validateInput Then
			sql &= " AND UPPER(lb.BudgetName) = '" & dbSafeUpperValue & "'"
		Else
			sql &= " AND UPPER(lb.BudgetName) LIKE '%" & dbSafeUpperValue & "%'"
		End If

		sql &= " Order By lb.BudgetName"
		execQuery()

		Return setResponse()
	End Function

	''' <summary>
	''' Lists layouts of one entity, which defaults to "billing". The entity goes through
	''' u.SQLEscape before it is quoted, because it comes straight from the request parameters.
	''' </summary>
	Function layout(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim entity As String = u.OverrideBlank(parms("entity"), "billing")
		Dim layoutKeyToRestrict As Long = u.OverrideBlank(parms("layoutKeyToRestrict"), 0L, "")
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")

		sql = "Select LayoutKey, LayoutName from tLayout (nolock) "
		sql &= " Where CompanyKey = " & companyKey
		sql &= " and Entity = '" & u.SQLEscape(entity) & "'"

		If validateInput Then
			' The name filter is skipped when value is blank or only spaces, so the lookup then
			' returns every layout for the entity.
			If value.Trim.Length > 0 Then sql &= " AND UPPER(LayoutName) = '" & dbSafeUpperValue & "' "
		Else
			If value.Trim.Length > 0 Then sql &= " AND UPPER(LayoutName) like '%" & dbSafeUpperValue & "%' "
		End If

		' Excludes one layout from the list. For example, layoutKeyToRestrict 12 adds LayoutKey <>
		' 12, while 0 or a negative key adds nothing.
		If layoutKeyToRestrict > 0 Then sql &= " AND LayoutKey <> " & layoutKeyToRestrict.ToString
		If activeOnly Then sql &= " AND Active = 1"

		sql &= " Order By LayoutName"
		execQuery()

		Return setResponse()
	End Function

	Function lead(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim useLeadFolders As Boolean = u.OverrideBlank(parms("useLeadFolders"), False, "")
		Dim folders As String = u.OverrideBlank(parms("folders"))
		' AndAlso means getRight is only consulted when the caller asked for other users' leads.
		' When the result is False, the query is limited to leads owned by userKey.
		Dim viewOtherLeadsRight As Boolean = u.OverrideBlank(parms("viewOtherLeadsRight"), False, "") AndAlso getRight("viewOtherLeads")
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")

		' LeadName falls back to CompanyName only when FirstName and LastName are both null or
		' empty. Otherwise it joins the two with a space.
		sql = "Select CASE WHEN ISNULL(FirstName, '') + ISNULL(LastName, '') = '' THEN CompanyName ELSE FirstName + ' ' + LastName END as LeadName, UserLeadKey, Phone1, Cell, Email, UserRole, Title, OwnerKey, CMFolderKey from tUserLead (nolock) Where CompanyKey = " & companyKey
		If useLeadFolders Then
			' Folder keys are spliced into an IN list, so anything other than digits, commas and
			' spaces clears them. The lookup then keeps only unfiled leads, where CMFolderKey is
			' null or 0. For example, "3, 7" yields unfiled leads plus folders 3 and 7.
			If Not System.Text.RegularExpressions.Regex.IsMatch(folders, "^[0-9, ]*$") Then folders = ""
			If folders.Length > 0 Then sql &= " AND (ISNULL(CMFolderKey, 0) = 0 OR CMFolderKey in (" & folders & "))" Else sql &= " AND ISNULL(CMFolderKey, 0) = 0"
		End If
		If Not viewOtherLeadsRight Then sql &= " AND OwnerKey = " & userKey
		If activeOnly Then sql &= " AND Active = 1"

		' Validation compares the full "FIRST LAST" name. Searching also tries CompanyName, and
		' only the search branch appends an ORDER BY.
		If validateInput Then
			sql &= " AND (UPPER(FirstName) + ' ' + UPPER(LastName)) = '" & dbSafeUpperValue & "' "
		Else
			sql &= " AND (UPPER(FirstName) + ' ' + UPPER(LastName) like '%" & dbSafeUpperValue & "%' "
			sql &= " OR UPPER(CompanyName) like '%" & dbSafeUpperValue & "%' )"
			sql &= " Order By FirstName, LastName, CompanyName"
		End If
		execQuery()

		Return setResponse()
	End Function

	''' <summary>
	''' clientKey and glCompanyKey default to -1, which means no filter. Only a positive clientKey
	''' restricts by client.
	''' </summary>
	Function mediaEstimate(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")
		Dim clientKey As Long = u.OverrideBlank(parms("clientKey"), -1L, "")
		Dim glCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"), -1L, "")
		Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports")


		sql = "Select me.MediaEstimateKey, me.EstimateID, me.EstimateName FROM tMediaEstimate me (nolock)"
		sql &= " WHERE me.CompanyKey=" & companyKey

		If activeOnly Then sql &= " AND me.Active = 1"

		If clientKey > 0 Then sql &= " AND me.ClientKey = " & clientKey


		' A DBSession is loaded for the current user on every call, only to read UseGLCompanies.
		' No GL company filter applies when that setting is off.
		Dim uSession As New DBSession()
		uSession.Load("user", userKey, False)

		If uSession.UseGLCompanies Then
			If Not glCompanyKey = -1 Then
				' The isnull wrapper lets glCompanyKey 0 match estimates whose GLCompanyKey is
				' null as well as 0.
				sql &= " AND isnull(me.GLCompanyKey, 0) = " & glCompanyKey
			End If

			' Because And does not short-circuit, restrictToGLCompany() is evaluated even in
			' "transactions" mode. Outside that mode, a restricted user only sees estimates in GL
			' companies listed for them in tUserGLCompanyAccess.
			If restrictToGLCompany() And searchMode <> "transactions" Then
				sql &= " AND isnull(me.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") "
			End If
		End If
		' Validation checks EstimateID alone. Searching accepts a match in either the ID or the
		' name.
		If validateInput Then
			sql &= " AND UPPER(me.EstimateID) = '" & dbSafeUpperValue & "'"
		Else
			sql &= " AND (UPPER(me.EstimateID) LIKE '%" & dbSafeUpperValue & "%' or UPPER(me.EstimateName) LIKE '%" & dbSafeUpperValue & "%')"
		End If

		sql &= " Order By me.EstimateID"
		execQuery()

		Return setResponse()
	End Function

	''' <summary>
	''' Media plans are always limited to active rows, with no activeOnly switch. A positive
	''' projectKey narrows them to one project.
	''' </summary>
	Function mediaPlan(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L, "")
		Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports")

		sql = "Select mp.MediaPlanKey, mp.PlanID, mp.PlanName FROM tMediaPlan mp (nolock)"
		sql &= " WHERE mp.CompanyKey=" & companyKey
		sql &= " AND mp.Active = 1"

		If projectKey > 0 Then sql &= " AND mp.ProjectKey = " & projectKey

		If validateInput Then
			sql &= " AND UPPER(mp.PlanID) = '" & dbSafeUpperValue & "'"
		Else
			sql &= " AND (UPPER(mp.PlanID) LIKE '%" & dbSafeUpperValue & "%' or UPPER(mp.PlanName) LIKE '%" & dbSafeUpperValue & "%')"
		End If

		sql &= " Order By mp.PlanID"
		execQuery()

		Return setResponse()
	End Function

	Function mediaMarket(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")

		sql = "Select mm.MediaMarketKey, mm.MarketID, mm.MarketName FROM tMediaMarket mm (nolock)"
		sql &= " WHERE mm.CompanyKey=" & companyKey

		' CShort throws an OverflowException if the Long parameter is outside the Short range. A
		' positive poKind matches that kind and also markets with no POKind. For example, 2 yields
		' POKind = 2 or POKind is null.
		Dim poKind As Short = CShort(u.OverrideBlank(parms("poKind"), 0L, ""))
		If poKind > 0 Then sql &= " AND (mm.POKind = " & poKind & " or mm.POKind is null )"

		If activeOnly Then sql &= " AND mm.Active = 1"

		If validateInput Then
			sql &= " AND UPPER(mm.MarketID) = '" & dbSafeUpperValue & "'"
		Else
			sql &= " AND (UPPER(mm.MarketID) LIKE '%" & dbSafeUpperValue & "%' or UPPER(mm.MarketName) LIKE '%" & dbSafeUpperValue & "%')"
		End If

		sql &= " Order By mm.MarketID"
		execQuery()

		Return setResponse()
	End Function

	''' <summary>
	''' The inner joins drop leads that lack a matching status row or contact company. A missing
	''' stage only leaves LeadStageName null, because that join is outer. Only leads in active
	''' statuses are returned.
	''' </summary>
	Function opportunity(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim useOppFolders As Boolean = u.OverrideBlank(parms("useOppFolders"), False, "")
		Dim folders As String = u.OverrideBlank(parms("folders"))
		Dim requireCompany As Boolean = u.OverrideBlank(parms("requireCompany"), False, "")
		Dim restrictCompanyKey As Long = u.OverrideBlank(parms("restrictCompanyKey"), 0L, "")
		' Seeing other account managers' opportunities needs the request flag plus either Admin
		' permission or the viewOtherOpp right. Otherwise the results are limited to
		' AccountManagerKey = userKey.
		Dim viewOtherOppRight As Boolean = u.OverrideBlank(parms("viewOtherOppRight"), False, "") AndAlso (permissions.Admin OrElse getRight("viewOtherOpp"))
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")
		Dim setIDField As String = u.OverrideBlank(parms("setIDField"), "Subject")

		sql = "Select LeadKey, Subject, Subject as OpportunitySubject, SaleAmount, lg.LeadStageName, ls.LeadStatusName, l.ContactCompanyKey, c.CompanyName, l.LeadID "
		sql &= " , isnull(CustomerID, VendorID) as CompanyID "
		sql &= " from tLead l (nolock) "
		sql &= " inner join tLeadStatus ls (nolock) on l.LeadStatusKey = ls.LeadStatusKey "
		sql &= " left outer join tLeadStage lg (nolock) on l.LeadStageKey = lg.LeadStageKey "
		sql &= " inner join tCompany c (nolock) on l.ContactCompanyKey = c.CompanyKey"
		sql &= " Where ls.Active = 1 AND l.CompanyKey = " & companyKey

		If useOppFolders Then
			If Not System.Text.RegularExpressions.Regex.IsMatch(folders, "^[0-9, ]*$") Then folders = ""
			If folders.Length > 0 Then sql &= " AND (ISNULL(l.CMFolderKey, 0) = 0 OR l.CMFolderKey in (" & folders & "))" Else sql &= " AND ISNULL(l.CMFolderKey, 0) = 0"
		End If

		If validateInput Then
			If value.Trim.Length > 0 Then
				sql &= " AND (UPPER(Subject) = '" & dbSafeUpperValue & "' "
				sql &= " OR UPPER(LeadID) ='" & dbSafeUpperValue & "') "
			End If
		Else
			If value.Trim.Length > 0 Then
				sql &= " AND (UPPER(Subject) like '%" & dbSafeUpperValue & "%' "
				sql &= " OR UPPER(CompanyName) like '%" & dbSafeUpperValue & "%' "
				sql &= " OR UPPER(LeadID) like '%" & dbSafeUpperValue & "%') "
			End If
		End If

		' With requireCompany the company filter is applied even for key 0, so the default
		' restrictCompanyKey of 0 matches only ContactCompanyKey 0. Without it, only a positive
		' key filters.
		If requireCompany Then
			sql &= " AND l.ContactCompanyKey = " & restrictCompanyKey
		Else
			If restrictCompanyKey > 0 Then sql &= " AND l.ContactCompanyKey = " & restrictCompanyKey
		End If

		If Not viewOtherOppRight Then sql &= " AND l.AccountManagerKey = " & userKey
		If activeOnly Then sql &= " AND ls.Active = 1"

		' Any setIDField other than "ID" sorts by Subject.
		If setIDField = "ID" Then
			sql &= " Order By l.LeadID"
		Else
			sql &= " Order By l.Subject"
		End If

		execQuery()

		Return setResponse()
	End Function

	Function deliverable(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		' activeOnly defaults to True here, which keeps deliverables that are not completed.
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), True, "")
		' The restrict-prefixed parameter wins, the plain ProjectKey or TaskKey parameter is the
		' fallback, and 0 means no restriction.
		Dim restrictProjectKey As Long = u.OverrideBlank(parms("restrictProjectKey"), u.OverrideBlank(parms("ProjectKey"), 0L, ""), "")
		Dim restrictTaskKey As Long = u.OverrideBlank(parms("restrictTaskKey"), u.OverrideBlank(parms("TaskKey"), 0L, ""), "")
		Dim setIDField As String = u.OverrideBlank(parms("setIDField"), "Name")
		Dim fromClientLogin As Boolean = u.OverrideBlank(parms("clientLogin"), False, "")
		Dim hasTaskOnly As Boolean = u.OverrideBlank(parms("hasTaskOnly"), False, "")
		Dim restrictByTask As Boolean = u.OverrideBlank(parms("restrictByTask"), False, "")
		' restrictByTask only stays on when a task key was actually supplied, so it cannot
		' suppress the project filter without giving a task.
		If restrictByTask And restrictTaskKey = 0 Then restrictByTask = False
		Dim restrictToPm As Boolean = True

		' For a client login whose user row has ClientVendorLogin = 1, restrictToPm becomes False.
		' The branches below then use the approval-assignment subqueries.
		If fromClientLogin Then
            Dim uRow As DataRow = f.GetUserRow(userKey)
            If u.OverrideBlank(uRow("ClientVendorLogin"), 0L, "") = 1 Then restrictToPm = False
        End If

		sql = "Select r.ReviewDeliverableKey, r.DeliverableName, r.DeliverableID, t.TaskKey, t.TaskID, t.TaskName, t.BudgetTaskKey, bt.TaskID as BudgetTaskID, bt.TaskName as BudgetTaskName, t.TaskKey as DetailTaskKey from tReviewDeliverable r (nolock) "
		sql &= " left outer join tTask t (nolock) on r.TaskKey = t.TaskKey "
		sql &= " left outer join tTask bt (nolock) on t.BudgetTaskKey = bt.TaskKey "
		sql &= " Where r.CompanyKey = " & companyKey

		' The project filter wins unless restrictByTask is on. For example, restrictProjectKey 5
		' with restrictTaskKey 9 and restrictByTask True filters by task 9 instead.
		If restrictProjectKey > 0 And Not restrictByTask Then
			If fromClientLogin And Not restrictToPm Then
				' The subquery keeps deliverables of the project that have a review round with an
				' approval step assigned to this user, where the assignment has DateActivated set.
				sql &= " and r.ReviewDeliverableKey in " _
					 & "(Select Distinct rr.ReviewDeliverableKey From tReviewRound rr (nolock) " _
					 & "inner join tApprovalStep aps (nolock) " _
					 & "on rr.ReviewRoundKey= aps.EntityKey and aps.Entity = 'tReviewRound' " _
					 & "inner join tApprovalStepUser asu (nolock) on aps.ApprovalStepKey = asu.ApprovalStepKey " _
					 & "inner join tReviewDeliverable rd (nolock) " _
					 & "on rr.ReviewDeliverableKey = rd.ReviewDeliverableKey " _
					 & "Where rr.ReviewDeliverableKey in " _
					 & "(Select Distinct revD.ReviewDeliverableKey from tReviewRound rev (nolock) " _
					 & "inner join tReviewDeliverable revD on revD.ReviewDeliverableKey = rev.ReviewDeliverableKey " _
					 & "Where revD.ProjectKey = " & restrictProjectKey & ") " _
					 & "AND asu.AssignedUserKey = " & userKey.ToString() & " " _
					 & "AND asu.DateActivated IS NOT NULL)"
			Else
				sql &= " and r.ProjectKey = " & restrictProjectKey
			End If
		Else
			If restrictTaskKey > 0 Then
				If fromClientLogin And Not restrictToPm Then
					' This is the same assignment subquery as the project branch, with the inner
					' set of deliverables taken by TaskKey instead of ProjectKey.
					sql &= " and r.ReviewDeliverableKey in " _
						 & "(Select Distinct rr.ReviewDeliverableKey From tReviewRound rr (nolock) " _
						 & "inner join tApprovalStep aps (nolock) " _
						 & "on rr.ReviewRoundKey= aps.EntityKey and aps.Entity = 'tReviewRound' " _
						 & "inner join tApprovalStepUser asu (nolock) on aps.ApprovalStepKey = asu.ApprovalStepKey " _
						 & "inner join tReviewDeliverable rd (nolock) " _
						 & "on rr.ReviewDeliverableKey = rd.ReviewDeliverableKey " _
						 & "Where rr.ReviewDeliverableKey in " _
						 & "(Select Distinct revD.ReviewDeliverableKey from tReviewRound rev (nolock) " _
						 & "inner join tReviewDeliverable revD on revD.ReviewDeliverableKey = rev.ReviewDeliverableKey " _
						 & "Where revD.TaskKey = " & restrictTaskKey & ") " _
						 & "AND asu.AssignedUserKey = " & userKey.ToString() & " " _
						 & "AND asu.DateActivated IS NOT NULL)"
				Else
					sql &= " and r.TaskKey = " & restrictTaskKey
				End If
			End If
		End If
		' In ID mode, deliverables whose DeliverableID is null or not positive are dropped, and
		' both the match and the sort use DeliverableID.
		If setIDField = "ID" Then sql &= " and ISNULL(r.DeliverableID, 0) > 0"
		If activeOnly Then sql &= " and ISNULL(r.Completed, 0) = 0"
		If hasTaskOnly Then sql &= " and ISNULL(r.TaskKey, 0) > 0"

		If validateInput Then
			' IIf only chooses between two fixed column names, so no request text reaches the
			' column position.
			If value.Trim.Length > 0 Then sql &= " AND UPPER(" & IIf(setIDField = "ID", "DeliverableID", "DeliverableName") & ") = '" & dbSafeUpperValue & "' "
		Else
			If value.Trim.Length > 0 Then sql &= " AND UPPER(" & IIf(setIDField = "ID", "DeliverableID", "DeliverableName") & ") like '%" & dbSafeUpperValue & "%' "
		End If

		If setIDField = "ID" Then
			sql &= " Order By r.DeliverableID"
		Else
			sql &= " Order By r.DeliverableName"
		End If

		execQuery()

		Return setResponse()
	End Function

	''' <summary>
	''' Lists project requests with client and request-definition details. The left joins keep
	''' requests that have no client or definition.
	''' </summary>
	Function projectRequest(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim lookupMode As String = u.OverrideBlank(parms("lookupMode"))
		Dim clientKey As Long = u.OverrideBlank(parms("clientKey"), 0L, "")
		' approvedOnly is read as a number, so any nonzero value turns on the Status = 4 filter.
		Dim approvedOnly As Long = u.OverrideBlank(parms("approvedOnly"), 0L, "")

		' Typed-ahead searches are capped at 25 rows. An explicit lookup button click or a
		' validation returns every match.
		If lookupMode = "lookupButtonClick" Or validateInput Then
			sql = "Select "
		Else
			sql = "Select top 25 "
		End If

		sql &= "r.RequestKey, r.RequestID, c.CompanyName, c.CustomerID, r.RequestedBy, r.DateAdded, rd.RequestName, r.Subject "
		sql &= " from tRequest r (nolock) left join tCompany c (nolock) on r.ClientKey = c.CompanyKey "
		sql &= " left outer join tRequestDef rd (nolock) on r.RequestDefKey = rd.RequestDefKey "
		sql &= " Where r.CompanyKey = " & companyKey

		If validateInput Then
			If value.Trim.Length > 0 Then sql &= " AND UPPER(RequestID) = '" & dbSafeUpperValue & "' "
		Else
			If value.Trim.Length > 0 Then sql &= " AND UPPER(RequestID) like '%" & dbSafeUpperValue & "%' "
		End If

		' Only a positive clientKey limits the results to one client's requests.
		If clientKey > 0 Then sql &= " AND r.ClientKey = " & clientKey
		If approvedOnly <> 0 Then sql &= " AND r.Status = 4"
		sql &= " Order By RequestID"
		execQuery()

		Return setResponse()
	End Function
End Class
End Namespace
