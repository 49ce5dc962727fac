' Answers every dropdown and lookup-list request through the single loadLookup function. It checks
' the request, reads the shared prompt settings and decides whether inactive rows may appear. It
' then branches on the lower-cased lookup type. Each branch gets its rows in one of several ways:
' a GALTEVIO CommonFunctions.Lookup call whose result carries a "table" under "data", a stored
' procedure, an inline SQL string, a table from initLoadTable, or a list built in code. It stores
' the outcome in data("list"), mostly through packageLookupList. After the branch, a pending
' __lookupRun entry in parms is moved into data("run"), and setResponse produces the reply.
Imports GALTEVIO
Imports WJAPP
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.CommonFunctions
Imports Aspose.Pdf
Imports Aspose.Pdf.Text

Namespace WJAPP.Framework
	Partial Public Class Lookup
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		' This file has the loadLookup function but be careful while editing it
		' It is too big and results in a class too big
		' Adding functions to the beginning of this file cause problems

#Region "Load Lookup List"

		''' <summary>
		''' Single entry point for all lookup lists; the Select Case below has one branch per lookup
		''' type, and most branches end by assigning data("list"), so adding a new lookup means
		''' adding a Case here rather than a new method.
		''' </summary>
		Public Function loadLookup(ByVal request As ASObject) As ASObject


			' When initRequest returns False, the current response is returned as it stands and no
			' branch runs, so nothing below can assume parms or data were prepared on that path.
			If initRequest(request, True, False) = False Then
				Return response
			End If

			' A fresh AppSession is built for the caller's userKey on each call; the contact
			' branch later reads ClientLogin and the user row from it, and the opportunity branch
			' reads the UseOppFolders preference through it.
			s = New GALTEVIO.Framework.AppSession(userKey)

			' The prompt settings are read once, before branching, into members shared by all
			' branches; the project branch later turns promptEmpty off for its own list, after
			' these values were set.
			promptAll = u.OverrideBlank(parms("promptAll"), False)
			promptAllText = u.OverrideBlank(parms("promptAllText"), "All")
			promptAllID = u.OverrideBlank(parms("promptAllID"), "All")
			promptAllValue = u.OverrideBlank(parms("promptAllValue"), 0)
			promptEmpty = u.OverrideBlank(parms("promptEmpty"), False)
			promptBlank = u.OverrideBlank(parms("promptBlank"), False)
			promptBlankText = u.OverrideBlank(parms("promptBlankText"), "Is Blank")
			promptBlankValue = u.OverrideBlank(parms("promptBlankValue"), 0)

			' where starts as "Active" and is handed to many packageLookupList calls below; when
			' inactive rows are allowed it becomes an empty string instead.
			Dim dt As DataTable
			Dim where As String = "Active"
			' activeOnly is forced to True here whatever the caller sent, and the projectstatus,
			' requestdef, changedef, specsheet and deliverabletype branches read it back, so it
			' must be settled before the Select Case.
			parms("activeOnly") = True
			' Inactive rows are only allowed in report mode, and only when the company preference
			' ShowInactiveInCriteria is true; both where and parms("activeOnly") are cleared
			' together so branches that use the where filter and branches that pass activeOnly to
			' SQL stay in step.
			If u.OverrideBlank(parms("reportMode"), False) Then
				Dim showInactiveInCriteria As Boolean = u.DBBool(f.GetPreference(companyKey, "ShowInactiveInCriteria"))
				If showInactiveInCriteria Then
					where = ""
					parms("activeOnly") = False
				End If
			End If


			' When type is "Entity", the real lookup name is taken from parms("entity"); for
			' example type "Entity" with entity "Client" is lower-cased to "client" below and
			' reaches the client branch.
			Dim type As String = parms("type")
			If type = "Entity" Then
				type = parms("entity")
			End If
			' Matching uses the lower-cased type, so "Item" and "ITEM" both reach the item branch,
			' but type itself keeps the caller's casing, and the taskassignmenttype and Case Else
			' branches build table and column names from that original casing.
			Select Case type.ToLower()
				Case "item"
					' glCompanyKey, searchMode, itemType and hideExpenseReportItems are written
					' back into parms before item.item(request) is called; searchMode is given
					' "reports", as in most delegated branches, and itemType is given -1.
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0, "")
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					parms("itemType") = u.OverrideBlank(parms("itemType"), -1, "")
					parms("hideExpenseReportItems") = u.OverrideBlank(parms("hideExpenseReportItems"), 0, "")

					Dim item As New GALTEVIO.Framework.CommonFunctions.Lookup
					' Every CommonFunctions.Lookup call in this method returns an ASObject from
					' which the rows are read as result("data")("table"), and that table is then
					' packaged for the list.
					Dim result As ASObject = item.item(request)
					dt = result("data")("table")
					' setIDField chooses column order: the default "Name" puts ItemName first and
					' ItemID third; any other value swaps them, for example "ID" gives ItemID
					' first and ItemName third. The pipe-separated extra columns are the same in
					' both cases.
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(dt, "ItemName", "ItemKey", "ItemID", "ExpenseAccountName|ExpenseAccountNumber|ExpenseAccountKey|ItemType|ItemTypeDesc|DepartmentKey|DepartmentName|StandardDescription|HideExpenseReportItems|UseMarkup|Markup")
					Else
						data("list") = packageLookupList(dt, "ItemID", "ItemKey", "ItemName", "ExpenseAccountName|ExpenseAccountNumber|ExpenseAccountKey|ItemType|ItemTypeDesc|DepartmentKey|DepartmentName|StandardDescription|HideExpenseReportItems|UseMarkup|Markup")
					End If

				' The item-service lookup always puts ItemID first and ItemName third and carries
				' only Type as an extra column; it has no setIDField switch and sets no itemType
				' default.
				Case "itemservice"
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0, "")
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")

					Dim item As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = item.itemService(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "ItemID", "ItemKey", "ItemName", "Type")

				Case "service"
					' userRowKey lets the caller list another user's services. When it is absent
					' or 0, the caller's own userKey is used and releaseLook is set, which later
					' makes a userServices request read the full tService list instead of per-user
					' assignments.
					Dim releaseLook As Boolean = False
					Dim limitedServices As Boolean = False
					Dim userRowKey As Long = u.OverrideBlank(parms("userRowKey"), 0)
					If userRowKey = 0 Then
						userRowKey = userKey
						releaseLook = True
					End If
					' The limitedprojectserviceswd customization gates all project-level limiting;
					' without it the project row is never read and the project-limited query is
					' never used, even when the caller sends limitProjectServices 1.
					If Me.hasCustomization("limitedprojectserviceswd") Then
						limitedServices = True
					End If


					' The all-services right counts if either the target user or the caller holds
					' it, so a caller with the right gets the full list even when looking up a
					' user who lacks it.
					Dim userTimeAllServices As Boolean = f.GetUserRight(userRowKey, "timeallservices") Or f.GetUserRight(userKey, "timeallservices")
					Dim userServices As Boolean = u.OverrideBlank(parms("userServices"), False)
					Dim retainerKey As Long = u.OverrideBlank(parms("retainerKey"), 0, "")
					Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)

					' The caller's limitProjectServices value is only a starting point. When a
					' project is given and the customization is on, it is replaced by the
					' project's stored LimitProjectServices; for example the caller sends 0, the
					' project row holds 1, and the project-limited query is used.
					Dim limitProjectServices As Long = u.OverrideBlank(parms("limitProjectServices"), 0)
					Dim limitProjectServicesSql As String = ""

					' The project row is read by ProjectKey and CompanyKey together, so a project
					' key from another company returns no row and the caller's value is kept; a
					' NULL column becomes 0.
					If projectKey > 0 And limitedServices Then
						d.RemoveParameters()
						d.AddParameter("@ProjectKey", projectKey)
						d.AddParameter("@CompanyKey", companyKey)
						Dim projectRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT LimitProjectServices FROM tProject (nolock) WHERE ProjectKey = @ProjectKey AND CompanyKey = @CompanyKey")
						If projectRow IsNot Nothing Then
							limitProjectServices = u.OverrideNull(projectRow("LimitProjectServices"), 0)
						End If
					End If

					' Three conditions must all hold for the project-limited list: a positive
					' projectKey, LimitProjectServices equal to 1, and the customization.
					' Otherwise the retainer path, then the general spInitLoad path, is tried in
					' that order.
					If projectKey > 0 And limitProjectServices = 1 And limitedServices Then
						'Get the appropriate ids
						limitProjectServicesSql = "Select tService.*, " & _
						"Case When ISNULL(ServiceCode, '') <> '' THEN ISNULL(tService.Description, '') + '-' + ISNULL(ServiceCode, '') Else ISNULL(tService.Description, '') End As FormattedName, " & _
						"gl.AccountNumber As SalesAccountNumber, gl.AccountName As SalesAccountName, c.ClassID, c.ClassName, wt.WorkTypeID, wt.WorkTypeName, d.DepartmentName " & _
						" From tService (nolock) " & _
						" Inner Join tProjectServices ps (nolock) on tService.ServiceKey = ps.ServiceKey " & _
						"Left Outer Join tGLAccount gl (nolock) on tService.GLAccountKey = gl.GLAccountKey " & _
						"Left Outer Join tWorkType wt (nolock) on tService.WorkTypeKey = wt.WorkTypeKey " & _
						"Left outer Join tClass c (nolock) on tService.ClassKey = c.ClassKey " & _
						"Left outer Join tDepartment d (nolock) on tService.DepartmentKey = d.DepartmentKey " & _
						"Where tService.CompanyKey =" & companyKey.ToString() & " And ps.ProjectKey = " & projectKey.ToString() & " order by ServiceCode, tService.Description "

						' The SQL above lists only services joined through tProjectServices for
						' this project and builds FormattedName as Description-ServiceCode when a
						' code exists, for example "Design-DES", or just the Description
						' otherwise; sales account, class, work type and department names come
						' from outer joins, so a service lacking any of them still appears.
						d.RemoveParameters()
						u.AddLookupRunSql(data, parms, limitProjectServicesSql)
						' The packaged list puts Description first and ServiceCode third, applies
						' the shared where filter, and passes "Description" as the last argument;
						' the retainer path below packages the same way.
						data("list") = packageLookupList(d.ExecuteDataTable(CommandType.Text, limitProjectServicesSql), "Description", "ServiceKey", "ServiceCode", "Active|ServiceCode|Description1|Description2|Description3|Description4|Description5|DepartmentKey|DepartmentName", where, "Description")

					Else
						' With no project limit in effect, a positive retainerKey limits services
						' to those listed in tRetainerItems with Entity 'tService' for that
						' retainer; the SQL otherwise matches the project-limited one.
						If retainerKey > 0 Then
							'Get the appropriate ids
							limitProjectServicesSql = "Select tService.*, " & _
							"Case When ISNULL(ServiceCode, '') <> '' THEN ISNULL(tService.Description, '') + '-' + ISNULL(ServiceCode, '') Else ISNULL(tService.Description, '') End As FormattedName, " & _
							"gl.AccountNumber As SalesAccountNumber, gl.AccountName As SalesAccountName, c.ClassID, c.ClassName, wt.WorkTypeID, wt.WorkTypeName, d.DepartmentName " & _
							" From tService (nolock) " & _
							" Inner Join tRetainerItems ri (nolock) on ri.Entity = 'tService' AND tService.ServiceKey = ri.EntityKey " & _
							"Left Outer Join tGLAccount gl (nolock) on tService.GLAccountKey = gl.GLAccountKey " & _
							"Left Outer Join tWorkType wt (nolock) on tService.WorkTypeKey = wt.WorkTypeKey " & _
							"Left outer Join tClass c (nolock) on tService.ClassKey = c.ClassKey " & _
							"Left outer Join tDepartment d (nolock) on tService.DepartmentKey = d.DepartmentKey " & _
							"Where tService.CompanyKey =" & companyKey.ToString() & " And ri.RetainerKey = " & retainerKey.ToString() & " order by ServiceCode, tService.Description "

							d.RemoveParameters()
							u.AddLookupRunSql(data, parms, limitProjectServicesSql)
							data("list") = packageLookupList(d.ExecuteDataTable(CommandType.Text, limitProjectServicesSql), "Description", "ServiceKey", "ServiceCode", "Active|ServiceCode|Description1|Description2|Description3|Description4|Description5|DepartmentKey|DepartmentName", where, "Description")

						Else
							d.RemoveParameters()
							' lookup names the list asked of spInitLoad. allServices wins and
							' gives "tService". Otherwise userServices gives "tService" for the
							' caller's own services (releaseLook) and "tUserServiceRestrict" for
							' another user. Without either, the all-services right gives
							' "tService" and its absence "tUserService". Example: userRowKey 42,
							' userServices True, allServices False yields "tUserServiceRestrict".
							Dim lookup As String = ""
							If u.OverrideBlank(parms("allServices"), False) Then
								lookup = "tService"
							Else
								If userServices Then
									If releaseLook Then
										' user services non-release
										lookup = "tService"
									Else
										' access service assignments
										lookup = "tUserServiceRestrict"
									End If
								Else
									If userTimeAllServices Then
										lookup = "tService"
									Else
										'Not really a table, just a flag
										lookup = "tUserService"
									End If
								End If
							End If

							' spInitLoad gets @CheckTime as NULL and @UserKey set to userRowKey,
							' so user-specific lists are built for the target user, not
							' necessarily the caller; the text passed just below repeats the same
							' values as a readable EXEC statement.
							d.AddParameter("@List", lookup)
							d.AddParameter("@CheckTime", DBNull.Value)
							d.AddParameter("@CompanyKey", companyKey)
							d.AddParameter("@UserKey", userRowKey)
							u.AddLookupRunSql(data, parms, "EXEC spInitLoad @List = '" & u.DBSafe(lookup) & "', @CheckTime = NULL, @CompanyKey = " & companyKey & ", @UserKey = " & userRowKey)
							dt = d.ExecuteDataTable("spInitLoad")
							' rateLevel is appended to the last argument only when it is positive;
							' for example rateLevel 2 makes it "Description2", while 0 or a blank
							' value keeps "Description". Description1 to Description5 are also
							' sent among the extra columns.
							Dim rateLevel As String = ""
							If u.OverrideBlank(parms("rateLevel"), 0, "") > 0 Then
								rateLevel = parms("rateLevel")
							End If
							Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
							If detailMode = "Name" Then
								data("list") = packageLookupList(dt, "Description", "ServiceKey", "ServiceCode", "Active|ServiceCode|Description1|Description2|Description3|Description4|Description5|DepartmentKey|DepartmentName", where, "Description" & rateLevel)
							Else
								' In ID mode ServiceCode comes first, Description third, and no
								' last argument is passed, so rateLevel has no effect on this
								' path.
								data("list") = packageLookupList(dt, "ServiceCode", "ServiceKey", "Description", "Active|ServiceCode|Description1|Description2|Description3|Description4|Description5|DepartmentKey|DepartmentName", where)
							End If
						End If
					End If
				Case "mailcontact"
					' sourceModeKey is held as a String and converted with CInt for the parameter;
					' only a positive value produces a list, otherwise this branch never assigns
					' data("list").
					Dim sourceMode As String = u.OverrideBlank(parms("sourceMode"), "")
					Dim sourceModeKey As String = u.OverrideBlank(parms("sourceModeKey"), 0, "")
					Dim sourceModeValue As String = u.OverrideBlank(parms("sourceModeValue"), "")

					If sourceModeKey > 0 Then
						d.RemoveParameters()
						d.AddParameter("@SourceMode", sourceMode)
						d.AddParameter("@SourceKey", CInt(sourceModeKey))
						d.AddParameter("@OwnerCompanyKey", companyKey)
						d.AddParameter("@UserKey", userKey)
						data("list") = packageLookupList(d.ExecuteDataTable("sptUserGetEmailList"), "UserName", "UserKey", "", "Email|ClientVendorLogin|UserKey")
					End If

				Case "distributiongroup"
					Dim dv As DataView = initLoadTable("tDistributionGroup").DefaultView
					' The search text is prepared for a DataView RowFilter LIKE. Single quotes are
					' doubled, then each [, ], * and % is wrapped in brackets so it matches
					' literally. Example: input 50%'s becomes 50[%]''s, giving GroupName LIKE
					' '%50[%]''s%'. An empty value leaves only the Active = 1 test, which is kept
					' even in report mode, since this filter does not use where.
					Dim value As String = u.OverrideBlank(parms("value"), "")
					Dim sanitizedString As String = Regex.Replace(value.Replace("'", "''"), "[\[\]*%]", "[$0]")
					dv.RowFilter = "Active = 1" & If((value.Length > 0), " AND GroupName LIKE '%" & sanitizedString & "%'", "")
					data("list") = packageLookupList(dv.ToTable(), "GroupName", "DistributionGroupKey")
				Case "contact"
					' A client login gets its company from the session user row, with parent and
					' sibling companies switched on. loadPreferenceFolderFlags runs only for
					' non-client users, before useContactFolders is read further down.
					s.GetUserRow(userKey)
					Dim clientLogin As Boolean = s.ClientLogin
					If clientLogin = False Then
						loadPreferenceFolderFlags()
					Else
						parms("companyKey") = s.user("CompanyKey")
						parms("includeParentCompany") = True
						parms("includeSiblingCompanies") = True
					End If
					' Admins always get the view-other-contacts right. Other users get their own
					' right, and a client login gets it regardless of that right.
					If permissions.Admin Then
						parms("viewOtherContactsRight") = True
					Else
						parms("viewOtherContactsRight") = getRight("viewOtherContacts") Or clientLogin
					End If
					parms("useContactFolders") = useContactFolders
					If useContactFolders Then
						parms("folders") = getFolders("tCMFolderContact")
					End If
					' These defaults are written after the client-login settings above, so they
					' act on keys that may already hold the company, parent and sibling values for
					' a client.
					parms("requireCompany") = u.OverrideBlank(parms("requireCompany"), False)
					parms("fullUsersOnly") = u.OverrideBlank(parms("fullUsersOnly"), False)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "contacts")
					parms("projectKey") = u.OverrideBlank(parms("projectKey"), 0)
					parms("glAccountKey") = u.OverrideBlank(parms("glAccountKey"), 0)
					parms("includeParentCompany") = u.OverrideBlank(parms("includeParentCompany"), False)
					parms("includeSiblingCompanies") = u.OverrideBlank(parms("includeSiblingCompanies"), False)
					parms("includeEmployees") = u.OverrideBlank(parms("includeEmployees"), False)

					Dim contact As New GALTEVIO.Framework.CommonFunctions.Lookup
					' validateInput is set on the request object itself, not on parms, before the
					' contact lookup runs.
					request("validateInput") = True
					' restictCompanyKey copies parms("companyKey"), which for a client login is
					' the session user's own CompanyKey set above and otherwise whatever the
					' caller sent.
					parms("restictCompanyKey") = u.OverrideBlank(parms("companyKey"), 0, "")
					Dim result As ASObject = contact.contact(request)
					dt = result("data")("table")
					' showUserFullName only chooses between UserFullName and UserName as the first
					' column; the extra columns, ending in UserKey, are identical.
					If parms("showUserFullName") Then
						data("list") = packageLookupList(dt, "UserFullName", "UserKey", "", "CompanyKey|CompanyName|Initials|Email|DefaultServiceKey|ServiceCode|Description|ClientVendorLogin|UserKey")
					Else
						data("list") = packageLookupList(dt, "UserName", "UserKey", "", "CompanyKey|CompanyName|Initials|Email|DefaultServiceKey|ServiceCode|Description|ClientVendorLogin|UserKey")
					End If
				Case "bankaccounttype"
					Dim bankAccountType As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = bankAccountType.bankAccountType(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "BankAccountType", "BankAccountTypeKey")

				Case "culture"
					' The culture list is sorted by label through its DefaultView and copied with
					' ToTable, so the packaged rows come out in label order with ShortDatePattern
					' and TimePattern as extra columns.
					dt = f.getCultureList
					Dim dw As DataView = dt.DefaultView
					dw.Sort = "label"
					Dim dt2 As DataTable = dw.ToTable
					data("list") = packageLookupList(dt2, "label", "data", "", "ShortDatePattern|TimePattern")

				Case "user"

					parms("fullUsersOnly") = u.OverrideBlank(parms("fullUsersOnly"), False)
					' taskUserOnly is kept only when a positive taskKey is given and
					' f.GetTaskUserHasAssigned returns True; otherwise it falls back to "staff".
					' For example taskKey 0 gives "staff", and taskKey 15 with no assignment also
					' gives "staff".
					Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "users")
					Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0)
					Dim taskAssignment As Boolean = False
					If searchMode = "taskUserOnly" Then
						If taskKey > 0 Then
							taskAssignment = f.GetTaskUserHasAssigned(taskKey)
							If taskAssignment = False Then
								searchMode = "staff"
							End If
						Else
							searchMode = "staff"
						End If
					End If
					' The settled searchMode and taskKey are written back into parms, and the user
					' list then comes from the same contact lookup used by the contact branch.
					parms("searchMode") = searchMode
					parms("taskKey") = taskKey
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.contact(request)
					dt = result("data")("table")
					' Here detailMode holds extra column names, not a setIDField value: the
					' default-service columns come first, then the vendor columns, joined with "|"
					' through u.EndsWith before the fixed Email and ClientVendorLogin columns.
					Dim detailMode As String = ""
					If u.OverrideBlank(parms("includeDefaultService"), False) Then
						detailMode = "DefaultServiceKey|Description|ServiceCode"
					End If
					If u.OverrideBlank(parms("includeVendor"), False) Then
						detailMode = u.EndsWith(detailMode, "|") & "VendorKey|VendorID|VendorName"
					End If
					' The UserName form also carries Initials, which the UserFullName form leaves
					' out.
					If parms("showUserFullName") Then
						data("list") = packageLookupList(dt, "UserFullName", "UserKey", "", u.EndsWith(detailMode, "|") & "Email|ClientVendorLogin")
					Else
						data("list") = packageLookupList(dt, "UserName", "UserKey", "", u.EndsWith(detailMode, "|") & "Initials|Email|ClientVendorLogin")
					End If

				Case "adminsecuritygroup"
					' The admin security-group query has no company condition and returns Active,
					' so groups from every company are listed, ordered by GroupName.
					Dim sql As String = "Select SecurityGroupKey, GroupName, Active FROM tSecurityGroup (NOLOCK) ORDER BY GroupName"
					data("list") = packageLookupList(d.ExecuteDataTable(CommandType.Text, sql), "GroupName", "SecurityGroupKey")

				Case "publiccalendar"

					d.RemoveParameters()
					' sptAppCalendarGetUser is called with @ForLookup 1 and @Phone 0, and the view
					' then keeps only rows whose Type is 'my' or 'public'; ToTable copies just
					' those rows for packaging.
					d.AddParameter("@UserKey", userKey)
					d.AddParameter("@Phone", 0)
					d.AddParameter("@ForLookup", 1)
					Dim calendarView As DataView = d.ExecuteDataView(CommandType.StoredProcedure, "sptAppCalendarGetUser")
					calendarView.RowFilter = "Type = 'my' OR Type = 'public'"
					data("list") = packageLookupList(calendarView.ToTable(), "CalendarName", "EntityKey")

				Case "securitygroup"
					' The caller's SecurityLevel, or 5 when NULL, caps which groups are listed,
					' and an administrator is raised to 10. For example a non-admin at level 3
					' sees groups at levels 0 to 3, plus groups with a NULL level, because the
					' query treats NULL as 0.
					Dim dr As DataRow = f.GetUserRow(userKey)
					Dim secLevel As Integer = u.OverrideNull(dr("SecurityLevel"), 5)
					Dim admin As Long = u.OverrideNull(dr("Administrator"), 0)
					If admin = 1 Then
						secLevel = 10
					End If

					Dim sql As String = "Select SecurityGroupKey, GroupName "
					sql &= "FROM tSecurityGroup (NOLOCK) "
					sql &= "WHERE CompanyKey = " & companyKey & " And (ISNULL(SecurityLevel, 0) <= " & secLevel & ") ORDER BY GroupName"
					data("list") = packageLookupList(d.ExecuteDataTable(CommandType.Text, sql), "GroupName", "SecurityGroupKey")

				Case "widgetdash"
					Dim dashID As String = u.OverrideBlank(parms("dashId"), "")

					' Only company-wide dashboards are listed (UserKey = 0). A non-empty dashId
					' adds an exact DashID match as a parameter, and ORDER BY is appended last so
					' it follows that optional condition.
					Dim sql As String = "SELECT WidgetDashKey, Label, DashID FROM tWidgetDash (NOLOCK) " & _
					"WHERE CompanyKey = @CompanyKey AND UserKey = 0"

					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					If dashID.Length > 0 Then
						sql &= " AND DashID = @DashID"
						d.AddParameter("@DashID", dashID)
					End If
					sql &= " ORDER BY Label"
					data("list") = packageLookupList(d.ExecuteDataTable(CommandType.Text, sql), "Label", "WidgetDashKey", "", "DashID")

				Case "userrole"
					data("list") = packageLookupList(Me.initLoadTable("tUserRole"), "UserRole", "UserRoleKey")

				Case "company"
					' loadPreferenceFolderFlags runs before useCompanyFolders is read, and company
					' folders are only gathered when that flag is set.
					loadPreferenceFolderFlags()

					If permissions.Admin Then
						parms("viewOtherCompaniesRight") = True
					Else
						parms("viewOtherCompaniesRight") = getRight("viewOtherCompanies")
					End If
					parms("useCompanyFolders") = useCompanyFolders
					If useCompanyFolders Then
						parms("companyFolders") = getFolders("tCMFolderCompany")
					End If
					parms("parentCompaniesOnly") = u.OverrideBlank(parms("parentCompaniesOnly"), False)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.company(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "CompanyName", "CompanyKey", "ID")

				Case "client"
					parms("parentCompaniesOnly") = u.OverrideBlank(parms("parentCompaniesOnly"), False)
					parms("parentClientKey") = u.OverrideBlank(parms("parentClientKey"), 0)
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")

					' unrestrictedVolume is passed as the eighth argument of packageLookupList,
					' with the two arguments before it left out. showUserFullName takes precedence
					' over setIDField, so ClientFullName comes first whenever it is set.
					Dim unrestrictedVolume As Boolean = u.OverrideBlank(parms("unrestrictedVolume"), False)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.client(request)
					dt = result("data")("table")
					If parms("showUserFullName") Then
						data("list") = packageLookupList(dt, "ClientFullName", "CompanyKey", "", "AddressKey|AddressName|ParentCompany|PrimaryContactKey|PrimaryContactName|LayoutKey|LayoutName|GLCompanyKey|GLCompanyID|GLCompanyName", , , unrestrictedVolume)
					Else
						If detailMode = "Name" Then
							data("list") = packageLookupList(dt, "CompanyName", "CompanyKey", "ClientID", "AddressKey|AddressName|ParentCompany|PrimaryContactKey|PrimaryContactName|LayoutKey|LayoutName|GLCompanyKey|GLCompanyID|GLCompanyName", , , unrestrictedVolume)
						Else
							data("list") = packageLookupList(dt, "ClientID", "CompanyKey", "CompanyName", "AddressKey|AddressName|ParentCompany|PrimaryContactKey|PrimaryContactName|LayoutKey|LayoutName|GLCompanyKey|GLCompanyID|GLCompanyName", , , unrestrictedVolume)
						End If
					End If

				Case "projectbillingstatus"
					' Both project status lists use the shared where filter, so report mode with
					' ShowInactiveInCriteria also shows inactive statuses.
					data("list") = packageLookupList(Me.initLoadTable("tProjectBillingStatus"), "ProjectBillingStatus", "ProjectBillingStatusKey", "", "", where)
				Case "projectstatusid"
					data("list") = packageLookupList(Me.initLoadTable("tProjectStatus"), "ProjectStatusID", "ProjectStatusKey", "", "", where)
				' The class, title and sales-tax branches share one pattern: "Name" puts the name
				' column first and the ID third, any other setIDField swaps them, and where is
				' passed with no extra columns.
				Case "class"
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(Me.initLoadTable("tClass"), "ClassName", "ClassKey", "ClassID", , where)
					Else
						data("list") = packageLookupList(Me.initLoadTable("tClass"), "ClassID", "ClassKey", "ClassName", , where)
					End If
				Case "title"
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(Me.initLoadTable("tTitle"), "TitleName", "TitleKey", "TitleID", , where)
					Else
						data("list") = packageLookupList(Me.initLoadTable("tTitle"), "TitleID", "TitleKey", "TitleName", , where)
					End If
				Case "salestax"
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(Me.initLoadTable("tSalesTax"), "SalesTaxName", "SalesTaxKey", "SalesTaxID", , where)
					Else
						data("list") = packageLookupList(Me.initLoadTable("tSalesTax"), "SalesTaxID", "SalesTaxKey", "SalesTaxName", , where)
					End If
				Case "currency"
					' Currency uses CurrencyID as both the key and the third column and passes no
					' where, so inactive currencies are not held back by the report-mode rule.
					data("list") = packageLookupList(Me.initLoadTable("tCurrency"), "Description", "CurrencyID", "CurrencyID")
				Case "glcompany"
					' Three orderings are possible: "Name" gives GLCompanyName with GLCompanyID
					' third; "GLCompanyFullName" gives GLCompanyFullName with GLCompanyName third;
					' any other value gives GLCompanyID with GLCompanyName third. The bank,
					' cash-account and currency columns ride along in every case.
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(Me.initLoadTable("tGLCompany"), "GLCompanyName", "GLCompanyKey", "GLCompanyID", "BankAccountKey|AccountNumber|AccountName|AccountCurrencyID|AccountCurrencyDescription|PrefCashAccountKey|PrefAccountNumber|PrefAccountName|PrefAccountCurrencyID|PrefAccountCurrencyDescription|CurrencyID", where)
					ElseIf detailMode = "GLCompanyFullName" Then
						data("list") = packageLookupList(Me.initLoadTable("tGLCompany"), "GLCompanyFullName", "GLCompanyKey", "GLCompanyName", "BankAccountKey|AccountNumber|AccountName|AccountCurrencyID|AccountCurrencyDescription|PrefCashAccountKey|PrefAccountNumber|PrefAccountName|PrefAccountCurrencyID|PrefAccountCurrencyDescription|CurrencyID", where)
					Else
						data("list") = packageLookupList(Me.initLoadTable("tGLCompany"), "GLCompanyID", "GLCompanyKey", "GLCompanyName", "BankAccountKey|AccountNumber|AccountName|AccountCurrencyID|AccountCurrencyDescription|PrefCashAccountKey|PrefAccountNumber|PrefAccountName|PrefAccountCurrencyID|PrefAccountCurrencyDescription|CurrencyID", where)
					End If
				Case "glcompanymap"
					' The GL company map list has only the Name/ID switch and a shorter set of
					' extra columns than the glcompany branch.
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(Me.initLoadTable("tGLCompanyMap"), "GLCompanyName", "GLCompanyKey", "GLCompanyID", "BankAccountKey|AccountNumber|AccountName|CurrencyID", where)
					Else
						data("list") = packageLookupList(Me.initLoadTable("tGLCompanyMap"), "GLCompanyID", "GLCompanyKey", "GLCompanyName", "BankAccountKey|AccountNumber|AccountName|CurrencyID", where)
					End If
				Case "retainer"
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.retainer(request)
					dt = result("data")("table")
					' Retainers are listed by Title only, with an empty extra-column string.
					data("list") = packageLookupList(dt, "Title", "RetainerKey", "", "")

				Case "billinggroup"
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.billingGroup(request)
					dt = result("data")("table")

					' In reports mode, which is the default written just above, the list comes
					' from sptBillingGroupGetList with BillingGroupCode first and Description
					' third; any other searchMode packages the delegated table with Description
					' first and BillingGroupCode third.
					If parms("searchMode") = "reports" Then
						d.RemoveParameters()
						d.AddParameter("@CompanyKey", companyKey)
						data("list") = packageLookupList(d.ExecuteDataTable("sptBillingGroupGetList"), "BillingGroupCode", "BillingGroupKey", "Description")
					Else
						data("list") = packageLookupList(dt, "Description", "BillingGroupKey", "BillingGroupCode")
					End If
				Case "currencycompany"
					' Unlike most branches, setIDField defaults to "Description" here; any other
					' value puts CurrencyID first, with CurrencyID also serving as the key.
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Description")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.currency(request)
					dt = result("data")("table")

					If detailMode = "Description" Then
						data("list") = packageLookupList(dt, "Description", "CurrencyID")
					Else
						data("list") = packageLookupList(dt, "CurrencyID", "CurrencyID", "Description")
					End If

				Case "writeoffreason"
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.writeOffReason(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "ReasonName", "WriteOffReasonKey")
				Case "office"
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					' Office lists follow the Name/ID switch: OfficeName with OfficeID third, or
					' OfficeID with OfficeName third.
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.office(request)
					dt = result("data")("table")
					If detailMode = "Name" Then
						data("list") = packageLookupList(dt, "OfficeName", "OfficeKey", "OfficeID")
					Else
						data("list") = packageLookupList(dt, "OfficeID", "OfficeKey", "OfficeName")
					End If
				Case "clientdivision"
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), 0)
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.clientDivision(request)
					dt = result("data")("table")
					' Client divisions leave the third column empty in both modes and carry
					' ProductCount as the only extra column.
					If detailMode = "Name" Then
						data("list") = packageLookupList(dt, "DivisionName", "ClientDivisionKey", , "ProductCount")
					Else
						data("list") = packageLookupList(dt, "DivisionID", "ClientDivisionKey", , "ProductCount")
					End If

				Case "clientproduct"
					' Products are narrowed by both clientKey and clientDivisionKey, each written
					' back into parms before the lookup.
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), 0)
					parms("clientDivisionKey") = u.OverrideBlank(parms("clientDivisionKey"), 0)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.clientProduct(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "ProductName", "ClientProductKey")
				Case "department"
					data("list") = packageLookupList(Me.initLoadTable("tDepartment"), "DepartmentName", "DepartmentKey", , , where)
				Case "billingitem"
					' Both work-type lists read tWorkType: billingitem shows WorkTypeName with
					' WorkTypeID third, while billingitemid shows WorkTypeID alone; both use the
					' where filter.
					data("list") = packageLookupList(Me.initLoadTable("tWorkType"), "WorkTypeName", "WorkTypeKey", "WorkTypeID", , where)
				Case "billingitemid"
					data("list") = packageLookupList(Me.initLoadTable("tWorkType"), "WorkTypeID", "WorkTypeKey", , , where)
				Case "companytype"
					data("list") = packageLookupList(Me.initLoadTable("tCompanyType"), "CompanyTypeName", "CompanyTypeKey", , , where)
				Case "purchaseordertype"
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.purchaseOrderType(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "PurchaseOrderTypeName", "PurchaseOrderTypeKey")
				Case "financialbudget"
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.financialBudget(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "BudgetName", "GLBudgetKey")
				Case "projectfolders"
					' With no project key the list is an empty array, so data("list") is still
					' assigned, just with no entries. Otherwise folders come from
					' WebDAVUtils.getFolder, and any folder with a blank Path is relabelled "Top
					' Level" before packaging.
					Dim list As Array
					If u.OverrideBlank(parms("projectKey"), 0) = 0 Then
						list = New ArrayList().ToArray()
					Else
						Dim res As ASObject = GALTEVIO.Framework.WebDAVUtils.getFolder(request, companyKey, userKey, u.OverrideBlank(parms("projectKey"), 0), , True)
						list = res("folderList")
						For Each obj As ASObject In list
							If u.OverrideBlank(obj("Path")).Length = 0 Then
								obj("Path") = "Top Level"
							End If
						Next
					End If
					data("list") = packageLookupList(list, "Path", "Value", "ID")
				Case "reviewdeliverable"
					' The deliverable lookup result is read through
					' RemoteObjectRequest.getDataTable under "table"; the Name/ID switch orders
					' DeliverableName and DeliverableID, and the task and budget-task columns are
					' carried in both modes.
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					If detailMode = "Name" Then
						data("list") = packageLookupList(GALTEVIO.Framework.RemoteObjectRequest.getDataTable(e.deliverable(request), "table"), "DeliverableName", "ReviewDeliverableKey", "DeliverableID", "DeliverableID|DeliverableName|TaskKey|TaskID|TaskName|BudgetTaskKey|BudgetTaskID|BudgetTaskName|DetailTaskKey")
					Else
						data("list") = packageLookupList(GALTEVIO.Framework.RemoteObjectRequest.getDataTable(e.deliverable(request), "table"), "DeliverableID", "ReviewDeliverableKey", "DeliverableName", "DeliverableID|DeliverableName|TaskKey|TaskID|TaskName|BudgetTaskKey|BudgetTaskID|BudgetTaskName|DetailTaskKey")
					End If

				Case "project"
					' promptEmpty is switched off for project lists whatever the caller asked,
					' overriding the value read at the start.
					promptEmpty = False
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					' The access-any and charge-any rights are read for userRowKey, which defaults
					' to the caller, and are passed into parms for the project lookup.
					Dim userRowKey As Long = u.OverrideBlank(parms("userRowKey"), userKey)
					parms("prjAccessAny") = f.GetUserRight(userRowKey, "prjAccessAny")
					parms("prjChargeAny") = f.GetUserRight(userRowKey, "prjChargeAny")
					' Each optional group of columns is appended with a leading pipe, and the
					' first character is trimmed afterwards. Example: with only updateClient set,
					' "|PlanningProject|LimitProjectServices|CustomerID|ClientName|ClientKey"
					' becomes
					' "PlanningProject|LimitProjectServices|CustomerID|ClientName|ClientKey".
					Dim additionalCols As String = "|PlanningProject|LimitProjectServices"

					additionalCols &= IIf(u.OverrideBlank(parms("updateClient"), False), "|CustomerID|ClientName|ClientKey", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateContact"), False), "|PrimaryContactKey|PrimaryContactName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateOffice"), False), "|OfficeKey|OfficeID|OfficeName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateClassName"), False), "|ClassKey|ClassID|ClassName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateAddress"), False), "|AddressKey|AddressName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateLayout"), False), "|LayoutKey|LayoutName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateCampaign"), False), "|CampaignKey|CampaignID|CampaignName|CampaignFullName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateNonBillable"), False), "|NonBillable", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateProjectStatusAndType"), False), "|ProjectStatusKey|ProjectStatus|ProjectTypeKey|ProjectTypeName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("showGlcompany"), False), "|GLCompanyID", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateBilling"), False), "|BillingGroupKey|BillingGroupCode|BillingGroupName|BillingMethod|BillingMethodName", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateWorkDays"), False), "|WorkMon|WorkTue|WorkWed|WorkThur|WorkFri|WorkSat|WorkSun", "")
					additionalCols &= IIf(u.OverrideBlank(parms("updateTaxable"), False), "|SetTaxableOnInvoice", "")

					If additionalCols.Length > 0 Then
						additionalCols = Right(additionalCols, additionalCols.Length - 1)
					End If
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")

					If detailMode = "Name" Then
						data("list") = packageLookupList(GALTEVIO.Framework.RemoteObjectRequest.getDataTable(e.project(request), "table"), "ProjectName", "ProjectKey", "ProjectNumber", additionalCols)
					Else
						data("list") = packageLookupList(GALTEVIO.Framework.RemoteObjectRequest.getDataTable(e.project(request), "table"), "ProjectNumber", "ProjectKey", "ProjectName", additionalCols)
					End If

				Case "task"
					' Three time-entry rights for userRowKey, which defaults to the caller, are
					' read here and later passed to setupTaskList together with
					' hideFromDeliverable and excludeTaskKeys.
					Dim userRowKey As Long = u.OverrideBlank(parms("userRowKey"), userKey)
					Dim userTimeAllTasks As Boolean = f.GetUserRight(userRowKey, "TimeAllTasks")
					Dim userAllowCompleteTask As Boolean = f.GetUserRight(userRowKey, "prjTimeCompletedTask")
					Dim userAllowCompletePreds As Boolean = f.GetUserRight(userRowKey, "timetotasksnocompletedpreds")

					Dim hideFromDeliverable As Long = u.OverrideBlank(parms("hideFromDeliverable"), 0)

					' A new RemoteObjectRequest is built from the request and its parameters
					' cleared, so only the five added below reach taskTreeLookup; ProjectNumber
					' carries the project key, and UsingProjectKey True goes with it.
					ro = New GALTEVIO.Framework.RemoteObjectRequest(request)
					ro.clearParams()
					ro.addParam("ProjectNumber", u.OverrideBlank(parms("ProjectKey"), 0))
					ro.addParam("UsingProjectKey", True)
					ro.addParam("UserKey", userRowKey)
					ro.addParam("Entity", "")
					ro.addParam("EntityKey", 0)
					Dim t As New CommonObjects.TaskLookup
					Dim result As ASObject = t.taskTreeLookup(ro)
					dt = GALTEVIO.Framework.RemoteObjectRequest.getDataTable(result, "table")
					' The run entry from the task tree result is copied to data("run") when
					' present; the __lookupRun step at the end of the method replaces it if parms
					' also holds one.
					If result("data").ContainsKey("run") Then
						data("run") = result("data")("run")
					End If
					' setupTaskList is skipped when getDataTable returns no table.
					If Not dt Is Nothing Then
						setupTaskList(dt, userTimeAllTasks, userAllowCompleteTask, userAllowCompletePreds, hideFromDeliverable, CType(parms("excludeTaskKeys"), Array))
					End If

				Case "priority"
					' Priorities are a fixed list built in code with keys n and k (High 1, Medium
					' 2, Low 3) and are not passed through packageLookupList.
					Dim priorities As ArrayList = New ArrayList
					Dim obj As ASObject = New ASObject
					obj("n") = "High"
					obj("k") = 1
					priorities.Add(obj)
					obj = New ASObject
					obj("n") = "Medium"
					obj("k") = 2
					priorities.Add(obj)
					obj = New ASObject
					obj("n") = "Low"
					obj("k") = 3
					priorities.Add(obj)
					data("list") = priorities.ToArray()
				Case "projectstatus"
					Dim includeActive As String = String.Empty
					Dim includeInActive As String = String.Empty

					Dim additionalQS As String
					Dim additionalStatusQS As String

					' Two separate columns are filtered. isActiveStatus True lists all statuses,
					' otherwise only those with IsActive 0 or NULL. activeOnly, True unless report
					' mode with ShowInactiveInCriteria, adds Active = 1.
					If parms("isActiveStatus") = True Then
						additionalStatusQS = ""
					Else
						additionalStatusQS = " And ISNULL(IsActive, 0) = 0"
					End If

					If parms("activeOnly") = True Then
						additionalQS = " And ISNULL(Active, 0) = 1"
					Else
						additionalQS = ""
					End If

					' ProjectStatus is also selected as ProjectStatusName, so real rows and the
					' prompt rows added below share the column used first in the list;
					' FormattedName is built like the service one, for example "In Progress-IP".
					Dim sql As String = "Select	*, " & _
					"Case When ISNULL(ProjectStatusID, '') <> '' THEN ISNULL(ProjectStatus, '') + '-' + ISNULL(ProjectStatusID, '') Else ISNULL(ProjectStatus, '') End As FormattedName, " & _
					"ProjectStatus AS ProjectStatusName " & _
					"From tProjectStatus (nolock) Where CompanyKey = " & companyKey & additionalQS & additionalStatusQS & " Order By DisplayOrder"

					dt = d.ExecuteDataTable(CommandType.Text, sql)

					Dim promptID As Integer
					Dim promptText As String

					' Prompt rows get DisplayOrder -2 (all inactive) and -1 (all active), so the
					' sort below puts them first, inactive before active, ahead of any status with
					' a DisplayOrder of 0 or more. Their text and key come straight from the
					' matching parms entries.
					If u.OverrideBlank(parms("promptAllInactive"), False) Then
						promptText = parms("promptAllInactiveText")
						promptID = parms("promptAllInactiveValue")
						Dim dr As DataRow = dt.NewRow
						dr("ProjectStatusKey") = promptID
						dr("DisplayOrder") = -2
						dr("ProjectStatusName") = promptText
						dt.Rows.Add(dr)

					End If

					If u.OverrideBlank(parms("promptAllActive"), False) Then
						promptText = parms("promptAllActiveText")
						promptID = parms("promptAllActiveValue")
						Dim dr As DataRow = dt.NewRow
						dr("ProjectStatusKey") = promptID
						dr("DisplayOrder") = -1
						dr("ProjectStatusName") = promptText
						dt.Rows.Add(dr)
					End If

					' Sorting the DefaultView and copying it with ToTable is what moves the prompt
					' rows, added at the end of the table, to the top of the packaged list.
					Dim dtv As DataView = dt.DefaultView
					dtv.Sort = "DisplayOrder"
					Dim dtSorted As DataTable = dtv.ToTable

					data("list") = packageLookupList(dtSorted, "ProjectStatusName", "ProjectStatusKey", , "ProjectStatusColor")

				Case "companyType"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					' The company type list from sptCompanyTypeGetList carries Active as an extra
					' column and passes no where.
					data("list") = packageLookupList(d.ExecuteDataTable("sptCompanyTypeGetList"), "CompanyTypeName", "CompanyTypeKey", , "Active")
				Case "projecttype"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					data("list") = packageLookupList(d.ExecuteDataTable("sptProjectTypeGetList"), "ProjectTypeName", "ProjectTypeKey", , "Active")
				Case "taskpriority"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					' taskpriority passes the fixed string "Active" where other branches pass
					' where, so the report-mode ShowInactiveInCriteria setting does not change
					' this list.
					data("list") = packageLookupList(d.ExecuteDataTable("sptTaskPriorityGetList"), "PriorityName", "TaskPriorityKey", , , "Active")
				Case "fieldsets"
					d.RemoveParameters()
					d.AddParameter("@OwnerEntityKey", companyKey)
					' AssociatedEntity defaults to "Spec" and @Active is fixed at 1, so only
					' active field sets are listed.
					d.AddParameter("@AssociatedEntity", u.OverrideBlank(parms("associatedEntity"), "Spec"))
					d.AddParameter("@Active", 1)
					Dim dt1 As DataTable = d.ExecuteDataTable("spCF_tFieldSetGetList")

					Dim mgr As New GALTEVIO.Framework.CFManager
					Dim filteredList As New ArrayList
					' Each field-set row is turned into an ASObject and given its custom-field
					' definitions under "CF" from CFManager.loadCF before the objects are packaged
					' by FieldSetName.
					For Each dr As DataRow In dt1.Rows
						Dim obj As New ASObject
						obj = u.getASObjectFromDataRow(dr)
						obj("CF") = mgr.loadCF(dr("FieldSetKey"), 0, False, userKey)
						filteredList.Add(obj)
					Next
					data("list") = packageLookupList(filteredList.ToArray(), "FieldSetName", "FieldSetKey")

				Case "vendor"
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					parms("companyMediaKey") = u.OverrideBlank(parms("companyMediaKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					' Vendor lists follow the Name/ID switch over CompanyName and VendorID, and
					' VendorID is also repeated among the extra columns in both modes.
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.vendor(request)
					dt = result("data")("table")
					If detailMode = "Name" Then
						data("list") = packageLookupList(dt, "CompanyName", "CompanyKey", "VendorID", "ExpenseAccountName|ExpenseAccountNumber|ExpenseAccountKey|VendorID")
					Else
						data("list") = packageLookupList(dt, "VendorID", "CompanyKey", "CompanyName", "ExpenseAccountName|ExpenseAccountNumber|ExpenseAccountKey|VendorID")
					End If

				Case "opportunity"
					' The view-other-opportunities right is read for the caller only, and
					' setIDField defaults to "Subject" rather than "Name" here.
					parms("viewOtherOppRight") = f.GetUserRight(userKey, "viewOtherOpp")
					parms("UseOppFolders") = s.getPreference(companyKey, "UseOppFolders")
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Subject")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup

					Dim result As ASObject = e.opportunity(request)
					dt = result("data")("table")

					If detailMode = "Subject" Then
						data("list") = packageLookupList(dt, "Subject", "LeadKey", "LeadID", "LeadID|CompanyName|CompanyID")
					Else
						data("list") = packageLookupList(dt, "LeadID", "LeadKey", "Subject", "LeadID|CompanyName|CompanyID")
					End If

				Case "projectrequest"
					parms("lookupMode") = u.OverrideBlank(parms("lookupMode"), "lookupButtonClick")
					' clientKey is taken from parms("clientKeyField"), not from
					' parms("clientKey"), so any clientKey the caller sent is replaced before the
					' project-request lookup.
					parms("clientKey") = u.OverrideBlank(parms("clientKeyField"), 0, "")
					parms("approvedOnly") = u.OverrideBlank(parms("approvedOnly"), 0, "")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.projectRequest(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "RequestID", "RequestKey", "", "CompanyName|CustomerID|Subject")

				Case "requestdef"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					' @Active comes from parms("activeOnly") as settled at the start, so report
					' mode with ShowInactiveInCriteria also lists inactive definitions; the
					' changedef and specsheet branches use it the same way.
					d.AddParameter("@Active", u.DBBoolValue(parms("activeOnly")))
					d.AddParameter("@UserKey", userKey)
					data("list") = packageLookupList(d.ExecuteDataTable("sptRequestDefGetListAccess"), "RequestName", "RequestDefKey")

				Case "changerequest"
					parms("lookupMode") = u.OverrideBlank(parms("lookupMode"), "lookupButtonClick")
					' As with project requests, clientKey is replaced by clientKeyField before the
					' change-request lookup.
					parms("clientKey") = u.OverrideBlank(parms("clientKeyField"), 0, "")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.changeRequest(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "VersionNumber", "ChangeKey", "", "CompanyName|CustomerID|Subject")

				Case "changedef"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@Active", u.DBBoolValue(parms("activeOnly")))
					d.AddParameter("@UserKey", userKey)
					data("list") = packageLookupList(d.ExecuteDataTable("sptChangeDefGetListAccess"), "ChangeName", "ChangeDefKey")

				Case "specsheet"
					d.RemoveParameters()
					d.AddParameter("@OwnerEntityKey", companyKey)
					' Spec sheets always use the "Spec" associated entity, unlike the fieldsets
					' branch, which lets the caller choose it.
					d.AddParameter("@AssociatedEntity", "Spec")
					d.AddParameter("@Active", u.DBBoolValue(parms("activeOnly")))
					data("list") = packageLookupList(d.ExecuteDataTable("spCF_tFieldSetGetList"), "FieldSetName", "FieldSetKey")

				Case "companyfolder"
					' filterFolders receives the folder table, the current CMFolderKey (0 when
					' absent) and the three flags; checkView and checkAdd are given True and
					' onlyPublic False.
					Dim onlyPublic As Boolean = u.OverrideBlank(parms("onlyPublic"), False)
					Dim checkView As Boolean = u.OverrideBlank(parms("checkView"), True)
					Dim checkAdd As Boolean = u.OverrideBlank(parms("checkAdd"), True)
					Dim filteredFolders As ArrayList = filterFolders("tCMFolderCompany", u.OverrideBlank(parms("CMFolderKey"), 0), onlyPublic, checkView, checkAdd)

					' A built-in "No Folder" entry with key 0, public type and both rights is
					' inserted at index 0, so it is always the first choice however the folders
					' are filtered; the activity, contact, lead and opportunity folder branches do
					' the same with their own Entity values.
					Dim root As New ASObject
					root("FolderName") = "No Folder"
					root("CMFolderKey") = 0
					root("Entity") = "tCompany"
					root("FolderType") = "Public"
					root("CanView") = 1
					root("CanAdd") = 1
					filteredFolders.Insert(0, root)

					data("list") = packageLookupList(filteredFolders.ToArray(), "FolderName", "CMFolderKey")

				Case "activitytype"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@Entity", u.DBValue(parms("entity")))
					' Activity types use the where filter, while the activity status list below
					' passes none and carries Completed among its extra columns.
					data("list") = packageLookupList(d.ExecuteDataTable("sptActivityTypeGetList"), "TypeName", "ActivityTypeKey", , "DefaultStatusKey|StatusName|AssignToKey|UserName", where)
				Case "activitystatus"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@Entity", u.DBValue(parms("entity")))
					data("list") = packageLookupList(d.ExecuteDataTable("sptActivityStatusGetList"), "StatusName", "ActivityStatusKey", , "AssignToKey|UserName|ActivityTypeKey|Completed")
				Case "deliverablestatus"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					data("list") = packageLookupList(d.ExecuteDataTable("sptDeliverableStatusGetList"), "StatusName", "DeliverableStatusKey")

				Case "deliverabletype"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@Active", u.DBBoolValue(parms("activeOnly")))
					' Each packaged entry then gets its custom-field definitions under "CF" from
					' its FieldSetKey, which works only because FieldSetKey is one of the extra
					' columns passed to packageLookupList just above.
					data("list") = packageLookupList(d.ExecuteDataTable("sptDeliverableTypeGetList"), "TypeName", "DeliverableTypeKey", , "FieldSetKey|Description")
					Dim mgr As New GALTEVIO.Framework.CFManager
					Dim filteredList As New ArrayList
					For Each obj As ASObject In data("list")
						obj("CF") = mgr.loadCF(obj("FieldSetKey"), 0, False, userKey)
					Next

				Case "managecalendarlist"
					d.RemoveParameters()
					d.AddParameter("@UserKey", userKey)
					d.AddParameter("@CalendarKey", u.OverrideBlank(parms("calendarKey"), 0, ""))
					Dim dv As DataView = d.ExecuteDataView("spCalendarManagerGetManageUsers")

					' The search text is upper-cased and matched against UpperUserName, which
					' makes the match case-insensitive, and it is escaped the same way as in the
					' distributiongroup branch.
					Dim val As String = u.OverrideBlank(parms("value")).ToUpper
					If val.Length > 0 And d.Populated Then
						Dim safeVal As String = Regex.Replace(val.Replace("'", "''"), "[\[\]*%]", "[$0]")
						dv.RowFilter = "UpperUserName LIKE '%" & safeVal & "%'"
						Dim dr As System.Data.DataRowView
						Dim ASObjAry As New ArrayList
						' Rows are copied from the filtered view one by one, because dv.Table
						' would return every row and ignore the RowFilter; with no search text, or
						' when d.Populated is False, the whole table is packaged.
						For Each dr In dv
							ASObjAry.Add(u.getASObjectFromDataRow(dr.Row))
						Next

						data("list") = packageLookupList(ASObjAry.ToArray(), "UserName", "UserKey")
					Else
						data("list") = packageLookupList(dv.Table, "UserName", "UserKey")
					End If


				Case "activityfolder"
					Dim onlyPublic As Boolean = u.OverrideBlank(parms("onlyPublic"), False)
					Dim checkView As Boolean = u.OverrideBlank(parms("checkView"), True)
					Dim checkAdd As Boolean = u.OverrideBlank(parms("checkAdd"), True)
					' Activity folders use tCMFolderActivity with a "No Folder" entry whose Entity
					' is "tActivity".
					Dim filteredFolders As ArrayList = filterFolders("tCMFolderActivity", u.OverrideBlank(parms("CMFolderKey"), 0), onlyPublic, checkView, checkAdd)

					Dim root As New ASObject
					root("FolderName") = "No Folder"
					root("CMFolderKey") = 0
					root("Entity") = "tActivity"
					root("FolderType") = "Public"
					root("CanView") = 1
					root("CanAdd") = 1
					filteredFolders.Insert(0, root)

					data("list") = packageLookupList(filteredFolders.ToArray(), "FolderName", "CMFolderKey")
				Case "contactfolder"
					Dim onlyPublic As Boolean = u.OverrideBlank(parms("onlyPublic"), False)
					Dim checkView As Boolean = u.OverrideBlank(parms("checkView"), True)
					Dim checkAdd As Boolean = u.OverrideBlank(parms("checkAdd"), True)

					' Contact folders use tCMFolderContact with a "No Folder" entry whose Entity
					' is "tUser".
					Dim filteredFolders As ArrayList = filterFolders("tCMFolderContact", u.OverrideBlank(parms("CMFolderKey"), 0), onlyPublic, checkView, checkAdd)

					Dim root As New ASObject
					root("FolderName") = "No Folder"
					root("CMFolderKey") = 0
					root("Entity") = "tUser"
					root("FolderType") = "Public"
					root("CanView") = 1
					root("CanAdd") = 1
					filteredFolders.Insert(0, root)

					data("list") = packageLookupList(filteredFolders.ToArray(), "FolderName", "CMFolderKey")

				Case "leadfolder"
					Dim onlyPublic As Boolean = u.OverrideBlank(parms("onlyPublic"), False)
					Dim checkView As Boolean = u.OverrideBlank(parms("checkView"), True)
					Dim checkAdd As Boolean = u.OverrideBlank(parms("checkAdd"), True)

					' Lead folders use tCMFolderLead, and their "No Folder" entry also has Entity
					' "tUser".
					Dim filteredFolders As ArrayList = filterFolders("tCMFolderLead", u.OverrideBlank(parms("CMFolderKey"), 0), onlyPublic, checkView, checkAdd)

					Dim root As New ASObject
					root("FolderName") = "No Folder"
					root("CMFolderKey") = 0
					root("Entity") = "tUser"
					root("FolderType") = "Public"
					root("CanView") = 1
					root("CanAdd") = 1
					filteredFolders.Insert(0, root)

					data("list") = packageLookupList(filteredFolders.ToArray(), "FolderName", "CMFolderKey")
				Case "opportunityfolder"
					Dim onlyPublic As Boolean = u.OverrideBlank(parms("onlyPublic"), False)
					Dim checkView As Boolean = u.OverrideBlank(parms("checkView"), True)
					Dim checkAdd As Boolean = u.OverrideBlank(parms("checkAdd"), True)

					' Opportunity folders use tCMFolderOpportunity with a "No Folder" entry whose
					' Entity is "tLead".
					Dim filteredFolders As ArrayList = filterFolders("tCMFolderOpportunity", u.OverrideBlank(parms("CMFolderKey"), 0), onlyPublic, checkView, checkAdd)

					Dim root As New ASObject
					root("FolderName") = "No Folder"
					root("CMFolderKey") = 0
					root("Entity") = "tLead"
					root("FolderType") = "Public"
					root("CanView") = 1
					root("CanAdd") = 1
					filteredFolders.Insert(0, root)

					data("list") = packageLookupList(filteredFolders.ToArray(), "FolderName", "CMFolderKey")
				Case "lead"
					' Lead folders are always gathered here, whatever useLeadFolders holds, while
					' the contact and company branches only gather folders when their flag is set.
					parms("useLeadFolders") = useLeadFolders
					parms("folders") = getFolders("tCMFolderLead")
					parms("viewOtherLeadsRight") = getRight("viewOtherLeads")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.lead(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "LeadName", "UserLeadKey", , "Email")
				Case "source"
					data("list") = packageLookupList(Me.initLoadTable("tSource"), "SourceName", "SourceKey", , , where)
				Case "leadoutcome"
					data("list") = packageLookupList(Me.initLoadTable("tLeadOutcome"), "OutCome", "LeadOutComeKey", , , where)
				Case "leadstage"
					' useDisplayOrder swaps LeadStageName for StageNameWithOrder as the first
					' column; the default-probability columns are carried either way.
					If u.OverrideBlank(parms("useDisplayOrder"), False) Then
						data("list") = packageLookupList(Me.initLoadTable("tLeadStage"), "StageNameWithOrder", "LeadStageKey", , "DefaultProbability|UseDefaultProbability", where)
					Else
						data("list") = packageLookupList(Me.initLoadTable("tLeadStage"), "LeadStageName", "LeadStageKey", , "DefaultProbability|UseDefaultProbability", where)
					End If
				Case "leadstatus"
					' only care this active leadStatus
					data("list") = packageLookupList(Me.initLoadTable("tLeadStatus"), "LeadStatusName", "LeadStatusKey", , "Active", "LeadStatusActive")
				Case "layout"
					data("list") = packageLookupList(Me.initLoadTable("tLayout"), "LayoutName", "LayoutKey", , , where)
				Case "invoicetemplate"
					data("list") = packageLookupList(Me.initLoadTable("tInvoiceTemplate"), "TemplateName", "InvoiceTemplateKey", , , where)
				Case "estimatetemplate"
					data("list") = packageLookupList(Me.initLoadTable("tEstimateTemplate"), "TemplateName", "EstimateTemplateKey", , , where)
				Case "timeratesheet"
					data("list") = packageLookupList(Me.initLoadTable("tTimeRateSheet"), "RateSheetName", "TimeRateSheetKey", , , where)
				Case "titleratesheet"
					data("list") = packageLookupList(Me.initLoadTable("tTitleRateSheet"), "RateSheetName", "TitleRateSheetKey", , , where)
				Case "itemratesheet"
					data("list") = packageLookupList(Me.initLoadTable("tItemRateSheet"), "RateSheetName", "ItemRateSheetKey", , , where)

				Case "checkformat"
					' Check formats pass no where and carry signature and flat-file columns as
					' extras.
					data("list") = packageLookupList(Me.initLoadTable("tCheckFormat"), "FormatName", "CheckFormatKey", , "SignatureFile|SignaturePassword|FlatFileKey")
				Case "actionlogsection"
					' Both action-log lists use the same column as first column and key.
					data("list") = packageLookupList(Me.initLoadTable("ActionLogSection"), "Entity", "Entity")
				Case "actionlogactions"
					data("list") = packageLookupList(Me.initLoadTable("ActionLogActions"), "Action", "Action")
				Case "adminclient", "admincontact"
					' The admin client and contact lookups return the spLookup table as it is, not
					' through packageLookupList, so the client receives the procedure's own column
					' names.
					d.RemoveParameters()
					d.AddParameter("@Lookup", type)
					d.AddParameter("@LookupVal", u.DBSafe(parms("value")))
					d.AddParameter("@ParentKey", u.DBValue(parms("parentKey")))
					data("list") = d.ExecuteDataTable("spLookup")
				Case "adminuser", "adminissuetype", "adminpriority", "adminrelease", "adminreason", "adminstage", "adminfolder", "adminserver", "adminusergroup", "reasonstoleave", "affiliates", "adminuserlist", "admininvoiceissues", "adminbillinglevels", "admintaxexemptionreasoncodes", "adminproducts", "admincountries", "adminprimarysupportusers"
					d.RemoveParameters()
					d.AddParameter("@Lookup", type)
					' @Active 0 is sent only in report mode, otherwise the parameter is left out;
					' unlike the shared where rule, ShowInactiveInCriteria plays no part here.
					If u.OverrideBlank(parms("reportMode"), False) Then
						d.AddParameter("@Active", 0)
					End If
					data("list") = d.ExecuteDataTable("spLookup")
				Case "adminregions"
					d.RemoveParameters()
					d.AddParameter("@Lookup", type)
					' Regions are narrowed by the code2 value rather than by value.
					d.AddParameter("@LookupVal", u.DBSafe(parms("code2")))
					data("list") = d.ExecuteDataTable("spLookup")
				Case "admininvoicebatch"
					d.RemoveParameters()
					' Invoice batches are packaged by DDDisplay, while the two app-string lookups
					' below return their tables as they are.
					data("list") = packageLookupList(d.ExecuteDataTable("sptBatchGetList"), "DDDisplay", "BatchKey")
				Case "stringactionid"
					d.RemoveParameters()
					data("list") = d.ExecuteDataTable("sptAppStringGetActionIDs")
				Case "appstring"
					d.RemoveParameters()
					d.AddParameter("@String", u.DBValue(parms("value")))
					data("list") = d.ExecuteDataTable("sptAppStringSearch")
				Case "organizercalendar"
					' Organizer calendars come from a Calendar object built for the caller and
					' company; organizerKey and calendarKey are given 0, includeUserCalendars
					' True, and the last argument is fixed False.
					Dim mgr As New CommonObjects.Calendar(userKey, companyKey, "WJApp-CommonLookup")
					data("list") = packageLookupList(mgr.getOrganizerCalendars(u.OverrideBlank(parms("organizerKey"), 0, ""), u.OverrideBlank(parms("includeUserCalendars"), True, ""), u.OverrideBlank(parms("calendarKey"), 0, ""), False), "FolderName", "CMFolderKey", , "IsPublic|CalendarTypeKey|TypeName")
				Case "calendartype"
					data("list") = packageLookupList(Me.initLoadTable("tCalendarType"), "TypeName", "CalendarTypeKey")
				Case "checkmethod"
					data("list") = packageLookupList(Me.initLoadTable("tCheckMethod"), "CheckMethod", "CheckMethodKey", , , where)
				Case "glbudget"
					data("list") = packageLookupList(Me.initLoadTable("tGLBudget"), "BudgetName", "GLBudgetKey", , , where)
				Case "laborbudget"
					data("list") = packageLookupList(Me.initLoadTable("tLaborBudget"), "BudgetName", "LaborBudgetKey", , , where)
				Case "glaccount"
					' includeRollup is forced to 0 whatever the caller sent, and deliveryOption is
					' given -1, before the GL account lookup runs.
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					parms("AccountNumber") = u.OverrideBlank(parms("AccountNumber"), "")
					parms("accountType") = u.OverrideBlank(parms("accountType"), 0)
					parms("deliveryOption") = u.OverrideBlank(parms("deliveryOption"), -1, "")
					parms("accountGroup") = u.OverrideBlank(parms("accountGroup"), 0, "")
					parms("filterJournalEntries") = u.OverrideBlank(parms("filterJournalEntries"), False)
					parms("includeRollup") = 0
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.glAccount(request)
					dt = result("data")("table")

					' Three orderings exist: "Name" gives AccountName with AccountNumber third;
					' "FullName" gives FormattedAccount with no third column; any other value
					' gives AccountNumber with AccountName third and also adds FormattedAccount to
					' the extras.
					If detailMode = "Name" Then
						data("list") = packageLookupList(dt, "AccountName", "GLAccountKey", "AccountNumber", "MultiCompanyPayments|NextCheckNumber|DefaultCheckFormatKey|FIName|BankAccountNumber|BankRoutingNumber|FormatName|AccountTypeName|CurrencyID|PAINEnabled|BIC|IBAN|CountryCode|ACHEnabled|ACHID|ACHAllCaps|ACHUnbalanced|ACHStandardFileName|ACHUseCompanyIDAsOrigin|ACHLeftAlignIDNumbers|ACHDoNotUseFileReference|ACHAlternateFileOriginID|ACHSaturdayBusiness|ACHCompanyDiscretionaryData|AlternatePayerName|FormattedSalesAccount|ABAEnabled|ABAUserID|ABABankAbv|ABACompanyName|ParentAccountKey|disabled|push")
					ElseIf detailMode = "FullName" Then
						data("list") = packageLookupList(dt, "FormattedAccount", "GLAccountKey", , "MultiCompanyPayments|NextCheckNumber|DefaultCheckFormatKey|FIName|BankAccountNumber|BankRoutingNumber|FormatName|AccountTypeName|CurrencyID|PAINEnabled|BIC|IBAN|CountryCode|ACHEnabled|ACHID|ACHAllCaps|ACHUnbalanced|ACHStandardFileName|ACHUseCompanyIDAsOrigin|ACHLeftAlignIDNumbers|ACHDoNotUseFileReference|ACHAlternateFileOriginID|ACHSaturdayBusiness|ACHCompanyDiscretionaryData|AlternatePayerName|FormattedSalesAccount|ABAEnabled|ABAUserID|ABABankAbv|ABACompanyName|ParentAccountKey|disabled|push")
					Else
						data("list") = packageLookupList(dt, "AccountNumber", "GLAccountKey", "AccountName", "MultiCompanyPayments|NextCheckNumber|DefaultCheckFormatKey|FIName|BankAccountNumber|BankRoutingNumber|FormatName|AccountTypeName|CurrencyID|PAINEnabled|BIC|IBAN|CountryCode|ACHEnabled|ACHID|ACHAllCaps|ACHUnbalanced|ACHStandardFileName|ACHUseCompanyIDAsOrigin|ACHLeftAlignIDNumbers|ACHDoNotUseFileReference|ACHAlternateFileOriginID|ACHSaturdayBusiness|ACHCompanyDiscretionaryData|AlternatePayerName|FormattedSalesAccount|FormattedAccount|ABAEnabled|ABAUserID|ABABankAbv|ABACompanyName|ParentAccountKey|disabled|push")
					End If

				Case "voucher"
					' Vouchers, invoices and billing worksheets share one pattern: a party key,
					' searchMode "reports" and glCompanyKey are written into parms, and the number
					' column comes first with no third column.
					parms("vendorKey") = u.OverrideBlank(parms("vendorKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.voucher(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "InvoiceNumber", "VoucherKey", , "InvoiceDate|VoucherTotal|AmountOpen|VendorID|CompanyName")

				Case "invoice"
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.invoice(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "InvoiceNumber", "InvoiceKey", , "InvoiceDate|InvoiceTotal|AmountOpen|CustomerID|CompanyName")

				Case "billingworksheet"
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), 0)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.billingworksheet(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "BillingID", "BillingKey", , "CustomerID|CompanyName")
				Case "campaign"
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), 0)
					parms("billByCampaignOnly") = u.OverrideBlank(parms("billByCampaignOnly"), False)
					parms("requireCompany") = u.OverrideBlank(parms("requireCompany"), False)
					parms("includeBillByProject") = u.OverrideBlank(parms("includeBillByProject"), False)
					' glCompanyKey is given -1 here rather than the 0 used by most branches; in ID
					' mode CampaignName is also added to the extra columns.
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), -1)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					parms("clientsMatch") = u.OverrideBlank(parms("clientsMatch"), False)
					parms("includeChildCompanies") = u.OverrideBlank(parms("includeChildCompanies"), False)
					Dim detailMode As String = u.OverrideBlank(parms("setIDField"), "Name")

					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.campaign(request)
					dt = result("data")("table")
					If detailMode = "Name" Then
						data("list") = packageLookupList(dt, "CampaignName", "CampaignKey", "CampaignID", "CustomerID|CompanyName|SegmentCount")
					Else
						data("list") = packageLookupList(dt, "CampaignID", "CampaignKey", "CampaignName", "CampaignName|CustomerID|CompanyName|SegmentCount")
					End If
				Case "campaignsegment"
					' Segments are narrowed by campaignKey and listed by SegmentName only.
					parms("campaignKey") = u.OverrideBlank(parms("campaignKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.campaignSegment(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "SegmentName", "CampaignSegmentKey")
				Case "team"
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.team(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "TeamName", "TeamKey")
				Case "timelinesegment"
					' companyKey in parms is always replaced by the session companyKey before the
					' timeline-segment lookup.
					parms("companyKey") = companyKey
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.timelineSegment(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "SegmentName", "TimelineSegmentKey", , "SegmentColor")
				Case "taskassignmenttype"
					' Names are built from type in the caller's casing; for example type
					' "TaskAssignmentType" reads tTaskAssignmentType with the first column
					' TaskAssignmentType and the key TaskAssignmentTypeKey.
					data("list") = packageLookupList(Me.initLoadTable("t" & type), type, type & "Key", , , where)
				Case "estimate"
					' Estimates can be narrowed by project, campaign or lead, each given 0 when
					' not supplied.
					parms("projectKey") = u.OverrideBlank(parms("projectKey"), 0)
					parms("campaignKey") = u.OverrideBlank(parms("campaignKey"), 0)
					parms("leadKey") = u.OverrideBlank(parms("leadKey"), 0)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.estimate(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "EstimateName", "EstimateKey", "EstimateNumber", "EstimateTotal|EstimateStatus")
				Case "standardtext"
					parms("textType") = u.OverrideBlank(parms("textType"), "")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.standardText(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "TextName", "StandardTextKey")
				Case "address"
					d.RemoveParameters()
					d.AddParameter("@AddressKey", u.OverrideBlank(parms("addressKey"), 0, ""))
					d.AddParameter("@CompanyKey", u.OverrideBlank(parms("companyKey"), companyKey, ""))
					' Entity "all" in any casing sends NULL for both @Entity and @EntityName;
					' otherwise they default to "tUser" and "Contact". companyKey falls back to
					' the session company.
					If u.OverrideBlank(parms("entity"), "").ToLower = "all" Then
						d.AddParameter("@Entity", DBNull.Value)
						d.AddParameter("@EntityName", DBNull.Value)
					Else
						d.AddParameter("@Entity", u.OverrideBlank(parms("entity"), "tUser"))
						d.AddParameter("@EntityName", u.OverrideBlank(parms("entityName"), "Contact"))
					End If
					d.AddParameter("@EntityKey", u.OverrideBlank(parms("entityKey"), 0, ""))
					dt = d.ExecuteDataTable("sptAddressGetDDList")
					data("list") = packageLookupList(dt, "AddressName", "AddressKey")

				Case "financialrange"
					' Each option keeps its own key k whichever flags are set. Example with
					' includeFiscalDates False and the others True: Custom -1, All 0, Today 1, On
					' Or Before Today 24, This Week 2, This Month 4, This Year 27, Yesterday 10,
					' Last Week 11, Last Month 13, Last Year 25, Next Week 19, Next 4 Weeks 20,
					' Next Month 21, Next Year 26.
					parms("includeFiscalDates") = u.OverrideBlank(parms("includeFiscalDates"), True)
					parms("includeAll") = u.OverrideBlank(parms("includeAll"), True)
					parms("includeOnOrBeforeToday") = u.OverrideBlank(parms("includeOnOrBeforeToday"), True)
					Dim requestList As New ArrayList
					Dim obj As ASObject = New ASObject
					' Custom (-1) is always first and is added with no flag; the labels use the
					' key l, not n as in the priority list.
					obj("l") = "Custom"
					obj("k") = -1
					requestList.Add(obj)
					If CBool(parms("includeAll")) Then
						obj = New ASObject
						obj("l") = "All"
						obj("k") = 0
						requestList.Add(obj)
					End If
					obj = New ASObject
					obj("l") = "Today"
					obj("k") = 1
					requestList.Add(obj)
					If CBool(parms("includeOnOrBeforeToday")) Then
						obj = New ASObject
						obj("l") = "On Or Before Today"
						obj("k") = 24
						requestList.Add(obj)
					End If
					obj = New ASObject
					obj("l") = "This Week"
					obj("k") = 2
					requestList.Add(obj)
					' This Week-To-Date (3) and This Month-To-Date (5) only appear when fiscal
					' dates are on.
					If CBool(parms("includeFiscalDates")) Then
						obj = New ASObject
						obj("l") = "This Week-To-Date"
						obj("k") = 3
						requestList.Add(obj)
					End If
					obj = New ASObject
					obj("l") = "This Month"
					obj("k") = 4
					requestList.Add(obj)
					If CBool(parms("includeFiscalDates")) Then
						obj = New ASObject
						obj("l") = "This Month-To-Date"
						obj("k") = 5
						requestList.Add(obj)
					End If
					' With fiscal dates, the four fiscal quarter and year options (6 to 9) take
					' the place of the single This Year option (27).
					If CBool(parms("includeFiscalDates")) Then
						obj = New ASObject
						obj("l") = "This Fiscal Quarter"
						obj("k") = 6
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "This Fiscal Quarter-To-Date"
						obj("k") = 7
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "This Fiscal Year"
						obj("k") = 8
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "This Fiscal Year-To-Date"
						obj("k") = 9
						requestList.Add(obj)
					Else
						obj = New ASObject
						obj("l") = "This Year"
						obj("k") = 27
						requestList.Add(obj)
					End If
					obj = New ASObject
					obj("l") = "Yesterday"
					obj("k") = 10
					requestList.Add(obj)
					obj = New ASObject
					obj("l") = "Last Week"
					obj("k") = 11
					requestList.Add(obj)
					If CBool(parms("includeFiscalDates")) Then
						obj = New ASObject
						obj("l") = "Last Week-To-Date"
						obj("k") = 12
						requestList.Add(obj)
					End If
					obj = New ASObject
					obj("l") = "Last Month"
					obj("k") = 13
					requestList.Add(obj)
					obj = New ASObject
					obj("l") = "Last Year"
					obj("k") = 25
					requestList.Add(obj)
					' Last Month-To-Date and the fiscal past options, ending with Last Month
					' Year-To-Date (44), need fiscal dates; Last Year (25) is added in both modes,
					' just before this block.
					If CBool(parms("includeFiscalDates")) Then
						obj = New ASObject
						obj("l") = "Last Month-To-Date"
						obj("k") = 14
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "Last Fiscal Quarter"
						obj("k") = 15
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "Last Fiscal Quarter-To-Date"
						obj("k") = 16
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "Last Fiscal Year"
						obj("k") = 17
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "Last Fiscal Year-To-Date"
						obj("k") = 18
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "Last Month Year-To-Date"
						obj("k") = 44
						requestList.Add(obj)
					End If
					obj = New ASObject
					obj("l") = "Next Week"
					obj("k") = 19
					requestList.Add(obj)
					obj = New ASObject
					obj("l") = "Next 4 Weeks"
					obj("k") = 20
					requestList.Add(obj)
					obj = New ASObject
					obj("l") = "Next Month"
					obj("k") = 21
					requestList.Add(obj)
					' With fiscal dates, Next Fiscal Quarter (22) and Next Fiscal Year (23) are
					' added; without them, Next Year (26) is added instead.
					If CBool(parms("includeFiscalDates")) Then
						obj = New ASObject
						obj("l") = "Next Fiscal Quarter"
						obj("k") = 22
						requestList.Add(obj)
						obj = New ASObject
						obj("l") = "Next Fiscal Year"
						obj("k") = 23
						requestList.Add(obj)
					Else
						obj = New ASObject
						obj("l") = "Next Year"
						obj("k") = 26
						requestList.Add(obj)
					End If
					data("list") = requestList.ToArray()
				Case "mediamarket"
					' The media lookups give their filters -1 when not supplied, not the 0 used
					' elsewhere.
					parms("poKind") = u.OverrideBlank(parms("poKind"), -1)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.mediaMarket(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "MarketName", "MediaMarketKey", "MarketID")
				Case "mediaestimate"
					parms("clientKey") = u.OverrideBlank(parms("clientKey"), -1)
					parms("glCompanyKey") = u.OverrideBlank(parms("glCompanyKey"), -1)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.mediaEstimate(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "EstimateName", "MediaEstimateKey", "EstimateID")
				Case "mediaplan"
					parms("projectKey") = u.OverrideBlank(parms("projectKey"), 0)
					parms("searchMode") = u.OverrideBlank(parms("searchMode"), "reports")
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.mediaPlan(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "PlanName", "MediaPlanKey", "PlanID")
				Case "companymedia"
					parms("vendorKey") = u.OverrideBlank(parms("vendorKey"), -1)
					parms("mediaMarketKey") = u.OverrideBlank(parms("mediaMarketKey"), -1)
					parms("mediaType") = u.OverrideBlank(parms("mediaType"), -1)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.companyMedia(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "Name", "CompanyMediaKey", "StationID", "VendorID|VendorKey|CompanyName")
				Case "companymediacontacts"
					d.RemoveParameters()
					' Media contacts are read by companyMediaKey alone and listed by Name.
					d.AddParameter("@CompanyMediaKey", u.DBValue(parms("companyMediaKey")))
					data("list") = packageLookupList(d.ExecuteDataTable("spGetVendorContactsMedia"), "Name", "UserKey")
				Case "purchaseorder"
					' Both purchase-order lists write the same four defaults, but purchaseordercc
					' uses its own lookup and carries totals, vendor and GL company columns
					' instead of MediaID.
					parms("restrictKind") = u.OverrideBlank(parms("restrictKind"), -1)
					parms("restrictVendorKey") = u.OverrideBlank(parms("restrictVendorKey"), 0)
					parms("approvedOnly") = u.OverrideBlank(parms("approvedOnly"), False)
					parms("openOnly") = u.OverrideBlank(parms("openOnly"), False)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.purchaseOrder(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "PurchaseOrderNumber", "PurchaseOrderKey", "MediaID", "POOpen|VendorName|MediaID|MediaKind")
				Case "purchaseordercc"
					parms("restrictKind") = u.OverrideBlank(parms("restrictKind"), -1)
					parms("restrictVendorKey") = u.OverrideBlank(parms("restrictVendorKey"), 0)
					parms("approvedOnly") = u.OverrideBlank(parms("approvedOnly"), False)
					parms("openOnly") = u.OverrideBlank(parms("openOnly"), False)
					Dim e As New GALTEVIO.Framework.CommonFunctions.Lookup
					Dim result As ASObject = e.purchaseOrderCC(request)
					dt = result("data")("table")
					data("list") = packageLookupList(dt, "PurchaseOrderNumber", "PurchaseOrderKey", , "POTotal|POOpen|VendorKey|VendorID|VendorName|GLCompanyKey|GLCompanyID|GLCompanyName")
				Case "paymentterms"
					d.RemoveParameters()
					' Payment terms and payment types take companyKey from parms, with the session
					' companyKey as the other argument; payment types always ask for active
					' entries only.
					d.AddParameter("@CompanyKey", u.OverrideBlank(parms("companyKey"), companyKey, ""))
					dt = d.ExecuteDataTable("sptPaymentTermsGetCompanyList")
					data("list") = packageLookupList(dt, "TermsDescription", "PaymentTermsKey")
				Case "paymenttype"
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", u.OverrideBlank(parms("companyKey"), companyKey, ""))
					d.AddParameter("@ActiveOnly", 1)
					dt = d.ExecuteDataTable("sptPaymentTypeGetList")
					data("list") = packageLookupList(dt, "PaymentTypeName", "PaymentType")
				Case "reportgroup"
					Dim reportCats As ArrayList = New ArrayList
					Dim obj As ASObject
					Dim r As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
					Dim reports As ArrayList
					' The list is built in three parts, in order: categories from
					' ReportingManager's "children" (skipped when reports is Nothing), then
					' tReportGroup rows packaged by GroupName, then a final "Other" entry with key
					' 0. The first and last parts use l and k directly.
					If r.reports IsNot Nothing Then
						reports = r.reports("children")
						For i As Integer = 0 To reports.Count - 1
							obj = New ASObject
							obj("l") = reports(i)("name")
							obj("k") = reports(i)("reportGroupKey")
							reportCats.Add(obj)
						Next
					End If
					Dim ary As Object() = packageLookupList(Me.initLoadTable("tReportGroup"), "GroupName", "ReportGroupKey")
					For i As Integer = 0 To ary.Length - 1
						reportCats.Add(ary(i))
					Next

					obj = New ASObject
					obj("l") = "Other"
					obj("k") = 0
					reportCats.Add(obj)
					data("list") = reportCats.ToArray()
				Case "marketinggroup"
					data("list") = packageLookupList(Me.initLoadTable("tMarketingList"), "ListName", "MarketingListKey")
				Case "timezone"
					' Time zones are keyed by TimeZoneIndex and listed by Display.
					data("list") = packageLookupList(Me.initLoadTable("tTimeZone"), "Display", "TimeZoneIndex")
				Case "avalarataxcode"
					data("list") = packageLookupList(Me.initLoadTable("tAvalaraTaxCode"), "AvalaraTaxCode", "AvalaraTaxCodeKey", , "Description")
				Case Else
					' Any other type falls back to a table named "t" plus type, with Name and Key
					' suffixes, and no where is passed; for example type "Region" reads tRegion
					' with RegionName and RegionKey.
					data("list") = packageLookupList(Me.initLoadTable("t" & type), type & "Name", type & "Key")
			End Select

			' __lookupRun is moved from parms into data("run") and then removed from parms,
			' replacing any run value the task branch stored earlier.
			If parms.ContainsKey("__lookupRun") Then
				data("run") = parms("__lookupRun")
				parms.Remove("__lookupRun")
			End If

			' setResponse is reached on every path past initRequest, including branches that
			' assign no list.
			Return setResponse()

		End Function

#End Region


	End Class

End Namespace
