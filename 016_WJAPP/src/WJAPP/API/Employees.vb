' Serves employee records over a REST-style API built on APIBase: GET reads, POST creates, PUT
' updates and DELETE removes. Reads go through an Employee module object created from companyKey
' and userKey, and generateEmployeeResponse reshapes the returned rows into camel-case fields with
' encrypted keys. POST and PUT take a batch in parms("array"); addEmployeeFields maps each
' record's API names onto internal column names, and an EDI employee import processes the result.
' DELETE sends each record to Employee.deleteData. No handler returns its result: each one writes
' to the inherited data, appendError, appendSuccess and setupResponse state.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Admin

Namespace WJAPP.API
''' <summary>
''' Handles one request per instance, and the overridden handler chosen by HTTP verb does the work;
''' path is set at construction and read only by getHandler.
''' </summary>
Public Class Employees
    Inherits APIBase

    ''' <summary>
    ''' The path is split on "/" later, and its last segment picks the GET branch, so it has to be
    ''' stored before getHandler runs.
    ''' </summary>
    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Picks the work from the last path segment, ignoring case: "search" runs a filtered lookup,
    ''' and any other segment lists every employee or loads a single one by employeeKey. For
    ''' example, "api/employees/Search" ends in "search" and takes the first branch.
    ''' </summary>
    Public Overrides Sub getHandler()
        ' Stays 0 unless a single employee is requested, and then it holds the decrypted key.
        Dim employeeKey As Long = 0

        ' CInt narrows both keys for the module constructor, so keys that do not fit an Integer
        ' raise an exception here.
        Dim dept As New Employee(CInt(companyKey), CInt(userKey))

        'create generic requestOBJ to send to WJAPI
        Dim params As New ASObject, requestObj As New RemoteObjectRequest(companyKey, userKey)
        ' The module reads its filters from the "parameters" entry, which is why every branch
        ' below writes into params rather than into requestObj.
        requestObj("parameters") = params

        'parse URL
        Dim parts As Array = u.OverrideBlank(path).Split("/"c)
        Dim response As ASObject = Nothing

        'based on the last url part, determine what functions to call
        Select Case parts(parts.Length - 1).ToLower

            ' The search branch sits outside the Try used by the other branch, so an exception
            ' thrown here is not turned into an "Unknown error" entry.
            Case "search"
                ' Needs at least one query-string key, otherwise the request is rejected with
                ' error -909. A request carrying only showInactive passes this check but sets no
                ' SearchBy.
                If request.QueryString.HasKeys Then
                    'by default, load active users only
                    params.Add("ShowInactive", u.OverrideBlank(request.QueryString("showInactive"), False))
                    If request.QueryString("name") IsNot Nothing AndAlso request.QueryString("name").Length > 0 Then
                        params.Add("SearchText", u.OverrideBlank(request.QueryString("name")))
                        params.Add("SearchBy", Employee.APISearchBy.Name)
                    End If
                    If request.QueryString("email") IsNot Nothing AndAlso request.QueryString("email").Length > 0 Then
                        ' Uses assignment instead of Add, so a SearchText already added for name
                        ' is replaced instead of clashing as a duplicate key.
                        params("SearchText") = u.OverrideBlank(request.QueryString("email"))
                        params("SearchBy") = Employee.APISearchBy.Email
                    End If
                    If request.QueryString("userId") IsNot Nothing AndAlso request.QueryString("userId").Length > 0 Then
                        params("SearchText") = u.OverrideBlank(request.QueryString("userId"))
                        params("SearchBy") = Employee.APISearchBy.UserID
                    End If

                    ' loadModule returns the employee rows under data("employees") and sets
                    ' dept.accessDenied when the caller lacks rights.
                    response = dept.loadModule(requestObj)

                    Dim dt As DataTable = response("data")("employees")
                    Dim contactList As New ArrayList
                    ' Denied access throws away whatever the module returned and reports error
                    ' -905 in its place.
                    If dept.accessDenied Then
                        response.Clear()
                        response.Add("error", responseErrors("-905", "adminEmployee"))
                        Call appendError(response)
                        Exit Sub
                    Else
                        ' An empty result becomes a 404 whose message names the criterion that was
                        ' used.
                        If dt.Rows.Count = 0 Then
                            Dim searchBy As String = ""
                            ' Turns the SearchBy enum back into a readable label for the not-found
                            ' message.
                            Select Case params("SearchBy")
                                Case Employee.APISearchBy.Email : searchBy = "Email"
                                Case Employee.APISearchBy.Name : searchBy = "Name"
                                Case Employee.APISearchBy.UserID : searchBy = "UserID"
                            End Select
                            response.Clear()
                            response.Add("error", "Employee with this " & searchBy & " cannot be found.")
                            Call appendError(response)
                            Call setupResponse(context, StatusCodes.NOT_FOUND)
                            Exit Sub
                        Else
                            ' Each row is converted with the False flag and then reshaped, so the
                            ' caller always gets a list, even when only one employee matches.
                            For Each dr As DataRow In dt.Rows
                                contactList.Add(generateEmployeeResponse(u.getASObjectFromDataRow(dr, False)))
                            Next
                            data.Add("employee", contactList)
                        End If
                    End If

                Else
                    ' Reached when the search URL carries no query string at all.
                    response = New ASObject
                    response.Add("error", responseErrors("-909", "adminEmployee"))
                    Call appendError(response)
                End If

            ' Covers every last segment except "search". With an employeeKey the caller gets one
            ' detailed employee object; without one, the caller gets a list of all employees
            ' filtered only by showInactive.
            Case Else
                ' Any exception in this branch is reported as "Unknown error" followed by its
                ' message, instead of propagating to the caller.
                Try
                    If u.OverrideBlank(request.QueryString("employeeKey")).Length > 0 Then

                        Dim allowedFields As New ArrayList({"entitykey", "ownercompanykey", "companykey"})

                        ' The incoming key is in the encrypted form that generateEmployeeResponse
                        ' hands out, so it is decrypted back to the numeric user key the module
                        ' expects.
                        employeeKey = Decrypt(request.QueryString("employeeKey"))
                        params("userKey") = employeeKey
                        ' loadEditModule returns several tables: the user row plus addresses,
                        ' services, GL companies, custom fields and a folder table.
                        response = dept.loadEditModule(requestObj)

                        If dept.accessDenied Then
                            response.Clear()
                            response.Add("error", responseErrors("-905", "adminEmployee"))
                            Call appendError(response)
                            Exit Sub
                        Else
                            ' Only the first user row is used. The related tables are attached to
                            ' it as lists so that generateEmployeeResponse can copy them into the
                            ' output.
                            Dim empObj As ASObject = u.getASObjectFromDataRow(response("data")("user").Rows(0))
                            Dim addresses As ArrayList = getArrayListFromDataTable(response("data")("addresses"))
                            empObj.Add("addresses", addresses)

                            Dim services As ArrayList = getArrayListFromDataTable(response("data")("services"))
                            empObj.Add("serviceList", services)

                            Dim glCompanies As ArrayList = getArrayListFromDataTable(response("data")("GLCompanies"))
                            empObj.Add("glCompanies", glCompanies)


                            ' CF goes through unchanged, and generateEmployeeResponse expands it
                            ' into individual fields only when the caller has the billing right.
                            Dim CF As ASObject = response("data")("CF")
                            empObj.Add("CF", CF)

                            ' Unlike the search and list paths, "employee" here holds a single
                            ' object, not a list.
                            data.Add("employee", generateEmployeeResponse(empObj))

                            ' cmFolder is added only when the table conversion gives back
                            ' something other than Nothing.
                            Dim tcmf As ArrayList = getArrayListFromDataTable(response("data")("tCMFolder"))
                            If tcmf IsNot Nothing Then Call data.Add("cmFolder", tcmf)

                        End If
                    Else

                        ' With no employeeKey, this lists employees, limited to active ones unless
                        ' showInactive is given.
                        params.Add("ShowInactive", u.OverrideBlank(request.QueryString("showInactive"), False))
                        params.Add("SearchText", "")

                        response = dept.loadModule(requestObj)

                        Dim dt As DataTable = response("data")("employees")
                        Dim employeeList As New ArrayList
                        If dept.accessDenied Then
                            response.Clear()
                            response.Add("error", responseErrors("-905", "adminEmployee"))
                            Call appendError(response)
                            Exit Sub
                        Else
                            For Each dr As DataRow In dt.Rows
                                Dim empObj As ASObject = u.getASObjectFromDataRow(dr, False)
                                ' The same CF object from the module result is attached to every
                                ' row, so each employee's custom fields are read from that one
                                ' shared structure.
                                empObj.Add("CF", response("data")("CF"))
                                employeeList.Add(generateEmployeeResponse(empObj))
                            Next
                            data.Add("employee", employeeList)
                        End If
                    End If
                Catch ex As Exception
                    Call appendError("Unknown error: " & ex.Message)
                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Creates employees in batches through the EDI employee import. It rejects more than 100
    ''' records with 429 and an empty batch with 400, before any record is processed.
    ''' </summary>
    Public Overrides Sub postHandler()


        ' A single importer serves the whole batch, and ProcessData is called once per record.
        Dim imp As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Employees, companyKey, userKey)

        Dim data As New ASObject
        Dim res As New ASObject
        Dim resArr As New ASObject

        If parms("array").Length > 100 Then
            resArr.Clear()
            resArr.Add("error", responseErrors("-900", "adminEmployee"))
            Call appendError(resArr)
            Call setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub

        ElseIf parms("array").Length = 0 Then
            resArr.Clear()
            resArr.Add("error", responseErrors("-901", "adminEmployee"))
            Call appendError(resArr)
            Call setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Exit Sub

        Else

            ' Records are independent: a failing record adds an error entry and the loop goes on
            ' to the next one.
            For Each record In parms("array")

                ' Fresh objects each time round, so a record's result never carries fields left
                ' over from the previous record.
                resArr = New ASObject
                res = New ASObject

                data = New ASObject

                addEmployeeFields(data, record)

                ' Called without the second argument. PUT passes True, and that is the only
                ' difference between the two handlers.
                res = imp.ProcessData(data)

                ' When the import reports a UserKey, it is returned encrypted as employeeKey, even
                ' if the record also has errors.
                If res.ContainsKey("UserKey") Then resArr.Add("employeeKey", Encrypt(res("UserKey")))

                If res.ContainsKey("errors") Then
                    ' gridKey is copied from the record so that the error can be matched to the
                    ' caller's row.
                    If u.OverrideBlank(record("gridKey")).Length > 0 Then gridKey = record("gridKey")
                    resArr.Add("error", responseErrors(res, "adminEmployee", APIBase.StatusCodes.BAD_REQUEST))
                    Call appendError(resArr)
                Else
                    ' On success the original request record is echoed back, not the stored
                    ' values.
                    resArr.Add("data", record)
                    Call appendSuccess(resArr)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Same flow and limits as postHandler, except that ProcessData gets True as its second
    ''' argument.
    ''' </summary>
    Public Overrides Sub putHandler()

        Dim imp As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Employees, companyKey, userKey)

        Dim data As New ASObject
        Dim res As New ASObject
        Dim resArr As New ASObject

        If parms("array").Length > 100 Then
            resArr.Clear()
            resArr.Add("error", responseErrors("-900", "adminEmployee"))
            Call appendError(resArr)
            Call setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            resArr.Clear()
            resArr.Add("error", responseErrors("-901", "adminEmployee"))
            Call appendError(resArr)
            Call setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Exit Sub

        Else

            For Each record In parms("array")

                resArr = New ASObject
                res = New ASObject

                data = New ASObject

                addEmployeeFields(data, record)

                res = imp.ProcessData(data, True)

                If res.ContainsKey("UserKey") Then resArr.Add("employeeKey", Encrypt(res("UserKey")))

                If res.ContainsKey("errors") Then
                    If u.OverrideBlank(record("gridKey")).Length > 0 Then gridKey = record("gridKey")
                    resArr.Add("error", responseErrors(res, "adminEmployee", APIBase.StatusCodes.BAD_REQUEST))
                    Call appendError(resArr)
                Else
                    resArr.Add("data", record)
                    Call appendSuccess(resArr)
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Deletes employees one at a time through the Employee module. It uses the same 1-to-100 batch
    ''' limits as the other write handlers, and each record's outcome is reported separately.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        Dim dept As New Employee(CInt(companyKey), CInt(userKey))

        'create generic requestOBJ to send to WJAPI
        Dim params As New ASObject, requestObj As New ASObject
        ' A plain ASObject is used here, not RemoteObjectRequest; only its "parameters" entry is
        ' filled in.
        requestObj.Add("parameters", params)

        Dim res As ASObject, resArr As New ASObject

        If parms("array").Length > 100 Then
            resArr.Clear()
            resArr.Add("error", responseErrors("-900", "adminEmployee"))
            Call appendError(resArr)
            Call setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub

        ElseIf parms("array").Length = 0 Then
            resArr.Clear()
            resArr.Add("error", responseErrors("-901", "adminEmployee"))
            Call appendError(resArr)
            Call setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Exit Sub
        Else
            For Each record In parms("array")

                ' resArr and params are reused and cleared each time round instead of being
                ' recreated.
                resArr.Clear()
                params.Clear()

                ' Each record names its target by the encrypted employeeKey, which is decrypted to
                ' the user key that deleteData expects.
                params.Add("userKey", Decrypt(u.OverrideBlank(record("employeeKey"))))

                res = dept.deleteData(requestObj)

                ' The key is echoed back exactly as the caller sent it, still encrypted.
                resArr.Add("employeeKey", record("employeeKey"))

                ' errorsExist is checked before accessDenied, so a record with both flags is
                ' reported as an error. Denied access is reported as a warning, but still through
                ' appendError.
                If dept.errorsExist Then
                    resArr.Add("error", responseErrors(res, "adminEmployee", APIBase.StatusCodes.BAD_REQUEST))
                    Call appendError(resArr)
                ElseIf dept.accessDenied Then
                    resArr.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
                    Call appendError(resArr)
                Else
                    Call appendSuccess(resArr)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps one employee's internal column names to the API's camel-case names. Most values pass
    ''' through OverrideBlank, and date fields also pass through isoDate.
    ''' </summary>
    Private Function generateEmployeeResponse(ByVal Employee As ASObject) As ASObject

        Dim EmployeeResponse As New ASObject
        ' Rights are loaded for the calling user, not for the employee, and decide below whether
        ' custom fields are exposed.
        Dim Rights As New GALTEVIO.Framework.Rights(userKey, True)

        ' The user key leaves the API only in encrypted form, and that form is what getHandler and
        ' deleteHandler decrypt.
        EmployeeResponse.Add("employeeKey", Encrypt(Employee("UserKey")))
        EmployeeResponse.Add("firstName", u.OverrideBlank(Employee("FirstName")))
        EmployeeResponse.Add("lastName", u.OverrideBlank(Employee("LastName")))
        EmployeeResponse.Add("employeeFullName", u.OverrideBlank(Employee("EmployeeFullName")))
        EmployeeResponse.Add("title", u.OverrideBlank(Employee("Title")))
        EmployeeResponse.Add("phone", u.OverrideBlank(Employee("Phone1")))
        EmployeeResponse.Add("cell", u.OverrideBlank(Employee("Cell")))
        EmployeeResponse.Add("fax", u.OverrideBlank(Employee("Fax")))
        EmployeeResponse.Add("email", u.OverrideBlank(Employee("Email")))
        EmployeeResponse.Add("active", u.OverrideBlank(Employee("Active")))
        EmployeeResponse.Add("systemID", u.OverrideBlank(Employee("SystemID")))
        EmployeeResponse.Add("defaultServiceCode", u.OverrideBlank(Employee("DefaultService")))
        ' Birthday, hire date and deactivation date are all formatted by isoDate after the blank
        ' check.
        EmployeeResponse.Add("birthday", isoDate(u.OverrideBlank(Employee("Birthday"))))
        EmployeeResponse.Add("inOutStatus", u.OverrideBlank(Employee("InOutStatus")))
        EmployeeResponse.Add("supervisorName", u.OverrideBlank(Employee("SupervisorName")))
        EmployeeResponse.Add("vendorCost", u.OverrideBlank(Employee("VendorCost")))
        EmployeeResponse.Add("requireMinHoursPerWeek", u.OverrideBlank(Employee("RequireMinHoursPerWeek")))
        EmployeeResponse.Add("minHoursPerWeek", u.OverrideBlank(Employee("MinHoursPerWeek")))
        ' MonthlyCost is the only value passed through OverrideNull instead of OverrideBlank.
        EmployeeResponse.Add("monthlyCost", u.OverrideNull(Employee("MonthlyCost")))
        ' SSOAuthenticationOff is returned under two names, doNotUseSSO and sSOAuthenticationOff.
        EmployeeResponse.Add("doNotUseSSO", u.OverrideBlank(Employee("SSOAuthenticationOff")))
        EmployeeResponse.Add("sSOAuthenticationOff", u.OverrideBlank(Employee("SSOAuthenticationOff")))
        EmployeeResponse.Add("securityGroup", u.OverrideBlank(Employee("SecurityGroup")))
        EmployeeResponse.Add("contractor", u.OverrideBlank(Employee("Contractor")))
        EmployeeResponse.Add("userID", u.OverrideBlank(Employee("UserID")))
        EmployeeResponse.Add("timeApprover", u.OverrideBlank(Employee("TimeApproverName")))
        EmployeeResponse.Add("expenseApprover", u.OverrideBlank(Employee("ExpenseApproverName")))
        EmployeeResponse.Add("billableRate", u.OverrideBlank(Employee("HourlyRate")))
        EmployeeResponse.Add("hourlyCost", u.OverrideBlank(Employee("HourlyCost")))
        EmployeeResponse.Add("hireDate", isoDate(u.OverrideBlank(Employee("DateHired"))))
        EmployeeResponse.Add("deactivatedDate", isoDate(u.OverrideBlank(Employee("DateDeactivated"))))
        EmployeeResponse.Add("defaultGLCompanyID", u.OverrideBlank(Employee("DefaultGLCompanyID")))
        EmployeeResponse.Add("defaultGLCompanyName", u.OverrideBlank(Employee("DefaultGLCompanyName")))
        EmployeeResponse.Add("defaultCalendarColor", u.OverrideBlank(Employee("DefaultCalendarColor")))

        ' The vendor key, ID and name are written by the inherited setLegacyVendorResponseFields,
        ' not mapped one by one here.
        setLegacyVendorResponseFields(EmployeeResponse, Employee("VendorKey"), Employee("VendorID"), Employee("VendorName"))

        ' VB's And does not short-circuit, so hasRight is evaluated even when CF is Nothing.
        ' Custom fields are added only when both conditions hold.
        If Employee("CF") IsNot Nothing And Rights.hasRight("user_billing", True) Then
            EmployeeResponse.Add("CF", Employee("CF"))
            ' Each field definition that has a QualifiedFieldName becomes a top-level key. Its
            ' value is looked up as "f" followed by FieldDefKey, so FieldDefKey 12 reads
            ' CF("values")("f12").
            For Each field In Employee("CF")("fields")
                If u.OverrideBlank(field("QualifiedFieldName")).Length > 0 Then EmployeeResponse.Add(field("QualifiedFieldName"), u.OverrideBlank(Employee("CF")("values")("f" & field("FieldDefKey"))))
            Next
        End If

        ' Addresses, services and GL companies exist only on the single-employee path, so on list
        ' and search results these keys are left out.
        If u.OverrideBlank(Employee("addresses")).Length > 0 Then Call EmployeeResponse.Add("addresses", Employee("addresses"))

        If u.OverrideBlank(Employee("serviceList")).Length > 0 Then Call EmployeeResponse.Add("serviceList", Employee("serviceList"))

        If u.OverrideBlank(Employee("glCompanies")).Length > 0 Then Call EmployeeResponse.Add("glCompanies", Employee("glCompanies"))

        Return EmployeeResponse

    End Function


    ''' <summary>
    ''' Copies a request record into the field names the EDI import expects: each call pairs an
    ''' internal name (dest) with an API name (src). Several internal fields are fed from two API
    ''' names, a plain one and a "Key" one passed with True, and both calls run in the order shown.
    ''' </summary>
    Private Sub addEmployeeFields(ByVal dest As ASObject, ByVal src As ASObject)
        ' isImport is taken from the inherited handler state, the same for every record.
        dest("isImport") = isImport

        addField(dest, src, "UserKey", "employeeKey", True)
        addField(dest, src, "FirstName", "firstName")
        addField(dest, src, "MiddleName", "middleName")
        addField(dest, src, "LastName", "lastName")
        addField(dest, src, "Salutation", "salutation")
        addField(dest, src, "Title", "title")
        addField(dest, src, "DateHired", "dateHired")
        addField(dest, src, "TitleKey", "billingTitleID")
        addField(dest, src, "TitleKey", "billingTitleKey", True)
        addField(dest, src, "OfficeKey", "office")
        addField(dest, src, "OfficeKey", "officeKey", True)
        addField(dest, src, "DepartmentKey", "department")
        addField(dest, src, "DepartmentKey", "departmentKey", True)
        addField(dest, src, "SSOAuthenticationOff", "doNotUseSSO")
        addField(dest, src, "Supervisor", "supervisor")
        addField(dest, src, "SupervisorKey", "supervisorName")
        addField(dest, src, "TimeZoneIndex", "timeZoneIndex")
        addField(dest, src, "SystemID", "systemID")
        addField(dest, src, "DefaultCalendarColor", "defaultCalendarColor")

        addField(dest, src, "Phone1", "phone")
        addField(dest, src, "Phone2", "phone2")
        addField(dest, src, "Cell", "cell")
        addField(dest, src, "Fax", "fax")
        addField(dest, src, "Pager", "pager")
        addField(dest, src, "Email", "email")
        addField(dest, src, "Assistant", "assistant")
        addField(dest, src, "AssistantPhone", "assistantPhone")
        addField(dest, src, "AssistantEmail", "assistantEmail")

        addField(dest, src, "Birthday", "birthday")
        addField(dest, src, "SpouseName", "spouseName")
        addField(dest, src, "Children", "children")
        addField(dest, src, "Anniversary", "anniversary")
        addField(dest, src, "Hobbies", "hobbies")
        addField(dest, src, "Comments", "comments")

        addField(dest, src, "RateLevel", "rateLevel")
        addField(dest, src, "HourlyCost", "hourlyCost")
        addField(dest, src, "MonthlyCost", "monthlyCost")
        addField(dest, src, "HourlyRate", "hourlyRate")

        addField(dest, src, "TimeApprover", "timeApprover")
        addField(dest, src, "ExpenseApprover", "expenseApprover")
        addField(dest, src, "CreditCardApprover", "creditCardApprover")
        addField(dest, src, "CalendarApprover", "calendarApprover")
        addField(dest, src, "BackupApprover", "backupApprover")
        addField(dest, src, "TimesheetRequired", "timesheetRequired")
        addField(dest, src, "RequireUserTimeDetails", "requireUserTimeDetails")
        addField(dest, src, "RequireMinimumHours", "requireMinimumHours")
        addField(dest, src, "RequireMinHoursPerWeek", "requireMinHoursPerWeek")
        addField(dest, src, "HoursMonday", "hoursMonday")
        addField(dest, src, "HoursTuesday", "hoursTuesday")
        addField(dest, src, "HoursWednesday", "hoursWednesday")
        addField(dest, src, "HoursThursday", "hoursThursday")
        addField(dest, src, "HoursFriday", "hoursFriday")
        addField(dest, src, "HoursSaturday", "hoursSaturday")
        addField(dest, src, "HoursSunday", "hoursSunday")
        addField(dest, src, "MinHoursPerWeek", "minHoursPerWeek")

        addField(dest, src, "UserID", "userID")
        ' The API's "password" field goes into NewPassword.
        addField(dest, src, "NewPassword", "password")
        addField(dest, src, "SecurityGroupKey", "securityGroup")
        addField(dest, src, "SecurityGroupKey", "securityGroupKey", True)
        addField(dest, src, "Active", "active")
        addField(dest, src, "Locked", "locked")
        addField(dest, src, "SubscribeDiary", "subscribeDiary")
        addField(dest, src, "SubscribeToDo", "subscribeToDo")
        addField(dest, src, "subscribeFileUpload", "subscribeFileUpload")
        addField(dest, src, "DeliverableReviewer", "deliverableReviewer")
        addField(dest, src, "DeliverableNotify", "deliverableNotify")

        addField(dest, src, "VendorCost", "vendorCost")

        addField(dest, src, "PersonalWorkAddress1", "personalWorkAddress1")
        addField(dest, src, "PersonalWorkAddress2", "personalWorkAddress2")
        addField(dest, src, "PersonalWorkAddress3", "personalWorkAddress3")
        addField(dest, src, "PersonalWorkCity", "personalWorkCity")
        addField(dest, src, "PersonalWorkState", "personalWorkState")
        addField(dest, src, "PersonalWorkPostalCode", "personalWorkPostalCode")
        addField(dest, src, "PersonalWorkCountry", "personalWorkCountry")

        addField(dest, src, "HomeAddress1", "homeAddress1")
        addField(dest, src, "HomeAddress2", "homeAddress2")
        addField(dest, src, "HomeAddress3", "homeAddress3")
        addField(dest, src, "HomeCity", "homeCity")
        addField(dest, src, "HomeState", "homeState")
        addField(dest, src, "HomePostalCode", "homePostalCode")
        addField(dest, src, "HomeCountry", "homeCountry")

        addField(dest, src, "OtherAddress1", "otherAddress1")
        addField(dest, src, "OtherAddress2", "otherAddress2")
        addField(dest, src, "OtherAddress3", "otherAddress3")
        addField(dest, src, "OtherCity", "otherCity")
        addField(dest, src, "OtherState", "otherState")
        addField(dest, src, "OtherPostalCode", "otherPostalCode")
        addField(dest, src, "OtherCountry", "otherCountry")

        addField(dest, src, "VendorKey", "vendorID")
        addField(dest, src, "VendorKey", "vendorKey", True)
        addField(dest, src, "POLimit", "poLimit")
        addField(dest, src, "IOLimit", "ioLimit")
        addField(dest, src, "BCLimit", "bcLimit")
        addField(dest, src, "GLCompanyKey", "defaultGLCompany")
        addField(dest, src, "GLCompanyKey", "defaultGLCompanyKey", True)
        addField(dest, src, "Services", "services")
        addField(dest, src, "DefaultServiceKey", "defaultService")
        addField(dest, src, "GLCompanies", "glCompanies")

        addField(dest, src, "InOutStatus", "inOutStatus")
        addField(dest, src, "InOutNotes", "inOutNotes")
        addField(dest, src, "OvertimeCost", "overtimeCost")
        addField(dest, src, "OvertimeVendorCost", "overtimeVendorCost")

        addField(dest, src, "Contractor", "contractor")

        ' Custom fields are added from the record's "CF" entry, using the "Employees" entity and
        ' the "CF_General_" prefix.
        addCustomFields("Employees", "CF_General_", dest, src, "CF", "CustomFieldKey")

    End Sub

End Class
End Namespace
