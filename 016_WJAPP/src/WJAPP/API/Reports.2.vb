' Serves report data over the API. postHandler accepts a single report request and picks a trial
' balance, balance sheet or profit and loss builder from its upper-cased report id. It adds the
' result to data under "success", and buildResponse runs afterwards. writeJson and writeCsv share
' one pipeline for a report response's raw DataTable: decide which columns to hide from hideFields
' and the optional fields query, drop them, and rename the requested columns with formatName. They
' then stream either a JSON envelope or CSV text. Both take rpt, counter and limit by reference,
' so the caller sees the row list, the rows written and the cap used.
Imports System.Web
Imports WJFramework
Imports MELVOTRO.Modules
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Namespace WJAPP.API
    Partial Public Class Reports
        Inherits APIBase

        ''' <summary>
        ''' Streams the report as JSON. After the call, the ByRef rpt, counter and limit hold the
        ''' row list, the number of rows written and the row cap. Nothing is written when rawData is
        ''' missing.
        ''' </summary>
        Private Sub writeJson(ByVal reportResp As com.TheSilentGroup.Fluorine.ASObject, ByRef rpt As ArrayList, ByRef counter As Long, ByRef limit As Long)
            'make sure there is data before processing
            If reportResp("data")("rawData") Is Nothing Then
                Exit Sub
            End If

            ' Starts from the report's own hidden-column list, which is empty when none is given.
            ' The fields query below can only take names out of this list, never add to it.
            Dim hideFields As String = OverrideBlank(reportResp("data")("hideFields"), String.Empty)

            'determine if a sub set of fields is requested
            Dim parsedFields As ArrayList
            parsedFields = Nothing
            ' The fields query is a pipe-separated list, for example fields=phone|email. When it
            ' is present, hidden columns that are both requested and allowed are shown again.
            If OverrideBlank(request.QueryString("fields")).Length > 0 Then
                ' apiFields is the comma-separated set of columns the API allows. It is
                ' lower-cased so it matches the lower-cased request names.
                Dim sFields As Array = reportResp("data")("apiFields").toLower().split(",")

                Dim requestedFields As String() = request.QueryString("fields").ToLower().Split("|")

                parsedFields = New ArrayList(sFields)

                ' Keyed by lower-cased name, with the original spelling as the value. Removing by
                ' the lower-cased requested name therefore still leaves the report's own casing in
                ' what goes to removeTableColumns.
                Dim appFields As New Hashtable
                Dim hiddenFieldsSplit = hideFields.Split(",")
                For Each field As String In hiddenFieldsSplit
                    appFields.Add(field.ToLower(), field)
                Next

                ' Only requested names found in apiFields are un-hidden. Example: hideFields
                ' "Phone,Email", apiFields "name,phone,email" and fields=phone|salary leave
                ' "Email" hidden; salary is ignored because it is not in apiFields.
                For Each field As String In requestedFields
                    If parsedFields.Contains(field) Then
                        appFields.Remove(field)
                    End If
                Next

                ' When every hidden name has been removed, Count is 0, the array is empty and
                ' hideFields becomes an empty string.
                Dim fieldList(appFields.Count - 1) As String
                appFields.Values.CopyTo(fieldList, 0)
                hideFields = String.Join(",", fieldList)
            End If

            'Generate report data
            Dim dt As DataTable
            dt = reportResp("data")("rawData")

            'since the rawData already returns exactly what we want, we just need to grab the datatable from it and
            'then apply hide fields, change the names of the field headers and return the data.

            removeTableColumns(dt, hideFields)

            'add the custom column names
            If Not parsedFields Is Nothing Then
                ' Renames each requested and allowed column that survived hiding. Columns.Contains
                ' matches names without regard to case, so the lower-cased parsedFields entry
                ' still finds the column, while the new name is built from the column's stored
                ' spelling.
                For x As Integer = 0 To parsedFields.Count - 1
                    If dt.Columns.Contains(parsedFields(x)) Then
                        Dim ordinal As Integer = dt.Columns(parsedFields(x)).Ordinal
                        Dim capitals As New Regex("[A-Z]")
                        Dim evaluator As New MatchEvaluator(AddressOf formatName)
                        ' formatName puts an underscore before every capital letter after the
                        ' first character, so a column named "firstName" becomes "first_Name".
                        Dim newName As String = capitals.Replace(dt.Columns(ordinal).ColumnName, evaluator)
                        dt.Columns(ordinal).ColumnName = newName
                    End If
                Next
            End If

            ' The cap is taken from the column count after hiding, so it is computed only once the
            ' columns are final.
            limit = ag.getReportApiLimit(dt.Columns.Count, apiReportLimit)
            rpt = getArrayListFromDataTable(dt)


            SetupResponse(context, StatusCodes.OK)

            ' Envelope shape: {"event":"","logid":"<guid>","data": {"report":[row,...]}}. The
            ' braces opened here are closed after the loop.
            response.Write("{""event"":"""",")
            response.Write("""logid"":""" & guid & """,")

            response.Write("""data"": {")
            response.Write("""report""" & ":[")

            For Each row In rpt
                ' counter doubles as the comma guard, so no comma is written before the first row.
                If counter > 0 Then
                    response.Write(",")
                End If
                ' Dates are serialized as yyyy-MM-ddTHH:mm:ss, with no time zone suffix.
                response.Write(jsonSer.SerializeASObject(row, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                counter += 1
                ' Stops once counter reaches limit. With counter starting at 0, the check follows
                ' the increment, so a limit of 0 or below never matches and every row is written.
                If counter = limit Then Exit For
            Next


            ' Closes the report array, the data object and the outer object, in that order.
            response.Write("]}}")
            response.Flush()
            log("complete", "", True)
        End Sub

        ''' <summary>
        ''' Uses the same column selection and renaming as writeJson but emits CSV text. rpt and
        ''' limit are still set for the caller, while the CSV is built from the whole table rather
        ''' than from counted rows.
        ''' </summary>
        Private Sub writeCsv(ByVal reportResp As com.TheSilentGroup.Fluorine.ASObject, ByRef rpt As ArrayList, ByRef counter As Long, ByRef limit As Long)
            'make sure there is data before processing
            If reportResp("data")("rawData") Is Nothing Then
                Exit Sub
            End If

            Dim apiFields As New StringBuilder
            Dim csv As New StringBuilder
            Dim spacer As String = ","
            Dim newLine As String = Environment.NewLine

            Dim hideFields As String = OverrideBlank(reportResp("data")("hideFields"), String.Empty)

            'determine if a sub set of fields is requested
            Dim parsedFields As ArrayList
            parsedFields = Nothing
            ' The hidden-column rules here match writeJson step for step, so a change to one
            ' usually needs the same change in the other.
            If OverrideBlank(request.QueryString("fields")).Length > 0 Then
                Dim sFields As Array = reportResp("data")("apiFields").toLower().split(",")

                Dim requestedFields As String() = request.QueryString("fields").ToLower().Split("|")

                parsedFields = New ArrayList(sFields)

                Dim appFields As New Hashtable
                Dim hiddenFieldsSplit = hideFields.Split(",")
                For Each field As String In hiddenFieldsSplit
                    appFields.Add(field.ToLower(), field)
                Next

                For Each field As String In requestedFields
                    If parsedFields.Contains(field) Then
                        appFields.Remove(field)
                    End If
                Next

                Dim fieldList(appFields.Count - 1) As String
                appFields.Values.CopyTo(fieldList, 0)
                hideFields = String.Join(",", fieldList)
            End If

            'Generate report data
            Dim dtRep As DataTable
            dtRep = reportResp("data")("rawData")

            'since the rawData already returns exactly what we want, we just need to grab the datatable from it and
            'then apply hide fields, change the names of the field headers and return the data.

            removeTableColumns(dtRep, hideFields)

            'add the custom column names
            If Not parsedFields Is Nothing Then
                For x As Integer = 0 To parsedFields.Count - 1
                    If dtRep.Columns.Contains(parsedFields(x)) Then
                        Dim ordinal As Integer = dtRep.Columns(parsedFields(x)).Ordinal
                        Dim capitals As New Regex("[A-Z]")
                        Dim evaluator As New MatchEvaluator(AddressOf formatName)
                        Dim newName As String = capitals.Replace(dtRep.Columns(ordinal).ColumnName, evaluator)
                        dtRep.Columns(ordinal).ColumnName = newName
                    End If
                Next
            End If

            limit = ag.getReportApiLimit(dtRep.Columns.Count, apiReportLimit)
            rpt = getArrayListFromDataTable(dtRep)

            'create the structure if needed
            SetupResponse(context, StatusCodes.OK)

            ' The header list is built from the columns left after hiding and renaming, in table
            ' order, so it lines up with the exported data.
            For Each col As DataColumn In dtRep.Columns()
                apiFields.Append(col.ColumnName)
                apiFields.Append(spacer)
            Next col

            ' Drops the trailing comma appended after the last column name.
            apiFields.Remove(apiFields.Length - 1, 1)

            Dim i As New MELVOTRO.Modules.Admin.Import
            ' The CSV comes back as one string and is written in a single call before the flush.
            Dim ret As String = i.generateExportCsv(dtRep, apiFields)
            response.Write(ret)
            response.Flush()
            log("complete", "", True)
        End Sub

        ''' <summary>
        ''' Regex callback for column renaming: a capital at index 0 is kept as is, and any later
        ''' capital gets a leading underscore. Example: "AccountBalanceDue" gives
        ''' "Account_Balance_Due".
        ''' </summary>
        Public Function formatName(m As System.Text.RegularExpressions.match) As String
            If m.Index > 0 Then
                Return "_" & m.ToString
            Else
                Return m.ToString
            End If
        End Function

        ''' <summary>
        ''' Handles POST. The body must carry exactly one request in parms("array"), its report id
        ''' picks the builder, and the result is added to data under "success". buildResponse sits
        ''' in Finally, so it runs on every path, including early exits and exceptions.
        ''' </summary>
        Public Overrides Sub postHandler()
            'create instances of the reportingMngr
            Dim rm As New GALTEVIO.Reports.Framework.Platinum.ReportingManager

            ' One remote request object serves the loop, and its parameters are cleared for each
            ' request item so earlier criteria do not carry over.
            Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim rights As New GALTEVIO.Framework.Rights(userKey, companyKey, True)

            Try
                log("Inside post handler", context.Request.HttpMethod, False)
                Dim resp As New com.TheSilentGroup.Fluorine.ASObject

                ' More than one entry is rejected with error -500 and a too-many-requests status.
                ' The Exit Sub still passes through Finally, so the error response is built.
                If parms("array").Length > 1 Then
                    resp.Clear()
                    resp.Add("error", responseErrors("-500", "reports"))
                    appendError(resp)
                    SetupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                    Exit Sub
                End If

                ' An empty array gets error -501 and a bad-request status, again finished by
                ' buildResponse in Finally.
                If parms("array").Length = 0 Then
                    resp.Clear()
                    resp.Add("error", responseErrors("-501", "reports"))
                    appendError(resp)
                    SetupResponse(context, StatusCodes.BAD_REQUEST)
                    Exit Sub
                End If


                For Each request As Object In parms("array")
                    resp.Clear()

                    remoteRequest.clearParams()

                    Dim reportId As String
                    ' Upper-cased before the Select Case, so ids that differ only in letter case
                    ' select the same branch.
                    reportId = request("reportId").ToString.ToUpper

                    ' Search options come from the searchCriteria object when it is given,
                    ' otherwise from the request item itself.
                    If Not IsNothing(request("searchCriteria")) Then
                        addSearchDisplayOptions(reportId, remoteRequest, request("searchCriteria"))
                    Else
                        addSearchDisplayOptions(reportId, remoteRequest, request)
                    End If

                    ' A report id matching no Case adds nothing to data, and the response is still
                    ' built in Finally.
                    Select Case reportId
                        Case TrialBalance
                            Dim displayOptions As com.TheSilentGroup.Fluorine.ASObject

                            ' A missing displayOptions becomes an empty object, so hideZero and
                            ' cashBasis fall back to "0".
                            If Not IsNothing(request("displayOptions")) Then
                                displayOptions = request("displayOptions")
                            Else
                                displayOptions = New com.TheSilentGroup.Fluorine.ASObject
                            End If

                            Dim report As New GALTEVIO.Reports.StandardReports.FinancialTrialBalance
                            Dim hideZero = OverrideBlank(displayOptions("hideZero"), "0")
                            Dim cashBasis = OverrideBlank(displayOptions("cashBasis"), "0")
                            remoteRequest.addParam("HideZero", hideZero)
                            remoteRequest.addParam("CashBasis", cashBasis)
                            resp = report.getData(remoteRequest)

                            ' The trial balance result's table is turned into a row list before it
                            ' is added to data.
                            data.Add("success", getArrayListFromDataTable(resp("data")("table")))
                        Case BalanceSheet
                            ' Both searchCriteria and displayOptions are read directly from the
                            ' request item for this report.
                            Dim balanceSheetCriteria As com.TheSilentGroup.Fluorine.ASObject = request("searchCriteria")
                            Dim balanceSheetDisplayOptions As com.TheSilentGroup.Fluorine.ASObject = request("displayOptions")

                            Dim companyKeys As String
                            Dim glCompanyString As String

                            Dim balanceDate As String = balanceSheetCriteria("balanceDate")
                            companyKeys = OverrideBlank(balanceSheetCriteria("glCompaniesString"))
                            glCompanyString = OverrideBlank(balanceSheetCriteria("glCompanies"))
                            Dim classString = OverrideBlank(balanceSheetCriteria("classString"))
                            Dim classKeys = OverrideBlank(balanceSheetCriteria("classKeys"))
                            ' Defaults: display mode "SingleRange" and account numbers shown
                            ' ("1"), while zero accounts, sub-accounts and cash basis default to
                            ' "0".
                            Dim displayMode = OverrideBlank(balanceSheetCriteria("displayMode"), "SingleRange")

                            Dim comparativeDate As String
                            Dim startDateList As String
                            Dim endDateList As String

                            ' The comparative date and both date lists default to blank when they
                            ' are not sent.
                            comparativeDate = OverrideBlank(balanceSheetCriteria("comparativeBalanceDate"))
                            startDateList = OverrideBlank(balanceSheetCriteria("startDateList"))
                            endDateList = OverrideBlank(balanceSheetCriteria("endDateList"))

                            Dim hideZeroAccounts = OverrideBlank(balanceSheetDisplayOptions("hideZeroAccounts"), "0")
                            Dim cashBasis = OverrideBlank(balanceSheetDisplayOptions("useCashBasis"), "0")
                            Dim hideSubAccounts = OverrideBlank(balanceSheetDisplayOptions("hideSubAccounts"), "0")
                            Dim showGLAccountNumber = OverrideBlank(balanceSheetDisplayOptions("showGLAccountNumber"), "1")
                            Dim response = GetBalanceSheet(balanceDate, companyKeys, glCompanyString, classString, classKeys, hideZeroAccounts, hideSubAccounts, cashBasis, displayMode, showGLAccountNumber, comparativeDate, startDateList, endDateList)
                            data.Add("success", response)
                        Case ProfitAndLoss
                            Dim profitAndLossSearchCriteria, profitAndLossDisplayOptions As com.TheSilentGroup.Fluorine.ASObject

                            profitAndLossSearchCriteria = request("searchCriteria")
                            profitAndLossDisplayOptions = request("displayOptions")

                            ' Every criterion goes through OverrideBlank before being passed on,
                            ' so absent keys become blanks rather than nulls.
                            Dim startDate As String = OverrideBlank(profitAndLossSearchCriteria("startDate"))
                            Dim endDate As String = OverrideBlank(profitAndLossSearchCriteria("endDate"))
                            Dim GLCompanyString1 As String = OverrideBlank(profitAndLossSearchCriteria("gLCompanyString"))
                            Dim GLCompanyKeys1 As String = OverrideBlank(profitAndLossSearchCriteria("gLCompanyKeys"))
                            Dim OfficeString As String = OverrideBlank(profitAndLossSearchCriteria("officeString"))
                            Dim OfficeKeys As String = OverrideBlank(profitAndLossSearchCriteria("officeKeys"))
                            Dim classString1 As String = OverrideBlank(profitAndLossSearchCriteria("classString"))
                            Dim classKeys1 As String = OverrideBlank(profitAndLossSearchCriteria("classKeys"))
                            Dim DepartmentString As String = OverrideBlank(profitAndLossSearchCriteria("departmentString"))
                            Dim DepartmentKeys As String = OverrideBlank(profitAndLossSearchCriteria("departmentKeys"))
                            Dim displayMode1 As String = OverrideBlank(profitAndLossSearchCriteria("displayMode"))
                            Dim OneColumnPer As String = OverrideBlank(profitAndLossSearchCriteria("oneColumnPer"))
                            Dim ComparativeDateList As String = OverrideBlank(profitAndLossSearchCriteria("startDateList"))
                            Dim ComparativeEndDate As String = OverrideBlank(profitAndLossSearchCriteria("endDateList"))
                            Dim budgetMonth As String = OverrideBlank(profitAndLossSearchCriteria("budgetMonth"))
                            Dim budgetYear As String = OverrideBlank(profitAndLossSearchCriteria("budgetYear"))
                            Dim budget As String = OverrideBlank(profitAndLossSearchCriteria("gLBudgetKey"))

                            Dim cashBasis As String = "0"
                            If OverrideBlank(profitAndLossDisplayOptions("basis") = "0") Then
                                cashBasis = "1"
                            End If
                            ' Unlike the balance sheet options, these have no explicit default and
                            ' take whatever OverrideBlank returns when given no default.
                            Dim cashBasisLegacy = OverrideBlank(profitAndLossDisplayOptions("cashBasisLegacy"))
                            Dim hideZeroAccounts = OverrideBlank(profitAndLossDisplayOptions("hideZeroAccounts"))
                            Dim hideSubAccounts = OverrideBlank(profitAndLossDisplayOptions("hideSubAccounts"))
                            Dim showGLAccountNumber = OverrideBlank(profitAndLossDisplayOptions("showGLAccountNumber"))

                            Dim showEBITDA = OverrideBlank(profitAndLossDisplayOptions("showEBITDA"))
                            Dim pctCalc = OverrideBlank(profitAndLossDisplayOptions("pctCalc"))

                            Dim response = GetProfitAndLoss(startDate, endDate, GLCompanyString1, GLCompanyKeys1, OfficeString, OfficeKeys, classString1, classKeys1, DepartmentString, DepartmentKeys, displayMode1, OneColumnPer, cashBasis, cashBasisLegacy, hideZeroAccounts, hideSubAccounts, ComparativeDateList, ComparativeEndDate, budgetMonth, budgetYear, budget)

                            data.Add("success", response)
                    End Select

                Next

            Catch ex As Exception
                ' Any exception is reported as an unknown error with status 500 and the exception
                ' message, and buildResponse still runs afterwards.
                appendError("Unknown error: " & ex.Message, "", 500)
            Finally
                buildResponse()
            End Try
        End Sub

        ''' <summary>
        ''' Overridden with an empty body, so a PUT to this API does no work here.
        ''' </summary>
        Public Overrides Sub putHandler()
        End Sub
    End Class
End Namespace
