' Handles three remote requests for employee administration: searching projects a user is assigned
' to, listing a company's users, and saving an employee together with its preferences, GL company
' access, personal calendar, calendar security groups and staff, and optional notification copies.
' Each public method first calls initRequest and returns at once if it fails, then clears the
' shared db parameters before each query. Results are attached with addTable and returned as the
' response. When saving, changes to limit and cost fields are written to the audit log afterwards.
' The _forAPI flag changes only how the calendar is handled.
#Region " Imports "

Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Admin
Partial Public Class Employee
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' When True, updateData discards the calendar sent in the request and saves the stored default
	''' calendar instead, carrying over only the requested DefaultCalendarColor.
	''' </summary>
	Private _forAPI As Boolean

#Region "Search Projects"

	''' <summary>
	''' Returns, as the "projects" table, the company's projects that have an assignment row for
	''' parms("UserKey"), optionally filtered by active flag and by text in number or name.
	''' </summary>
	Public Function searchProjects(ByVal request As ASObject) As ASObject

		' Purpose : This function returns a collection of Projects through the query statement of procedure
		' -----------------------------------------------------------------------------------------
		Dim sql As String
		Dim se As String
		' Zero means no filter on p.Active; the value is read from parms("active") below.
		Dim active As Long = 0

		' When initRequest returns False, the response it has already prepared is returned
		' unchanged.
		If Me.initRequest(request, True, False) = False Then Return Me.response

		' The search text is normalised with u.OverrideBlank before its Length is tested, both
		' here and when the parameter is added.
		se = u.OverrideBlank(parms("SearchTxt"))
		active = parms("active")

		sql = "Select p.ProjectKey, p.ProjectNumber, p.ProjectName " &
				"from tProject p (nolock) inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey"

		sql &= " Where p.CompanyKey = " & companyKey & " and a.UserKey = @UserKey"
		' Example: active = 1 gives "(1 = 0 OR p.Active = 1)", so only active projects match;
		' active = 0 gives "(0 = 0 OR ...)", which is true for every row.
		sql &= "  and (" & active & " = 0 OR p.Active = " & active & ")"
		If se.Length > 0 Then
			' @Search appears in the SQL only when text was given, and the matching parameter is
			' added under the same condition further down, so the two tests must stay in step.
			sql &= " and (ProjectNumber like '%' + @Search + '%' OR ProjectName like '%' + @Search + '%')"
		End If
		sql &= " Order By ProjectNumber"

		' Clears parameters left on the shared db object by any earlier call, so only @UserKey and
		' @Search reach this query.
		db.RemoveParameters(False)
		db.AddParameter("@UserKey", CLng(parms("UserKey")), 0, 0)
		If se.Length > 0 Then db.AddParameter("@Search", se, 0, 0)
		Me.addTable(db.ExecuteDataTable(CommandType.Text, sql), "projects", "")

		Return Me.setResponse()
	End Function


#End Region

#Region "Get Users by Company"

	''' <summary>
	''' Returns every user of the caller's company as the "allUsers" table, but only to callers
	''' holding the adminemployee right.
	''' </summary>
	Public Function getAllUsersByCompany(ByVal request As ASObject) As ASObject

		' Notes   : called from the adminEmployees and EmployeeSearchForm components
		' -----------------------------------------------------------------------------------------
		Dim dt As DataTable

		If Me.initRequest(request, True, False) = False Then
			Return Me.response
		End If

		' A caller without the right gets the access-denied response and the procedure is not run.
		If Me.hasRight("adminemployee", True) = False Then
			Return Me.setResponseAccessDenied()
		End If

		db.RemoveParameters(False)
		db.AddParameter("CompanyKey", companyKey, 0, 0)
		dt = db.ExecuteDataTable("sptUserGetByCompany")
		Me.addTable(dt, "allUsers", "")

		Return Me.response
	End Function

#End Region

