' Handles API report requests on GET and returns the report as JSON or CSV. getHandler follows one
' of three query-string routes. An encrypted reportKey is throttled per company, checked for
' rights, then run through ReportingManager with prompts built from the query string. A reportID
' picks one of several fixed client, project or budget reports. A linkKey is decoded to a stored
' URL record, and its saved parameters are rebuilt into prompts. Most failures go through
' appendError with a status code, and exceptions whose text is recognised become 404 or 400
' replies.
#Region "Imports"
Imports WJApp
Imports GALTEVIO
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Color
Imports Google.ApiVersion
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework.Platinum
Imports GALTEVIO.Framework.Image
Imports System.Configuration.ConfigurationManager
#End Region

Namespace WJAPP.API
    Partial Public Class Reports
        Inherits APIBase

        ''' <summary>
        ''' Short report-type codes held as string constants.
        ''' </summary>
        Private Const TrialBalance As String = "TB"
        Private Const BalanceSheet As String = "BS"
        Private Const ProfitAndLoss As String = "PL"

        ''' <summary>
        ''' Numeric report-mode codes. The values are fixed and skip 5, so match them exactly
        ''' wherever they are compared.
        ''' </summary>
        Private Const MODE_SINGLE_RANGE As Short = 1
        Private Const MODE_COMPARATIVE As Short = 2
        Private Const MODE_MONTHLY_ACTUALS As Short = 3
        Private Const MODE_BUDGET As Short = 4
        Private Const MODE_MONTHLY_BUDGET_COMPARISON As Short = 6

        Private _rights As GALTEVIO.Framework.Rights

        ''' <summary>
        ''' Stores the request path on the inherited path member. No other setup happens here.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Left empty, so a DELETE request to this endpoint does no work in this class.
        ''' </summary>
        Public Overrides Sub deleteHandler()

        End Sub

        ''' <summary>
        ''' The request object, rights checker and shared error object are built up front.
        ''' companyKey and userKey must already be set on the base class. fa is reused as the error
        ''' payload in several branches below.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim rpt As New ReportingManager,
            req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey),
            rights As New GALTEVIO.Framework.Rights(userKey,
                                              companyKey,
                                              True),
            fa As New ASObject()
            ' Known exception messages are turned into client errors in the Catch block. Any other
            ' exception becomes a 500 entry.
            Try
                ' With no query keys at all, the method only adds the "-504" code at the end of
                ' the Else and does not call setupResponse or buildResponse.
                If request.QueryString.HasKeys Then
                    'check for reportKey
                    If request.QueryString("reportKey") IsNot Nothing Then
                        ' An empty reportKey value skips the throttle and the report and only
                        ' records "-504".
                        If request.QueryString("reportKey").Length > 0 Then
                            ' Parameters are cleared first so values left on the shared data
                            ' object by an earlier call are not sent to the stored procedure.
                            d.RemoveParameters(False)
                            d.AddParameter("CompanyKey", companyKey, 0, 0)
                            ' The interval goes out as negative minutes. A positive
                            ' apiReportMinuteRateLimit is used; otherwise the
                            ' APIReportMinuteTrottle setting, or 15 when that is blank. For
                            ' example, a limit of 15 sends -15. ActiveReports is an output
                            ' parameter read back after the call.
                            d.AddParameter("ThrottleInterval", -1 * IIf(apiReportMinuteRateLimit > 0, apiReportMinuteRateLimit, u.OverrideBlank(u.GetAppSetting("APIReportMinuteTrottle"), 15L, "")), 0, 0) '##Raise param name in web.config as needed
                            d.AddParameter("ActiveReports", SqlDbType.Int, ParameterDirection.Output)
                            ' The procedure's ActiveReports count is then compared with the active
                            ' limit: apiReportActiveRateLimit if positive, else
                            ' APIReportActiveThrottle, or 5 when blank. The test is strictly
                            ' greater, so with limit 5 a count of 5 still runs and 6 returns 429.
                            d.ExecuteDataRow("sptApiLogReportGet")
                            '##Configure 429 rate limiting if needed
                            If u.OverrideNull(d.GetParameterValue("ActiveReports"), 0L) > IIf(apiReportActiveRateLimit > 0, apiReportActiveRateLimit, u.OverrideBlank(u.GetAppSetting("APIReportActiveThrottle"), 5L, "")) Then
                                Dim err As New ASObject()
                                ' The message rebuilds both limits with the same fallbacks as the
                                ' check, so the numbers shown match the ones applied.
                                err.Add("error",
                                        "You've exceeded the allowed number of active report API calls. Currently, you are allowed " & IIf(apiReportActiveRateLimit > 0, apiReportActiveRateLimit, u.OverrideBlank(u.GetAppSetting("APIReportActiveThrottle"), 5L, "")) & " report calls every " & IIf(apiReportMinuteRateLimit > 0, apiReportMinuteRateLimit, u.OverrideBlank(u.GetAppSetting("APIReportMinuteTrottle"), 15L, "")) & " minutes.")
                                appendError(err)
                                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                                buildResponse()
                                Return
                            Else
                                ' The key in the URL is encrypted. A malformed value can raise the
                                ' Base-64 length exception that the Catch block turns into a 404.
                                reportKey = Decrypt(request.QueryString("reportKey"))
                                log("Has reportKey", "", False)
                                ' The rights check is made against the decrypted key on the
                                ' tReport object. A user without access gets 401 and the report is
                                ' never run.
                                If Not rights.checkAccess(companyKey, "tReport", reportKey, "", True, False, False, "") Then
                                    ' You as a user do not have rights to see this object.
                                    Dim err As New ASObject()
                                    err.Add("error",
                                            "You do not have the proper security rights to view this report")
                                    appendError(err)
                                    setupResponse(context, StatusCodes.UNAUTHORIZED, 0, "application/json")
                                    buildResponse()
                                    Return
                                Else
                                    ' Clearing first keeps the request to just the report key, the
                                    ' custom-field maximum and the prompts below.
                                    req.clearParams()
                                    req.addParam("reportKey", reportKey)
                                    req.addParam("apiReportCFMaximum", apiReportCFMaximum)
                                    Dim prompts As New ArrayList(),
                                    entry As ASObject
                                    ' Every query key except reportkey, compared without case,
                                    ' becomes a prompt, including keys such as output and
                                    ' useCalcCaption.
                                    For Each key As String In request.QueryString.Keys
                                        If key.ToLower <> "reportkey" Then
                                            entry = New ASObject
                                            ' Names containing "CF_" are kept as given. Other
                                            ' names have underscores turned into spaces, so
                                            ' Start_Date becomes "Start Date".
                                            entry.Add("name", IIf(key.IndexOf("CF_") >= 0, key, key.Replace("_", " ")))
                                            entry.Add("raw", request.QueryString(key))
                                            ' A value of "a|b" gives parameter1 "a" and parameter2
                                            ' "b". Without a pipe only parameter1 is set, and
                                            ' anything after a second pipe is ignored.
                                            Dim prom() As String = Split(request.QueryString(key), "|")
                                            entry.Add("parameter1", prom(0))
                                            If prom.Length > 1 Then
                                                entry.Add("parameter2", prom(1))
                                            End If
                                            prompts.Add(entry)
                                            entry = Nothing
                                        End If
                                    Next
                                    req.addParam("prompts", prompts)
                                    ' A blank useCalcCaption counts as False. Otherwise the raw
                                    ' query value is used both as the condition and as the
                                    ' parameter passed on.
                                    If u.OverrideBlank(request.QueryString("useCalcCaption"), False, "") Then
                                        req.addParam("useCalcCaption", request.QueryString("useCalcCaption"))
                                    End If
                                    ' The report runs with this handler passed in. The returned
                                    ' object carries "errors" and "data". The cols, index and
                                    ' totCols variables are passed to the writers in their
                                    ' starting state.
                                    Dim res = rpt.runAPIReport(req, Me)
                                    Dim cols As ArrayList = Nothing
                                    Dim index As Long = 0
                                    Dim totCols As Long
                                    ' Any non-blank errors value replaces this handler's error
                                    ' list and produces a 400 response instead of report output.
                                    If u.OverrideBlank(res("errors")).Length > 0 Then
                                        errors = res("errors")
                                        setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                                        buildResponse()
                                    Else
                                        ' When the report gives no rawData, the rows are used
                                        ' instead, so both writers always find rawData to work
                                        ' from.
                                        If IsNothing(res("data")("rawData")) Then res("data")("rawData") = res("data")("rows")

                                        ' Only output=csv, matched exactly and with case, gives
                                        ' CSV. A missing, empty or any other value gives JSON.
                                        If request.QueryString("output") IsNot Nothing AndAlso request.QueryString("output").Length > 0 Then
                                            If request.QueryString("output") = "csv" Then
                                                writeCsv(res, cols, index, totCols)
                                            Else
                                                writeJson(res, cols, index, totCols)
                                            End If
                                        Else
                                            writeJson(res, cols, index, totCols)
                                        End If

                                    End If

                                End If
                            End If
                        Else
                            ' This path records the error code without setting a status or
                            ' building a response.
                            errors.Add("-504")
                        End If
                    ElseIf request.QueryString("reportID") IsNot Nothing Then
                        ' The report ID is lowercased, so matching against the case labels ignores
                        ' case.
                        Dim key As String = request.QueryString("reportID").ToLower()
                        Select Case key
                            Case "clientplm"
                                Dim cols As ArrayList = Nothing
                                Dim index As Long = 0
                                Dim totCols As Long
                                ' The client and project summary reports and the budget analysis
                                ' follow the same pattern. A non-null errors value is wrapped in a
                                ' one-item array under "error" and the response is built without
                                ' setting a status code here.
                                Dim res As ASObject = getClientPandL()
                                If Not IsNothing(res("errors")) Then
                                    Dim errs As New List(Of ASObject)
                                    errs.Add(res("errors"))
                                    Dim err As New ASObject()
                                    err.Add("error",
                                            errs.ToArray)
                                    appendError(err)
                                    buildResponse()
                                    Return
                                Else
                                    ' rawData is always overwritten with rows on this path, unlike
                                    ' the reportKey path, which fills it only when it is missing.
                                    res("data")("rawData") = res("data")("rows")
                                    If request.QueryString("output") IsNot Nothing AndAlso request.QueryString("output").Length > 0 Then
                                        If request.QueryString("output") = "csv" Then
                                            writeCsv(res, cols, index, totCols)
                                        Else
                                            writeJson(res, cols, index, totCols)
                                        End If
                                    Else
                                        writeJson(res, cols, index, totCols)
                                    End If
                                End If
                            Case "projectplm"
                                Dim cols As ArrayList = Nothing
                                Dim index As Long = 0
                                Dim totCols As Long
                                Dim res As ASObject = getProjectPandL()
                                If Not IsNothing(res("errors")) Then
                                    Dim errs As New List(Of ASObject)
                                    errs.Add(res("errors"))
                                    Dim err As New ASObject()
                                    err.Add("error",
                                            errs.ToArray)
                                    appendError(err)
                                    buildResponse()
                                    Return
                                Else
                                    res("data")("rawData") = res("data")("rows")
                                    If request.QueryString("output") IsNot Nothing AndAlso request.QueryString("output").Length > 0 Then
                                        If request.QueryString("output") = "csv" Then
                                            writeCsv(res, cols, index, totCols)
                                        Else
                                            writeJson(res, cols, index, totCols)
                                        End If
                                    Else
                                        writeJson(res, cols, index, totCols)
                                    End If
                                End If
                            ' The detail reports return whether or not they succeed. Nothing is
                            ' written here on success, and on failure only the wrapped error is
                            ' appended before buildResponse.
                            Case "clientpld"
                                Dim res As ASObject = getClientPandLDetail()
                                If Not IsNothing(res("errors")) Then
                                    Dim errs As New List(Of ASObject)
                                    errs.Add(res("errors"))
                                    Dim err As New ASObject()
                                    err.Add("error",
                                            errs.ToArray)
                                    appendError(err)
                                    buildResponse()
                                    Return
                                Else
                                    Return
                                End If
                            Case "projectpld"
                                Dim res As ASObject = getProjectPandLDetail()
                                If Not IsNothing(res("errors")) Then
                                    Dim errs As New List(Of ASObject)
                                    errs.Add(res("errors"))
                                    Dim err As New ASObject()
                                    err.Add("error",
                                            errs.ToArray)
                                    appendError(err)
                                    buildResponse()
                                    Return
                                Else
                                    Return
                                End If
                            ' Project budget analysis uses the same error wrapping and CSV/JSON
                            ' choice as the summary reports above.
                            Case "prjbudanal"
                                '##Project Budget Analysis
                                Dim cols As ArrayList = Nothing
                                Dim index As Long = 0
                                Dim totCols As Long
                                Dim res As ASObject = getProjectBudgetAnalysis()
                                If Not IsNothing(res("errors")) Then
                                    Dim errs As New List(Of ASObject)
                                    errs.Add(res("errors"))
                                    Dim err As New ASObject()
                                    err.Add("error",
                                            errs.ToArray)
                                    appendError(err)
                                    buildResponse()
                                    Return
                                Else
                                    res("data")("rawData") = res("data")("rows")
                                    If request.QueryString("output") IsNot Nothing AndAlso request.QueryString("output").Length > 0 Then
                                        If request.QueryString("output") = "csv" Then
                                            writeCsv(res, cols, index, totCols)
                                        Else
                                            writeJson(res, cols, index, totCols)
                                        End If
                                    Else
                                        writeJson(res, cols, index, totCols)
                                    End If
                                End If
                            ' An unrecognised reportID gets 400 with a fixed message.
                            Case Else
                                fa = New ASObject()
                                fa.Add("error", "The reportID is not valid")
                                appendError(fa)
                                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                                buildResponse()
                        End Select
                    ElseIf request.QueryString("linkKey") IsNot Nothing Then
                        'We need to query the database and make sure that the link key is a valid one.
                        ' Thus allowing you to convert this into a report key so that we will have a more consistent way of
                        ' returning a PDF *and* the link key is not as long as the report key which would be nice to use this but is just too hard.
                        'needs to be cleaned from url encoding before sent in
                        Dim expHtml As String = context.Request.QueryString("linkKey")
                        ' The link key is URL-token Base64. It is decoded to bytes, read as UTF-8
                        ' text, decrypted and parsed as a Long. A value that is not numeric after
                        ' decrypting throws and falls to the Catch block.
                        Dim utfBytes As Byte() = HttpServerUtility.UrlTokenDecode(expHtml)
                        Dim urlKey As Long = Long.Parse(u.Decrypt(Text.Encoding.UTF8.GetString(utfBytes), True, True))
                        d.RemoveParameters(False)
                        d.AddParameter("@UrlKey", urlKey, 0, 0)
                        ' The stored URL row holds the saved report parameters. A missing row
                        ' leads to the "report link is not valid" reply below.
                        Dim row As DataRow = d.ExecuteDataRow("sptUrlGet")
                        If Not IsNothing(row) Then
                            Dim entry As New ASObject
                            ' We should have the parameters that we need for this link now.
                            Dim list() As String = row("ReportParms").ToString.Split("^")
                            For Each item As String In list
                                Dim subs() As String = item.Split(":")
                                ' Items without a colon are skipped. Only the text before the
                                ' second colon is kept as the value.
                                If subs.Length < 2 Then Continue For
                                entry.Add(subs(0), subs(1))
                            Next
                            ' A missing or non-numeric reportKey leaves reportKey at 0. The If
                            ' below then skips the report, and no response is written on this
                            ' path.
                            Long.TryParse(entry("reportKey"), reportKey)
                            If reportKey <> 0 Then
                                req.clearParams()
                                req.addParam("reportKey", reportKey)
                                req.addParam("apiReportCFMaximum", apiReportCFMaximum)
                                Dim lst As New List(Of ASObject)
                                Dim prm As ASObject
                                ' searchText is passed straight through as a request parameter.
                                ' Every other entry except reportKey becomes a prompt.
                                For Each item As DictionaryEntry In entry
                                    If item.Key.ToLower = "searchtext" Then
                                        req.addParam("searchText", item.Value)
                                    ElseIf item.Key.ToLower <> "reportkey" Then
                                        prm = New ASObject
                                        ' The same CF_ rule as the query-string path applies
                                        ' before the suffix is examined.
                                        Dim nme As String = IIf(item.Key.IndexOf("CF_") >= 0, item.Key, item.Key.Replace("_", " "))
                                        ' we need to make sure that we strip off the prompt type from the name.
                                        Dim ptype As String = nme.Substring(nme.Length - 2, 1)
                                        Dim pn As String = nme.Substring(nme.Length - 1, 1)
                                        Dim exists As Boolean = False
                                        If IsNumeric(nme.Substring(nme.Length - 1)) Then nme = nme.Substring(0, nme.Length - 2)
                                        prm.Add("name", nme)
                                        prm.Add("raw", item.Value)
                                        ' Names are matched without case so that the parts of a
                                        ' two-part prompt ("...1" and "...2") fill one prompt
                                        ' object instead of two.
                                        Dim exist As ASObject = lst.Find(
                                            Function(prompt As ASObject)
                                                If prompt("name").ToString.ToLower = nme.ToLower Then
                                                    Return True
                                                Else
                                                    Return False
                                                End If
                                            End Function)
                                        If Not IsNothing(exist) Then
                                            prm = exist
                                            exists = True
                                        End If
                                        ' A part number of 2 sets parameter2, and anything else
                                        ' sets parameter1. A new prompt is added to the list only
                                        ' if its value is non-empty. If the "1" part is empty, the
                                        ' "2" part creates the prompt with only parameter2 set.
                                        Select Case pn
                                            Case "1"
                                                prm.Add("parameter1", item.Value)
                                            Case "2"
                                                prm.Add("parameter2", item.Value)
                                            Case Else
                                                prm.Add("parameter1", item.Value)
                                        End Select
                                        ' Now we need to add the prompt,
                                        If item.Value.ToString.Length > 0 And exists = False Then lst.Add(prm)
                                        prm = Nothing
                                    End If
                                Next
                                ' The list is copied into an ArrayList, the same prompt shape the
                                ' reportKey path sends.
                                Dim prompts As New ArrayList(lst)
                                req.addParam("prompts", prompts)
                                ' isLinkKey marks the request as coming from a stored link.
                                req.addParam("isLinkKey", True)
                                Dim res = rpt.runAPIReport(req, Me)
                                Dim cols As ArrayList = Nothing
                                Dim index As Long = 0
                                Dim totCols As Long
                                If u.OverrideBlank(res("errors")).Length > 0 Then
                                    errors = res("errors")
                                    setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                                    buildResponse()
                                Else
                                    ' Link reports always come back as CSV. The output query value
                                    ' is not consulted on this path.
                                    writeCsv(res, cols, index, totCols)
                                End If
                            End If
                        Else
                            ' This reply is written directly rather than through buildResponse.
                            ' The body carries the log id, the event and the error array, with
                            ' dates in ISO-like format.
                            fa = New ASObject()
                            fa.Add("error", "The report link is not valid")
                            appendError(fa)
                            Dim resps As New ASObject()
                            resps.Add("logid", guid)
                            resps.Add("event", myEvent)
                            resps.Add("errors", errors.ToArray)
                            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                            ' The date format string gives output like 2000-01-31T13:45:00, with
                            ' no zone.
                            response.Write(jsonSer.SerializeASObject(resps, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                            Return
                        End If
                    Else '##Neither reportKey nor reportID was passed on query
                        ' A query that has keys but no reportKey, reportID or linkKey gets 400
                        ' with the same directly written body.
                        fa = New ASObject()
                        fa.Add("error", "A reportKey is required")
                        appendError(fa)
                        Dim resps As New ASObject()
                        resps.Add("logid", guid)
                        resps.Add("event", myEvent)
                        resps.Add("errors", errors.ToArray)
                        setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                        response.Write(jsonSer.SerializeASObject(resps, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                        Return
                    End If
                Else
                    ' A request with no query string at all only records "-504".
                    errors.Add("-504")
                End If
            Catch ex As Exception
                ' The match is on exact exception text. This text comes from Base-64 decoding of a
                ' malformed key and is reported as 404. If the text differs, the exception falls
                ' through to the 500 branch.
                If ex.Message = "Invalid length for a Base-64 char array or string." Then
                    fa = New ASObject()
                    fa.Add("error", "The reportKey is invalid")
                    appendError(fa)
                    Dim resps As New ASObject()
                    resps.Add("logid", guid)
                    resps.Add("event", myEvent)
                    resps.Add("errors", errors.ToArray)
                    setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                    response.Write(jsonSer.SerializeASObject(resps, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                    Return
                ElseIf ex.Message = "Parameter1 is not a valid date" Or ex.Message = "Parameter2 is not a valid date" Then
                    ' Date validation failures from the report are returned as 400 with the
                    ' original message, so callers can see which parameter was wrong.
                    fa = New ASObject()
                    fa.Add("error", ex.Message)
                    appendError(fa)
                    Dim resps As New ASObject()
                    resps.Add("logid", guid)
                    resps.Add("event", myEvent)
                    resps.Add("errors", errors.ToArray)
                    setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                    response.Write(jsonSer.SerializeASObject(resps, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                    Return
                Else
                    ' Every other exception is recorded with code 500. No response is built in
                    ' this branch.
                    appendError("Unknown error: " & ex.Message, "", 500L, Nothing)
                End If
            Finally

            End Try


        End Sub

    End Class
End Namespace
