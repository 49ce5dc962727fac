' Sets up, runs and exports report objects for one user and company. initReport picks the output
' folder, loads the company's font and logo preferences, builds a printed-on timestamp in the
' user's culture and time zone, and reads the user name. run copies that state onto a late-bound
' report object and runs it under the user's culture. exportReport writes the rendered document
' into a per-run subfolder and returns its relative name. initReport must run first, because run
' and the exporters read ci, _reportPath and _folderName, which only initReport sets.
Imports System.Globalization

Namespace Reports
Public Class ReportRunManager

    Protected f As New Functions
    Protected u As New Utilities
    Private rootPath As String = ""
    ''' <summary>
    ''' Set by exportReport to the name plus extension, which the private Export methods read. After
    ''' exporting it holds the folder-relative path that exportReport returns.
    ''' </summary>
    Private fileName As String = ""
    Private ci As CultureInfo
    ''' <summary>
    ''' Company preference row from initReport; when it is Nothing, the public font fields keep the
    ''' defaults declared below.
    ''' </summary>
    Private rowPref As DataRow
    Public reportFont As String = "Arial"
    Public reportTitleFontSize As Int16 = 12
    Public reportConditionsFontSize As Int16 = 10
    Public reportTopLabelsFontSize As Int16 = 8
    Public reportGroupFontSize As Int16 = 8
    Public reportDetailFontSize As Int16 = 8
    Public reportSubTotalFontSize As Int16 = 8
    Public reportGrandTotalFontSize As Int16 = 8
    Public reportPageFooterFontSize As Int16 = 8
    Public reportLogo As String = ""

    Private _useCommonFilePath As Boolean
    Private _culture As Integer
    Private _reportPath As String = ""
    Private _folderName As String = ""
    Private _userName As String = ""
    Private _datePrinted As String = ""
    Private _datePrintedOnly As String = ""

    ''' <summary>
    ''' Passed to the report as reportExportType. TEXT and Threads have no case in exportReport, so
    ''' they fall through to the PDF branch.
    ''' </summary>
    Public Enum exportType As Integer

        PDF = 2
        EXCEL = 4
        EXCEL_BUILDER = 5
        RTF = 6
        HTML = 7
        CSV_DATA_ONLY = 8
        CSV = 9
        TEXT = 10
        Threads = 11

    End Enum

    Public ReadOnly Property useCommonFilePath() As Boolean
        Get
            Return _useCommonFilePath
        End Get
    End Property

    Public ReadOnly Property culture() As Integer
        Get
            Return _culture
        End Get
    End Property

    Public ReadOnly Property preferences() As DataRow
        Get
            Return rowPref
        End Get
    End Property

    Public ReadOnly Property reportPath() As String
        Get
            Return _reportPath
        End Get
    End Property

    Public ReadOnly Property folderName() As String
        Get
            Return _folderName
        End Get
    End Property

    Public ReadOnly Property userName() As String
        Get
            Return _userName
        End Get
    End Property

    Public ReadOnly Property datePrinted() As String
        Get
            Return _datePrinted
        End Get
    End Property

    ''' <summary>
    ''' Must be called before run or exportReport. It fills every private field the later calls
    ''' read.
    ''' </summary>
    Public Sub initReport(ByVal companyKey As Long, ByVal userKey As Long, ByVal culture As Integer, ByVal timeZoneIndex As Integer, Optional ByVal aspxCaller As Boolean = False, Optional ByVal folderNameSalt As String = "")
        Dim path As String = u.MapPath(".")
        rootPath = path

        ' If the mapped current directory ends in "reports" (any case), or the caller is an ASPX
        ' page, the root moves to the parent directory. report_files is then resolved from there.
        If path.Length > 0 Then
            If path.Substring(path.Length - 7).ToLower() = "reports" Or aspxCaller Then
                rootPath = u.MapPath("../")
            End If
        End If

        _culture = culture
        ' Unique per run: userKey 42 gives "42_", then a 14-digit
        ' month-day-year-hour-minute-second stamp, then the salt. The salt keeps two runs by the
        ' same user in the same second apart.
        _folderName = userKey & "_" & Now.ToString("MMddyyyyHHmmss", CultureInfo.InvariantCulture) & folderNameSalt

        ' The shared CommonFilePath is used only when it is set and SaveReportsLocal is blank or
        ' 0. Every other case writes under the local root, and _useCommonFilePath stays False.
        If u.GetAppSetting("CommonFilePath").Length > 0 Then
            If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0L, "") = 0 Then
                _useCommonFilePath = True
                _reportPath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files"
            Else
                _reportPath = u.EndsWith(rootPath, "\") & "report_files"
            End If
        Else
            _reportPath = u.EndsWith(rootPath, "\") & "report_files"
        End If

        rowPref = f.GetPreferenceRow(companyKey)

        If Not rowPref Is Nothing Then
            ' OverrideNull supplies the listed default for each column. Sizes are narrowed to
            ' Int16 with CShort.
            reportFont = u.OverrideNull(rowPref("ReportFont"), "Arial")
            reportTitleFontSize = CShort(u.OverrideNull(rowPref("ReportTitleFontSize"), 12L))
            reportConditionsFontSize = CShort(u.OverrideNull(rowPref("ReportConditionsFontSize"), 10L))
            reportTopLabelsFontSize = CShort(u.OverrideNull(rowPref("ReportTopLabelsFontSize"), 8L))
            reportGroupFontSize = CShort(u.OverrideNull(rowPref("ReportGroupFontSize"), 8L))
            reportDetailFontSize = CShort(u.OverrideNull(rowPref("ReportDetailFontSize"), 8L))
            reportSubTotalFontSize = CShort(u.OverrideNull(rowPref("ReportSubTotalFontSize"), 8L))
            reportGrandTotalFontSize = CShort(u.OverrideNull(rowPref("ReportGrandTotalFontSize"), 8L))
            reportPageFooterFontSize = CShort(u.OverrideNull(rowPref("ReportPageFooterFontSize"), 8L))
            reportLogo = u.OverrideNull(rowPref("ReportLogo"))
        End If

        ' culture is a numeric LCID (for example 1033), so the same value later drives thread
        ' culture and date formats.
        ci = New CultureInfo(_culture)

        Dim tz As New TimeZoneUtil
        ' Current UTC time is shifted to the caller's zone. The app-level TimeZoneIndex setting is
        ' passed to OverrideBlank as the fallback for timeZoneIndex.
        Dim tzNow As Date = tz.ToLocalTime(Now.ToUniversalTime, CInt(u.OverrideBlank(timeZoneIndex, u.GetAppSetting("TimeZoneIndex"))))

        ' "d" and "t" are the short date and short time patterns of ci. _datePrintedOnly keeps
        ' just the date part for reports that want it alone.
        _datePrinted = "Printed On: " & tzNow.ToString("d", ci) & " " & tzNow.ToString("t", ci)
        _datePrintedOnly = tzNow.ToString("d", ci)

        Dim s As New DBSession
        ' The user record is loaded by key only to read the display name passed to reports.
        s.Load("user", userKey, False)

        _userName = s.UserName
    End Sub

    ''' <summary>
    ''' rpt is typed Object, so every member below is bound at run time. Any report passed in must
    ''' expose all of them, or the call fails when that line runs.
    ''' </summary>
    Public Sub run(ByRef rpt As Object, Optional exportType As exportType = exportType.PDF, Optional fontOverride As Boolean = False)
        Dim cache As String = LCase(u.OverrideBlank(u.GetAppSetting("DisableReportCache"), "false"))
        Dim cacheLocation As String = u.EndsWith(_reportPath, "\") & "cache"

        ' Disk caching under report_files\cache is on unless DisableReportCache holds something
        ' other than "false" (any case). A blank setting counts as "false".
        If cache = "false" Then
            rpt.Document.CacheToDisk = True
            u.FolderExists(cacheLocation, True)
            rpt.Document.CacheToDiskLocation = cacheLocation
        End If

        rpt.Document.Printer.PrinterName = ""
        rpt.fontOverride = fontOverride
        ' fontOverride replaces only the font face with Arial. The font sizes still come from the
        ' preferences.
        rpt.reportFont = IIf(fontOverride, "Arial", reportFont)
        rpt.titleFontSize = reportTitleFontSize
        rpt.conditionFontSize = reportConditionsFontSize
        rpt.topLabelsFontSize = reportTopLabelsFontSize
        rpt.groupFontSize = reportGroupFontSize
        rpt.detailFontSize = reportDetailFontSize
        rpt.subTotalFontSize = reportSubTotalFontSize
        rpt.pageFooterFontSize = reportPageFooterFontSize
        rpt.grandTotalFontSize = reportGrandTotalFontSize
        rpt.reportLogo = reportLogo
        rpt.userName = _userName
        rpt.datePrinted = _datePrinted
        rpt.datePrintedOnly = _datePrintedOnly
        rpt.rootPath = rootPath
        rpt.shortDatePattern = ci.DateTimeFormat.ShortDatePattern
        rpt.reportExportType = exportType
        rpt.culture = _culture

        ' The report runs under the user's culture so its dates and numbers format for that user.
        System.Threading.Thread.CurrentThread.CurrentCulture = ci
        System.Threading.Thread.CurrentThread.CurrentUICulture = ci

        Try
            rpt.Run(False)
        Finally
            Dim ci2 As CultureInfo = New CultureInfo(1033)

            System.Threading.Thread.CurrentThread.CurrentCulture = ci2
            System.Threading.Thread.CurrentThread.CurrentUICulture = ci2
        End Try
    End Sub

    ''' <summary>
    ''' Returns "&lt;folderName&gt;/&lt;reportName&gt;.&lt;ext&gt;" with a forward slash, e.g.
    ''' "Sales" with EXCEL gives "&lt;folderName&gt;/Sales.xls". On disk the file sits at
    ''' _reportPath\&lt;folderName&gt;\Sales.xls.
    ''' </summary>
    Public Function exportReport(ByRef rpt As Object, reportName As String, reportExportType As exportType) As String
        fileName = reportName

        Select Case reportExportType
            Case exportType.PDF
                fileName &= ".pdf"
                ExportPDF(rpt)
            Case exportType.EXCEL
                fileName &= ".xls"
                ExportExcel(rpt)
            Case exportType.EXCEL_BUILDER
                fileName &= ".xls"
                ExportExcelBuilder(rpt)
            Case exportType.RTF
                fileName &= ".rtf"
                ExportRTF(rpt)
            Case exportType.HTML
                fileName &= ".html"
                ExportHTML(rpt)
            ' Both CSV variants go through the text exporter with a .csv extension. Any difference
            ' between them has to come from the report itself.
            Case exportType.CSV
                fileName &= ".csv"
                ExportText(rpt)
            Case exportType.CSV_DATA_ONLY
                fileName &= ".csv"
                ExportText(rpt)
            Case Else
                fileName &= ".pdf"
                ExportPDF(rpt)
        End Select

        ' The returned value is assembled here whether or not an Export method actually wrote a
        ' file.
        fileName = _folderName & "/" & fileName

        Return fileName
    End Function

    ''' <summary>
    ''' Nothing is written when _reportPath is empty or FolderExists returns False. In those cases
    ''' the method returns without error.
    ''' </summary>
    Private Sub ExportPDF(ByRef rpt As Object)
        Dim pdf As New DataDynamics.ActiveReports.Export.Pdf.PdfExport

        If Len(_reportPath) > 0 Then
            pdf.Version = CType(2, DataDynamics.ActiveReports.Export.Pdf.PdfVersion)

            If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
                pdf.Version = CType(0, DataDynamics.ActiveReports.Export.Pdf.PdfVersion)
                pdf.ImageQuality = DataDynamics.ActiveReports.Export.Pdf.ImageQuality.High

                ' Any export exception gets one retry after a one-second pause. If the retry also
                ' fails, its exception propagates to the caller.
                Try
                    pdf.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
                Catch e As Exception
                    System.Threading.Thread.Sleep(1000)
                    pdf.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
                End Try
            End If
        End If

        pdf = Nothing
    End Sub

    Private Sub ExportExcel(ByRef rpt As Object)
        Dim xls As New DataDynamics.ActiveReports.Export.Xls.XlsExport

        If Len(_reportPath) > 0 Then
            If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
                xls.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
            End If
        End If

        xls = Nothing
    End Sub

    Private Sub ExportRTF(ByRef rpt As Object)
        Dim rtf As New DataDynamics.ActiveReports.Export.Rtf.RtfExport

        If Len(_reportPath) > 0 Then
            If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
                rtf.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
            End If
        End If

        rtf = Nothing
    End Sub

    Private Sub ExportHTML(ByRef rpt As Object)
        Dim html As New DataDynamics.ActiveReports.Export.Html.HtmlExport

        If Len(_reportPath) > 0 Then
            If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
                html.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
            End If
        End If

        html = Nothing
    End Sub

    ''' <summary>
    ''' Unlike the other exporters, this calls the report's own save method instead of exporting
    ''' rpt.Document. So rpt must expose save when EXCEL_BUILDER is chosen.
    ''' </summary>
    Private Sub ExportExcelBuilder(ByRef rpt As Object)
        If Len(_reportPath) > 0 Then
            If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
                rpt.save(u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used for both CSV export types. The target path is built the same way as in the other
    ''' exporters, from _reportPath, _folderName and fileName.
    ''' </summary>
    Private Sub ExportText(ByRef rpt As Object)
        Dim text As New DataDynamics.ActiveReports.Export.Text.TextExport

        If Len(_reportPath) > 0 Then
            If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
                text.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
            End If
        End If

        text = Nothing
    End Sub

End Class
End Namespace