#Region " Update an Employee record "

	''' <summary> Update an Employee record </summary>
	Public Function updateData(ByVal request As ASObject) As ASObject
		' --------------------------------------------------------------------------------------------------
		' INPUTS:	request.parms.  1. data -	ActionScript object containing: Employee information 
		'							2. glCompanies - ActionScript array of Employee Companies access 
		'									or
		'								allData - ActionScript object containing the employee data 
		'							
		'
		' RETURNS:	Confirmation data
		'
		' CALLED BY: Employee, EmployeeSearchForm 
		'
		' MODIFICATION HISTORY:
		'		21 MAY 2008 - Converted to CFC object
		'		15 JUL 2009 - Added changes audit
		'		02 SEP 2011 - Updated to support Active Directory authentication
		'		05 DEC 2011 - Added support for notifications copy
		'		16 APR 2012 - Added support for employee calendar
		'		07 SEP 2016 - Modifications made so API function can share this same code (API uses a call 
		'			to GetAllDataByUserKey in order to populate all the data)
		'
		' ------------------------------------------------------------------------------------------------------
		Dim sID As ASObject = Nothing
		Dim glCompanies As Array = Nothing
		Dim calendarObj As ASObject = Nothing
		Dim calSecurityGrops As Array = Nothing
		Dim calStaffArray As Array = Nothing
		' Holds the key returned by updateUser, which every later update in this method is written
		' against.
		Dim employeeUserKey As Long
		Dim copyNotifications As Boolean
		Dim copyFromUserKey As Long

		Dim changeText, columnChanged As String
		' These "Original" values are read from the employee object in the request, not from the
		' database.
		Dim originalPOLimit, originalIOLimit, originalBCLimit, originalHourlyCost, originalMonthlyCost As Decimal

		If Me.initRequest(request, True, False) = False Then Return Me.response

		' Access is denied only when the caller holds neither adminemployee nor admineditlogin.
		If Me.hasRight("adminemployee", True) = False And Me.hasRight("admineditlogin", True) = False Then Return Me.setResponseAccessDenied()

		Me.packageSetup(data, "", "", "UseGLCompany", "adminEmployees", "")

		' Pull out the parameters as they will be required in various spots
		copyNotifications = u.OverrideNull(parms("copyNotifications"), False)
		' A zero default, together with copyNotifications being False, means no notifications are
		' copied.
		copyFromUserKey = u.OverrideNull(parms("copyFromUserKey"), 0L)

		' If all data was passed in then package it up the same as done within the GetAllDataByUser function
		If parms.ContainsKey("allData") = True Then
			' When everything arrives in one allData object, each part is moved into its own parms
			' key so the code below reads the same keys either way. The employee, glCompanies and
			' calendar entries inside allData are then set to Nothing.
			parms("employee") = parms("allData")("employee")
			parms("allData")("employee") = Nothing
			parms("glCompanies") = parms("allData")("glCompanies")
			parms("allData")("glCompanies") = Nothing
			parms("calendar") = parms("allData")("calendar")
			parms("allData")("calendar") = Nothing
			parms("calSecurityGroups") = parms("allData")("calSecurityGroups")
			parms("calStaff") = parms("allData")("calStaff")
		End If

		' Pull out the parameters
		sID = parms("employee")
		glCompanies = parms("glCompanies")
		calendarObj = parms("calendar")
		calSecurityGrops = parms("calSecurityGroups")
		' The user record is saved before anything else because its returned key is needed by the
		' preferences, GL company, calendar and notification updates.
		calStaffArray = parms("calStaff")

		' Update the User record
		employeeUserKey = updateUser(sID)

		' Update the User Preferences
		updatePreferences(sID, employeeUserKey)

		' Update the user's GL Companies access
		updateGLCompanies(glCompanies, employeeUserKey)

		' Update the user's personal calendar
		If calendarObj IsNot Nothing Then
			' If access was through the API then we do not wish it to overwrite the users default calendar color, 
			' instead we want to force it to be whatever we have it currently set to
			If _forAPI = True Then
				' The requested color is captured before calendarObj is replaced by the stored
				' record.
				Dim newColor As String = parms("calendar")("DefaultCalendarColor")
				db.RemoveParameters(False)
				db.AddParameter("@UserKey", employeeUserKey, 0, 0)
				' The procedure's return value is used below as the CMFolderKey of the user's
				' default calendar.
				db.ExecNonQuery("spCalendarManagerEnsureUserDefaultCalendar")
				Dim defaultCalendarID As Long = db.ReturnValue
				db.RemoveParameters(False)
				db.AddParameter("@CMFolderKey", defaultCalendarID, 0, 0)
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
				' calendarObj now holds the stored folder row, so apart from the color nothing
				' from the request's calendar is saved on the API path.
				calendarObj = db.ExecuteASObject("sptCMFolderGet")
				calendarObj("DefaultCalendarColor") = newColor
			End If

			' The calendar is saved before its groups and staff, which are keyed by its
			' CMFolderKey.
			updateCalendar(calendarObj, employeeUserKey)

			' [ Update calendar security groups and calendar staff ]
			updateCalSecurityGroups(calSecurityGrops, CInt(calendarObj("CMFolderKey")))
			updateCalStaff(calStaffArray, CInt(calendarObj("CMFolderKey")))
		End If

		' If requested then copy the notifications from the source User
		If copyNotifications = True And copyFromUserKey > 0 And employeeUserKey > 0 Then updateNotificationsCopy(copyFromUserKey, employeeUserKey)

		' Update the Audit Change Log with the changes that were made to the LIMIT fields for the user
		columnChanged = parms("employee")("ColumnChanged")

		' These are read as Decimal. Blank or null inputs are then handled through u.OverrideNull
		' when the values are compared.
		originalPOLimit = parms("employee")("OriginalPOLimit")
		originalIOLimit = parms("employee")("OriginalIOLimit")
		originalBCLimit = parms("employee")("OriginalBCLimit")
		originalHourlyCost = parms("employee")("OriginalHourlyCost")
		originalMonthlyCost = parms("employee")("OriginalMonthlyCost")

		' Get POLimit
		If parms("employee")("POLimitChanged") = True Then
			' Covers a limit that previously had a positive value. Example: original 500 and new
			' 750 logs "changed from '500.00' to '750.00'", while a new value of 0 or blank logs
			' "removed". Amounts are formatted with two decimals in Me.culture.
			If u.OverrideBlank(originalPOLimit) <> u.OverrideBlank(parms("employee")("POLimit")) And u.OverrideNull(originalPOLimit, 0L) > 0 Then
				If u.OverrideNull(parms("employee")("POLimit"), 0L) > 0 Then
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Purchase Order Limit was changed from '" & u.FormatCurrency(originalPOLimit, Me.culture, 2) & "' to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("POLimit")), Me.culture, 2) & "'"
				Else
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Purchase Order Limit was removed"
				End If
				' The event is recorded against the edited employee's UserKey, with the acting
				' user's userKey and companyKey.
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

			' Covers a limit whose original was zero or blank, so only the new value is logged
			' ("updated to"). It cannot overlap the block above, because the original cannot be
			' both greater than zero and equal to zero.
			If u.OverrideBlank(originalPOLimit) <> u.OverrideBlank(parms("employee")("POLimit")) And u.OverrideNull(originalPOLimit, 0L) = 0 Then
				changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Purchase Order Limit was updated to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("POLimit")), Me.culture, 2) & "'"
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

		End If

		' Get IOLimit
		If parms("employee")("IOLimitChanged") = True Then
			' Same two-case pattern as the purchase order limit, applied to the insertion order
			' limit fields.
			If u.OverrideBlank(originalIOLimit) <> u.OverrideBlank(parms("employee")("IOLimit")) And u.OverrideNull(originalIOLimit, 0L) > 0 Then
				If u.OverrideNull(parms("employee")("IOLimit"), 0L) > 0 Then
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Insertion Order Limit was changed from '" & u.FormatCurrency(originalIOLimit, Me.culture, 2) & "' to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("IOLimit")), Me.culture, 2) & "'"
				Else
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Insertion Order Limit was removed"
				End If
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

			If u.OverrideBlank(originalIOLimit) <> u.OverrideBlank(parms("employee")("IOLimit")) And u.OverrideNull(originalIOLimit, 0L) = 0 Then
				changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Insertion Order Limit was updated to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("IOLimit")), Me.culture, 2) & "'"
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

		End If

		' Get BCLimit
		If parms("employee")("BCLimitChanged") = True Then
			' Same pattern again for the broadcast order limit fields.
			If u.OverrideBlank(originalBCLimit) <> u.OverrideBlank(parms("employee")("BCLimit")) And u.OverrideNull(originalBCLimit, 0L) > 0 Then
				If u.OverrideNull(parms("employee")("BCLimit"), 0L) > 0 Then
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Broadcast Order Limit was changed from '" & u.FormatCurrency(originalBCLimit, Me.culture, 2) & "' to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("BCLimit")), Me.culture, 2) & "'"
				Else
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Broadcast Order Limit was removed"
				End If
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

			If u.OverrideBlank(originalBCLimit) <> u.OverrideBlank(parms("employee")("BCLimit")) And u.OverrideNull(originalBCLimit, 0L) = 0 Then
				changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Broadcast Order Limit was updated to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("BCLimit")), Me.culture, 2) & "'"
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

		End If

		'Hourly Cost
		If parms("employee")("HourlyCostChanged") = True Then
			' Same pattern for hourly cost, except that a cost dropping to zero or blank is logged
			' as "set to zero" rather than "removed".
			If u.OverrideBlank(originalHourlyCost) <> u.OverrideBlank(parms("employee")("HourlyCost")) And u.OverrideNull(originalHourlyCost, 0L) > 0 Then
				If u.OverrideNull(parms("employee")("HourlyCost"), 0L) > 0 Then
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Hourly Cost was changed from '" & u.FormatCurrency(originalHourlyCost, Me.culture, 2) & "' to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("HourlyCost")), Me.culture, 2) & "'"
				Else
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Hourly Cost was set to zero"
				End If
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

			If u.OverrideBlank(originalHourlyCost) <> u.OverrideBlank(parms("employee")("HourlyCost")) And u.OverrideNull(originalHourlyCost, 0L) = 0 Then
				changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Hourly Cost was updated to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("HourlyCost")), Me.culture, 2) & "'"
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

		End If

		' Monthly Cost
		If parms("employee")("MonthlyCostChanged") = True Then
			' Same pattern as hourly cost, applied to the monthly cost fields.
			If u.OverrideBlank(originalMonthlyCost) <> u.OverrideBlank(parms("employee")("MonthlyCost")) And u.OverrideNull(originalMonthlyCost, 0L) > 0 Then
				If u.OverrideNull(parms("employee")("MonthlyCost"), 0L) > 0 Then
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Monthly Cost was changed from '" & u.FormatCurrency(originalMonthlyCost, Me.culture, 2) & "' to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("MonthlyCost")), Me.culture, 2) & "'"
				Else
					changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Monthly Cost was set to zero"
				End If
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

			If u.OverrideBlank(originalMonthlyCost) <> u.OverrideBlank(parms("employee")("MonthlyCost")) And u.OverrideNull(originalMonthlyCost, 0L) = 0 Then
				changeText = u.OverrideBlank(sID("FirstName"), "") & " " & u.OverrideBlank(sID("LastName"), "") & " Monthly Cost was updated to '" & u.FormatCurrency(u.OverrideBlank(parms("employee")("MonthlyCost")), Me.culture, 2) & "'"
				AuditData.LogEvent(companyKey, userKey, "Admin Employees", CLng(sID("UserKey")), "Change", 0L, changeText, "", "", 0L)
			End If

		End If

		' Audit entries are written before this point, so they are logged even though the response
		' is only built now.
		Return Me.setResponse()
	End Function

#End Region

End Class
End Namespace
