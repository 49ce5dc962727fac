' Runs a project lookup for a remote request and returns the matching projects as a table.
' initRequest first reads the search text and the exact-match flag into fields. project then reads
' its own request parameters and decides whether to limit results to the caller's assignments. It
' builds a SELECT with joins and WHERE filters into the shared sql field, covering company, client
' family, GL company, product, campaign, status option, search text and billable status. execQuery
' runs whatever sql holds, so it must only be called after the string is complete; the SQL text is
' also returned in data("sql").
#Region " Imports "

Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace CommonFunctions

	Partial Public Class Lookup
		Inherits RemoteObjectHandler

#Region " Variables "

		''' <summary>
		''' Query text shared between project, which rebuilds it from scratch with an assignment
		''' before appending, and execQuery, which runs it.
		''' </summary>
		Private sql As String = ""
		''' <summary>
		''' When True, the search text must equal the project number; otherwise it is a substring
		''' search over number, name, customer ID and client name.
		''' </summary>
		Private validateInput As Boolean = False
		''' <summary>
		''' Raw search text from the request, also tested for a trailing dash before the search
		''' filter is chosen.
		''' </summary>
		Private value As String = ""

#End Region

#Region " Init "

		''' <summary>
		''' Fields are filled only after the base initialisation succeeds; on False, callers return
		''' response without building a query.
		''' </summary>
		Public Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
			If MyBase.initRequest(request, validateTicket, validateClientLogin) Then
				validateInput = u.OverrideBlank(parms("validateInput"), False, "")
				value = u.OverrideBlank(parms("value"))
				Return True
			Else
				Return False
			End If
		End Function

#End Region

#Region " Data "

		Private Sub execQuery()
			' Run at the end of each lookup: the text currently in sql is executed as plain text
			' and the result is added to the response under the name "table".
			d.RemoveParameters(False)
			u.AddLookupRunSql(data, parms, sql, True)

			addTable(d.ExecuteDataTable(CommandType.Text, sql), "table", "")
		End Sub

		''' <summary>
		''' Upper-cased so comparisons against the UPPER(...) columns below match regardless of the
		''' letter case the user typed.
		''' </summary>
		Private ReadOnly Property dbSafeUpperValue As String
			Get
				Return u.DBSafe(value).ToUpper
			End Get
		End Property

#End Region

