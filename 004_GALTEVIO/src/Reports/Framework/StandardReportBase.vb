' Provides the shared pipeline for server-side reports. A subclass's run calls initReport to check
' the request and build a ReportRunManager, fills rpt and its data, and then calls runReport, or
' runOnly followed by exportOnly, to render the report, export it and describe the output file in
' response. Rendering and export happen under the user's print culture. The export paths switch
' the thread back to English (United States), LCID 1033, afterwards, or do so just before
' rethrowing. Filter descriptions build up in _conditions through addCondition. There, tokens of
' the form |id|English text| are replaced with translations that loadLanguage loaded for langID.
' GroupByField and GroupByFieldDisplayName turn numeric grouping codes into column names and
' captions.
Imports System.Globalization
Imports com.TheSilentGroup.Fluorine
Imports System.Threading
Imports GALTEVIO.Framework
Imports System.Text.RegularExpressions

Namespace Reports.Framework
''' <summary>
''' Subclasses must implement run. runReport, runOnly and exportOnly use runMgr without a null
''' check, so initReport must succeed before any of them is called.
''' </summary>
Public MustInherit Class StandardReportBase
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Holds the comma-separated, possibly truncated filter descriptions that addCondition builds
    ''' up and conditions exposes; setCondition replaces the whole value.
    ''' </summary>
    Private _conditions As String = ""
    ''' <summary>
    ''' A value set before initReport reaches runMgr through runMgr.initReport; after that, the
    ''' property setter copies changes onto runMgr.
    ''' </summary>
    Private _doNotUseURLEncoding As Boolean = False
    ''' <summary>
    ''' Created in initReport and Nothing until then.
    ''' </summary>
    Protected runMgr As ReportRunManager
    ''' <summary>
    ''' Typed Object so subclasses can set report-specific members such as DataSource, PrintFormat
    ''' or dvIncreases through late binding.
    ''' </summary>
    Protected rpt As Object 'ActiveReports.Document.SectionReport 
    Protected dv As DataView
    Protected reportName As String = ""
    ''' <summary>
    ''' runReport and exportOnly overwrite this from parms("exportType"), with PDF as the
    ''' OverrideBlank default.
    ''' </summary>
    Protected reportExportType As ReportRunManager.exportType = ReportRunManager.exportType.PDF
    ''' <summary>
    ''' Passed unchanged to runMgr.initReport.
    ''' </summary>
    Protected folderNameSalt As String = ""
    ''' <summary>
    ''' Read from the request in initReport. A value above zero makes runReport build a
    ''' scheduled-report download link instead of the normal link.
    ''' </summary>
    Protected calendarReportKey As Long = 0
    'New addition to send in string values as JSON
    Protected _stringValueJSON As String = ""
    ''' <summary>
    ''' Filled by loadLanguage. localize looks entries up by "S_" &amp; id and then by language
    ''' code.
    ''' </summary>
    Protected strValues As ASObject
    ''' <summary>
    ''' Replaced by runMgr.langID only when initReport runs fully; it keeps its earlier value when
    ''' ByPassInitReport is set.
    ''' </summary>
    Protected langID As String = "EN"
    Public MustOverride Function run(ByVal request As ASObject) As ASObject

    ''' <summary>
    ''' Typed Object and converted with CBool, so any value CBool accepts can be assigned. When
    ''' runMgr already exists, the setter also copies the new value onto it.
    ''' </summary>
    Public Property DoNotUseURLEncoding() As Object
        Get
            Return _doNotUseURLEncoding
        End Get
        Set(ByVal value As Object)
            _doNotUseURLEncoding = CBool(value)
            If Not runMgr Is Nothing Then
                If Not runMgr.doNotUseURLEncoding = _doNotUseURLEncoding Then
                    runMgr.doNotUseURLEncoding = _doNotUseURLEncoding
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property conditions() As String
        Get
            Return _conditions
        End Get
    End Property

    Public Sub New()
    End Sub
    ''' <summary>
    ''' The parameter has no type, so it is an Object and is converted with CBool, like the property
    ''' setter.
    ''' </summary>
    Public Sub New(ByVal DoNotUseURLEncoding)
        _doNotUseURLEncoding = CBool(DoNotUseURLEncoding)
    End Sub

    ''' <summary>
    ''' Renders rpt, then exports it only if no error has been recorded, and fills response with
    ''' fileName, reportName, fileQS, useCommonFilePath and folderPath. The subclass must set rpt
    ''' and reportName first.
    ''' </summary>
    Public Sub runReport()
        Try
            reportExportType = OverrideBlank(parms("exportType"), ReportRunManager.exportType.PDF, "")
            ' EXCEL_BUILDER skips rendering here, but the export call below still runs for it.
            If reportExportType <> ReportRunManager.exportType.EXCEL_BUILDER Then
                runMgr.run(rpt, reportExportType, False)
            End If

        Catch ex As Exception
            ' A failure whose message contains "font" in any letter case gets one retry with the
            ' third run argument set to True, which the warning ties to Arial. If the retry fails
            ' too, the error logged carries the first exception's message and stack trace.
            If OverrideBlank(ex.Message).ToLower().IndexOf("font") >= 0 Then
                appendWarning("An error occurred with a font on this report. The report will be run with Arial font.", "", 0, "")
                Try
                    reportExportType = OverrideBlank(parms("exportType"), ReportRunManager.exportType.PDF, "")
                    If reportExportType <> ReportRunManager.exportType.EXCEL_BUILDER Then

                        runMgr.run(rpt, reportExportType, True)
                    End If
                Catch ex2 As Exception
                    appendError("Error Running Report " & ex.Message & " " & ex.StackTrace, "row", "", "")
                End Try
            Else
                appendError("Error Running Report " & ex.Message & " " & ex.StackTrace, "row", "", "")
            End If
        End Try

        ' Skipped when either run attempt or the subclass recorded an error, so response then has
        ' no file fields.
        If Not errorsExist Then
            ' Export runs under the user's print culture, so culture-sensitive formatting during
            ' export uses it.
            Dim cUserCulture As CultureInfo = ci(printCulture)
            Thread.CurrentThread.CurrentCulture = cUserCulture
            Thread.CurrentThread.CurrentUICulture = cUserCulture
            Try
                response("fileName") = runMgr.exportReport(rpt, reportName, reportExportType)
                response("reportName") = OverrideBlank(reportName)
            Catch ex As GrapeCity.SpreadBuilder.ColumnCountOutOfRangeException
                appendError("Excel can only export 16,384 columns.  Please limit the number of selected columns.", "row", "", "")
            Catch ex As Exception
                Dim cENErr As New CultureInfo(1033)
                Thread.CurrentThread.CurrentCulture = cENErr
                Thread.CurrentThread.CurrentUICulture = cENErr
                Throw
            End Try
            ' For a scheduled report, the link always goes through scheduleReportDownload.aspx
            ' with "companyKey/scheduled_reports/file|reportName", prefixed with FileRoot when
            ' that setting is not empty. Example: companyKey 12, fileName "a\b.pdf", reportName
            ' "Activity" and no FileRoot give "12/scheduled_reports/a/b.pdf|Activity". Otherwise
            ' PDFs go through report_exec.aspx.
            If reportExportType = ReportRunManager.exportType.PDF Then
                If calendarReportKey > 0 Then
                    If GetAppSetting("FileRoot").Length > 0 Then
                        response("fileQS") = BuildLink("reports/scheduleReportDownload.aspx", EndsWith(GetAppSetting("FileRoot"), "\") & companyKey.ToString & "/scheduled_reports/" & Replace(response("fileName"), "\", "/") & "|" & reportName, False)
                    Else
                        response("fileQS") = BuildLink("reports/scheduleReportDownload.aspx", companyKey.ToString & "/scheduled_reports/" & Replace(response("fileName"), "\", "/") & "|" & reportName, False)
                    End If
                Else
                    response("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(response("fileName"), "\", "/"), False)

                End If
            Else
                ' Builds the same scheduled-report links as the PDF branch; only the non-scheduled
                ' case differs.
                If calendarReportKey > 0 Then

                    If GetAppSetting("FileRoot").Length > 0 Then
                        response("fileQS") = BuildLink("reports/scheduleReportDownload.aspx", EndsWith(GetAppSetting("FileRoot"), "\") & companyKey.ToString & "/scheduled_reports/" & Replace(response("fileName"), "\", "/") & "|" & reportName, False)
                    Else
                        response("fileQS") = BuildLink("reports/scheduleReportDownload.aspx", companyKey.ToString & "/scheduled_reports/" & Replace(response("fileName"), "\", "/") & "|" & reportName, False)
                    End If
                Else
                    ' Not wrapped by BuildLink: the client gets a relative path, with backslashes
                    ' turned into forward slashes.
                    response("fileQS") = "report_files/" & Replace(response("fileName"), "\", "/")

                End If

            End If
            response("useCommonFilePath") = runMgr.useCommonFilePath
            ' ToUpper makes the comparison ignore letter case, so "development" also selects
            ' "/WJAPP/".
            If GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                response("folderPath") = "/WJAPP/"
            Else
                response("folderPath") = "/platinum/"
            End If

            ' Returns the thread to English (United States) after export, so later code on this
            ' thread runs in a fixed culture.
            Dim cEN As New CultureInfo(1033)
            Thread.CurrentThread.CurrentCulture = cEN
            Thread.CurrentThread.CurrentUICulture = cEN

        End If
    End Sub

    ''' <summary>
    ''' Renders without exporting, always as PDF, and uses rpt when no report is passed. Errors are
    ''' appended rather than thrown, and the culture is restored to English on both success and
    ''' failure. exportOnly can export the result afterwards.
    ''' </summary>
    Public Sub runOnly(Optional rptToRun As Object = Nothing)
        If rptToRun Is Nothing Then
            rptToRun = rpt
        End If

        Try
            Dim cUserCulture As CultureInfo = ci(printCulture)
            Thread.CurrentThread.CurrentCulture = cUserCulture
            Thread.CurrentThread.CurrentUICulture = cUserCulture

            ' The third argument is False, and unlike runReport there is no font retry here.
            runMgr.run(rptToRun, ReportRunManager.exportType.PDF, False)

            Dim cEN As New CultureInfo(1033)
            Thread.CurrentThread.CurrentCulture = cEN
            Thread.CurrentThread.CurrentUICulture = cEN


        Catch ex As Exception
            Dim cENErr As New CultureInfo(1033)
            Thread.CurrentThread.CurrentCulture = cENErr
            Thread.CurrentThread.CurrentUICulture = cENErr
            appendError("Error Running Report " & ex.Message & " " & ex.StackTrace, "row", "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Export half of runReport for a report already rendered by runOnly. It reads exportType again
    ''' and sets fileName, fileQS and useCommonFilePath. It never builds scheduled-report links or
    ''' sets reportName or folderPath, and it does nothing once an error exists.
    ''' </summary>
    Public Sub exportOnly()
        If Not errorsExist Then
            Dim cUserCulture As CultureInfo = ci(printCulture)
            Thread.CurrentThread.CurrentCulture = cUserCulture
            Thread.CurrentThread.CurrentUICulture = cUserCulture

            reportExportType = OverrideBlank(parms("exportType"), ReportRunManager.exportType.PDF, "")
            Try
                response("fileName") = runMgr.exportReport(rpt, reportName, reportExportType)
            Catch ex As Exception
                Dim cENErr As New CultureInfo(1033)
                Thread.CurrentThread.CurrentCulture = cENErr
                Thread.CurrentThread.CurrentUICulture = cENErr
                Throw
            End Try
            If reportExportType = ReportRunManager.exportType.PDF Then
                response("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(response("fileName"), "\", "/"), False)
            Else
                response("fileQS") = "report_files/" & Replace(response("fileName"), "\", "/")
            End If

            response("useCommonFilePath") = runMgr.useCommonFilePath
            Dim cEN As New CultureInfo(1033)
            Thread.CurrentThread.CurrentCulture = cEN
            Thread.CurrentThread.CurrentUICulture = cEN
        End If
    End Sub
    ''' <summary>
    ''' Returns False when initRequest rejects the request or any setup step throws, which can leave
    ''' runMgr unset; run implementations return response at once in that case. Rights supplies the
    ''' print culture and time zone index passed to the run manager.
    ''' </summary>
    Protected Overridable Function initReport(ByVal request As ASObject, Optional ByVal aspxCaller As Boolean = False, Optional ByVal EmailV2 As Boolean = False) As Boolean
        If Not initRequest(request, True, False) Then Return False

        Try
            Dim r As New Rights(userKey, True)
            ' Read from request directly, not from parms; defaults to 0, which means not
            ' scheduled.
            calendarReportKey = OverrideBlank(request("calendarReportKey"), 0, "")
            ' With ByPassInitReport, the manager is created but runMgr.initReport is never called,
            ' so langID and the user, culture and folder settings are not applied.
            If parms("ByPassInitReport") Then
                runMgr = New ReportRunManager
                Return True
            End If
            runMgr = New ReportRunManager
            runMgr.initReport(companyKey, userKey, r.printCulture, r.TimeZoneIndex, aspxCaller, folderNameSalt, calendarReportKey, _doNotUseURLEncoding, EmailV2)
            langID = runMgr.langID

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Maps grouping codes in the ranges 1–11, 101–108, 201–209 and 301–335 to column names; the
    ''' 301–335 range has gaps above 315, and unknown codes return "". Several codes share a column:
    ''' 5, 102 and 204 all give AccountManagerName, and 4 and 201 both give CompanyName.
    ''' </summary>
    Protected Function GroupByField(ByVal groupByIn As Integer) As String
        Select Case groupByIn
            Case 1
                GroupByField = "OfficeName"
            Case 2
                GroupByField = "DepartmentName"
            Case 3
                GroupByField = "UserName"
            Case 4
                GroupByField = "CompanyName"
            Case 5
                GroupByField = "AccountManagerName"
            Case 6
                GroupByField = "ServiceCode"
            Case 7
                GroupByField = "ServiceDescription"
            Case 8
                GroupByField = "WorkYear"
            Case 9
                GroupByField = "WorkMonth"
            Case 10
                GroupByField = "AccountName"
            Case 11
                GroupByField = "WorkWeek"
            Case 101
                GroupByField = "ProjectTypeName"
            Case 102
                GroupByField = "AccountManagerName"
            Case 103
                GroupByField = "EstCloseMonth"
            Case 104
                GroupByField = "EstCloseYear"
            Case 105
                GroupByField = "ActualCloseMonth"
            Case 106
                GroupByField = "ActualCloseYear"
            Case 107
                GroupByField = "LeadStageName"
            Case 108
                GroupByField = "LeadOutcome"

            Case 201
                GroupByField = "CompanyName"
            Case 202
                GroupByField = "ParentCompanyName"
            Case 203
                GroupByField = "ProjectTypeName"
            Case 204
                GroupByField = "AccountManagerName"
            Case 205
                GroupByField = "CampaignName"
            Case 206
                GroupByField = "DivisionName"
            Case 207
                GroupByField = "ProductName"
            Case 208
                GroupByField = "CompanyTypeName"
            Case 209
                GroupByField = "SegmentName"

            Case 301
                GroupByField = "StationName"
            Case 302
                GroupByField = "ProjectName"
            Case 303
                GroupByField = "TransactionType"
            Case 304
                GroupByField = "TransactionMonth"
            Case 305
                GroupByField = "ProjectStatus"
            Case 306
                GroupByField = "PurchaseOrderNumber"
            Case 307
                GroupByField = "EstimateName"
            Case 308
                GroupByField = "GLCompanyName"
            Case 309
                GroupByField = "InvoiceNumber"
            Case 310
                GroupByField = "TaskID"
            Case 311
                GroupByField = "WeekOfDate"
            Case 312
                GroupByField = "TitleName"
            Case 313
                GroupByField = "MarketName"
            Case 314
                GroupByField = "ItemName"
            Case 315
                GroupByField = "VendorName"
            Case 320
                GroupByField = "FullName"
            Case 325
                GroupByField = "SupervisorFullName"
            Case 330
                GroupByField = "TransactionYearAndMonth"

            Case 335
                GroupByField = "PlanID"

            Case Else
                GroupByField = ""
        End Select
    End Function
    ''' <summary>
    ''' Returns captions for the grouping codes. Codes 209, 309, 310, 312, 314, 315, 320 and 325
    ''' have a column in GroupByField but return "" here.
    ''' </summary>
    Protected Function GroupByFieldDisplayName(ByVal groupByIn As Integer) As String
        Select Case groupByIn
            Case 1
                GroupByFieldDisplayName = "Office"
            Case 2
                GroupByFieldDisplayName = "Department"
            Case 3
                GroupByFieldDisplayName = "Staff Person"
            Case 4
                GroupByFieldDisplayName = "Client"
            Case 5
                GroupByFieldDisplayName = "Account Manager"
            Case 6
                GroupByFieldDisplayName = "Service Code"
            Case 7
                GroupByFieldDisplayName = "Service"
            Case 8
                GroupByFieldDisplayName = "Year"
            Case 9
                GroupByFieldDisplayName = "Month"
            Case 10
                GroupByFieldDisplayName = "AccountName"
            Case 11
                GroupByFieldDisplayName = "Week"

            Case 101
                GroupByFieldDisplayName = "Project Type"
            Case 102
                GroupByFieldDisplayName = "Account Manager"
            Case 103
                GroupByFieldDisplayName = "Est Close Month"
            Case 104
                GroupByFieldDisplayName = "Est Close Year"
            Case 105
                GroupByFieldDisplayName = "Actual Close Month"
            Case 106
                GroupByFieldDisplayName = "Actual Close Year"
            Case 107
                GroupByFieldDisplayName = "Lead Stage"
            Case 108
                GroupByFieldDisplayName = "Lead Outcome"

            Case 201
                GroupByFieldDisplayName = "Client"
            Case 202
                GroupByFieldDisplayName = "Parent Company"
            Case 203
                GroupByFieldDisplayName = "Project Type"
            Case 204
                GroupByFieldDisplayName = "Account Manager"
            Case 205
                GroupByFieldDisplayName = "Campaign"
            Case 206
                GroupByFieldDisplayName = "Division"
            Case 207
                GroupByFieldDisplayName = "Product"
            Case 208
                GroupByFieldDisplayName = "Client Type"

            Case 301
                GroupByFieldDisplayName = "Station"
            Case 302
                GroupByFieldDisplayName = "Project"
            Case 303
                GroupByFieldDisplayName = "Order Type"
            Case 304
                GroupByFieldDisplayName = "Month"
            Case 305
                GroupByFieldDisplayName = "Project Status"
            Case 306
                GroupByFieldDisplayName = "Order Number"
            Case 307
                GroupByFieldDisplayName = "Media Estimate"
            Case 308
                GroupByFieldDisplayName = "Company"
            Case 311
                GroupByFieldDisplayName = "Weekly"
            Case 313
                GroupByFieldDisplayName = "Media Market"
            Case 330
                GroupByFieldDisplayName = "Month and Year"
            Case 335
                GroupByFieldDisplayName = "Media Plan Full Name"


            Case Else
                GroupByFieldDisplayName = ""
        End Select
    End Function
    ''' <summary>
    ''' Returns "" while runMgr or its preferences are not set, for example before initReport;
    ''' otherwise it returns the named preference passed through OverrideNull.
    ''' </summary>
    Protected Function getPreference(ByVal item As String) As String
        If Not runMgr Is Nothing Then
            If Not runMgr.preferences Is Nothing Then
                Return OverrideNull(runMgr.preferences(item))
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' The limit is clamped to 10–500 and applied after localization, so it counts translated
    ''' characters; the ", " separator is not counted. Example: a limit of 5 becomes 10, and
    ''' "Office: Boston North" (20 characters) becomes "Office: Bo...".
    ''' </summary>
    Protected Sub addCondition(ByVal value As String, Optional ByVal characterLimit As Integer = 100)
        If characterLimit < 10 Then
            characterLimit = 10
        End If
        If characterLimit > 500 Then
            characterLimit = 500
        End If
        value = localizeCondition(value)
        If conditions.Length > 0 Then
            _conditions &= ", "
        End If
        If value.Length > characterLimit Then
            value = value.Substring(0, characterLimit) & "..."
        End If

        _conditions &= value
    End Sub
    ''' <summary>
    ''' Replaces all conditions built up so far, without localization or truncation.
    ''' </summary>
    Protected Sub setCondition(ByVal value As String)
        _conditions = value
    End Sub

    ''' <summary>
    ''' Returns only direct children as a comma-separated key list such as "5,7", or "" when there
    ''' are none. Parameters are cleared first so that leftovers from an earlier call are not sent
    ''' with this text command.
    ''' </summary>
    Protected Function GetChildCompanyKeys(ByVal lParentCompanyKey As Long) As String
        Dim sCompanyKeys As String = ""
        Dim dvChildCompanies As DataView
        Dim drChildCompany As DataRowView
        Dim sSQL As String = "SELECT CompanyKey " & _
          "FROM tCompany (NOLOCK) " & _
          "WHERE ParentCompanyKey = " & lParentCompanyKey
        d.RemoveParameters(False)
        dvChildCompanies = d.ExecuteDataView(CommandType.Text, sSQL)
        For Each drChildCompany In dvChildCompanies
            If sCompanyKeys.Length = 0 Then
                sCompanyKeys = drChildCompany("CompanyKey")
            Else
                sCompanyKeys &= "," & drChildCompany("CompanyKey")
            End If
        Next

        Return sCompanyKeys
    End Function
    ''' <summary>
    ''' Values that fail ValueExists give "". Other values get a culture-dependent day and date,
    ''' such as "Tue 5-Mar" under an English culture.
    ''' </summary>
    Protected Function FormatDayDate(ByVal dte As Object) As String
        If ValueExists(dte) Then
            Return Format(dte, "ddd d-MMM")
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Uses the preference row of the user's OwnerCompanyKey when that is set, and of the user's
    ''' own CompanyKey otherwise. A null flag counts as 0, and only 1 returns True.
    ''' </summary>
    Protected Function restrictToGLCompany() As Boolean
        Dim sSQL As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sSQL &= " from tUser u (nolock) "
        sSQL &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sSQL &= " Where u.UserKey = " & userKey
        d.RemoveParameters(False)
        Dim iParm As Integer = CInt(d.ExecScalar(CommandType.Text, sSQL))
        If iParm = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Any deserialization failure leaves strValues as an empty ASObject, so localize finds no
    ''' translations and falls back to the English text.
    ''' </summary>
    Protected Sub loadLanguage(ByVal stringValueJSON As String)
        Try
            Dim oSerializer As New Converters.WJsonSerializer
            _stringValueJSON = stringValueJSON
            strValues = oSerializer.DeserializeObject(_stringValueJSON)
        Catch ex As Exception
            strValues = New ASObject
        End Try

    End Sub
    ''' <summary>
    ''' Decodes one token: splitting "|12|Office|" gives "", "12", "Office" and "". Fewer than three
    ''' parts returns the input unchanged, id 0 returns the English part, and an empty English part
    ''' returns the whole input. For a langID other than "EN", strValues("S_12")(langID) is used
    ''' when it exists and is not empty.
    ''' </summary>
    Protected Function localize(ByVal val As String) As String
        Dim valArr() As String
        valArr = val.Split("|"c)
        If valArr.Length < 3 Then
            Return val
        End If
        Dim stringValueID As Long = OverrideBlank(valArr(1), 0, "")
        Dim englishValue As String = OverrideBlank(valArr(2))

        If stringValueID = 0 Then
            Return englishValue
        End If

        If englishValue.Length > 0 Then
            ' in foreign language, check for value in stringValues.
            If langID <> "EN" Then
                Dim item As ASObject = strValues("S_" & stringValueID)
                If Not item Is Nothing Then
                    If Not item(langID) Is Nothing Then
                        Dim foreignText As String = OverrideBlank(item(langID))
                        If foreignText.Length > 0 Then
                            Return foreignText
                        End If
                    End If
                End If
            End If
            ' In english, return the given text
            Return englishValue
        End If

        Return val

    End Function

    ''' <summary>
    ''' Copies the text between regex matches unchanged and replaces each match with what localize
    ''' returns, keeping the original token when that result is empty. Example: "Office:
    ''' |12|Boston|, All" becomes "Office: " plus the localized Boston plus ", All".
    ''' </summary>
    Private Function localizeCondition(ByVal text As String) As String
        ' Given text with encoded string values, return the text with all encoded values replaced with the "localized" versions.
        ' Encoded values have the format: |string reference id| English value |
        ' Only locate the value for the "localized" version of the string if the string and string reference id combination exists.
        Dim pattern As String = "\|(\d+)\|([^\|]*)\|"
        Dim m As Match
        Dim muchText As String
        Dim startPos As Integer
        Dim matchLen As Integer

        Dim localizeText As String = ""
        Dim pos As Integer = 0
        Dim newText As String
        For Each m In Regex.Matches(text, pattern, RegexOptions.IgnoreCase)
            muchText = m.Value
            startPos = m.Index
            matchLen = m.Length
            If startPos < text.Length Then
                localizeText &= text.Substring(pos, startPos - pos)
            End If
            newText = localize(muchText)
            If newText = "" Then
                newText = muchText
            End If
            localizeText &= newText
            ' pos marks the end of the last match, so the next Substring starts after it.
            pos = startPos + matchLen
        Next
        ' Appends whatever follows the last match, or the whole text when nothing matched.
        If pos < text.Length Then
            localizeText &= text.Substring(pos)
        End If
        Return localizeText
    End Function
End Class
End Namespace
