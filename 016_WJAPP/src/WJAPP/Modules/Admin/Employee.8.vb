' Server-side handlers for employee administration. Each public handler takes an ASObject request,
' stops early when initRequest fails, checks rights, then runs a stored procedure or SQL through
' the shared data helper d and builds its reply with setResponse. Errors collected with
' appendError during a call go back in that reply. Because d's parameter list is shared, each
' database call clears it before adding parameters. prepImport and validateData implement
' IValidation for the import pipeline: prepImport checks and converts one imported row in place,
' resolving names to keys and building nested collections, and validateData adds the
' required-field and range checks.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules
Namespace WJAPP.Modules.Admin
Partial Public Class Employee
    Inherits RemoteObjectHandler
    Implements IValidation
    ''' <summary>
    ''' The members are numbered from 1, so a value of 0, the default for an unset enum variable,
    ''' matches no member.
    ''' </summary>
    Public Enum APISearchBy
        Name = 1
        Email = 2
        UserID = 3
    End Enum
#Region "DataSource"

#Region "Create"
    ''' <summary>
    ''' Reassigns or bulk-assigns the user named by UserKey, checking access against that user's
    ''' tUser record first. A nonzero ReassignToKey moves everything from this user to another user.
    ''' Otherwise the user is assigned to all projects that match the filter values in the
    ''' AssignToProjects object.
    ''' </summary>
    Public Function assignToProjects(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If
        Dim assignedProjectDetails As ASObject
        assignedProjectDetails = parms("AssignToProjects")
        Dim adminUserKey As Long = u.OverrideNull(parms("UserKey"))
        If checkAccess("tUser", adminUserKey, "adminemployee", True) = False Then
            Return setResponseAccessDenied()
        End If
        ' d keeps parameters between calls, so leftovers from an earlier call must be cleared
        ' before either branch adds its own.
        d.RemoveParameters()

        ' For example, ReassignToKey = 42 runs sptUserReasignAll with @NewUserKey 42 and ignores
        ' every filter field. A blank or 0 value takes the filtered assign-to-all path instead.
        If u.OverrideNull(assignedProjectDetails("ReassignToKey")) <> 0 Then
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", adminUserKey)
            d.AddParameter("@NewUserKey", assignedProjectDetails("ReassignToKey"))
            d.ExecNonQuery("sptUserReasignAll")
        Else
            d.AddParameter("@UserKey", adminUserKey)
            d.AddParameter("@Active", u.OverrideNull(assignedProjectDetails("Active")))
            d.AddParameter("@SpecificClientKey", u.OverrideNull(assignedProjectDetails("SpecificClientKey")))
            d.AddParameter("@SpecificStatusKey", u.OverrideNull(assignedProjectDetails("SpecificStatusKey")))
            d.AddParameter("@ProjectTypeKey", u.OverrideNull(assignedProjectDetails("ProjectTypeKey")))
            d.AddParameter("@SameAsPersonKey", u.OverrideNull(assignedProjectDetails("SameAsPersonKey")))
            ' Some request keys differ from the parameter names: replaceThisPerson feeds
            ' @ReplacePerson and GLCompanyKey feeds @SpecificGLKey.
            d.AddParameter("@ReplacePerson", u.OverrideNull(assignedProjectDetails("replaceThisPerson")))
            d.AddParameter("@SpecificGLKey", u.OverrideNull(assignedProjectDetails("GLCompanyKey")))
            d.AddParameter("@SpecificCampaignKey", u.OverrideNull(assignedProjectDetails("SpecificCampaignKey")))
            d.ExecNonQuery("sptUserAssignToAllProjects")
        End If

        ' The same check covers whichever procedure ran; a negative return value is reported as
        ' one generic error.
        If d.ReturnValue < 0 Then
            appendError("There was an Error assigning this user To projects.")
        End If
        Return setResponse()
    End Function
    ''' <summary>
    ''' Creates a vendor company from an employee. It builds vendor fields from the employee's name,
    ''' phones, chosen address, the company's default expense account and the company custom fields.
    ''' It then hands them to the purchasing Vendor module's updateData. On success it makes the
    ''' calling user the vendor's contact owner and account manager, links the employee's login to
    ''' the vendor and logs the event.
    ''' </summary>
    Public Function createNewVendor(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        If hasRight("adminemployee", True) = False Then
            Return setResponseAccessDenied()
        End If
        Dim employee As ASObject = parms("employee")
        Dim addresses As Array = parms("addressList")
        Dim prefs As ASObject 'getPreferences
        prefs = u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey))
        Dim vendorName As String = ""
        Dim VendorID As String = ""
        Dim vendorKey As Long = 0
        Dim firstName As String = u.OverrideBlank(employee("FirstName"), "")
        Dim middleName As String = u.OverrideBlank(employee("MiddleName"), "")
        Dim lastName As String = u.OverrideBlank(employee("LastName"), "")
        Dim addressKey As Long = u.OverrideBlank(employee("AddressKey"), 0, "")
        ' Example: First "Ann", Middle "Beth", Last "Cole" gives name "Ann Beth Cole" and ID
        ' "ABCole"; with no middle name it gives "Ann Cole" and "ACole". Substring(0, 1) needs a
        ' non-empty first name, and a non-empty middle name when one is present.
        If middleName.Length > 0 Then
            vendorName = firstName & " " & middleName & " " & lastName
            VendorID = firstName.Substring(0, 1) & middleName.Substring(0, 1) & lastName

        Else
            vendorName = firstName & " " & lastName
            VendorID = firstName.Substring(0, 1) & lastName
        End If
        Dim vendorData As New ASObject
        vendorData("CompanyName") = vendorName
        vendorData("Vendor") = 1
        vendorData("VendorID") = VendorID
        ' CompanyKey is sent as 0. The key the vendor ends up with is read back from the
        ' response's CompanyKey.
        vendorData("CompanyKey") = 0
        vendorData("Phone") = u.OverrideBlank(employee("Phone1"), "")
        vendorData("Fax") = u.OverrideBlank(employee("Fax"), "")
        vendorData("DefaultExpenseAccountKey") = u.OverrideNull(prefs("DefaultExpenseAccountKey"))
        Dim FSKey As Long
        Dim varCf As New CFManager
        ' Custom fields for the company's "Company" field set are loaded and sent inside the
        ' vendor data, so updateData receives them with the other fields.
        FSKey = varCf.getFieldSetKey("Company", companyKey)
        vendorData("CF") = varCf.loadCF(FSKey, 0, False, CInt(userKey), "", False, 0)
        ' Only the address whose AddressKey equals the employee's AddressKey is copied, and Exit
        ' For keeps the first match. Blank keys count as 0 on both sides, so an employee with no
        ' AddressKey matches the first address that also has no key. If nothing matches, the
        ' vendor is sent without address fields.
        For Each add In addresses
            If u.OverrideBlank(add("AddressKey"), 0, "") = addressKey Then
                vendorData("AddressName") = "Main Address"
                vendorData("Address1") = u.OverrideBlank(add("Address1"), "")
                vendorData("Address2") = u.OverrideBlank(add("Address2"), "")
                vendorData("Address3") = u.OverrideBlank(add("Address3"), "")
                vendorData("City") = u.OverrideBlank(add("City"), "")
                vendorData("State") = u.OverrideBlank(add("State"), "")
                vendorData("PostalCode") = u.OverrideBlank(add("PostalCode"), "")
                vendorData("Country") = u.OverrideBlank(add("Country"), "")
                Exit For
            End If
        Next

        ' The Vendor module is called in-process through a RemoteObjectRequest built for the same
        ' company and user, the same way a remote client would call it.
        Dim vendor As New WJAPP.Modules.Purchasing.Vendor
        Dim rro As New RemoteObjectRequest(companyKey, userKey)
        Dim utfResponse As New ASObject

        rro.clearParams()
        rro.addParam("companyData", vendorData)
        rro.addParam("createVendorFromEmployee", True)
        utfResponse = vendor.updateData(rro)
        ' CFErrors, the new key and the generated name and ID are passed back in this response's
        ' data so the caller can show them. A blank CompanyKey becomes 0.
        Dim CFErrors As Boolean = utfResponse("data")("CFErrors")
        data("CFErrors") = CFErrors
        vendorKey = u.OverrideBlank(utfResponse("data")("CompanyKey"), 0, "")
        data("VendorKey") = vendorKey
        data("VendorName") = vendorName
        data("VendorID") = VendorID
        ' Error text from the nested Vendor call is copied into this response, so its failures
        ' reach the caller.
        Dim errorMsg As String = getResponseErrorMessage(utfResponse)
        If errorMsg.Length > 0 Then
            appendError(errorMsg)
        End If
        ' The follow-up updates run only when a vendor key came back. The SQL text is built by
        ' joining Long key values into the statement.
        If vendorKey > 0 Then
            'now assign the this person as the contact owner and account manager

            Dim updStmt As String = "update tCompany set ContactOwnerKey = " & userKey & " , AccountManagerKey = " & userKey & " where CompanyKey = " & vendorKey
            ' Parameters are cleared because this text command takes none, and leftovers from
            ' earlier calls would otherwise be attached to it.
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, updStmt)
            ' assign employee as vendor user
            Dim employeeUserKey As Long = u.OverrideBlank(employee("UserKey"), 0, "")
            ' vendorKey > 0 is already guaranteed by the outer If, so only the employee's own user
            ' key really decides whether the login gets linked.
            If employeeUserKey > 0 And vendorKey > 0 Then
                updStmt = "update tUser set VendorKey = " & vendorKey & " where UserKey = " & employeeUserKey
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, updStmt)
            End If
            ' The log entry is written against the new vendor's Company record, not the employee.
            f.LogEvent(companyKey, userKey, "Company", vendorKey, "Created vendor from employee", , "Created vendor from employee " & vendorName, VendorID)

        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Resets grace logins for the user in employeeKey; a blank key is sent as 0. ReturnValue is
    ''' not checked, so the reply reports success unless an error is appended elsewhere.
    ''' </summary>
    Public Function resetGraceLogins(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        If hasRight("adminemployee", True) = False Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters()
        d.AddParameter("@UserKey", u.OverrideBlank(parms("employeeKey"), 0, ""))
        d.ExecNonQuery("sptUserResetGraceLogins")

        Return setResponse()
    End Function

#End Region

#Region "Delete"
    ''' <summary>
    ''' Deletes an employee after a record-level access check on that tUser row. It returns early
    ''' when the delete raised an exception. Otherwise a negative procedure result is reported both
    ''' as the raw number and as an explanation of the conditions a removable employee must meet.
    ''' </summary>
    Public Function deleteData(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response

        ' This local hides the member userKey (the acting user used elsewhere) for the rest of the
        ' method. Here it holds the employee being deleted.
        Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0, "")
        If checkAccess("tUser", userKey, "adminemployee", True) = False Then
            Return setResponseAccessDenied()
        End If
        ' The Long argument selects the private overload below rather than this request handler.
        deleteData(u.OverrideBlank(parms("userKey"), 0, ""))
        ' An exception in the private overload has already been turned into an error, so the
        ' ReturnValue check is skipped.
        If errorsExist Then
            Return setResponse()
        End If
        If d.ReturnValue < 0 Then
            appendError(CStr(d.ReturnValue))
            If errorsExist Then appendError("To remove an employee from the system they must be Set To inactive And have no related Or pending transactions.")
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the delete procedure and turns any exception into an appended error instead of letting
    ''' it propagate, so the public handler can still build a normal response.
    ''' </summary>
    Private Sub deleteData(ByVal userKey As Long)
        Try
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("sptUserDelete")
        Catch ex As Exception
            appendError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one sales goal by GoalKey. Only the general adminemployee right is checked, not
    ''' access to a particular user record.
    ''' </summary>
    Public Function deleteLine(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then
            Return response
        End If
        If hasRight("adminemployee", True) = False Then
            Return setResponseAccessDenied()
        End If
        Dim goalKey As Integer = u.OverrideNull(parms("GoalKey"))

        d.RemoveParameters()
        d.AddParameter("@GoalKey", goalKey)
        d.ExecNonQuery("sptUserSalesGoalDelete")

        If d.ReturnValue < 0 Then
            appendError("There was an Error Deleting Sales Goals")
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Replaces an employee's personal data through sptUserAnonymize after a record-level access
    ''' check. ReplaceWith is converted by u.DBValue, and the procedure's return value is not
    ''' inspected.
    ''' </summary>
    Public Function anonymize(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response

        Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0, "")
        If checkAccess("tUser", userKey, "adminemployee", True) = False Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ReplaceWith", u.DBValue(parms("ReplaceWith")))

        d.ExecNonQuery("sptUserAnonymize")
        Return setResponse()
    End Function

#End Region

#End Region
#Region "Import"
    ''' <summary>
    ''' Prepare data for importing.  This code is shared between validate and import
    ''' </summary>
    ''' <param name="validation"></param>
    ''' <returns>Returns True if prep is successfull, False if errors are detected</returns>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        ' itemKey is reused by the skills, default service, services and GL company lookups. The
        ' default service result is deliberately read again by the Services block.
        Dim itemKey As Long = -1

        Dim skills As ArrayList
        With validation
            ' The preference writes below index into row("preferences"), so the nested object must
            ' exist before any of them run.
            If Not .row.ContainsKey("preferences") Then
                .row.Add("preferences", New ASObject())
            End If
            ' Each limit caps the text length of that column in the imported row.
            .validLength("FirstName", 100)
            .validLength("MiddleName", 100)
            .validLength("LastName", 100)
            .validLength("Salutation", 10)
            .validLength("Title", 200)
            .validBoolean("Supervisor", False)
            .validDate("DateHired")
            .validTimeZone("TimeZoneIndex")
            .validLength("SystemID", 50)
            .validLength("DefaultCalendarColor", 50)
            .validLength("Phone1", 50)
            .validLength("Phone2", 50)
            .validLength("Cell", 50)
            .validLength("Fax", 50)
            .validLength("Pager", 50)
            .validLength("Email", 100)
            .validLength("Assistant", 300)
            .validLength("AssistantPhone", 50)
            .validLength("AssistantEmail", 100)
            .validDate("Birthday")
            .validLength("SpouseName", 300)
            .validLength("Children", 500)
            .validDate("Anniversary")
            .validLength("Hobbies", 500)
            .validLength("PAddress1", 100)
            .validLength("PAddress2", 100)
            .validLength("PAddress3", 100)
            .validLength("PCity", 100)
            .validLength("PState", 50)
            .validLength("PPostalCode", 20)
            .validLength("PCountry", 50)
            .validLength("HAddress1", 100)
            .validLength("HAddress2", 100)
            .validLength("HAddress3", 100)
            .validLength("HCity", 100)
            .validLength("HState", 50)
            .validLength("HPostalCode", 20)
            .validLength("HCountry", 50)
            .validLength("OAddress1", 100)
            .validLength("OAddress2", 100)
            .validLength("OAddress3", 100)
            .validLength("OCity", 100)
            .validLength("OState", 50)
            .validLength("OPostalCode", 20)
            .validLength("OCountry", 50)
            .validLength("UserID", 100)
            .validBoolean("Active", True)
            .validBoolean("Locked", False)
            .validBoolean("SubscribeDiary", False)
            .validBoolean("Contractor", False)
            .validBoolean("SubscribeToDo", False)
            .validBoolean("DeliverableReviewer", False)
            .validBoolean("DeliverableNotify", False)
            .validNumber("RateLevel", 0.0, False)
            .validBoolean("SSOAuthenticationOff", False)
            ' Approver and supervisor names or IDs are resolved to user keys; 0 means no user
            ' matched.
            .setEntityKey("TimeApprover", f.validUser(.companyKey, .getFieldValue("TimeApprover"), , , )) 'Return 0 if no match
            .setEntityKey("ExpenseApprover", f.validUser(.companyKey, .getFieldValue("ExpenseApprover"), , , )) 'Return 0 if no match
            .setEntityKey("CreditCardApprover", f.validUser(.companyKey, .getFieldValue("CreditCardApprover"), , , )) 'Return 0 if no match
            .setEntityKey("CalendarApprover", f.validUser(.companyKey, .getFieldValue("CalendarApprover"), , , )) 'Return 0 if no match
            .setEntityKey("BackupApprover", f.validUser(.companyKey, .getFieldValue("BackupApprover"), , , )) 'Return 0 if no match
            .setEntityKey("SupervisorKey", f.validUser(.companyKey, .getFieldValue("SupervisorKey"), , , )) 'Return 0 if no match

            ' A preference is copied into the nested preferences object only when its check
            ' returns True. A value that fails the check is never copied there.
            If .validBoolean("TimesheetRequired", False) Then
                .row("preferences")("TimesheetRequired") = .getFieldValue("TimesheetRequired")
            End If
            If .validBoolean("RequireUserTimeDetails", False) Then
                .row("preferences")("RequireUserTimeDetails") = .getFieldValue("RequireUserTimeDetails")
            End If
            If .validBoolean("RequireMinimumHours", False) Then
                .row("preferences")("RequireMinimumHours") = .getFieldValue("RequireMinimumHours")
            End If

            If .validNumber("HoursMonday", 0, False) Then
                .row("preferences")("HoursMonday") = .getFieldValue("HoursMonday")
            End If
            If .validNumber("HoursTuesday", 0, False) Then
                .row("preferences")("HoursTuesday") = .getFieldValue("HoursTuesday")
            End If
            If .validNumber("HoursWednesday", 0, False) Then
                .row("preferences")("HoursWednesday") = .getFieldValue("HoursWednesday")
            End If
            If .validNumber("HoursThursday", 0, False) Then
                .row("preferences")("HoursThursday") = .getFieldValue("HoursThursday")
            End If
            If .validNumber("HoursFriday", 0, False) Then
                .row("preferences")("HoursFriday") = .getFieldValue("HoursFriday")
            End If
            If .validNumber("HoursSaturday", 0, False) Then
                .row("preferences")("HoursSaturday") = .getFieldValue("HoursSaturday")
            End If
            If .validNumber("HoursSunday", 0, False) Then
                .row("preferences")("HoursSunday") = .getFieldValue("HoursSunday")
            End If
            If .validBoolean("RequireMinHoursPerWeek", False) Then
                .row("preferences")("RequireMinHoursPerWeek") = .getFieldValue("RequireMinHoursPerWeek")
            End If
            If .validNumber("MinHoursPerWeek", 0, False) Then
                .row("preferences")("MinHoursPerWeek") = .getFieldValue("MinHoursPerWeek")
            End If
            .validNumber("OvertimeCost", 0, False)
            .validNumber("OvertimeVendorCost", 0, False)

            .setEntityKey("TitleKey", f.validTitle(.companyKey, .getFieldValue("TitleKey"), )) 'Return 0 if no match
            .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), )) 'Return 0 if no match
            .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), )) 'Return 0 if no match
            .setEntityKey("SecurityGroupKey", f.validSecurityGroup(.companyKey, .getFieldValue("SecurityGroupKey"), )) 'Return 0 if no match
            .setEntityKey("GLCompanyKey", f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), )) 'Return 0 if no match
            'Vendor Key
            .setEntityKey("VendorKey", f.ValidVendor(.companyKey, .getFieldValue("VendorKey")))
            .validNumber("VendorCost", 0, False)
            ' Example: VendorKey blank (0) with VendorCost 25 adds this row error; VendorCost 0
            ' with no vendor passes.
            If u.OverrideBlank(.getFieldValue("VendorKey"), 0, "") = 0 And u.OverrideBlank(.getFieldValue("VendorCost"), 0, "") > 0 Then
                .addRowError("The Vendor Cost cannot be set until the vendor is created.")
            End If
            'trigger LoginModified if UserID or Active flag were updated
            If .columnExists("UserID") Or .columnExists("Active") Then
                ' Setting LoginModified tells later processing that login details changed whenever
                ' either column is part of the import.
                .setFieldValue("LoginModified", True)
            End If

            ' Skills is a semicolon list such as "Design;Copy". Each name is looked up: a positive
            ' key becomes a selected item, 0 adds a row error, and any other result adds neither.
            If .columnExists("Skills") Then
                Dim Skillcontainer As New ASObject
                skills = New ArrayList
                For Each skill In .getFieldValue("Skills").Split(";"c)
                    Dim selectItem As New ASObject
                    itemKey = f.validSkill(.companyKey, skill)
                    If itemKey > 0 Then
                        selectItem("SkillKey") = itemKey
                        selectItem("selected") = 1
                        skills.Add(selectItem)
                    ElseIf itemKey = 0 Then
                        .addRowError("The value '" & skill & "' in field Skills is not a valid Skill")
                    End If
                Next
                ' The skills are wrapped as an updatedItems array under the lowercase "skills"
                ' key, unlike the flat arrays used for services and GL companies.
                Skillcontainer.Add("updatedItems", skills.ToArray)
                .setFieldValue("skills", Skillcontainer)
            End If

            '========================
            'Default Service
            itemKey = f.validService(.companyKey, .getFieldValue("DefaultServiceKey"))
            ' itemKey now holds the default service's key, and the Services block below depends on
            ' that.
            .setEntityKey("DefaultServiceKey", itemKey)
            '========================
            'Services
            If .columnExists("Services") Then
                Dim selectedServices As New ArrayList
                Dim serviceLine As ASObject
                ' A valid default service goes into the list first, so it ends up selected even
                ' when the Services column doesn't name it.
                If itemKey > 0 Then
                    serviceLine = New ASObject
                    serviceLine("ServiceKey") = itemKey
                    serviceLine("selected") = 1
                    selectedServices.Add(serviceLine)
                End If
                For Each svc In .getFieldValue("Services").Split(";"c)
                    serviceLine = New ASObject
                    itemKey = f.validService(.companyKey, svc)

                    If itemKey > 0 Then
                        serviceLine("ServiceKey") = itemKey
                        serviceLine("Selected") = 1
                        selectedServices.Add(serviceLine)
                    ElseIf itemKey = 0 Then
                        .addRowError("The value '" & svc & "' in field Services is not a valid Service")
                    End If
                Next
                .setFieldValue("services", selectedServices.ToArray)
            Else
                ' Without a Services column, a valid default service alone becomes the selected
                ' services list. The inner check repeats the outer one, so it always holds here.
                If itemKey > 0 Then
                    Dim selectedServices As New ArrayList
                    If itemKey > 0 Then
                        Dim serviceLine As New ASObject
                        serviceLine("ServiceKey") = itemKey
                        serviceLine("Selected") = 1
                        selectedServices.Add(serviceLine)
                        .setFieldValue("services", selectedServices.ToArray)
                    End If
                End If
            End If

            ' The skills ArrayList variable is reused to collect GL companies. Each
            ' semicolon-separated name is resolved the same way as skills.
            If .columnExists("GLCompanies") Then
                skills = New ArrayList
                For Each gl In .getFieldValue("GLCompanies").Split(";"c)
                    Dim selectItem As New ASObject
                    itemKey = f.ValidGLCompany(.companyKey, gl)
                    If itemKey > 0 Then
                        selectItem("GLCompanyKey") = itemKey
                        selectItem("Selected") = 1
                        skills.Add(selectItem)
                    ElseIf itemKey = 0 Then
                        .addRowError("The value '" & gl & "' in field GL Companies is not a valid GL Company")
                    End If
                Next
                .setFieldValue("glCompanies", skills.ToArray)
            End If
            ' prepImport succeeds only if none of the checks above added a row error.
            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Requires FirstName and LastName and, when present, checks RightLevel. For example, 3 or -1
    ''' gives "The value '3' in field 'Usage Level' is not a valid level", while a missing value
    ''' reads as 0 and passes.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation

            .required("FirstName")
            .required("LastName")
            If .columnExists("RightLevel") Then
                Dim k As Long = .getFieldValue("RightLevel", 0)
                If (k < 0 Or k > 2) Then
                    .addRowError("The value '" & CStr(k) & "' in field 'Usage Level' is not a valid level")
                End If
            End If
            Return Not .rowErrorsExist
        End With

    End Function

    ''' <summary>
    ''' Builds the suffix for a check-box change message. Old 1 and new 0 gives " was UnChecked"; a
    ''' rise or equal values give " was Checked".
    ''' </summary>
    Private Function formatCheckBoxMessage(ByRef oldVal As Integer, ByRef newVal As Integer) As String
        If u.OverrideBlank(oldVal, 0, "") > u.OverrideBlank(newVal, 0, "") Then
            Return " was UnChecked"
        Else
            Return " was Checked"
        End If
    End Function
#End Region

End Class
End Namespace
