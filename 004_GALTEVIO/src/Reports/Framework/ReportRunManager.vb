' Sets up and runs late-bound section reports, then writes each one to disk in the chosen export
' format and returns a relative link to the file. initReport must run first. It fixes the output
' folder and path, loads the company's font and logo preferences, and sets the culture, language,
' print stamp and user name. run copies those settings onto the report object and runs it under
' that culture. exportReport then builds the file name and sends it to one Export method. Each
' Export method writes into reportPath\folderName and can rename the shared fileName field as it
' goes.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports.Export.Word.Section
Imports System.Text
Imports System.Web.HttpContext
Imports GALTEVIO.Framework

Namespace Reports.Framework
Public Class ReportRunManager
	'Called By
	'MapDataTable.aspx.vb
	'MapDataEvent.aspx.vb

	'Calls
	Protected f As New Functions
	Protected u As New Utilities

	Private rootPath As String = "" 'Physical location of web folder; a.k.a. .\api
	''' <summary>
	''' Holds the file name while exportReport builds it. ExportPDF, ExportExcel and ExportExcel97
	''' can change it, so the returned link reflects their changes.
	''' </summary>
	Private fileName As String = ""
	Private ci As System.Globalization.CultureInfo
	''' <summary>
	''' The company preference row from initReport. It stays Nothing when GetPreferenceRow finds
	''' none, and the defaults below then remain.
	''' </summary>
	Private rowPref As DataRow

	''' <summary>
	''' These defaults are used when initReport finds no preference row or when a preference column
	''' is null. run copies them onto the report.
	''' </summary>
	Public reportFont As String = "Arial"
	Public reportTitleFontSize As Short = 12
	Public reportConditionsFontSize As Short = 10
	Public reportTopLabelsFontSize As Short = 8
	Public reportGroupFontSize As Short = 8
	Public reportDetailFontSize As Short = 8
	Public reportSubTotalFontSize As Short = 8
	Public reportGrandTotalFontSize As Short = 8
	Public reportPageFooterFontSize As Short = 8
	Public reportLogo As String = ""
	Public doNotUseURLEncoding As Boolean = False

	''' <summary>
	''' True only when the CommonFilePath setting is present and SaveReportsLocal is blank or 0, so
	''' files go to the shared path rather than under rootPath.
	''' </summary>
	Private _useCommonFilePath As Boolean
	Public ReadOnly Property useCommonFilePath As Boolean
		Get
			Return _useCommonFilePath
		End Get
	End Property

	Private _culture As Integer
	Public ReadOnly Property culture As Integer
		Get
			Return _culture
		End Get
	End Property

	Private _langID As String = "EN"
	Public ReadOnly Property langID As String
		Get
			Return _langID
		End Get
	End Property
	Public ReadOnly Property preferences As DataRow
		Get
			Return rowPref
		End Get
	End Property

	Private _reportPath As String = ""
	Public ReadOnly Property reportPath As String
		Get
			Return _reportPath
		End Get
	End Property

	Private _folderName As String = ""
	Public ReadOnly Property folderName As String
		Get
			Return _folderName
		End Get
	End Property
	Private _userName As String = ""
	Public ReadOnly Property userName As String
		Get
			Return _userName
		End Get
	End Property
	Private _datePrinted As String = ""
	Public ReadOnly Property datePrinted As String
		Get
			Return _datePrinted
		End Get
	End Property

	Private _datePrintedOnly As String = ""

	''' <summary>
	''' Set by initReport when calendarReportKey &gt; 0. It names the folder after that key and
	''' makes run skip disk caching.
	''' </summary>
	Private _scheduledReport As Boolean = False
	Private _calendarReportKey As Long = 0

	Public Enum exportType
		PDF = 2
		EXCEL = 4
		EXCEL_BUILDER = 5
		RTF = 6
		HTML = 7
		CSV_DATA_ONLY = 8
		CSV = 9
		TEXT = 10
		EXCEL_97 = 11
		' The listing's own choices: a CSV file written to the report folder, and Excel run in the background.
		FILE_CSV = 12
		EXCEL_BG = 13
	End Enum

	''' <summary>
	''' Callers must make this call before run or exportReport, because those read ci, _reportPath
	''' and _folderName set here. With ci left as Nothing, run would fail when it reads
	''' ShortDatePattern.
	''' </summary>
	Public Sub initReport(ByVal companyKey As Long, ByVal userKey As Long, ByVal culture As Integer, ByVal timeZoneIndex As Integer, Optional ByVal aspxCaller As Boolean = False, Optional ByVal folderNameSalt As String = "", Optional ByVal calendarReportKey As Long = 0, Optional ByVal doNotUseURLEncoding As Boolean = False, Optional ByVal EmailV2 As Boolean = False)
		Me._culture = culture
		Me.doNotUseURLEncoding = doNotUseURLEncoding

		'UI Must instance the report
		'UI Must instance the report
		'UI Must instance the report

		Dim rp = u.MapPath(".")
		rootPath = rp

		' When the mapped folder ends in "reports", or the caller is an aspx page, the root moves
		' up one level. EmailV2 overrides both and moves up two levels.
		If rp.Length > 0 Then
			'following code does not translate in UI as library and classes are not stored there
			If rp.Substring(rp.Length - 7).ToLower = "reports" Or aspxCaller = True Then
				rootPath = u.MapPath("../")
			End If

			If EmailV2 Then
				rootPath = u.MapPath("../../")
			End If
		End If

		' Scheduled reports go to root\<companyKey>\scheduled_reports, for example
		' root\7\scheduled_reports for company 7. The root is FileRoot when that setting is set,
		' otherwise rootPath.
		If calendarReportKey > 0 Then
			Me._scheduledReport = True
			Me._folderName = calendarReportKey.ToString
			Dim cup = companyKey.ToString
			If u.GetAppSetting("FileRoot").Length > 0 Then
				'UI must change MapPath to Path
				'UI must change MapPath to Path
				'UI must change MapPath to Path
				_reportPath = u.EndsWith(u.GetAppSetting("FileRoot"), "\") & cup & "\" & "scheduled_reports"
			Else
				_reportPath = u.EndsWith(rootPath, "\") & cup & "\" & "scheduled_reports"
			End If
		Else
			' folderNameSalt is the only part the caller controls to tell folders apart.
			_folderName = userKey & "_" & Now.ToString("MMddyyyyHHmmss", CultureInfo.InvariantCulture) & folderNameSalt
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

		End If

		' A culture passed by the caller wins. The preference Culture, defaulting to 1033, is used
		' only when the argument is 0 or negative.
		rowPref = f.GetPreferenceRow(companyKey)

		If Not rowPref Is Nothing Then
			reportFont = u.OverrideNull(rowPref("ReportFont"), "Arial")
			reportTitleFontSize = u.OverrideNull(rowPref("ReportTitleFontSize"), 12)
			reportConditionsFontSize = u.OverrideNull(rowPref("ReportConditionsFontSize"), 10)
			reportTopLabelsFontSize = u.OverrideNull(rowPref("ReportTopLabelsFontSize"), 8)
			reportGroupFontSize = u.OverrideNull(rowPref("ReportGroupFontSize"), 8)
			reportDetailFontSize = u.OverrideNull(rowPref("ReportDetailFontSize"), 8)
			reportSubTotalFontSize = u.OverrideNull(rowPref("ReportSubTotalFontSize"), 8)
			reportGrandTotalFontSize = u.OverrideNull(rowPref("ReportGrandTotalFontSize"), 8)
			reportPageFooterFontSize = u.OverrideNull(rowPref("ReportPageFooterFontSize"), 8)
			reportLogo = u.OverrideNull(rowPref("ReportLogo"))

			_langID = u.OverrideNull(rowPref("LanguageID"), "EN")

			If _culture <= 0 Then _culture = u.OverrideNull(rowPref("Culture"), 1033)
		End If

		ci = u.ci(_culture)

		'reset to the user's language, if any
		Dim rowUser As DataRow = f.GetUserRow(userKey)
		' A non-empty LanguageID on the user row replaces the language taken from the company
		' preferences.
		If Not rowUser Is Nothing Then
			Dim userLang As String = u.OverrideNull(rowUser("LanguageID"))
			If userLang.Length > 0 Then _langID = userLang
		End If

		Dim tz As New GALTEVIO.Framework.TimeZoneUtil
		' A blank timeZoneIndex falls back through u.OverrideBlank to the TimeZoneIndex app
		' setting. The stamp is "Printed On: " plus the short date and short time, formatted in
		' ci.
		Dim t As System.DateTime
		' Used by Reports and Exports

		t = tz.ToLocalTime(Now.ToUniversalTime, u.OverrideBlank(timeZoneIndex, u.GetAppSetting("TimeZoneIndex")))
		_datePrinted = "Printed On: " & t.ToString("d", ci) & " " & t.ToString("t", ci)
		_datePrintedOnly = t.ToString("d", ci)

		Dim d As New GALTEVIO.Framework.DBSession
		d.Load("user", userKey, False)
		_userName = d.UserName

	End Sub

	''' <summary>
	''' rpt is late-bound, so it must expose every property set in the With block and a Document
	''' with cache and printer settings. A missing member fails only at run time.
	''' </summary>
	Public Sub run(ByRef rpt As Object, Optional ByVal exportType As ReportRunManager.exportType = ReportRunManager.exportType.PDF, Optional ByVal fontOverride As Boolean = False)

		' LCase makes any spelling of "false" enable the cache, and a blank setting counts as
		' "false". Any other value, or a scheduled run, leaves caching off.
		Dim isDisabled As String = LCase(u.OverrideBlank(u.GetAppSetting("DisableReportCache"), "false"))
		Dim cachePath As String = u.EndsWith(_reportPath, "\") & "cache"

		If isDisabled = "false" And _scheduledReport = False Then
			rpt.Document.CacheToDisk = True
			u.FolderExists(cachePath, True)
			'UI must change MapPath to Path
			'UI must change MapPath to Path
			'UI must change MapPath to Path
			rpt.Document.CacheToDiskLocation = cachePath
		End If
		rpt.Document.Printer.PrinterName = ""	'Use default printer

		With rpt
			.fontOverride = fontOverride
			.reportFont = IIf(fontOverride, "Arial", reportFont)
			.titleFontSize = Me.reportTitleFontSize
			.conditionFontSize = Me.reportConditionsFontSize
			.topLabelsFontSize = Me.reportTopLabelsFontSize
			.groupFontSize = Me.reportGroupFontSize
			.detailFontSize = Me.reportDetailFontSize
			.subTotalFontSize = Me.reportSubTotalFontSize
			.pageFooterFontSize = Me.reportPageFooterFontSize
			.grandTotalFontSize = Me.reportGrandTotalFontSize
			.reportLogo = reportLogo
			.userName = _userName
			.datePrinted = _datePrinted
			.datePrintedOnly = _datePrintedOnly
			.rootPath = rootPath
			.shortDatePattern = Me.ci.DateTimeFormat.ShortDatePattern
			.reportExportType = exportType
			.culture = _culture
			.langID = _langID
		End With

		' Every export type except PDF clears page breaks on group footers, so flowing formats
		' such as Excel or CSV do not split at each group.
		If exportType <> ReportRunManager.exportType.PDF Then
			For Each section As Object In rpt.Sections
				If TypeOf (section) Is GroupFooter Then
					Dim groupFooter As GroupFooter = section
					groupFooter.NewPage = NewPage.None
				End If
			Next
		End If

		' The report runs under the report culture so its dates and numbers format in that
		' culture. Finally restores culture 1033 even when Run throws, because the thread goes on
		' to serve other reports.
		System.Threading.Thread.CurrentThread.CurrentCulture = Me.ci
		System.Threading.Thread.CurrentThread.CurrentUICulture = Me.ci
		Try
			rpt.Run(False)
		Finally
			'Reset the culture to default for processing other reports
			Dim ciNew As New System.Globalization.CultureInfo(1033)
			System.Threading.Thread.CurrentThread.CurrentCulture = ciNew
			System.Threading.Thread.CurrentThread.CurrentUICulture = ciNew
		End Try

	End Sub

	Public Function exportReport(ByRef rpt As Object, ByVal reportName As String, ByVal reportExportType As ReportRunManager.exportType) As String

		fileName = reportName

		Select Case reportExportType
			Case ReportRunManager.exportType.PDF
				fileName += ".pdf"
				ExportPDF(rpt)
			Case ReportRunManager.exportType.EXCEL, ReportRunManager.exportType.EXCEL_BG
				fileName += ".xlsx"
				ExportExcel(rpt)
			Case ReportRunManager.exportType.EXCEL_BUILDER
				fileName += ".xlsx"
				ExportExcelBuilder(rpt)
			Case ReportRunManager.exportType.EXCEL_97
				fileName += ".xls"
				ExportExcel97(rpt)
			Case ReportRunManager.exportType.RTF
				fileName += ".rtf"
				ExportRTF(rpt)
			Case ReportRunManager.exportType.HTML
				fileName += ".html"
				ExportHTML(rpt)
			' CSV and CSV_DATA_ONLY both go through ExportText, which does not itself tell the two
			' apart.
			Case ReportRunManager.exportType.CSV
				fileName += ".csv"
				ExportText(rpt)
			Case ReportRunManager.exportType.CSV_DATA_ONLY
				fileName += ".csv"
				ExportText(rpt)
			Case Else
				fileName += ".pdf"
				ExportPDF(rpt)
		End Select

		' The URL encoding runs after the export, so only the returned link is encoded, not the
		' name on disk.
		If doNotUseURLEncoding Then
			fileName = _folderName & "/" & fileName
		Else
			fileName = _folderName & "/" & u.URLSafe(fileName)
		End If

		Return fileName

	End Function

	''' <summary>
	''' Writes nothing when _reportPath is empty or FolderExists returns False, yet exportReport
	''' still returns the name.
	''' </summary>
	Private Sub ExportPDF(ByRef rpt As Object)

		Dim pdfExp As PdfExport = New PdfExport()

		If Len(_reportPath) > 0 Then
			pdfExp.Version = 6
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				pdfExp.Version = 6
				pdfExp.ImageQuality = GrapeCity.ActiveReports.Export.Pdf.Section.ImageQuality.High
				'following code does not translate in UI as library and classes are not stored there
				Try
					fileName = u.FileSystemSafe(fileName, "_")
					pdfExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
				Catch ex As Exception
					' After any failure, the export waits one second and tries once more. A second
					' failure propagates to the caller.
					System.Threading.Thread.Sleep(1000)
					pdfExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
				End Try
			End If
		End If

		pdfExp = Nothing

	End Sub

	''' <summary>
	''' Also used for EXCEL_BG. It tries the xlsx format first and, on any exception, writes the
	''' older format instead.
	''' </summary>
	Private Sub ExportExcel(ByRef rpt As Object)
		Dim xlsExp As XlsExport = New XlsExport()
		If Len(_reportPath) > 0 Then
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				'following code does not translate in UI as library and classes are not stored there
				Try
					'set to xlsx
					xlsExp.FileFormat = 2
					fileName = u.FileSystemSafe(fileName, "_")
					xlsExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
				Catch ex As Exception
					'if fails set to xls
					xlsExp.FileFormat = 0
					' Trimming "x" turns "Sales.xlsx" into "Sales.xls", and because fileName is a
					' field, the returned link gets the .xls name too.
					fileName = fileName.TrimEnd("x")
					xlsExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
				End Try
			End If
		End If
		xlsExp = Nothing
	End Sub
	''' <summary>
	''' Writes the older Excel format directly, without the xlsx attempt and the fallback that
	''' ExportExcel uses.
	''' </summary>
	Private Sub ExportExcel97(ByRef rpt As Object)
		Dim xlsExp As XlsExport = New XlsExport()
		If Len(_reportPath) > 0 Then
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				xlsExp.FileFormat = 0
				fileName = u.FileSystemSafe(fileName, "_")
				xlsExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
			End If
		End If
		xlsExp = Nothing
	End Sub

	''' <summary>
	''' Unlike PDF and Excel, RTF and HTML use fileName without FileSystemSafe, so the name on disk
	''' is the one exportReport built.
	''' </summary>
	Private Sub ExportRTF(ByRef rpt As Object)
		Dim rtfExp As RtfExport = New RtfExport
		If Len(_reportPath) > 0 Then
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				rtfExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
			End If
		End If
		rtfExp = Nothing
	End Sub

	Private Sub ExportHTML(ByRef rpt As Object)
		Dim htmlExp As HtmlExport = New HtmlExport
		If Len(_reportPath) > 0 Then
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				htmlExp.Export(rpt.Document, u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
			End If
		End If
		htmlExp = Nothing
	End Sub

	''' <summary>
	''' Saving goes through the report object's own save method, so EXCEL_BUILDER needs rpt to be a
	''' report type that provides save.
	''' </summary>
	Private Sub ExportExcelBuilder(ByRef rpt As Object)
		If Len(_reportPath) > 0 Then
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				rpt.save(u.EndsWith(_reportPath, "\") & _folderName & "\" & fileName)
			End If
		End If
	End Sub

	''' <summary>
	''' Builds the CSV text from the report's DataSource and UserData through u.CSVRunReport rather
	''' than from the rendered document. Because of this, it is the only export here that does not
	''' need run to have been called.
	''' </summary>
	Private Sub ExportText(ByRef rpt As Object)
		If Len(_reportPath) > 0 Then	 'Folder path is defined in webconfig file
			If u.FolderExists(u.EndsWith(_reportPath, "\") & _folderName, True) Then
				Dim s As StringBuilder = u.CSVRunReport(rpt.DataSource, rpt.UserData)

				' CreateText overwrites any file already at that path in the folder.
				Dim sw As System.IO.StreamWriter = System.IO.File.CreateText(u.EndsWith(u.EndsWith(_reportPath, "\") & _folderName, "\") & fileName)
				sw.Write(s.ToString)
				sw.Close()
			End If
		End If
	End Sub

End Class

End Namespace
