' Two report endpoints for client profit and loss read their options from the query string, check
' each one, and join every failure into one "|"-separated message. A report runs only when no
' check failed. getClientPandL turns a layout name into a report definition and collects the
' accepted options into a dynamicOptions object. It runs them through ReportingManager.runListing,
' then passes the result to reformatTableToMatchLayout, which cuts and renames the data columns to
' fit the layout. getClientPandLDetail checks a runMode and the fields that mode needs, builds the
' date lists for that mode and runs FinancialProfitByClientDetail; it writes the rows straight to
' the response as JSON instead of returning them. Both methods read the shared request, companyKey
' and userKey state.
Imports System.Reflection
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Report
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Alert
Imports MELVOTRO
Imports GALTEVIO.Reports.Framework

Namespace WJAPP.API
    Partial Public Class Reports
        Inherits APIBase


#Region "Reports"

        ''' <summary>
        ''' Builds the client profit-and-loss listing, or an object holding only an "errors" entry
        ''' when any option fails its check. Every field is checked even after an earlier failure,
        ''' so a single call reports all the problems at once.
        ''' </summary>
        Public Function getClientPandL() As ASObject
            Dim results As New ASObject

            Dim layout As String = u.OverrideBlank(request.QueryString("layout"), String.Empty)
            Dim allocateBy As String = u.OverrideBlank(request.QueryString("allocateBy"), String.Empty)
            Dim startDate As String = u.OverrideBlank(request.QueryString("startDate"), "1900-01-02T00:00:00")
            Dim endDate As String = u.OverrideBlank(request.QueryString("endDate"), "2079-01-01T00:00:00")

            ' Each *Key local starts at 0 and is set from the matching lookup below; the code
            ' accepts a key only when it is above 0.
            Dim allocateKey As Long = 0
            Dim glCompany As String = u.OverrideBlank(request.QueryString("glCompany"), String.Empty)
            Dim GLCompanyKey As Long = 0
            Dim companyType As String = u.OverrideBlank(request.QueryString("companyType"), String.Empty)
            Dim companyTypeKey As Long = 0
            Dim office As String = u.OverrideBlank(request.QueryString("office"), String.Empty)
            Dim OfficeKey As Long = 0
            Dim accountManager As String = u.OverrideBlank(request.QueryString("accountManager"), String.Empty)
            Dim AccountManagerKey As Long = 0
            Dim salesPerson As String = u.OverrideBlank(request.QueryString("salesPerson"), String.Empty)
            Dim SalesPersonKey As Long = 0
            Dim parentCompany As String = u.OverrideBlank(request.QueryString("parentCompany"), String.Empty)
            Dim ParentCompanyKey As Long = 0
            Dim class_ As String = u.OverrideBlank(request.QueryString("class"), String.Empty)
            Dim classKey As Long = 0
            Dim budget As String = u.OverrideBlank(request.QueryString("budget"), String.Empty)
            Dim glBudgetKey As Long = 0
            Dim budgetMonth_ As String = u.OverrideBlank(request.QueryString("budgetMonth"), String.Empty)
            Dim budgetMonthKey As Integer = 0
            Dim subtractCosts As String = u.OverrideBlank(request.QueryString("subtractCosts"), String.Empty)
            Dim reportKey As Long = 0
            ' The separator goes in before each message except the first, so a blank layout and a
            ' blank allocateBy give "The field layout is required|The field allocatedBy is
            ' required".
            Dim delim As String = "|"
            Dim wasError As Boolean = False
            Dim errorMessage As String = String.Empty

            ' validate the dynamic options and build array for Run call
            Dim dynamicOptions As New ASObject
            ' report
            If layout.Length > 0 Then
                ' A key above 0 is stored as dynamicOptions("reportKey"). Any other result counts
                ' as an invalid layout name.
                reportKey = getReportKeyByName(layout)
                If reportKey > 0 Then
                    dynamicOptions("reportKey") = reportKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & layout & "' in field layout is not valid"
                    wasError = True
                End If
            Else
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field layout is required"
                wasError = True
            End If

            'build Report Object for display
            Dim myReportRef As New GALTEVIO.Reports.Framework.Platinum.ReportingManager
            'load report pointer 
            Dim myRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            ' The report definition is loaded before the remaining fields are checked. When layout
            ' was blank or unknown, it is requested with reportKey 0.
            myRequest.clearParams()
            myRequest.addParam("reportKey", reportKey)
            ' myRpt is passed back in with the run request and later supplies the groups and
            ' columns used by reformatTableToMatchLayout.
            Dim myRpt As ASObject = myReportRef.loadReport(myRequest)
            'load report formats, gridCount and subreports
            loadReport(myRpt)


            ' allocateBy
            If allocateBy.Length > 0 Then
                ' allocateBy is required, unlike most options below, which are checked only when
                ' supplied.
                allocateKey = ag.GetAllocateOHKey(allocateBy)
                If allocateKey > 0 Then
                    dynamicOptions("AllocateKey") = allocateKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & allocateBy & "' in field allocateBy is not valid"
                    wasError = True
                End If
            Else
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field allocatedBy is required"
                wasError = True
            End If

            ' startDate
            If validDate(startDate) Then
                ' Both dates go into dynamicOptions as the query strings themselves, not as parsed
                ' values.
                dynamicOptions("StartDate") = startDate
            Else
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The value '" & startDate & "' in field startDate is not valid"
                wasError = True
            End If

            ' endDate
            If validDate(endDate) Then
                dynamicOptions("EndDate") = endDate
            Else
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The value '" & endDate & "' in field endDate is not valid"
                wasError = True
            End If

            ' glCompany
            If glCompany.Length > 0 Then
                ' Several GL companies can be sent as one "|"-separated value; each piece is
                ' looked up on its own. For example, "A|B" gives two keys when both names resolve.
                Dim values() As String = glCompany.Split("|")
                Dim keyList As New List(Of Long)
                Dim i As Integer
                For i = 0 To values.Length - 1
                    GLCompanyKey = ag.ValidGLCompany(companyKey, values(i), -1)
                    If GLCompanyKey > 0 Then
                        keyList.Add(GLCompanyKey)
                    Else
                        If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                        ' Each bad piece adds a message quoting the whole glCompany value, so two
                        ' bad pieces add the same text twice.
                        errorMessage = errorMessage & "The value '" & glCompany & "' in field glCompany is not valid"
                        wasError = True
                    End If
                Next
                ' wasError also reflects failures in earlier fields, so GLCompanyKeys is left out
                ' whenever anything has failed so far. In that case the report does not run
                ' anyway.
                If (Not wasError) Then dynamicOptions("GLCompanyKeys") = getCommaSeparatedList(keyList)
            End If

            ' companyType
            If companyType.Length > 0 Then
                companyTypeKey = ag.validCompanyType(companyKey, companyType, -1)
                ' The text "all company types", in any letter case, is accepted even when the
                ' lookup gives no positive key, and the returned key is stored as it is.
                If companyTypeKey > 0 Or companyType.ToLower = "all company types" Then
                    dynamicOptions("CompanyTypeKey") = companyTypeKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & companyType & "' in field Company Type is not valid"
                    wasError = True
                End If
            End If

            ' salesPerson
            If salesPerson.Length > 0 Then
                ' This takes the raw query value, while the emptiness test above uses the
                ' salesPerson local.
                SalesPersonKey = ag.validUser(companyKey, request.QueryString("salesPerson"), CType(0, GALTEVIO.Framework.UserType), -1, 0)

                If SalesPersonKey > 0 Then
                    dynamicOptions("SalesPersonKey") = SalesPersonKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & salesPerson & "' in field salesPerson is not valid"
                    wasError = True
                End If
            End If

            ' accountManager
            If accountManager.Length > 0 Then
                AccountManagerKey = ag.validUser(companyKey, accountManager, CType(0, GALTEVIO.Framework.UserType), -1, 0)
                If AccountManagerKey > 0 Then
                    dynamicOptions("AccountManagerKey") = AccountManagerKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & accountManager & "' in field accountManager is not valid"
                    wasError = True
                End If
            End If

            ' office
            If office.Length > 0 Then
                ' Offices follow the same "|" split, per-piece lookup and joined key list as
                ' glCompany.
                Dim values() As String = office.Split("|")
                Dim keyList As New List(Of Long)
                Dim i As Integer
                For i = 0 To values.Length - 1
                    OfficeKey = ag.ValidOffice(companyKey, values(i), -1)
                    If OfficeKey > 0 Then
                        keyList.Add(OfficeKey)
                    Else
                        If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                        errorMessage = errorMessage & "The value '" & office & "' in field office is not valid"
                        wasError = True
                    End If
                Next
                If (Not wasError) Then dynamicOptions("OfficeKeys") = getCommaSeparatedList(keyList)
            End If

            ' parentCompany
            If parentCompany.Length > 0 Then
                ParentCompanyKey = ag.validCompanyName(companyKey, parentCompany, -1, 0)
                If ParentCompanyKey > 0 Then
                    dynamicOptions("ParentCompanyKey") = ParentCompanyKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & parentCompany & "' in field parentCompany is not valid"
                    wasError = True
                End If
            End If

            ' class
            If class_.Length > 0 Then
                Dim values() As String = class_.Split("|")
                Dim keyList As New List(Of Long)
                Dim i As Integer
                For i = 0 To values.Length - 1
                    classKey = ag.ValidClassID(companyKey, values(i), -1)
                    ' The exact text "Is Blank" is case-sensitive here and is accepted whatever
                    ' the lookup returns. The returned key is still added to the list, so it may
                    ' be 0 or negative.
                    If classKey > 0 Or values(i) = "Is Blank" Then
                        keyList.Add(classKey)
                    Else
                        If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                        errorMessage = errorMessage & "The value '" & class_ & "' in field class is not valid"
                        wasError = True
                    End If
                Next
                If (Not wasError) Then dynamicOptions("ClassKeys") = getCommaSeparatedList(keyList)
            End If

            ' budget
            If budget.Length > 0 Then
                glBudgetKey = ag.GetGLBudgetKeyByName(companyKey, budget)
                If glBudgetKey > 0 Then
                    dynamicOptions("GLBudgetKey") = glBudgetKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & budget & "' in field budget is not valid"
                    wasError = True
                End If
            End If

            ' budgetMonth
            If budgetMonth_.Length > 0 Then

                budgetMonthKey = ag.getMonthNumberFromName(budgetMonth_)
                ' "all" in any case is accepted with whatever month number came back. Any other
                ' name must map to a number above 0.
                If budgetMonthKey > 0 Or budgetMonth_.ToLower = "all" Then
                    dynamicOptions("BudgetMonthKey") = budgetMonthKey
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & budgetMonth_ & "' in field budgetMonth is not valid"
                    wasError = True
                End If
            End If


            ' subtractCosts
            If subtractCosts.Length > 0 Then
                ' Stored only when supplied; otherwise dynamicOptions has no
                ' SubtractCostsBeforeAllocation entry at all.
                dynamicOptions("SubtractCostsBeforeAllocation") = ValidBoolean(subtractCosts)
            End If
            ' The options and the loaded report object travel together in myRequest, which already
            ' carries reportKey.
            myRequest.addParam("dynamicOptions", dynamicOptions)
            myRequest.addParam("report", myRpt)

            ' run the report if appropriate
            If Not wasError Then
                ' runListing's return value replaces the empty results object, so on success the
                ' caller gets exactly what the listing returned.
                results = myReportRef.runListing(myRequest)
            Else
                ' On failure the response shape is {"errors": {"message": "<joined text>"}}, with
                ' no "data" entry.
                Dim error_ As New ASObject
                error_("message") = errorMessage
                results.Add("errors", error_)
            End If


            ' Runs even after a failed check; reformatTableToMatchLayout returns at once when
            ' results("data") is Nothing.
            If layout.Length > 0 Then
                reformatTableToMatchLayout(myRpt, results)
            End If
            Return results
        End Function

        ''' <summary>
        ''' Changes the rows table in place so it keeps only the columns named by the layout, under
        ''' their display headings. The caller sees the change through the shared results object,
        ''' not through a return value.
        ''' </summary>
        Private Shared Sub reformatTableToMatchLayout(ByVal myRpt As ASObject, ByVal results As ASObject)
            Dim dt As DataTable
            If Not IsNothing(results("data")) Then
                ' The table sits at results("data")("rows"); this is the object that gets changed,
                ' not a copy.
                dt = results("data")("rows")
            Else
                Exit Sub
            End If

            ' Groups are added before columns. A columnKey found in both therefore takes the
            ' group's heading, because Find returns the first match.
            Dim layout As New List(Of ASObject)
            For Each group As ASObject In myRpt("groups")("children")
                layout.Add(group)
            Next
            For Each column As ASObject In myRpt("columns")("children")
                layout.Add(column)
            Next

            Dim dt2 As DataTable
            ' The loop walks a copy's columns because removing a column from a collection while
            ' enumerating it would break the enumeration. Columns are found again in dt by name.
            dt2 = dt.Copy
            For Each col As DataColumn In dt2.Columns
                Dim tmpCol As DataColumn = col
                ' The match is on exact, case-sensitive equality of the layout's columnKey with
                ' the column name.
                Dim match As ASObject = layout.Find(Function(o) o("columnKey") = tmpCol.ColumnName)
                If IsNothing(match) Then
                    ' For example, with columns clientName, revenue and internalId and a layout
                    ' listing only the first two, internalId is dropped.
                    dt.Columns.Remove(col.ColumnName)
                Else
                    ' A matched column takes the layout's columnHeading as its new name, for
                    ' instance clientName becoming "Client". Two matches with the same heading
                    ' would collide here.
                    dt.Columns(col.ColumnName).ColumnName = match("columnHeading")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs the client profit-and-loss detail report for one client, and writes its rows
        ''' straight to the response as JSON. When validation fails, it returns an object with an
        ''' "errors" entry and writes nothing.
        ''' </summary>
        Public Function getClientPandLDetail() As ASObject
            Dim myRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim results As ASObject = New ASObject
            Dim rowCounter As Long = 0
            Dim numRows As Long
            'get runMode, default to 1
            Dim runMode As Integer = Convert.ToInt32(u.OverrideBlank(request.QueryString("runMode"), 1, ""))
            Dim client As String = u.OverrideBlank(request.QueryString("client"), String.Empty)
            Dim clientKey As Long = 0
            Dim allocatedBy As String = u.OverrideBlank(request.QueryString("allocatedBy"), "hours")
            Dim AllocateKey As Integer
            Dim startDate As String = u.OverrideBlank(request.QueryString("startDate"), "1900-01-02T00:00:00")
            Dim endDate As String = u.OverrideBlank(request.QueryString("endDate"), "2079-01-01T00:00:00")
            Dim startDateComp As String = u.OverrideBlank(request.QueryString("startDateComp"), "1900-01-02T00:00:00")
            Dim endDateComp As String = u.OverrideBlank(request.QueryString("endDateComp"), "2079-01-01T00:00:00")
            Dim glCompany As String = u.OverrideBlank(request.QueryString("glCompany"), String.Empty)
            Dim GLCompanyKey As Long = 0
            Dim GLCompanyKeys As String = String.Empty
            Dim detail As String = u.OverrideBlank(request.QueryString("detail"), "gl account")
            Dim detailKey As Integer = 0
            Dim includeChildren As String = u.OverrideBlank(request.QueryString("includeChildren"), 0, "")
            Dim includeChildrenBln As Boolean
            'get startingMonth startingYear budgetMonth as Int
            Dim startingMonth As Integer = u.OverrideBlank(request.QueryString("startingMonth"), 0, "")
            ' 1900 acts as the "not supplied" marker: the runMode 3, 4 and 6 checks below compare
            ' startingYear with it, and startingMonth with 0.
            Dim startingYear As Integer = u.OverrideBlank(request.QueryString("startingYear"), 1900, "")
            'get budget
            Dim budget As String = u.OverrideBlank(request.QueryString("budget"), "")
            ' A glBudgetKey of -1 is the marker the runMode 4/6 check at the end of validation
            ' tests for. A budget name, when sent, replaces this value.
            Dim glBudgetKey As Integer = u.OverrideBlank(request.QueryString("glBudgetKey"), -1, "")
            'sumSubTotals substractCosts pctCalc
            Dim sumSubTotals As String = u.OverrideBlank(request.QueryString("sumSubTotals"), String.Empty)
            Dim sumSubTotalsBln As Boolean
            Dim subtractCosts As String = u.OverrideBlank(request.QueryString("subtractCosts"), String.Empty)
            Dim subtractCostsBln As Boolean
            Dim pctCalc As String = u.OverrideBlank(request.QueryString("pctCalc"), "revenue")
            Dim pctCalcKey As Integer = 0

            'create variables for error logging
            Dim startDateList As String = String.Empty
            Dim endDateList As String = String.Empty
            Dim numMonths As Integer
            Dim wasError As Boolean = False
            Dim errorMessage As String = String.Empty
            Dim curGLCompanyKey As Long = 0
            Dim delim As String = "|"

            '############# Begin Validation Checking ########################################
            If (runMode > 0 And runMode < 5) Or runMode = 6 Then
            Else
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                ' Any other runMode, such as 5 or 0, adds this message but validation continues.
                errorMessage = errorMessage & "Valid runMode values are 1-4 and 6"
                wasError = True
            End If
            If allocatedBy.Length > 0 Then
                ' The key is only checked here; it is sent later as the "Allocate" parameter.
                AllocateKey = ag.GetAllocateOHKey(allocatedBy)
                If AllocateKey > 0 Then
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & allocatedBy & "' in field allocateBy is not valid"
                    wasError = True
                End If
            End If
            If glCompany.Length > 0 Then
                Dim values() As String = glCompany.Split("|")
                Dim keyList As New List(Of Long)
                Dim i As Integer
                For i = 0 To values.Length - 1
                    GLCompanyKey = ag.ValidGLCompany(companyKey, values(i), -1)
                    If GLCompanyKey > 0 Then
                        keyList.Add(GLCompanyKey)
                    Else
                        If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                        errorMessage = errorMessage & "The value '" & glCompany & "' in field glCompany is not valid"
                        wasError = True
                    End If
                Next
                ' The joined key string goes straight into the GLCompanyKeys request parameter,
                ' and stays empty when glCompany is blank.
                If (Not wasError) Then GLCompanyKeys = getCommaSeparatedList(keyList)
            End If
            If client.Length > 0 Then
                ' client is the one field that is always required. Its key goes to the report as
                ' ClientKey.
                clientKey = ag.ValidClient(companyKey, client, 0S, -1)
                If clientKey > 0 Then
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & client & "' in field client is not valid"
                    wasError = True
                End If
            Else
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field client is required"
                wasError = True
            End If
            If budget.Length > 0 Then
                ' When a budget name is sent, its lookup result replaces any glBudgetKey given in
                ' the query string.
                glBudgetKey = ag.ValidGLBudget(companyKey, budget)
                If glBudgetKey > 0 Then
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & budget & "' in field budget is not valid"
                    wasError = True
                End If
            Else
                ' Without a budget name, modes 4 and 6 fail here. They can fail again below if
                ' glBudgetKey is still -1, adding a second message.
                If runMode = 4 Or runMode = 6 Then
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The field budget is required when using runMode 4 or runMode 6"
                    wasError = True
                End If
            End If
            ' Each flag stays False when its field is blank; otherwise it takes ValidBoolean's
            ' result.
            If sumSubTotals.Length > 0 Then sumSubTotalsBln = ValidBoolean(sumSubTotals)
            If subtractCosts.Length > 0 Then subtractCostsBln = ValidBoolean(subtractCosts)
            If includeChildren.Length > 0 Then includeChildrenBln = ValidBoolean(includeChildren)
            ' Case-insensitive: "revenue" (the default) maps to 1, "vallelor" to 2.
            If pctCalc.Length > 0 Then
                If pctCalc.ToLower = "revenue" Then
                    pctCalcKey = 1
                ElseIf pctCalc.ToLower = "vallelor" Then
                    pctCalcKey = 2
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & pctCalc & "' in field pctCalc is not valid"
                    wasError = True
                End If
            End If
            ' detail is matched without regard to case: "gl account" gives 1 and "project type"
            ' gives 2.
            If detail.Length > 0 Then
                If detail.ToLower = "gl account" Then
                    detailKey = 1
                ElseIf detail.ToLower = "project type" Then
                    detailKey = 2
                Else
                    If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                    errorMessage = errorMessage & "The value '" & detail & "' in field detail is not valid"
                    wasError = True
                End If
            End If
            If Not validDate(startDate) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The value '" & startDate & "' in field startDate is not valid"
                wasError = True
            End If
            If Not validDate(endDate) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The value '" & endDate & "' in field endDate is not valid"
                wasError = True
            End If
            ' The comparison dates are checked in every mode, but only runMode 2 uses them.
            If Not validDate(startDateComp) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The value '" & startDateComp & "' in field startDateComp is not valid"
                wasError = True
            End If
            If Not validDate(endDateComp) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The value '" & endDateComp & "' in field endDateComp is not valid"
                wasError = True
            End If
            ' Mode 3 needs both startingMonth and startingYear; mode 4 below needs only the year.
            If runMode = 3 And (startingMonth = 0 Or startingYear = 1900) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field startingMonth and startingYear are required when using runMode 3 (1 Year Monthly Actuals)."
                wasError = True
            End If
            If runMode = 4 And (startingYear = 1900) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field startingYear is required when using runMode 4 (Budget Comparison Summary)."
                wasError = True
            End If
            If runMode = 6 And (startingMonth = 0 Or startingYear = 1900) Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field startingMonth and startingYear are required when using runMode 6 (1 Year Monthly Budget Comparison)."
                wasError = True
            End If
            ' This test sees glBudgetKey after any budget-name lookup, so it fails only when
            ' neither a name nor a key was sent.
            If (runMode = 4 Or runMode = 6) And glBudgetKey = -1 Then
                If errorMessage.Length > 0 Then errorMessage = errorMessage & delim
                errorMessage = errorMessage & "The field budget is required when using runMode 4 (Budget Comparison Summary) or 6 (1 Year Monthly Budget Comparison)."
                wasError = True
            End If
            Dim returnObject As New ASObject

            '####################End Validation ######################################
            If wasError Then
                ' The early return gives {"errors": {"message": ...}} and leaves the response body
                ' untouched.
                Dim error_ As New ASObject
                error_("message") = errorMessage
                returnObject.Add("errors", error_)
                Return returnObject

            Else


                'set date lists for runmode 2
                If runMode = 2 Then
                    ' Mode 2 sends two periods as paired comma lists: the main range first, then
                    ' the comparison range.
                    startDateList = startDate & "," & startDateComp
                    endDateList = endDate & "," & endDateComp

                    '***********************************************************************
                    '***********build string for dates runMode 3 and 6 *********************
                    '***********************************************************************
                ElseIf runMode = 3 Or runMode = 6 Then
                    ' Builds twelve consecutive monthly periods starting at startingMonth of
                    ' startingYear, as parallel comma lists of first days and end days.
                    numMonths = 12 ' get 12 months
                    If startDateList.Length = 0 Then
                        For i As Byte = 1 To numMonths
                            If startDateList.Length > 0 Then
                                startDateList &= ","
                                endDateList &= ","
                            End If
                            ' IIf pads a one-digit month to two digits, so month 3 gives "Y-03-01"
                            ' and month 11 gives "Y-11-01".
                            startDateList &= startingYear.ToString & "-" & IIf(startingMonth.ToString.Length = 1, "0" & startingMonth.ToString, startingMonth.ToString) & "-01"
                            ' The day part of each end date comes from u.LastDayOfMonth for the
                            ' same month and year.
                            endDateList &= startingYear.ToString & "-" & IIf(startingMonth.ToString.Length = 1, "0" & startingMonth.ToString, startingMonth.ToString) & "-" & u.LastDayOfMonth(startingMonth, startingYear)
                            ' Rolling past 12 moves to January of the next year. Starting at month
                            ' 11 of year Y gives Y-11, Y-12, then (Y+1)-01 through (Y+1)-10. After
                            ' twelve steps startingMonth is back at its first value, so
                            ' BudgetMonthKey receives the original month.
                            startingMonth += 1
                            If startingMonth > 12 Then
                                startingMonth = 1
                                startingYear += 1
                            End If
                        Next
                    End If

                    '***********************************************************************
                    '***********build string for dates runMode 4 ***************************
                    '***********************************************************************
                ElseIf runMode = 4 Then
                    ' Mode 4 only moves startDate: month 0 gives "Y-01-01" and month 7 gives
                    ' "Y-07-01". endDate stays as supplied.
                    If startingMonth = 0 Then
                        startDate = startingYear.ToString & "-" & "01" & "-" & "01"
                    Else
                        startDate = startingYear.ToString & "-" & IIf(startingMonth.ToString.Length = 1, "0" & startingMonth.ToString, startingMonth.ToString) & "-01"
                    End If

                End If

                '********report running and execution****************************

                Dim report As New GALTEVIO.Reports.StandardReports.FinancialProfitByClientDetail

                ' The parameter names are the ones FinancialProfitByClientDetail reads. The list
                ' parameters stay empty except in modes 2, 3 and 6.
                myRequest.addParam("RunMode", runMode)
                myRequest.addParam("GLCompanyKeys", GLCompanyKeys)
                myRequest.addParam("GLCompanyNames", "")
                myRequest.addParam("ClientKey", clientKey)
                myRequest.addParam("StartDate", startDate)
                myRequest.addParam("EndDate", endDate)
                myRequest.addParam("StartDateList", startDateList)
                myRequest.addParam("EndDateList", endDateList)
                myRequest.addParam("Allocate", AllocateKey)
                myRequest.addParam("Detail", detailKey)
                myRequest.addParam("IncludeChildren", includeChildrenBln)
                ' startingMonth is sent as the budget month; in modes 3 and 6 it has already been
                ' walked through the year and is back at its starting value.
                myRequest.addParam("BudgetMonthKey", startingMonth)
                myRequest.addParam("SubtractCostsBeforeAllocation", subtractCostsBln)
                myRequest.addParam("PctCalc", pctCalcKey)
                myRequest.addParam("GLBudgetKey", glBudgetKey)
                myRequest.addParam("sumSubTotals", sumSubTotalsBln)
                results = report.getReport(myRequest)

                'end default options setup, load data table, use temp variable to iterate through rows while adding them to
                ' the JSON response. Then output the JSON and end processing
                Dim dt As DataTable = New DataTable
                ' The rows are built from three parts of the report result, the column
                ' definitions, the PL tree and the column count, along with the mode and the
                ' subtotal flag.
                dt = buildClientPAndLDetailDataTable(results("data")("columnDefinitions"), results("data")("PLTree"), results("data")("numColumns"), runMode, sumSubTotalsBln)

                setupResponse(context, StatusCodes.OK, 0, "application/json")
                ' The envelope is written by hand as {"event": "","logid":"<guid>","data":
                ' {"report":[ ... ]}}, and the closing brackets come after the row loop.
                response.Write("{""event"": """",")
                response.Write("""logid"":""" & guid & """,")
                response.Write("""data"": {")
                response.Write("""report"":[")
                For Each dr As DataRow In dt.Rows
                    ' A comma goes before every row except the first, so the array stays valid
                    ' JSON.
                    If rowCounter > 0 Then
                        response.Write(",")
                    End If

                    ' Each row becomes an object with dates written in the fixed ISO-style pattern
                    ' given here.
                    response.Write(jsonSer.SerializeASObject(u.getASObjectFromDataRow(dr, False), "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))


                    rowCounter += 1
                    If rowCounter = numRows Then Exit For
                Next
                ' Closes the report array, the data object and the outer envelope opened above.
                response.Write("]}}")
                response.Flush()
                ' The body has already been written and flushed, so the object returned on success
                ' is empty, with neither "errors" nor "data".
                Return returnObject
            End If
        End Function

#End Region

    End Class


End Namespace
