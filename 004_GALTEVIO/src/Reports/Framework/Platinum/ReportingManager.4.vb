' Builds the SQL condition text, without the WHERE keyword, that limits a report's query to the
' current company, the user's rights and the chosen report options. A node name is taken from the
' report definition or, failing that, looked up in the searches tree by view key, and a Select
' Case on it picks which conditions to concatenate. The branches read state held outside this
' method, such as companyKey, userKey, permissions, parms and the client-login flags, and some
' append the text returned by buildCMFolderRestrictClause. After the branch, an optional
' column-equals-key filter from parms is ANDed on, and the finished string is returned, possibly
' empty.
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing.Printing
Imports System.Collections.Generic
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export
Imports System.Net.Mail
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace Reports.Framework.Platinum
	Partial Public Class ReportingManager
		Inherits GALTEVIO.Framework.RemoteObjectHandler


		'Builds the restriction of the query based on the permissions, report definition and options
		Public Function buildRestrictClause(ByVal reportDef As ASObject, ByVal options As ASObject) As String

			' Stays empty for AdminContact, AdminCompany and AdminContracts, and for IssuesList
			' when no worked-on user is given, so the result can carry no condition unless the
			' trailing filter adds one.
			Dim retval As String = ""
			Dim nodeName As String = u.OverrideBlank(reportDef("ReportID"))
			Dim viewKey As String = u.OverrideBlank(reportDef("ViewKey"))
			' viewName comes from rptView, not from reportDef, and is used only to decide whether
			' the report ID is ignored.
			Dim viewName As String = rptView("Name")
			' parms can supply an extra column and key that are applied after the Select Case,
			' whatever node was chosen.
			Dim filterField As String = u.OverrideBlank(parms("filterField"))
			Dim filterKey As String = u.OverrideBlank(parms("filterKey"))

			' The company listing view discards its ReportID so that its node name is always
			' resolved through searches by view key.
			If viewName = "vListing_Company" Then
				nodeName = String.Empty
			End If
			' The first child whose viewKey matches wins; if none match, nodeName stays empty and
			' Case Else applies.
			If nodeName.Length = 0 Then
				'get from searches the viewkey.
				For Each child As ASObject In searches("children")
					If child("viewKey") = viewKey Then
						nodeName = child("nodeName")
						Exit For
					End If
				Next
			End If

			' Most cases assign retval outright; the ones that start with retval & depend on
			' retval still being empty at this point.
			Select Case nodeName

				Case "AdminContact"

				Case "AdminCompany"

				' Admin invoices are limited by OwnerCompanyKey rather than CompanyKey.
				Case "AdminInvoices", "AdminInvoices2"

					retval = "OwnerCompanyKey = " & companyKey
				Case "AllExpenseReport"

					retval = retval & "CompanyKey = " & companyKey

					' Example: companyKey 5, userKey 12 and no right gives "CompanyKey = 5 AND
					' UserKey = 12".
					If Not permissions.hasRight("billingviewallexpense", True) Then
						retval = retval & " AND UserKey = " & userKey.ToString()
					End If
				Case "AllTimeSheet"

					retval = retval & "CompanyKey = " & companyKey

					' Without the view-all and edit-anyone rights, an approver sees their own
					' sheets plus those of users naming them as TimeApprover or BackupApprover;
					' anyone else sees only their own.
					If (Not permissions.hasRight("billingviewalltime", True) And Not permissions.hasRight("billingeditanyone", True)) Then

						If permissions.hasRight("billingeditusersiapprove", True) Or permissions.hasRight("billingviewusersiapprove", True) Then

							retval = retval & " AND (UserKey IN (SELECT UserKey FROM tUser WHERE TimeApprover = " & userKey.ToString() & " OR BackupApprover = " & userKey.ToString() & ") OR UserKey = " & userKey.ToString() & ")"
						Else
							retval = retval & " AND UserKey = " & userKey.ToString()
						End If
					End If
				Case "IssuesList"

					' IssuesList adds no company condition and filters only when WorkedOnByKey is
					' positive; the parenthesis opened here is closed at the end so the OR with
					' messages stays grouped.
					If u.OverrideBlank(options("WorkedOnByKey"), 0, "") > 0 Then
						retval = retval & "(IssueKey in (Select Distinct IssueKey from tIssueAction (nolock) Where ActionByKey = " & u.SQLKey(options("WorkedOnByKey"))

						If u.OverrideBlank(options("WorkedOnStartDate"), "") > "" Then
							' Single quotes are doubled so the date text stays inside its SQL
							' string literal.
							retval = retval & " and ActionDate >= '" & options("WorkedOnStartDate").ToString().Replace("'", "''") & "'"
						End If

						If u.OverrideBlank(options("WorkedOnEndDate"), "") > "" Then
							retval = retval & " and ActionDate <= '" & options("WorkedOnEndDate").ToString().Replace("'", "''") & "'"
						End If

						retval = retval & ")"

						' A value of 1 widens the match to issues where the user sent a message in
						' the same date window, checked on DateAdded instead of ActionDate.
						If u.OverrideBlank(options("IncludeExternalEmails"), 0, "") = 1 Then

							retval = retval & " or IssueKey in (Select Distinct IssueKey from tMessage (nolock) Where FromKey = " & u.SQLKey(options("WorkedOnByKey"))

							If u.OverrideBlank(options("WorkedOnStartDate"), "") > "" Then
								retval = retval & " and DateAdded >= '" & options("WorkedOnStartDate").ToString().Replace("'", "''") & "'"
							End If

							If u.OverrideBlank(options("WorkedOnEndDate"), "") > "" Then
								retval = retval & " and DateAdded <= '" & options("WorkedOnEndDate").ToString().Replace("'", "''") & "'"
							End If
							retval = retval & ")"
						End If
						' Closes the group opened before the first IssueKey subquery.
						retval = retval & ")"
					End If


				Case "CMCompany"

					Dim whereFolderKey As String = ""

					retval = "OwnerCompanyKey = " & companyKey

					' Company, client and vendor lists share one shape: owner company, a
					' contact-owner limit without viewOtherCompanies, then the folder text when
					' the preference is on.
					If Not permissions.hasRight("viewOtherCompanies", True) Then
						retval = retval & " And ContactOwnerKey = " & userKey.ToString()
					End If

					If u.OverrideBlank(permissions.Pref("UseCompanyFolders"), False, "") Then

						' The folder text is appended with no separator added here, so it has to
						' begin with its own connector.
						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

				Case "CMClient"

					retval = "BillableClient = 1 And OwnerCompanyKey = " & companyKey

					If Not permissions.hasRight("viewOtherCompanies", True) Then
						retval = retval & " And ContactOwnerKey = " & userKey.ToString()
					End If

					If u.OverrideBlank(permissions.Pref("UseCompanyFolders"), False, "") Then

						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

				Case "CMVendor"

					retval = "Vendor = 1 And OwnerCompanyKey = " & companyKey

					If Not permissions.hasRight("viewOtherCompanies", True) Then
						retval = retval & " And ContactOwnerKey = " & userKey.ToString()
					End If

					If u.OverrideBlank(permissions.Pref("UseCompanyFolders"), False, "") Then

						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

				Case "CMContacts"

					retval = "(OwnerCompanyKey = " & companyKey & ")"

					If Not permissions.hasRight("viewOtherContacts", True) Then
						retval = retval & " And ContactOwnerKey = " & userKey.ToString()
					End If

					If u.OverrideBlank(permissions.Pref("UseContactFolders"), False, "") Then

						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

					Dim contactMarketingListKey As Long = 0
					' If MarketingGroupKey is not a whole number, TryParse leaves 0 and the
					' subquery then uses MarketingListKey = 0.
					Long.TryParse(Convert.ToString(u.OverrideBlank(options("MarketingGroupKey"), 0, "")).Trim(), contactMarketingListKey)

					' Filter 1 keeps contacts in the marketing list, filter 2 keeps those not in
					' it; any other value adds nothing.
					If u.OverrideBlank(options("MarketingGroupFilter"), 0, "") = 1 Then
						retval = retval & " And UserKey In (Select EntityKey from tMarketingListList (nolock) Where Entity = 'tUser' and MarketingListKey = " & contactMarketingListKey.ToString() & " )"
					End If

					If u.OverrideBlank(options("MarketingGroupFilter"), 0, "") = 2 Then
						retval = retval & " AND UserKey not in (Select EntityKey from tMarketingListList (nolock) Where Entity = 'tUser' and MarketingListKey = " & contactMarketingListKey.ToString() & " )"
					End If

				Case "CMUserLead"

					retval = "(CompanyKey = " & companyKey & ")"

					If Not permissions.hasRight("viewOtherLeads", True) Then
						retval = retval & " AND OwnerKey = " & userKey.ToString()
					End If

					If u.OverrideBlank(permissions.Pref("UseLeadFolders"), False, "") Then

						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

					Dim leadMarketingListKey As Long = 0
					' Same parsing and filter values as contacts, matched against tUserLead
					' entities.
					Long.TryParse(Convert.ToString(u.OverrideBlank(options("MarketingGroupKey"), 0, "")).Trim(), leadMarketingListKey)

					If u.OverrideBlank(options("MarketingGroupFilter"), 0, "") = 1 Then
						retval = retval & " And UserLeadKey In (Select EntityKey from tMarketingListList (nolock) Where Entity = 'tUserLead' and MarketingListKey = " & leadMarketingListKey.ToString() & " )"
					End If

					If u.OverrideBlank(options("MarketingGroupFilter"), 0, "") = 2 Then
						retval = retval & " AND UserLeadKey not in (Select EntityKey from tMarketingListList (nolock) Where Entity = 'tUserLead' and MarketingListKey = " & leadMarketingListKey.ToString() & " )"
					End If

				Case "CMActivity"

					retval = "(CompanyKey = " & companyKey & ")"

					If Not permissions.hasRight("viewOtherActivities", True) Then
						' Without the right, a user sees activities they are assigned to or
						' originated.
						retval = retval & " AND (AssignedUserKey = " & userKey.ToString() & " OR OriginatorUserKey = " & userKey.ToString() & ")"
					End If

					If u.OverrideBlank(permissions.Pref("UseActivityFolders"), False, "") Then
						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

				Case "CMLeadSearch"

					retval = "(CompanyKey = " & companyKey & ")"

					If Not permissions.hasRight("viewOtherOpp", True) Then
						retval = retval & " AND (AccountManagerKey = " & userKey.ToString() & ")"
					End If

					If u.OverrideBlank(permissions.Pref("UseOppFolders"), False, "") Then

						retval = retval & buildCMFolderRestrictClause(nodeName)
					End If

				Case "ProjectTranList",
					 "ProjectList",
					 "ProjectTrafficList",
					 "ProjectLog",
					 "ProjectMenuTranList",
					 "CampaignTranList"
					' A positive project key wins over the campaign key; for example projectKey 0
					' and campaignKey 7 give "CompanyKey = 5 and CampaignKey = 7".
					Dim projectKey As Long = u.OverrideBlank(parms("report")("projectKey"), 0, "")
					Dim campaignKey As Long = u.OverrideBlank(parms("report")("campaignKey"), 0, "")

					If projectKey > 0 Then
						retval = "CompanyKey = " & companyKey & " and ProjectKey = " & projectKey
					Else
						If campaignKey > 0 Then
							retval = "CompanyKey = " & companyKey & " and CampaignKey = " & campaignKey
						Else
							retval = "CompanyKey = " & companyKey
						End If
					End If

					' Without prjAccessAny, only projects where the user has a tAssignment row are
					' kept.
					If Not permissions.hasRight("prjAccessAny", True) Then
						retval = retval & " AND ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & ")"
					End If

				Case "CMEstimateList",
					"EstimateList"

					retval = "CompanyKey = " & companyKey

					If Not permissions.hasRight("prjAccessAny", True) Then
						' Estimates with no project stay visible to the whole company even without
						' prjAccessAny.
						retval = retval & " AND (ProjectKey is NULL OR ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & "))"
					End If

				Case "ProjectBudgetAnalysis"

					If Not permissions.hasRight("prjAccessAny", True) Then
						' The p. prefix means the report's query must define that table alias.
						retval = "p.CompanyKey = " & companyKey & "  AND p.ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & ")"
					Else
						retval = "p.CompanyKey = " & companyKey
					End If


				Case "CCChargeList"

					retval = "CompanyKey = " & companyKey
					' This case calls hasRight directly instead of going through permissions.
					If Not hasRight("purch_editothercreditcardcharge", True) Then
						retval = retval & " AND BoughtByKey = " & userKey
					End If

				Case "FinancialProfitByClientMulti"

					If Not permissions.hasRight("prjAccessAny", True) Then
						' This report qualifies CompanyKey with t. but leaves ProjectKey
						' unqualified, unlike the project variants below.
						retval = "t.CompanyKey = " & companyKey & "  AND ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & ")"
					Else
						retval = "t.CompanyKey = " & companyKey
					End If

				Case "FinancialProfitByProjectMulti",
					 "CampaignPLMulti"

					If Not permissions.hasRight("prjAccessAny", True) Then
						retval = "t.CompanyKey = " & companyKey & "  AND p.ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & ")"
					Else
						retval = "t.CompanyKey = " & companyKey
					End If

				Case "Pubs"

					' Pubs and TV_Stations differ only in MediaKind, 1 versus 2.
					retval = "CompanyKey = " & companyKey & " AND MediaKind = 1"

				Case "TV_Stations"

					retval = "CompanyKey = " & companyKey & " AND MediaKind = 2"

				Case "DeliverableList"

					retval = "CompanyKey = " & companyKey

					If Not permissions.hasRight("prjAccessAny", True) Then
						retval = retval & " AND ProjectKey IN (SELECT ProjectKey FROM tAssignment (nolock) Where UserKey = " & userKey.ToString() & ")"
					End If

				Case "ToDoList"

					retval = "CompanyKey = " & companyKey

					If Not permissions.hasRight("prjViewOtherToDos", True) Then
						retval = retval & " AND (OriginatorUserKey = " & userKey.ToString() & " OR AssignedUserKey = " & userKey.ToString() & ")"
					End If

				Case "TrackingForms"

					Dim WhereProjectKey As String = ""
					' The project condition is added only for a positive project key; FormDefKey
					' comes from reportDef("ReportFilter").
					If u.OverrideBlank(parms("report")("projectKey"), 0, "") > 0 Then
						WhereProjectKey = " And ProjectKey = " & u.OverrideBlank(parms("report")("projectKey"), 0, "")
					End If
					' Without formviewall the form must also be assigned to the user, on top of
					' AccessUserKey.
					If Not permissions.hasRight("formviewall", True) Then
						retval = "CompanyKey = " & companyKey & " And FormDefKey = " & u.OverrideBlank(reportDef("ReportFilter"), 0, "") & " And AccessUserKey = " & userKey & " And AssignedUserKey = " & userKey & WhereProjectKey
					Else
						retval = "CompanyKey = " & companyKey & " And FormDefKey = " & u.OverrideBlank(reportDef("ReportFilter"), 0, "") & " And AccessUserKey = " & userKey & WhereProjectKey
					End If

				Case "ClientInvoiceList"
					' A positive line project key keeps only invoices having at least one line on
					' that project; 0 adds nothing.
					Dim lineProjectKey As Long = u.OverrideBlank(parms("restrictOptions")("LineProjectKey"), 0, "")
					retval = "CompanyKey = " & companyKey
					If lineProjectKey > 0 Then
						retval = retval & " AND InvoiceKey IN (
                            SELECT InvoiceKey
                            FROM tInvoiceLine (nolock)
                            WHERE ProjectKey = " & lineProjectKey.ToString & ")"
					End If

				Case "VendorInvoiceList"
					' Same rule for vouchers, checked through tVoucherDetail.
					Dim lineProjectKey As Long = u.OverrideBlank(parms("restrictOptions")("LineProjectKey"), 0, "")
					retval = "CompanyKey = " & companyKey
					If lineProjectKey > 0 Then
						retval = retval & " AND VoucherKey IN (
                            SELECT VoucherKey
                            FROM tVoucherDetail (nolock)
                            WHERE ProjectKey = " & lineProjectKey.ToString & ")"
					End If

				Case "PurchaseOrderList"
					' Same rule for purchase orders, checked through tPurchaseOrderDetail.
					Dim lineProjectKey As Long = u.OverrideBlank(parms("restrictOptions")("LineProjectKey"), 0, "")
					retval = "CompanyKey = " & companyKey
					If lineProjectKey > 0 Then
						retval = retval & " AND PurchaseOrderKey IN (
                            SELECT PurchaseOrderKey
                            FROM tPurchaseOrderDetail (nolock)
                            WHERE ProjectKey = " & lineProjectKey.ToString & ")"
					End If

				Case "Campaigns"
					' Client-login users see only their own company's campaigns, plus child
					' companies when that company is a parent.
					If currentUserClientLogin Then
						If currentClientLoginCompanyIsParent Then
							retval = "CompanyKey = " & companyKey & " AND (ClientKey = " & currentClientLoginCompanyKey.ToString() & " OR ClientKey in (Select CompanyKey FROM tCompany (nolock) WHERE ParentCompanyKey = " & currentClientLoginCompanyKey.ToString() & "))"
						Else
							retval = "CompanyKey = " & companyKey & " AND ClientKey = " & currentClientLoginCompanyKey.ToString()
						End If
					Else
						retval = "CompanyKey = " & companyKey
					End If

				Case "RequestList"
					' Same client-login rule as Campaigns, applied to requests.
					If currentUserClientLogin Then
						If currentClientLoginCompanyIsParent Then
							retval = "CompanyKey = " & companyKey & " AND (ClientKey = " & currentClientLoginCompanyKey.ToString() & " OR ClientKey in (Select CompanyKey FROM tCompany (nolock) WHERE ParentCompanyKey = " & currentClientLoginCompanyKey.ToString() & "))"
						Else
							retval = "CompanyKey = " & companyKey & " AND ClientKey = " & currentClientLoginCompanyKey.ToString()
						End If
					Else
						retval = "CompanyKey = " & companyKey
					End If

				Case "AdminContracts"
					retval = ""

				Case "AssignmentTrafficList"
					' MemberOfTeamKey is a comma list; each entry is trimmed and parsed, and
					' entries that are not whole numbers are dropped. Example: " 3, x,10" becomes
					' "3,10".
					Dim memberOfTeamKey As String = u.OverrideBlank(parms("restrictOptions")("MemberOfTeamKey"))

					Dim teamKeys As New List(Of String)
					For Each teamKey As String In memberOfTeamKey.Split(","c)
						Dim teamKeyValue As Long
						If Long.TryParse(teamKey.Trim(), teamKeyValue) Then teamKeys.Add(teamKeyValue.ToString())
					Next
					memberOfTeamKey = String.Join(",", teamKeys)

					retval = "CompanyKey = " & companyKey
					' If every entry was dropped or the list was empty, no team condition is
					' added.
					If memberOfTeamKey.Length > 0 Then
						retval = retval & " AND UserKey IN (
                            SELECT UserKey
                            FROM tTeamUser (nolock)
                            WHERE TeamKey IN (" & memberOfTeamKey.ToString & "))"
					End If
				Case Else
					' Reached for any other node name, including an empty one when the searches
					' lookup found nothing.
					retval = "CompanyKey = " & companyKey

			End Select
			' The column is used only when it is made of letters, digits, underscores, dots and
			' brackets; otherwise the filter is silently skipped.
			If filterField.Length > 0 AndAlso Regex.IsMatch(filterField, "^[A-Za-z0-9_\.\[\]]+$") Then
				Dim filterKeyValue As Long = 0
				' A key that is not a whole number becomes 0. Example: "ClientKey" with key "42"
				' turns "CompanyKey = 5" into "CompanyKey = 5 AND ClientKey = 42".
				Long.TryParse(filterKey, filterKeyValue)
				' AND is added only after a non-empty clause, so an empty restriction yields just
				' "ClientKey = 42".
				If retval.Length > 0 Then retval = retval & " AND "
				retval = retval & filterField & " = " & filterKeyValue.ToString()
			End If

			Return retval
		End Function

	End Class
End Namespace