#Region " Lookups "

		''' <summary>
		''' Builds the project query clause by clause; every condition after the company filter is
		''' appended with AND, so the order of blocks affects only the text, not the result.
		''' </summary>
		Public Function project(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			Dim prjChargeAny As Boolean = u.OverrideBlank(parms("prjChargeAny"), False, "")
			Dim prjAccessAny As Boolean = u.OverrideBlank(parms("prjAccessAny"), False, "")
			' The initial True is always overwritten by the branches below.
			Dim prjChargeAssigned As Boolean = True
			Dim prjChargeAllowOverride As Boolean = u.OverrideBlank(parms("accountingTypeLookup"), False, "")
			Dim invoicePrjAnyCharge As Boolean = u.OverrideBlank(parms("billingTypeLookup"), False, "")
			Dim restrictToAssigned As Boolean = u.OverrideBlank(parms("restrictToAssigned"), False, "")
			' Picks the status filter in the Select Case near the end; values other than 0 to 10
			' add no status condition.
			Dim activeOption As Integer = CInt(u.OverrideBlank(parms("activeOption"), 0L, ""))
			' clientKey falls back to clientAllValue, so when no client is sent the two are equal
			' and no client filter is added.
			Dim clientAllValue As Long = u.OverrideBlank(parms("clientAllValue"), -1L, "")
			Dim clientKey As Long = u.OverrideBlank(parms("clientKey"), clientAllValue, "")
			' Local userKey from the request shadows the member; Me.userKey is still what Rights
			' is built with.
			Dim userKey As Long = u.OverrideBlank(parms("userRowKey"), Me.userKey, "")
			' -1 in either GL company key means that key was not supplied.
			Dim headerGLCompanyKey As Long = u.OverrideBlank(parms("headerGLCompanyKey"), -1L, "")
			Dim detailGLCompanyKey As Long = u.OverrideBlank(parms("detailGLCompanyKey"), -1L, "")
			Dim clientProductKey As Long = u.OverrideBlank(parms("clientProductKey"), -1L, "")
			Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), -1L, "")
			Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports")
			Dim updateCampaign As Boolean = u.OverrideBlank(parms("updateCampaign"), False, "")
			Dim updateBilling As Boolean = u.OverrideBlank(parms("updateBilling"), False, "")
			Dim billableStatus As Long = u.OverrideBlank(parms("billableStatus"), 0L, "")
			Dim assignedTemplatesOnly As Long = u.OverrideBlank(parms("assignedTemplatesOnly"), 0L, "")

			Dim cr As DataRow

			Dim cf As New Functions
			' Preferences are loaded here because r.Pref is read later for ShowICTSetup and
			' RequirePlanningProjectClientMatch.
			Dim r As New Rights(Me.userKey, Me.companyKey, True)
			r.loadPreferences(Me.companyKey, "")

			' With accountingTypeLookup the prjChargeAny flag decides, otherwise prjAccessAny
			' does; either way a True flag lifts the assignment restriction.
			If prjChargeAllowOverride Then
				If prjChargeAny Then
					prjChargeAssigned = False
				Else
					prjChargeAssigned = True
				End If
			Else
				'charge assignment is determined by the schedule tasks
				If prjAccessAny Then
					prjChargeAssigned = False
				Else
					prjChargeAssigned = True
				End If
			End If

			'handle restricted to assigned
			If Not restrictToAssigned Then
				' Restriction survives only if restrictToAssigned is set. Example:
				' restrictToAssigned True, accountingTypeLookup False, prjAccessAny False gives
				' True, so the query joins tAssignment and keeps only this user's projects.
				prjChargeAssigned = False
			End If

			'this covers the project template overview screen so we can see active and inactive templates
			If assignedTemplatesOnly = 1 And activeOption = 5 Then prjChargeAssigned = True

			' AddressKey prefers the client's billing address and falls back to its default
			' address, matching the addr join below.
			sql = "Select p.ProjectKey, p.ProjectNumber, p.ProjectName, p.ProjectNumber + ' ' + p.ProjectName as ProjectFullName, p.NonBillable, p.PlanningProject " & ControlChars.NewLine
			sql &= " , p.ClientKey, c.CustomerID, c.CompanyName as ClientName, c.PrimaryContact as PrimaryContactKey, u.UserFullName as PrimaryContactName " & ControlChars.NewLine
			sql &= " , c.LayoutKey, l.LayoutName, ISNULL(c.BillingAddressKey, c.DefaultAddressKey) as AddressKey, addr.AddressName " & ControlChars.NewLine
			sql &= " , glc.GLCompanyID, glc.GLCompanyName " & ControlChars.NewLine
			sql &= " , o.OfficeKey, o.OfficeID, o.OfficeName " & ControlChars.NewLine
			sql &= " , cla.ClassKey, cla.ClassID, cla.ClassName, ps.ProjectStatusKey, ps.ProjectStatus, pt.ProjectTypeKey, pt.ProjectTypeName " & ControlChars.NewLine
			sql &= " , p.SetTaxableOnInvoice, p.LimitProjectServices " & ControlChars.NewLine
			' Campaign columns need the camp join, which is added below whenever updateCampaign is
			' set.
			If updateCampaign Then
				sql &= " ,camp.CampaignKey, camp.CampaignID, camp.CampaignName, ISNULL(camp.CampaignID, '') + '-' + ISNULL(camp.CampaignName, '') AS CampaignFullName" & ControlChars.NewLine
			End If
			If updateBilling Then
				sql &= ", p.BillingMethod, CASE p.BillingMethod WHEN 1 THEN 'Time and Materials' WHEN 2 THEN 'Fixed Fee' WHEN 3 THEN 'Retainer' ELSE '' END AS BillingMethodName "
				sql &= ", p.BillingGroupKey, bg.BillingGroupCode, bg.Description AS BillingGroupName" & ControlChars.NewLine
			End If
			sql &= " FROM tProject p (nolock) " & ControlChars.NewLine
			' Override mode uses a left join on the user's own assignments so projects marked
			' AnyoneChargeTime still pass the filter added after WHERE; otherwise an inner join
			' plus a.UserKey filter keeps assigned projects only.
			If prjChargeAssigned Then
				If prjChargeAllowOverride Then
					sql &= " left outer join (Select ProjectKey, UserKey from tAssignment (nolock) Where UserKey = " & userKey & ") as a on p.ProjectKey = a.ProjectKey" & ControlChars.NewLine
				Else
					sql &= " inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey" & ControlChars.NewLine
				End If
			End If

			sql &= " left outer join tGLCompany glc (nolock) on p.GLCompanyKey = glc.GLCompanyKey" & ControlChars.NewLine

			sql &= " left outer join tCompany c (nolock) on p.ClientKey = c.CompanyKey" & ControlChars.NewLine
			sql &= " left outer join tOffice o (nolock) on p.OfficeKey = o.OfficeKey" & ControlChars.NewLine
			sql &= " left outer join tClass cla (nolock) on p.ClassKey = cla.ClassKey" & ControlChars.NewLine
			sql &= " left outer join vUserName u on u.UserKey = c.PrimaryContact" & ControlChars.NewLine
			sql &= " left outer join tAddress addr on ISNULL(c.BillingAddressKey, c.DefaultAddressKey) = addr.AddressKey" & ControlChars.NewLine
			sql &= " left outer join tLayout l on c.LayoutKey = l.LayoutKey" & ControlChars.NewLine

			' The campaign join is also added when a campaign key is supplied, although the filter
			' further down tests p.CampaignKey directly.
			If updateCampaign Or campaignKey > 0 Then
				sql &= " left outer join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey" & ControlChars.NewLine
			End If
			If updateBilling Then
				sql &= " left outer join tBillingGroup bg (nolock) on p.BillingGroupKey = bg.BillingGroupKey" & ControlChars.NewLine
			End If
			sql &= " left outer join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey" & ControlChars.NewLine
			sql &= " left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey" & ControlChars.NewLine
			sql &= " WHERE p.CompanyKey=" & companyKey
			If prjChargeAssigned Then
				If prjChargeAllowOverride Then
					sql &= " AND (p.AnyoneChargeTime = 1 OR a.UserKey = " & userKey & ")" & ControlChars.NewLine
				Else
					sql &= " AND a.UserKey = " & userKey & ControlChars.NewLine
				End If
			End If

			If updateBilling Then
				' Billing updates exclude non-billable projects; a null NonBillable counts as
				' billable.
				sql &= " AND ISNULL(p.NonBillable, 0) = 0" & ControlChars.NewLine
			End If

			' Option 8 skips the client filter here; Case 8 below may add its own exact client
			' match.
			If activeOption = 8 Then
				'time group templates and any client can be selected
			ElseIf clientKey <> clientAllValue Then
				' A client key of 0 matches only projects whose ClientKey is literally 0.
				If clientKey = 0 Then
					sql &= " AND p.ClientKey = " & clientKey & ControlChars.NewLine
				Else
					' Widens to the client's family. Example: client 12 with ParentCompanyKey 5
					' allows projects of company 5 and of every company whose parent is 5; a
					' client with no parent allows itself and its children.
					cr = cf.GetCompanyRow(clientKey)
					If u.OverrideNull(cr("ParentCompanyKey"), 0L) > 0 Then
						sql &= " AND p.ClientKey in (Select CompanyKey from tCompany (nolock) Where CompanyKey = " & cr("ParentCompanyKey") & " or ParentCompanyKey = " & cr("ParentCompanyKey") & ")"
					Else
						sql &= " AND p.ClientKey in (Select CompanyKey from tCompany (nolock) Where CompanyKey = " & clientKey & " or ParentCompanyKey = " & clientKey & ")"
					End If

					sql &= ControlChars.NewLine

				End If
			End If
			' GL company filters apply only when the UseGLCompany preference is non-zero, and a
			' null project GL company compares as 0.
			If u.OverrideNull(cf.GetPreference(companyKey, "UseGLCompany"), 0L) <> 0 Then
				' Example: header 3 with detail -1 gives GLCompanyKey = 3; header 3 with detail 4
				' gives IN (3,4); both -1 adds nothing.
				If headerGLCompanyKey <> -1 Or detailGLCompanyKey <> -1 Then
					''NE-628 header GL company should not restrict project list by detail GL company
					If headerGLCompanyKey = -1 Then
						sql &= " AND isnull(p.GLCompanyKey, 0) = " & detailGLCompanyKey & ControlChars.NewLine
					ElseIf detailGLCompanyKey = -1 Then
						sql &= " AND isnull(p.GLCompanyKey, 0) = " & headerGLCompanyKey & ControlChars.NewLine
					Else
						If headerGLCompanyKey = detailGLCompanyKey Then
							sql &= " AND isnull(p.GLCompanyKey, 0) = " & headerGLCompanyKey & ControlChars.NewLine
						Else
							sql &= " AND isnull(p.GLCompanyKey, 0) in (" & headerGLCompanyKey & "," & detailGLCompanyKey & ")" & ControlChars.NewLine
						End If
					End If
				End If
				' Extra GL access filter when restrictToGLCompany() returns True, results are not
				' already limited to assignments and searchMode is not "transactions"; a project
				' passes if its GL company is in the user's access list, it is a template allowed
				' for the user's GL company, or the user is assigned to it.
				If restrictToGLCompany() Then
					If Not prjChargeAssigned And searchMode <> "transactions" Then
						'NE-218
						'earlier it was assumed that GL company agnostic users where administrators and would have access to all, however that isn't not always true
						'need to get the projects assigned by the GL compnay pref while still keeping the access to all projects
						If activeOption = 5 And u.OverrideBlank(r.Pref("ShowICTSetup"), 0L, "") = 1 Then
							''add a covering for when viewing all templates we dont want GL covered ones to show that user could never access
							sql &= " AND (isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") " & ControlChars.NewLine
							' In template setup, option 5 with ShowICTSetup = 1, the
							' template-access test is not tied to Template = 1, unlike the general
							' branch.
							sql &= "   Or EXISTS (SELECT GLCompanyKey FROM tUser (NOLOCK) WHERE UserKey = " & userKey & " And isnull(GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tProjectTemplateGLCompanyAccess (nolock) WHERE CompanyKey = p.CompanyKey And ProjectKey = p.ProjectKey)) " & ControlChars.NewLine
							'add a covering for projects they are assigned to in case gl company has changed
							sql &= "   Or (p.ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey = " & userKey & "))) " & ControlChars.NewLine
						Else
							sql &= " AND (isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") " & ControlChars.NewLine
							sql &= "   Or (p.Template = 1 AND EXISTS (SELECT GLCompanyKey FROM tUser (NOLOCK) WHERE UserKey = " & userKey & " And isnull(GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tProjectTemplateGLCompanyAccess (nolock) WHERE CompanyKey = p.CompanyKey And ProjectKey = p.ProjectKey))) " & ControlChars.NewLine
							'add a covering for projects they are assigned to in case gl company has changed
							sql &= "   Or (p.ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey = " & userKey & "))) " & ControlChars.NewLine
						End If
					End If
				End If
			End If

			' -1 means no product filter; 0 matches projects with no product.
			If clientProductKey <> -1 Then
				sql &= " And ISNULL(p.ClientProductKey, 0) = " & clientProductKey & ControlChars.NewLine
			End If

			If campaignKey > 0 Then
				sql &= " And p.CampaignKey = " & campaignKey & ControlChars.NewLine
			End If

			' Status filter per activeOption; ps columns rely on the tProjectStatus left join, so
			' projects without a status drop out of options 3, 4 and 6.
			Select Case activeOption
				Case 0 'INACTIVE TEMPLATES ARE HIDDEN BY DEFAULT, BUT THEY CAN AND WILL BE TEMPLATES WHEN THEY ARE LINKED TO PROJECTS, SO THEY SHOULD STILL SHOW UP CONTINUING TO BE AVAILABLE TO NON RULE CLIENTS
					sql &= " And (Template = 0 OR (Template = 1 And ISNULL(TemplateActive, 1) = 1))" & ControlChars.NewLine
				Case 2
					' billingTypeLookup lets planning projects through for option 2.
					If invoicePrjAnyCharge Then
						sql &= " And p.Closed = 0 And ISNULL(p.Template, 0) = 0" & ControlChars.NewLine
					Else
						sql &= " And p.Closed = 0 And ISNULL(p.Template, 0) = 0 And ISNULL(p.PlanningProject, 0) = 0" & ControlChars.NewLine
					End If
				Case 1
					sql &= " And p.Active = 1 And ISNULL(p.Template, 0) = 0 And ISNULL(p.PlanningProject, 0) = 0" & ControlChars.NewLine
				Case 3
					sql &= " And ps.TimeActive = 1 And p.Closed = 0" & ControlChars.NewLine
				Case 4
					sql &= " And ps.ExpenseActive = 1 And p.Closed = 0" & ControlChars.NewLine
				Case 5
					sql &= " And Template = 1 And ISNULL(TemplateActive, 1) = 1" & ControlChars.NewLine
					' Template type filter applies only with the "limittemplates" customization
					' and a positive projectTypeKey.
					If hasCustomization("limittemplates") And u.OverrideBlank(parms("projectTypeKey"), 0L, "") > 0 Then
						sql &= " And ISNULL(p.ProjectTypeKey, 0) = " & u.OverrideBlank(parms("projectTypeKey"), 0L, "")
					End If
				Case 6
					sql &= " And ps.TimeActive = 1 And ps.ExpenseActive = 1 And p.Closed = 0" & ControlChars.NewLine
				Case 7
					sql &= " And ISNULL(p.Template, 0) != 1" & ControlChars.NewLine
				Case 8 'show only time and planning templates
					sql &= " And p.PlanningProject = 1 And p.Closed = 0 " & ControlChars.NewLine
					' Client match uses clientKey as resolved above, which is clientAllValue when
					' no client was sent.
					If u.OverrideBlank(r.Pref("RequirePlanningProjectClientMatch"), 0L, "") = 1 And Not u.OverrideBlank(parms("disregardClientMatchPref"), False, "") Then
						sql &= " AND ISNULL(p.ClientKey, 0) = " & clientKey
					End If
				Case 9
					sql &= " And p.Closed = 0 And ISNULL(p.Template, 0) = 0" & ControlChars.NewLine
				Case 10
					sql &= " And p.Active = 1 And ISNULL(p.Template, 0) = 0" & ControlChars.NewLine
			End Select

			'NE-619
			If value.EndsWith("--") Or value.EndsWith("-") Then
				' Values ending in a dash compare the stored columns unchanged; exact mode checks
				' only the project number.
				If validateInput Then
					sql &= " And UPPER(p.ProjectNumber) = '" & dbSafeUpperValue & "'" & ControlChars.NewLine
				Else
					' An empty value makes every pattern '%%', which matches any non-null column.
					sql &= " AND (UPPER(p.ProjectNumber) LIKE '%" & dbSafeUpperValue & "%' or UPPER(p.ProjectName) LIKE '%" & dbSafeUpperValue & "%'" & ControlChars.NewLine
					sql &= " or UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue & "%' or UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')" & ControlChars.NewLine
				End If
			Else
				'NE-866, ignore double dashes in the compared columns when the value does not end with a dash
				If validateInput Then
					' Here '--' is stripped from the columns before comparing, so "AB12" matches
					' project number "AB--12".
					sql &= " AND REPLACE(UPPER(p.ProjectNumber), '--', '') = '" & dbSafeUpperValue & "'" & ControlChars.NewLine
				Else
					sql &= " AND (REPLACE(UPPER(p.ProjectNumber), '--', '') LIKE '%" & dbSafeUpperValue & "%' or REPLACE(UPPER(p.ProjectName), '--', '') LIKE '%" & dbSafeUpperValue & "%'" & ControlChars.NewLine
					sql &= " or REPLACE(UPPER(c.CustomerID), '--', '') LIKE '%" & dbSafeUpperValue & "%' or REPLACE(UPPER(c.CompanyName), '--', '') LIKE '%" & dbSafeUpperValue & "%')" & ControlChars.NewLine
				End If
			End If

			''Selective Non Billable Filter - NE-1161
			'1 = Billable Only, 2 = Non Billable Only, 3 = Both
			If billableStatus = 1 Then
				' billableStatus 1 keeps billable projects, 2 keeps non-billable ones; any other
				' value, including 3 for both, adds no filter.
				sql &= " AND ISNULL(p.NonBillable, 0) = 0" & ControlChars.NewLine
			ElseIf billableStatus = 2 Then
				sql &= " AND ISNULL(p.NonBillable, 0) = 1" & ControlChars.NewLine
			End If

			sql &= " Order By p.ProjectNumber"

			' The query must be fully built before execQuery runs it; the same text is then echoed
			' back in data("sql").
			execQuery()
			data("sql") = sql
			Return setResponse()
		End Function

#End Region

	End Class

End Namespace
