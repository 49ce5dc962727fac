' Builds and runs a project budget analysis report from query-string filters, and holds the
' parsing helpers that turn user text into the codes and keys the report options use.
' getProjectBudgetAnalysis reads each filter and resolves names to keys through the ag validators.
' It collects every failure into one pipe-joined message with a hasError flag instead of stopping
' at the first one. The report definition is loaded by layout key before any filter is checked.
' That definition and the options object then go into one RemoteObjectRequest, which runListing
' receives only when no check failed. The Set...Keys subs turn comma-separated IDs into
' deduplicated pipe-joined key strings.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework.Platinum
Namespace WJAPP.API
    Partial Public Class Reports
        Inherits APIBase
        Public Function getProjectBudgetAnalysis() As ASObject
            ' Each parameter is read with a fallback so later code can test Length rather than
            ' Nothing; most fall back to String.Empty, which the checks below treat as "filter not
            ' supplied".
            Dim Layout As String = u.OverrideBlank(request.QueryString("layout"), String.Empty)
            Dim ProjectNumber As String = u.OverrideBlank(request.QueryString("projectNumber"), String.Empty)
            Dim DateRangeName As String = u.OverrideBlank(request.QueryString("dateRangeName"), String.Empty)
            ' Start and end dates fall back to fixed values, so validDate always has a non-empty
            ' value to check and both options are set whenever those values pass.
            Dim StartDate As String = u.OverrideBlank(request.QueryString("startDate"), "1900-01-02T00:00:00")
            Dim EndDate As String = u.OverrideBlank(request.QueryString("endDate"), "2079-01-01T00:00:00")
            ' The *Key variables receive each lookup's result; the code treats a key greater than
            ' 0 as a match, with the date range as the one exception.
            Dim ProjectKey As Int64 = 0
            Dim DateRangeKey As Int64 = 0
            Dim FirstMonth As Integer = u.OverrideBlank(rights.Pref("FirstMonth"), 1, "")
            Dim LimitPOA As String = u.OverrideBlank(request.QueryString("limitPOA"), String.Empty)
            Dim LimitPOAValue As Int16 = 0
            Dim GLCompany As String = u.OverrideBlank(request.QueryString("glCompany"), String.Empty)
            Dim GLCompanyKey As Int64 = 0
            Dim CompanyType As String = u.OverrideBlank(request.QueryString("companyType"), String.Empty)
            Dim CompanyTypeKey As Int64 = 0
            Dim Office As String = u.OverrideBlank(request.QueryString("offices"), String.Empty)
            Dim OfficeKey As Int64 = 0
            Dim PlanningNumber As String = u.OverrideBlank(request.QueryString("planningNumber"), String.Empty)
            Dim PlanningProjectKey As Int64 = 0
            Dim ProjectType As String = u.OverrideBlank(request.QueryString("projectTypes"), String.Empty)
            Dim ProjectTypeKey As Int64 = 0
            Dim TeamName As String = u.OverrideBlank(request.QueryString("teamName"), String.Empty)
            Dim TeamKey As Int64 = 0
            Dim ProjectStatus As String = u.OverrideBlank(request.QueryString("projectStatuss"), String.Empty)
            Dim ProjectStatusKey As Int64 = 0
            Dim ProjectBillingStatus As String = u.OverrideBlank(request.QueryString("projectBillings"), String.Empty)
            Dim ProjectBillingStatusKey As Int64 = 0
            Dim BillingGroupName As String = u.OverrideBlank(request.QueryString("billingGroup"), String.Empty)
            ' billingGroup is the value that gets validated; billingGroupName is only a display
            ' label, copied into the options when the group resolves.
            Dim BillingGroupNameDisplay As String = u.OverrideBlank(request.QueryString("billingGroupName"), String.Empty)

            Dim BillingGroupKey As Int64 = 0
            Dim ProjectHasBW As String = u.OverrideBlank(request.QueryString("projectHasBW"), String.Empty)
            Dim ProjectHasBWValue As Short = 0
            ' Active falls back to "-1", which validActive passes through unchanged, so the Active
            ' option is -1 when the caller omits the parameter.
            Dim Active As String = u.OverrideBlank(request.QueryString("active"), "-1")
            Dim ActiveValue As Short = -1
            ' NotClosed reads the same "active" parameter as Active but falls back to "0"; its
            ' result is stored under the Closed option.
            Dim NotClosed As String = u.OverrideBlank(request.QueryString("active"), "0")
            Dim ClosedValue As Short = 0
            Dim NotClosedBefore As String = u.OverrideBlank(request.QueryString("notClosedBefore"), String.Empty)
            Dim Currency As String = u.OverrideBlank(request.QueryString("CurrencyID"), String.Empty)
            Dim CurrencyID As Int64 = 0
            Dim ParentCompanyName As String = u.OverrideBlank(request.QueryString("parentCompany"), String.Empty)
            Dim ParentCompanyKey As Int64 = 0
            Dim ClientNames As String = u.OverrideBlank(request.QueryString("clientNames"), String.Empty)
            Dim ClientKeys As Int64 = 0

            Dim CampaignID As String = u.OverrideBlank(request.QueryString("campaignID"), String.Empty)
            Dim CampaignKey As Int64 = 0
            Dim activeCO As String = u.OverrideBlank(request.QueryString("activeCO"), "0")
            Dim activeCOValue As Short = 0
            Dim AccountManagerNames As String = u.OverrideBlank(request.QueryString("accountManagers"), String.Empty)
            Dim AccountManagerKeys As Int64 = 0
            Dim ProjectManagerNames As String = u.OverrideBlank(request.QueryString("projectManagers"), String.Empty)
            Dim ProjectManagerKeys As Int64 = 0
            Dim BillingManagerName As String = u.OverrideBlank(request.QueryString("sBillingManagerName"), String.Empty)
            Dim BillingManagerKey As Int64 = 0
            Dim DivisionName As String = u.OverrideBlank(request.QueryString("divisionName"), String.Empty)
            Dim DivisionNameKey As Int64
            Dim ProductName As String = u.OverrideBlank(request.QueryString("productName"), String.Empty)
            Dim ProductNameKey As Int64
            Dim LayoutKey As Int64 = 0

            ' One pipe character separates messages in the error text, the same character callers
            ' use to separate values inside the list-style parameters.
            Dim delimeter As String = "|"
            ' Only filters that were supplied and resolved are added here; the report manager
            ' receives these entries under the names used below.
            Dim dynamicOptions As New ASObject
            'These values will be put in the report object before running the report
            Dim hasError As Boolean = False
            Dim message As String = String.Empty
            'set the layout
            If Layout.Length > 0 Then
                LayoutKey = getReportKeyByName(Layout)
                If LayoutKey > 0 Then
                    dynamicOptions("reportKey") = LayoutKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & Layout & "' in field layout is not valid"
                    hasError = True
                End If
            Else
                If message.Length > 0 Then message = message & delimeter
                message = message & "The field layout is required"
                hasError = True
            End If
            ' The report definition is loaded even when the layout check failed, in which case
            ' reportKey is sent as 0; the loaded object is later added to the same request as
            ' "report".
            Dim rptMgr As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            ' Clearing first leaves reportKey as the only parameter for loadReport; the same
            ' request later carries dynamicOptions and report into runListing.
            ro.clearParams()
            ro.addParam("reportKey", LayoutKey)
            ' Retrieve the Report
            Dim rpt As ASObject = rptMgr.loadReport(ro)
            loadReport(rpt)

            If ProjectNumber.Length > 0 Then
                ' ValidProjectNumber yields a key above 0 on a match; 0 or less rejects the value
                ' and appends a message.
                ProjectKey = ag.ValidProjectNumber(companyKey, ProjectNumber, -1, 0)
                If ProjectKey > 0 Then
                    dynamicOptions("ProjectKey") = ProjectKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & ProjectNumber & "' in field Project Number is not valid"
                    hasError = True
                End If
            End If
            If DateRangeName.Length > 0 Then
                DateRangeKey = validDateRangeName(DateRangeName)
                ' The threshold here is -2 because validDateRangeName returns -1 for "custom" and
                ' 0 for "all", both accepted, and -2 only for an unknown name; for example "This
                ' Month" lowercases to "this month" and stores 4.
                If DateRangeKey > -2 Then
                    dynamicOptions("DateRangeKey") = DateRangeKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & DateRangeName & "' in field Date Range Name is not valid"
                    hasError = True
                End If
            End If

            ' Start and end dates are checked on every call, not only when supplied, because their
            ' fallbacks always give them a value.
            If validDate(StartDate) Then
                dynamicOptions("StartDate") = StartDate
            Else
                If message.Length > 0 Then message = message & delimeter
                message = message & "The value '" & StartDate & "' in field startDate is not valid"
                hasError = True
            End If
            If validDate(EndDate) Then
                dynamicOptions("EndDate") = EndDate
            Else
                If message.Length > 0 Then message = message & delimeter
                message = message & "The value '" & EndDate & "' in field endDate is not valid"
                hasError = True
            End If

            If ProjectHasBW.Length > 0 Then
                ' ValidBoolean with an override of 0 yields 1 for "true", "1" or "yes" in any case
                ' and 0 for anything else, so this flag never raises an error.
                dynamicOptions("ProjectHasBudgetWarning") = ValidBoolean(ProjectHasBW, 0)
            End If
            If GLCompany.Length > 0 Then
                GLCompanyKey = ag.ValidGLCompanyName(companyKey, GLCompany, -1)
                If GLCompanyKey > 0 Then
                    dynamicOptions("GLCompanyKey") = GLCompanyKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & GLCompany & "' in field Gl Company Name is not valid"
                    hasError = True
                End If
            End If

            If Office.Length > 0 Then
                ' Multi-value pattern: split on "|", resolve each element, and collect the keys; a
                ' failing element adds a message that quotes the whole input, not just that
                ' element, and sets hasError.
                Dim OfficeArray() As String = Office.Split("|")
                Dim OfficeKeyList As New List(Of Int64)
                For i As Integer = 0 To OfficeArray.Length - 1
                    OfficeKey = ag.ValidOffice(companyKey, OfficeArray(i), -1)
                    If OfficeKey > 0 Then
                        OfficeKeyList.Add(OfficeKey)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & Office & "' in field office is not valid"
                        hasError = True

                    End If
                Next

                ' The test reads the cumulative flag, so an invalid earlier field also keeps
                ' OfficeKeys out of the options; the report is not run in that case anyway.
                If Not hasError Then dynamicOptions("OfficeKeys") = getCommaSeparatedList(OfficeKeyList)

            End If
            If PlanningNumber.Length > 0 Then
                ' The planning number uses the same project-number lookup as ProjectNumber, and
                ' its failure message also names the Project Number field.
                PlanningProjectKey = ag.ValidProjectNumber(companyKey, PlanningNumber,-1,0)
                If PlanningProjectKey > 0 Then
                    dynamicOptions("PlanningProjectKey") = PlanningProjectKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & PlanningNumber & "' in field Project Number is not valid"
                    hasError = True
                End If
            End If
            If ProjectType.Length > 0 Then
                Dim ProjectTypeArray() As String = ProjectType.Split("|")
                Dim ProjectTypeKeyList As New List(Of Int64)
                For i As Integer = 0 To ProjectTypeArray.Length - 1
                    ProjectTypeKey = ag.validProjectType(companyKey, ProjectTypeArray(i), -1)
                    If ProjectTypeKey > 0 Then
                        ProjectTypeKeyList.Add(ProjectTypeKey)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & ProjectType & "' in field Project Type is not valid"
                        hasError = True

                    End If
                Next

                ' The list of resolved type keys is stored under the singular name ProjectTypeKey.
                If Not hasError Then dynamicOptions("ProjectTypeKey") = getCommaSeparatedList(ProjectTypeKeyList)

            End If
            If TeamName.Length > 0 Then
                TeamKey = ag.ValidTeamName(companyKey, TeamName, -1)
                If TeamKey > 0 Then
                    dynamicOptions("TeamKey") = TeamKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & TeamName & "' in field Team Name is not valid"
                    hasError = True
                End If
            End If
            If ProjectStatus.Length > 0 Then
                Dim ProjectStatusArray() As String = ProjectStatus.Split("|")
                Dim ProjectStatusKeyList As New List(Of Int64)
                For i As Integer = 0 To ProjectStatusArray.Length - 1
                    ProjectStatusKey = ag.validProjectStatus(companyKey, ProjectStatusArray(i), -1)
                    If ProjectStatusKey > 0 Then
                        ProjectStatusKeyList.Add(ProjectStatusKey)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & ProjectStatus & "' in field Project Status is not valid"
                        hasError = True

                    End If
                Next

                If Not hasError Then dynamicOptions("ProjectStatusKeys") = getCommaSeparatedList(ProjectStatusKeyList)

            End If

            If ProjectBillingStatus.Length > 0 Then
                Dim ProjectBillingStatusArray() As String = ProjectBillingStatus.Split("|")
                Dim ProjectBillingStatusKeyList As New List(Of Int64)
                For i As Integer = 0 To ProjectBillingStatusArray.Length - 1
                    ProjectBillingStatusKey = ag.validProjectBillingStatus(companyKey, ProjectBillingStatusArray(i), -1)
                    If ProjectBillingStatusKey > 0 Then
                        ProjectBillingStatusKeyList.Add(ProjectBillingStatusKey)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & ProjectBillingStatus & "' in field Project Billing Status is not valid"
                        hasError = True

                    End If
                Next

                If Not hasError Then dynamicOptions("ProjectBillingStatusKeys") = getCommaSeparatedList(ProjectBillingStatusKeyList)

            End If
       
            If BillingGroupName.Length > 0 Then
                ' On a match, the separate display label is stored next to the key whatever its
                ' content, including an empty string.
                BillingGroupKey = ag.ValidBillingGroup(companyKey, BillingGroupName, 1, -1, 0, 0, "transactions")
                If BillingGroupKey > 0 Then
                    dynamicOptions("BillingGroupKey") = BillingGroupKey
                    dynamicOptions("BillingGroupName") = BillingGroupNameDisplay
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & BillingGroupName & "' in field Billing Group Name is not valid"
                    hasError = True
                End If
            End If
            If LimitPOA.Length > 0 Then
                ' LimitPOA follows the same 1-or-0 conversion as the budget-warning flag and
                ' likewise cannot fail.
                dynamicOptions("LimitProjectsOnActivty") = ValidBoolean(LimitPOA, 0)
            End If
            If Active.Length > 0 Then
                ' The "-1" fallback makes Active always present; validActive maps "-1", "1" and
                ' "0" literally and turns any other text into 1 or 0.
                dynamicOptions("Active") = validActive(Active)
            End If
            If NotClosed.Length > 0 Then
                ' Because NotClosed falls back to "0", Closed is always set, to 0 when the active
                ' parameter is absent.
                dynamicOptions("Closed") = validActive(NotClosed)
            End If
            If NotClosedBefore.Length > 0 Then
                ' Unlike the start and end dates, NotClosedBefore is checked only when supplied,
                ' since it has no fallback.
                If validDate(NotClosedBefore) Then
                    dynamicOptions("NotClosedBefore") = NotClosedBefore
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & NotClosedBefore & "' in field Not Closed Before Date is not valid"
                    hasError = True
                End If
            End If
            If Currency.Length > 0 Then
                ' The currency value is passed through as text with no lookup, so it can never add
                ' an error.
                dynamicOptions("CurrencyID") = Currency
            End If
            If ParentCompanyName.Length > 0 Then
                ' The parent company and each client name resolve through ValidClient with the
                ' same arguments; the parent goes under ParentClientKey.
                ParentCompanyKey = ag.ValidClient(companyKey, ParentCompanyName, 0, -1)
                If ParentCompanyKey > 0 Then
                    dynamicOptions("ParentClientKey") = ParentCompanyKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & ParentCompanyName & "' in field Parent Company Name is not valid"
                    hasError = True
                End If
            End If
            If ClientNames.Length > 0 Then
                Dim ClientArray() As String = ClientNames.Split("|")
                Dim ClientKeyList As New List(Of Int64)
                For i As Integer = 0 To ClientArray.Length - 1
                    ClientKeys = ag.ValidClient(companyKey, ClientArray(i), 0, -1)
                    If ClientKeys > 0 Then
                        ClientKeyList.Add(ClientKeys)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & ClientNames & "' in field Client Names is not valid"
                        hasError = True

                    End If
                Next

                If Not hasError Then dynamicOptions("ClientKeys") = getCommaSeparatedList(ClientKeyList)

            End If

            If CampaignID.Length > 0 Then
                CampaignKey = ag.ValidCampaign(companyKey, 0, CampaignID, 0, -1)
                ' "all campaigns" in any case is accepted even when the lookup returns 0 or less,
                ' and whatever key came back is stored.
                If CampaignKey > 0 Or CampaignID.ToLower() = "all campaigns" Then
                    dynamicOptions("CampaignKey") = CampaignKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & CampaignID & "' in field Campaign ID is not valid"
                    hasError = True
                End If
            End If
            If activeCO.Length > 0 Then
                ' activeCO falls back to "0", so ActiveCampaignsOnly is always present and is 0
                ' unless the caller sends a true spelling.
                dynamicOptions("ActiveCampaignsOnly") = ValidBoolean(activeCO, 0)
            End If
            If DivisionName.Length > 0 Then
                DivisionNameKey = ag.validClientDivisionName(companyKey, DivisionName, -1)
                If DivisionNameKey > 0 Then
                    dynamicOptions("ClientDivisionKey") = DivisionNameKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & DivisionName & "' in field Client Division is not valid"
                    hasError = True
                End If
            End If
            If ProductName.Length > 0 Then
                ProductNameKey = ag.validClientProductName(companyKey, ProductName, -1)
                If ProductNameKey > 0 Then
                    dynamicOptions("ClientProductKey") = ProductNameKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & ProductName & "' in field Client Products is not valid"
                    hasError = True
                End If
            End If
            If AccountManagerNames.Length > 0 Then
                Dim AMArray() As String = AccountManagerNames.Split("|")
                Dim AMKeyList As New List(Of Int64)
                For i As Integer = 0 To AMArray.Length - 1
                    ' Account managers, project managers and the billing manager all resolve
                    ' through validUser with the same trailing arguments, one name at a time.
                    AccountManagerKeys = ag.validUser(companyKey, AMArray(i), Nothing, -1, 0)
                    If AccountManagerKeys > 0 Then
                        AMKeyList.Add(AccountManagerKeys)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & AccountManagerNames & "' in field Account Manager Names is not valid"
                        hasError = True
                    End If
                Next
                If Not hasError Then dynamicOptions("AccountManagerKeys") = getCommaSeparatedList(AMKeyList)
            End If
            If ProjectManagerNames.Length > 0 Then
                Dim PMArray() As String = ProjectManagerNames.Split("|")
                Dim PMKeyList As New List(Of Int64)
                For i As Integer = 0 To PMArray.Length - 1
                    ProjectManagerKeys = ag.validUser(companyKey, PMArray(i), Nothing, -1, 0)
                    If ProjectManagerKeys > 0 Then
                        PMKeyList.Add(ProjectManagerKeys)
                    Else
                        If message.Length > 0 Then message = message & delimeter
                        message = message & "The value '" & ProjectManagerNames & "' in field Project Manager Names is not valid"
                        hasError = True
                    End If
                Next
                If Not hasError Then dynamicOptions("ProjectManagerKeys") = getCommaSeparatedList(PMKeyList)
            End If

            If BillingManagerName.Length > 0 Then
                BillingManagerKey = ag.validUser(companyKey, BillingManagerName, Nothing, -1, 0)
                If BillingManagerKey > 0 Then
                    dynamicOptions("BillingManagerKey") = BillingManagerKey
                Else
                    If message.Length > 0 Then message = message & delimeter
                    message = message & "The value '" & BillingManagerName & "' in field Billing Manager Name is not valid"
                    hasError = True
                End If
            End If

            ' Both parameters are added whatever the validation outcome; they reach the report
            ' manager only through runListing.
            ro.addParam("dynamicOptions", dynamicOptions)
            ro.addParam("report", rpt)

            Dim retVal As ASObject = New ASObject
            If Not hasError Then 'Completed data check and no errors returned then run report
                ' On success, runListing's result replaces the empty retVal; on failure the caller
                ' gets an "errors" entry whose "message" holds all failures joined by "|".
                retVal = rptMgr.runListing(ro)
            Else 'data errors - return error
                Dim err As New ASObject
                err("message") = message
                retVal.Add("errors", err)
            End If
            If Layout.Length > 0 Then
                ' Reformatting runs whenever a layout name was given, including on the error path
                ' and when that name failed to resolve.
                reformatTableToMatchLayout(rpt, retVal)
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Text is lowercased first, so "TRUE", "1" or "Yes" give True; anything else, including
        ''' "false" and blank, gives False.
        ''' </summary>
        Private Function ValidBoolean(ByVal UserInput As String) As Boolean
            Dim retVal As Boolean = False
            Dim in_val As String = u.OverrideBlank(UserInput).ToString.ToLower
            Select Case in_val
                Case "true", "1", "yes"
                    retVal = True
                Case Else

            End Select
            Return retVal
        End Function
        ''' <summary>
        ''' Returns 1 for the same true spellings and otherwise returns Override converted to
        ''' Integer, letting the caller choose the false value; every call shown passes 0.
        ''' </summary>
        Private Function ValidBoolean(ByVal UserInput As String, ByRef Override As Object) As Integer
            Dim in_val As String = u.OverrideBlank(UserInput).ToString.ToLower
            Select Case in_val
                Case "true", "1", "yes"
                    Return 1
                Case Else

            End Select
            Return Override
        End Function

        ''' <summary>
        ''' Empty input counts as valid. Non-empty input must convert through ToSystemDate under the
        ''' user's culture without raising u.ErrorCount, and the result must then pass ValidateDate.
        ''' </summary>
        Public Function validDate(ByVal UserInput As String) As Boolean
            Dim retVal As Boolean = False
            Try
                ' The error count is captured first because ToSystemDate reports a failed
                ' conversion by adding to that counter, so a higher count afterwards means the
                ' text did not parse.
                Dim x As Integer = u.ErrorCount
                Dim in_val As String = UserInput
                If in_val.Length > 0 Then
                    Dim out_val As String = u.ToSystemDate(in_val, "Error", rights.Culture)

                    If u.ErrorCount > x Or Not u.ValidateDate(out_val, "") Then
                        Return False
                    End If
                    Return True
                Else
                    Return True
                End If
            Catch ex As Exception
                ' Any exception is logged through appendError, and the date is treated as invalid.
                appendError("validDate: " & ex.Message, "", 0, Nothing)
                retVal = False
            End Try
            Return retVal
        End Function
        ''' <summary>
        ''' Maps "all" to -1, "yes" to 1 and "no" to 0. Other text goes through the one-argument
        ''' ValidBoolean, whose Boolean result converts to -1 for True and 0 for False. So "true" or
        ''' "1" yields -1, and the initial -2 is never returned.
        ''' </summary>
        Private Function validProjectClosed(ByVal UserInput As String) As Int16
            Dim retVal As Integer = -2
            Select Case UserInput.ToLower
                Case "all"
                    retVal = -1
                Case "yes"
                    retVal = 1
                Case "no"
                    retVal = 0
                Case Else
                    retVal = ValidBoolean(UserInput)
            End Select
            Return retVal
        End Function

        ''' <summary>
        ''' Literal codes -1, 1 and 0 pass through. Other text becomes 1 for a true spelling and 0
        ''' otherwise, so "all" maps to 0, not -1.
        ''' </summary>
        Private Function validActive(ByVal UserInput As String) As Int16
            Dim retVal As Integer = -1
            Select Case UserInput.ToLower
                Case "-1"
                    retVal = -1
                Case "1"
                    retVal = 1
                Case "0"
                    retVal = 0
                Case Else
                    retVal = ValidBoolean(UserInput, 0)
            End Select
            Return retVal
        End Function
        ''' <summary>
        ''' Maps a case-insensitive range name to its numeric code, with -2 for an unknown name,
        ''' which the caller rejects. The codes are not in list order; for example "on or before
        ''' today" is 24 and "last month year-to-date" is 44.
        ''' </summary>
        Private Function validDateRangeName(ByVal UserInput As String) As Int16
            Dim retval As Integer = -2
            Dim in_val As String = UserInput.ToLower
            Select Case in_val
                Case "custom"
                    retval = -1
                Case "all"
                    retval = 0
                Case "today"
                    retval = 1
                Case "on or before today"
                    retval = 24
                Case "this week"
                    retval = 2
                Case "this week-to-date"
                    retval = 3
                Case "this month"
                    retval = 4
                Case "this month-to-date"
                    retval = 5
                Case "this fiscal quarter"
                    retval = 6
                Case "this fiscal quarter-to-date"
                    retval = 7
                Case "this fiscal year"
                    retval = 8
                Case "this fiscal year-to-date"
                    retval = 9
                Case "this year"
                    retval = 27
                Case "yesterday"
                    retval = 10
                Case "last week"
                    retval = 11
                Case "last month"
                    retval = 13
                Case "last year"
                    retval = 25
                Case "last month-to-date"
                    retval = 14
                Case "last fiscal quarter"
                    retval = 15
                Case "last fiscal quarter-to-date"
                    retval = 16
                Case "last fiscal year"
                    retval = 17
                Case "last fiscal year-to-date"
                    retval = 18
                Case "last month year-to-date"
                    retval = 44
                Case "next week"
                    retval = 19
                Case "next 4 weeks"
                    retval = 20
                Case "next month"
                    retval = 21
                Case "next fiscal quarter"
                    retval = 22
                Case "next fiscal year"
                    retval = 23
                Case "next year"
                    retval = 26
                Case Else
                    retval = -2
            End Select
            Return retval
        End Function

        ''' <summary>
        ''' Resolves each comma-separated GL company ID and appends new keys to the pipe-joined
        ''' GLCompanyKeys passed ByRef, keeping what it already held. IDs that fail are skipped
        ''' silently, except "is blank", which is appended with whatever key the lookup returned.
        ''' For example, "A,B,A" with A resolving to 5 and B to 7, on an empty string, gives "5|7".
        ''' </summary>
        Private Sub SetGLCompanyKeys(ByVal GLCompanyIDs As String, ByRef GLCompanyKeys As String)
            Dim arry1() As String = GLCompanyIDs.Split(",")
            Dim GLCompanyKey As Long
            For Each gli As String In arry1

                GLCompanyKey = ag.ValidGLCompany(companyKey, gli, -1)
                If GLCompanyKey <= 0 And Not gli.ToLower = "is blank" Then

                Else
                    ' Duplicates are found by splitting the current string on "|" and searching
                    ' for the key's text, so a key already present, from this call or earlier
                    ' content, is not added twice.
                    If Array.IndexOf(GLCompanyKeys.Split("|"), GLCompanyKey.ToString) >= 0 Then
                        Continue For
                    End If
                    ' The separator is added only when the string is non-empty, so the result
                    ' never starts with "|".
                    If GLCompanyKeys.Length > 0 Then GLCompanyKeys = GLCompanyKeys & "|"
                    GLCompanyKeys = GLCompanyKeys & GLCompanyKey.ToString
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same algorithm as SetGLCompanyKeys using ValidClassID; for example, ClassKeys "4" with
        ''' input "X,Y" resolving to 4 and 9 becomes "4|9".
        ''' </summary>
        Private Sub SetClassKeys(ByVal ClassIDs As String, ByRef ClassKeys As String)
            Dim arry1() As String = ClassIDs.Split(",")
            Dim ClassKey As Long
            For Each gli As String In arry1

                ClassKey = ag.ValidClassID(companyKey, gli, -1)
                If ClassKey <= 0 And Not gli.ToLower = "is blank" Then

                Else
                    If Array.IndexOf(ClassKeys.Split("|"), ClassKey.ToString) >= 0 Then
                        Continue For
                    End If
                    If ClassKeys.Length > 0 Then ClassKeys = ClassKeys & "|"
                    ClassKeys = ClassKeys & ClassKey.ToString
                End If
            Next
        End Sub


    End Class
End Namespace
