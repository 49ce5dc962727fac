' Serves the employee administration screens through remote calls: list, add form, edit form,
' address list, user tokens, GL company list, settings copy and a Google sign-in check. Each
' public entry point runs initRequest, checks rights or per-record access, then fills the shared
' data collection or adds tables before returning the response. All database work goes through the
' shared helper d, whose parameter list is cleared with RemoveParameters before each command
' because every call reuses it. loadEditModule builds the edit screen from getDataSet, which maps
' the numbered result sets of the detail procedure to named tables, and from the private count
' helpers that build SQL text. The dt that getList, getAddressList, getProjectsListing and
' getTimeSheetsListing assign is not declared in those methods, so each call overwrites the
' previous result.
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
	Partial Public Class Employee
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation


		Public Sub New()

		End Sub

		''' <summary>
		''' _forAPI picks the detail procedure in getDataSet: spApiUserGetAllDetails when True,
		''' sptUserGetAllDetails otherwise.
		''' </summary>
		Public Sub New(ByVal forAPI As Boolean)
			_forAPI = forAPI
		End Sub

		''' <summary>
		''' Hands the company and user keys to the base handler so later queries are scoped to them.
		''' </summary>
		Public Sub New(ByVal companyKey As Integer, ByVal userKey As Integer)
			MyBase.New(companyKey, userKey)
		End Sub

		''' <summary>
		''' Loads the employee list, fills a DefaultCulture label for users who have a culture, and
		''' adds the notification list and a welcome-message flag.
		''' </summary>
		Public Function loadModule(ByVal request As ASObject) As ASObject
			' When initRequest returns False the response is already filled, so it is returned as
			' is.
			If Not initRequest(request, True, False) Then
				Return response
			End If

			If hasRight("adminemployee", True) = False Then Return setResponseAccessDenied()

			' Rights, preferences and settings are packaged only when the client has not flagged
			' the module as loaded and the call is not synchronous.
			If (loaded("loaded") = False) And isSynchronous = False Then
				packageSetup(data, "", "adminUserSettings,admineditlogin,user_billing,admineditusercalendar,addCompanies,cm_editacctinfo,accteditanytime,billingeditanyone,billingviewallexpense", _
					"ShowICTSetup,UseGLCompany", "adminEmployees", "")
			End If

			Dim fn As New GALTEVIO.Framework.AppSession
			Dim settings As ASObject = fn.getSettings(userKey, "adminEmployees")
			' ShowInactive falls back to the user's saved adminEmployees showInactive setting and
			' then to False. Empty search text makes getList skip its in-memory filter.
			Dim users As DataView = Me.getList(u.OverrideBlank(parms("ShowInactive"), u.OverrideBlank(settings("adminEmployees")("showInactive"), False, ""), ""), u.OverrideBlank(parms("SearchText"))).DefaultView

			' The filter limits the loop to rows that have a culture. It is cleared afterwards,
			' and users.Table is the whole underlying table, so rows without a culture are still
			' sent.
			users.RowFilter = "UserCulture IS NOT NULL"

			If users.Count > 0 Then
				Dim cultureTable As DataTable = f.getCultureList()

				For Each row As DataRowView In users
					Dim uCulture As Long = u.OverrideNull(row("UserCulture"), 0)

					' A null culture becomes 0 and is skipped, as is any non-positive value.
					If uCulture > 0 Then
						' Matches the culture list's data column against the number as text; for
						' culture 42 the filter is data = '42', and the first match's label is
						' used.
						Dim defCultureRows() As DataRow = cultureTable.Select("data = '" & uCulture.ToString & "'")

						If defCultureRows.Length > 0 Then
							' Editing through the view writes into the underlying table that is
							' sent below.
							row.BeginEdit()
							row("DefaultCulture") = u.OverrideNull(defCultureRows(0)("label"))
							row.EndEdit()
						End If
					End If
				Next
			End If

			users.RowFilter = ""

			addTable(users.Table, "employees", "")

			' The notification list comes from ListManager through a separate request carrying the
			' same company and user keys.
			Dim rr As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			rr.clearParams()
			rr.addParam("lists", "tNotification")

			Dim lm As New GALTEVIO.Framework.CommonFunctions.ListManager
			Dim lmresponse As ASObject = lm.loadStandardLists(rr)

			data.Add("tNotification", lmresponse("data")("tNotification"))

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceWelcomeGet")

			' welcomeMessage is True only when the preference row has non-empty text. When no row
			' comes back, the key is not added.
			If dr IsNot Nothing Then
				data("welcomeMessage") = (u.OverrideNull(dr("WelcomeMessage")).Length > 0)
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Runs sptUserGetByCompany, then filters in memory when search text is given. SearchBy 1
		''' matches first or last name, 2 matches email and 3 matches login. Any other value leaves
		''' the filter empty, so every row is kept.
		''' </summary>
		Private Function getList(ByVal showInactive As Boolean, Optional ByVal searchText As String = "") As DataTable
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@ShowInactive", u.BoolToDB(showInactive), 0, 0)
			dt = d.ExecuteDataTable("sptUserGetByCompany")

			If searchText.Length > 0 Then
				Dim _Criteria As Long = u.OverrideBlank(parms("SearchBy"), 0, "")
				' Doubling apostrophes keeps the RowFilter literal intact; O'Neil becomes O''Neil.
				Dim filterText As String = searchText.Replace("'", "''")

				Select Case _Criteria
					Case 1
						'Name
						dt.DefaultView.RowFilter = "FirstName LIKE '%" & filterText & "%' OR LastName LIKE '%" & filterText & "%'"
					Case 2
						'Email
						dt.DefaultView.RowFilter = "Email LIKE '%" & filterText & "%'"
					Case 3
						'Log In
						dt.DefaultView.RowFilter = "UserID LIKE '%" & filterText & "%'"
				End Select

				' ToTable copies only the rows the filter leaves visible.
				dt = dt.DefaultView.ToTable()
			End If

			Return dt
		End Function

		''' <summary>
		''' Prepares the new-employee form: the company's employees, its services and the Employees
		''' custom-field set with record key 0, so no existing values are loaded.
		''' </summary>
		Public Function loadAddModule(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			If hasRight("adminemployee", True) = False Then Return setResponseAccessDenied()

			packageSetup(data, "", "user_billing", "UseGLCompany,RequireGLCompany,ReqServiceOnTime,RequireOffice,RequireDepartment", "adminEmployees", "")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			' Unlike loadModule, ShowInactive defaults straight to 0 here and ignores the saved
			' setting.
			d.AddParameter("@ShowInactive", u.OverrideBlank(parms("ShowInactive"), 0, ""), 0, 0)
			addTable(d.ExecuteDataTable("sptUserGetByCompany"), "employees", "")


			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, companyKey)
			addTable(d.ExecuteDataTable("sptServiceGetCompanyList"), "companyServices", "")

			Dim customFieldsManager As New GALTEVIO.Framework.CFManager
			Dim fieldSetKey As Long = customFieldsManager.getFieldSetKey("Employees", companyKey, 0)
			data("CF") = customFieldsManager.loadCF(fieldSetKey, 0, False, userKey, "", False, 0)

			Return setResponse()
		End Function

		''' <summary>
		''' Builds the edit screen for one employee or contact: detail tables, custom fields,
		''' related-item counts, lookup lists, calendar folder and reassignment counts.
		''' </summary>
		Public Function loadEditModule(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			' This local hides the member userKey. From here on, userKey means the record being
			' edited, not the caller, including in Rights, getDataSet and the procedure parameters
			' below.
			Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0, "")
			Dim isContact As Boolean = u.OverrideBlank(parms("isContact"), False, "")

			' Contacts are checked against tUser_Contact with no right name. Employees need the
			' adminemployee right on tUser.
			If (isContact = True) Then
				If checkAccess("tUser_Contact", userKey, "", True, False, False, "") = False Then
					Return setResponseAccessDenied()
				End If
			Else
				If checkAccess("tUser", userKey, "adminemployee", True, False, False, "") = False Then
					Return setResponseAccessDenied()
				End If
			End If

			Dim timeZoneIndex As Integer = 0

			Dim optPreferences As String = "UseGLCompany,RequireClasses,UseClass,RequireDepartment,UseDepartment," &
			"RequireOffice,UseOffice,Customizations,ShowICTSetup,UseBillingTitles,ReqServiceOnTime,TimeSheetPeriod,RequireGLCompany,TwoFactorAuth"

			Dim rightsList As String = "adminUserSettings,cm_editacctinfo,addCompanies,adminuserconvert,adminemployee,adminsetup_glcompanyaccess,adminChangeBillingTitle,user_billing,admineditlogin,employee_project_time,admin_edit_employee_contact_cf"

			If (loaded("loaded") = False) And isSynchronous = False Then
				packageSetup(data, "", rightsList, optPreferences, "adminEmployees", "tDepartment,tOffice")
			End If

			' Rights is built for the edited user, so Administrator reports that user's flag.
			Dim r As New GALTEVIO.Framework.Rights(userKey, True)
			data.Add("Administrator", u.OverrideNull(r.user("Administrator"), 0))

			Dim userRow As DataRow = Nothing
			' getDataSet returns named tables and sets userRow through its ByRef parameter.
			For Each ds As DictionaryEntry In getDataSet(userKey, userRow)
				Me.addTable(ds.Value, ds.Key, "")
			Next

			Dim customFieldsManager As New GALTEVIO.Framework.CFManager
			' The record's own custom-field key makes loadCF return this employee's values.
			Dim userCFKey As Long = u.OverrideNull(userRow("CustomFieldKey"), 0)
			Dim fieldSetKey As Long = customFieldsManager.getFieldSetKey("Employees", companyKey, 0)
			data("CF") = customFieldsManager.loadCF(fieldSetKey, userCFKey, False, userKey, "", False, 0)

			' Merges single-row results into one counts object: VendorInvoiceCount, ProjectCount,
			' TimeSheetCount, and ExpenseReportCount below.
			Dim counts As New ASObject
			u.mergeASObjects(u.getASObjectFromDataRow(getVInvoicesListing(u.OverrideBlank(userRow("VendorKey"), 0, "")), False), counts)
			' countOnly True makes the first row hold ProjectCount. Active defaults to 1, which
			' counts active projects.
			u.mergeASObjects(u.getASObjectFromDataRow(getProjectsListing(parms("userKey"), u.OverrideBlank(parms("active"), 1, ""), True).Rows(0), False), counts)
			u.mergeASObjects(u.getASObjectFromDataRow(getTimeSheetsListing(u.OverrideBlank(parms("userKey"), 0, ""))), counts)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			' CountOnly 0 returns the connection rows, and the count is taken from their number.
			d.AddParameter("@CountOnly", 0, 0, 0)
			Dim dtExpenseReports As DataTable = d.ExecuteDataTable("sptExpenseReportGetConnections")

			Dim expenseReportCount As New ASObject
			expenseReportCount("ExpenseReportCount") = dtExpenseReports.Rows.Count

			u.mergeASObjects(expenseReportCount, counts)

			data.Add("counts", counts)

			'get tNotification list
			Dim listRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			listRequest.clearParams()
			listRequest.addParam("lists", "tNotification")

			Dim listmanager As New GALTEVIO.Framework.CommonFunctions.ListManager
			Dim listmanagerResponse As ASObject = listmanager.loadStandardLists(listRequest)

			data.Add("tNotification", listmanagerResponse("data")("tNotification"))
			data.Add("fonts", New GALTEVIO.Framework.Functions().getFontList())


			' Services come through spInitLoad and are cut to Active = 1 rows in memory before
			' being sent.
			Dim dt As DataTable
			d.RemoveParameters(False)
			d.AddParameter("@List", "tService", 0, 0)
			d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)

			dt = d.ExecuteDataTable("spInitLoad")
			dt.DefaultView.RowFilter = "Active = 1"
			dt = dt.DefaultView.ToTable()

			data.Add("companyServices", dt)

			d.RemoveParameters(False)
			d.AddParameter("@List", "tGLCompany", 0, 0)
			d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)

			Dim gldt As DataTable = d.ExecuteDataTable("spInitLoad")

			data.Add("employeeGLCompanies", LookupUtils.packageLookupList(gldt, "GLCompanyName", "GLCompanyKey", "GLCompanyID", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))

			data.Add("defaultCalendarColor", "#dbedf5")

			' getDataSet produces a defaultCalendar table only for non-contacts. When it has a
			' row, that folder's details and its security group and user tables are loaded from
			' the three result sets of sptCMFolderGet.
			If data.Item("defaultCalendar") IsNot Nothing Then
				If data.Item("defaultCalendar").Rows.Count > 0 Then
					d.RemoveParameters(False)
					d.AddParameter("@CMFolderKey", u.OverrideBlank(data.Item("defaultCalendar").Rows(0).Item("CMFolderKey"), 0, ""), 0, 0)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)

					Dim ds As DataSet = d.ExecuteDataset("sptCMFolderGet")

					data.Add("tCMFolder", ds.Tables(0))
					data.Add("tSecurityGroup", ds.Tables(1))
					data.Add("tUser", ds.Tables(2))
				End If
			End If

			data.Add("PublicSiteAddress", u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/"))

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", userKey, 0, 0)
			Dim reassignCounts As DataRow = d.ExecuteDataRow("sptUserReassignItemsCount")
			data.Add("reassignCount", u.getASObjectFromDataRow(reassignCounts, False))

			Return setResponse()
		End Function

		''' <summary>
		''' Runs the user detail procedure and maps its result sets by position. Table 0 is the
		''' user, and the rest differ between contacts and employees, so the indices must match the
		''' procedure's output. It also adds ldapserver, contactName and ownerKey to data. When
		''' nothing is populated, the Hashtable is empty and userRow is left unchanged.
		''' </summary>
		Private Function getDataSet(ByVal userKey As Long, Optional ByRef userRow As DataRow = Nothing) As Hashtable
			Dim dt As Hashtable = New Hashtable
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", userKey, 0, 0)

			Dim ds As DataSet
			If _forAPI = False Then
				ds = d.ExecuteDataset("sptUserGetAllDetails")
			Else
				ds = d.ExecuteDataset("spApiUserGetAllDetails")
			End If

			If d.Populated = True Then
				userRow = ds.Tables(0).Rows(0)

				data.Add("ldapserver", u.GetAppSetting("ldapserver"))
				data.Add("contactName", userRow("FirstName") & " " & userRow("LastName"))
				data.Add("ownerKey", u.OverrideBlank(userRow("OwnerKey"), 0, ""))

				Dim tz As New GALTEVIO.Framework.TimeZoneUtil
				' TimeZoneIndex falls back to UserTimeZoneIndex and then to 35.
				' TimeZoneDescription is derived from whichever index results.
				userRow("TimeZoneIndex") = u.OverrideNull(userRow("TimeZoneIndex"), u.OverrideNull(userRow("UserTimeZoneIndex"), 35))
				userRow("TimeZoneDescription") = tz.TimeZoneName(userRow("TimeZoneIndex"))


				Dim userCulture As Integer = u.OverrideNull(userRow("UserCulture"), 0)

				' CultureName is set only for a positive culture, from the EnglishName of u.ci.
				If userCulture > 0 Then
					userRow("CultureName") = u.ci(userCulture).EnglishName
				End If

				Dim isContact As Boolean = u.OverrideNull(userRow("isContact"), 0)

				dt.Add("user", ds.Tables(0))

				If isContact = True Then
					dt.Add("lastActivity", ds.Tables(1))
					dt.Add("nextActivity", ds.Tables(2))
					dt.Add("skills", ds.Tables(3))
					dt.Add("specialties", ds.Tables(4))

					dt.Add("notifications", ds.Tables(5))
					dt.Add("preferences", ds.Tables(6))
					dt.Add("services", ds.Tables(7))
					dt.Add("marketingLists", ds.Tables(8))

					dt.Add("addressListUser", ds.Tables(9))
					dt.Add("levelHistory", ds.Tables(10))

					' For contacts, glCompanies and GLCompanies both point to table 11, so either
					' key name finds it.
					dt.Add("glCompanies", ds.Tables(11))
					dt.Add("tGLCompanyAccess", ds.Tables(12))
					dt.Add("GLCompanies", ds.Tables(11))

				Else
					dt.Add("skills", ds.Tables(1))
					dt.Add("specialties", ds.Tables(2))
					dt.Add("notifications", ds.Tables(3))
					dt.Add("preferences", ds.Tables(4))
					dt.Add("services", ds.Tables(5))
					dt.Add("addresses", ds.Tables(6))
					dt.Add("defaultCalendar", ds.Tables(7))

					dt.Add("GLCompanies", ds.Tables(8))
					dt.Add("glCompanyAccess", ds.Tables(9))
					dt.Add("goals", ds.Tables(10))
				End If
			End If

			Return dt
		End Function

		''' <summary>
		''' Returns the address list for a user. Callers may read their own addresses; anyone else's
		''' need adminemployee access on that user.
		''' </summary>
		Public Function getAddressList(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			Dim addressUserKey As Long = u.OverrideBlank(parms("UserKey"), 0, "")
			If addressUserKey <> userKey AndAlso checkAccess("tUser", addressUserKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()

			d.AddParameter("@Entity", "tUser", 0, 0)
			d.AddParameter("@EntityKey", u.OverrideBlank(parms("UserKey"), 0, ""), 0, 0)
			d.AddParameter("@Active", DBNull.Value, 0, 0)
			d.AddParameter("@AddressKey", DBNull.Value, 0, 0)
			dt = d.ExecuteDataTable("sptAddressGetList")

			addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses", "")

			Return response
		End Function

		''' <summary>
		''' Builds SQL for a contact's projects, as a count or as a detail list. Admins and holders
		''' of prjAccessAny see every project the contact is assigned to. Other callers see only
		''' projects where both the contact and the calling user are assigned, through the second
		''' join on tAssignment.
		''' </summary>
		Private Function getProjectsListing(ByVal contactKey As Long, ByVal active As Integer,
											Optional ByVal countOnly As Boolean = False) As DataTable

			Dim UserIsAdmin As Boolean = f.UserIsAdmin(userKey)
			If UserIsAdmin = False Then
				If hasRight("prjAccessAny", True) Then UserIsAdmin = True
			End If
			Dim sql As String = ""

			If countOnly Then
				sql = "SELECT COUNT(p.ProjectKey) AS ProjectCount "
			Else
				sql = "SELECT p.ProjectKey, p.ProjectNumber, p.ProjectName, ps.ProjectStatus, pbs.ProjectBillingStatus, pt.ProjectTypeName, p.CreatedDate  "
			End If

			sql &= vbCrLf & "From tProject p (nolock)"
			sql &= vbCrLf & "inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey "
			sql &= vbCrLf & "left outer join tProjectBillingStatus pbs (nolock) on p.ProjectBillingStatusKey = pbs.ProjectBillingStatusKey "
			sql &= vbCrLf & "left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey"
			sql &= vbCrLf & "inner join tAssignment ca (nolock) on p.ProjectKey = ca.ProjectKey"
			If UserIsAdmin = False Then
				sql &= vbCrLf & "inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey"
			End If


			If UserIsAdmin = False Then
				sql &= vbCrLf & "WHERE ca.UserKey = " & contactKey.ToString & " And a.UserKey = " & userKey.ToString
			Else
				sql &= vbCrLf & "WHERE ca.UserKey = " & contactKey.ToString
			End If

			' With RestrictToGLCompany set to 1, only projects in GL companies the caller can
			' access are kept, and a null GL company is compared as 0.
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
				sql &= vbCrLf & "AND isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ")"
			End If

			' active 1 selects active projects; any other value selects inactive ones.
			If active = 1 Then
				sql &= vbCrLf & "AND p.Active = 1"
			Else
				sql &= vbCrLf & "AND p.Active = 0"
			End If

			d.RemoveParameters(False)

			If countOnly Then
				dt = d.ExecuteDataTable(CommandType.Text, sql)
			Else
				' Ordering applies only to the detail list: newest first, then by project number.
				sql &= vbCrLf & " Order By p.CreatedDate DESC, p.ProjectNumber"
				dt = d.ExecuteDataTable(CommandType.Text, sql)
			End If

			Return dt
		End Function

		''' <summary>
		''' Counts vouchers for a vendor in one row. Blank invoice and posting date parameters
		''' default to 1900 through 2079, so no range narrows the count unless one is sent.
		''' </summary>
		Private Function getVInvoicesListing(ByVal vendorKey As Integer) As DataRow
			Dim InvoiceStartDate As Date = u.OverrideBlank(parms("InvoiceStartDate"), #1/1/1900#, "")
			Dim InvoiceEndDate As Date = u.OverrideBlank(parms("InvoiceEndDate"), #1/1/2079#, "")
			Dim PostingStartDate As Date = u.OverrideBlank(parms("PostingStartDate"), #1/1/1900#, "")
			Dim PostingEndDate As Date = u.OverrideBlank(parms("PostingEndDate"), #1/1/2079#, "")
			Dim CheckOpenAP As Boolean = u.OverrideBlank(parms("CheckOpenAP"), False, "")

			Dim sql As String = ""

			sql = "SELECT COUNT(VoucherKey) AS VendorInvoiceCount FROM vListing_Voucher (nolock) "

			' The same RestrictToGLCompany rule as the project listing limits vouchers to the
			' caller's GL companies.
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
				sql = sql & "WHERE VendorKey = " & vendorKey.ToString & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ") "
			Else
				sql = sql & "WHERE VendorKey = " & vendorKey.ToString
			End If

			sql &= u.getSQLDateRange(InvoiceStartDate, InvoiceEndDate, "[Invoice Date]", True)
			sql &= u.getSQLDateRange(PostingStartDate, PostingEndDate, "[Posting Date]", True)

			' With CheckOpenAP set, only vouchers with a non-zero open amount are counted.
			If CheckOpenAP = True Then
				sql &= " AND [Invoice Amount Open] <> 0"
			End If

			d.RemoveParameters(False)

			Return d.ExecuteDataRow(CommandType.Text, sql)
		End Function

		''' <summary>
		''' Returns one row holding TimeSheetCount for the given user key.
		''' </summary>
		Private Function getTimeSheetsListing(ByVal userKey As Long) As DataTable
			Dim UserIsAdmin As Boolean = f.UserIsAdmin(userKey)

			Dim sql As String = ""
			sql = "SELECT COUNT(TimeSheetKey) AS TimeSheetCount "
			sql &= vbCrLf & "From vListing_TimeSheet (nolock)"

			sql &= vbCrLf & "WHERE UserKey = " & userKey.ToString

			d.RemoveParameters(False)
			dt = d.ExecuteDataTable(CommandType.Text, sql)

			Return dt
		End Function

		''' <summary>
		''' Walks the company's users and creates a public token for each active user whose
		''' PublicUserToken is blank; existing tokens are kept.
		''' </summary>
		Public Function generateUserTokens(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			d.RemoveParameters(False)
			d.AddParameter("CompanyKey", companyKey, 0, 0)
			Dim dt As DataTable = d.ExecuteDataTable("sptCompanyGetUserList")
			For rowCount As Integer = 0 To dt.Rows.Count - 1
				If dt.Rows(rowCount).Item("Active") = 1 Then
					Dim UserRow As DataRow = f.GetUserRow(dt.Rows(rowCount).Item("UserKey"))
					If u.OverrideBlank(UserRow.Item("PublicUserToken")).Length = 0 Then
						f.CreateUserToken(dt.Rows(rowCount).Item("UserKey"), companyKey)
					End If
				End If
			Next
			Return response
		End Function

		''' <summary>
		''' Creates a new public token for employeeKey, or for the caller when it is blank, and
		''' returns it as publicUserToken.
		''' </summary>
		Public Function generateUserToken(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim employeeKey As Long = u.OverrideBlank(parms("employeeKey"), userKey, "")
			' The access check runs only when the target is someone other than the caller.
			If employeeKey <> userKey AndAlso checkAccess("tUser", employeeKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()

			Dim tempToken As String = f.CreateUserToken(u.OverrideBlank(parms("employeeKey"), userKey, ""), companyKey)
			data.Add("publicUserToken", tempToken)
			Return response
		End Function

		Public Function getGLCompanyListing(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			' Loads the GL company lookup table for the caller's company and user keys.
			Dim dt As DataTable = WJAPP.Framework.LookupUtils.initLoadTable("tGLCompany", userKey, companyKey, Nothing)

			addTable(dt, "glcompanyList", "")

			Return setResponse()
		End Function

		''' <summary>
		''' Loads a source user's user row, preferences, services and GL companies so their settings
		''' can be offered for copying. The source is the UserKey parameter, which hides the member
		''' userKey.
		''' </summary>
		Public Function copyUserSettings(ByVal request As ASObject) As ASObject
			Dim o As New ASObject

			If Not initRequest(request, True, False) Then
				Return response
			End If
			If hasRight("adminemployee", True) = False Then Return setResponseAccessDenied()

			Dim timeZoneIndex As Integer = 0

			Dim optPreferences As String = "UseGLCompany,RequireClasses,UseClass,Customizations,ShowICTSetup,UseBillingTitles"
			Dim rightsList As String = "adminUserSettings,cm_editacctinfo,addCompanies,adminuserconvert,adminemployee,adminsetup_glcompanyaccess,adminChangeBillingTitle,user_billing,admineditlogin"
			' Rights and preferences are packaged into the local object o, not into data.
			packageSetup(o, "", rightsList, optPreferences, "adminEmployees", "")

			Dim userKey As Long = u.OverrideBlank(parms("UserKey"), 0, "")

			Dim userRow As DataRow = Nothing
			Dim dt As Hashtable = getDataSet(userKey, userRow)
			addTable(dt("user"), "user", "")
			addTable(dt("preferences"), "preferences", "")
			addTable(dt("services"), "services", "")
			addTable(dt("GLCompanies"), "GLCompanies", "")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, companyKey)
			o.Add("companyServices", d.ExecuteDataTable("sptServiceGetCompanyList"))

			addTable(d.ExecuteDataTable("sptServiceGetCompanyList"), "companyServices", "")

			setEndTime()

			Return response
		End Function

		''' <summary>
		''' Reports only whether the user has a non-empty GoogleAuthToken, never the token itself.
		''' Checking another user requires adminemployee access on that user.
		''' </summary>
		Public Function checkGoogleAuth(request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim contactKey As Long = parms("UserKey")
			If contactKey <> userKey AndAlso checkAccess("tUser", contactKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()
			Dim saveRow As DataRow = f.GetUserRow(contactKey)
			Dim contactObject As ASObject = u.getASObjectFromDataRow(saveRow, False)

			Me.data.Add("GoogleAuthToken", u.OverrideBlank(contactObject("GoogleAuthToken")).Length > 0)

			Return setResponse()
		End Function

	End Class
End Namespace
