' Builds one section report chosen by name, fills it with data fetched using the caller's named
' parameters, renders it, and writes the result as a file in a per-user, per-timestamp folder
' under an output root. A caller sets ExportType, adds parameters with AddParameter, then calls
' RunReport; afterwards FileName holds the folder-relative path of the written file, and Errors
' and ErrorCount carry any messages. RunReport dispatches on the report name to one private
' builder, which assigns the shared fields rptView and moReport and may record errors; RunReport
' then checks for data, renders if needed and calls the exporter for the chosen format. The three
' profit-and-loss builders can produce either one report or one page set per class, merged into an
' empty container report. The time zone helpers convert times through a lookup table cached in
' application state.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Xml

Namespace Modules.Reports.SourceFiles
	''' <summary>
	''' Run state lives in instance fields shared between RunReport and the builders. d is created
	''' once with the instance and disposed at the end of every RunReport call that gets past the
	''' input checks.
	''' </summary>
	Public Class ReportManager
#Region "Class Variables"
		Private msReportName As String
		''' <summary>
		''' RunReport overwrites this with its sReport argument, so a value set here beforehand does
		''' not choose the report that runs.
		''' </summary>
		Public Property ReportName() As String
			Get
				ReportName = msReportName
			End Get
			Set(ByVal Value As String)
				msReportName = Value
			End Set
		End Property

		Private msFileName As String
		''' <summary>
		''' Empty until a builder is dispatched. After a successful export it holds the session
		''' folder name, a forward slash and the file name with extension, for example
		''' &lt;UserKey&gt;_&lt;timestamp&gt;/Change_Order.pdf. If the run stops on an error after
		''' dispatch, it keeps the base name without the folder or extension.
		''' </summary>
		Public ReadOnly Property FileName() As String
			Get
				FileName = msFileName
			End Get
		End Property

		Private moReportStream As System.IO.Stream
		Public ReadOnly Property ReportStream() As System.IO.Stream
			Get
				ReportStream = moReportStream
			End Get
		End Property

		''' <summary>
		''' The constructor replaces the Nothing initializer with PDF. RunReport reads this to
		''' choose the extension and exporter, and the PN hours builders read it to change their
		''' layout for Excel, so it must be set before RunReport is called.
		''' </summary>
		Private miExportType As SFReportsExport = Nothing
		Public Property ExportType() As SFReportsExport
			Get
				ExportType = miExportType
			End Get
			Set(ByVal Value As SFReportsExport)
				miExportType = Value
			End Set
		End Property

		''' <summary>
		''' Set by RunReport from sOutputPath and joined through u.EndsWith(..., "\") before folder
		''' and file names are appended. ExportPDF and ExportExcel write nothing when it is empty.
		''' </summary>
		Private msRootPath As String
		Private msFilePrefix As String
		Public Property FilePrefix() As String
			Get
				FilePrefix = msFilePrefix
			End Get
			Set(ByVal Value As String)
				msFilePrefix = Value
			End Set
		End Property

		''' <summary>
		''' Named inputs for the builders, filled through AddParameter. Keys are matched as exact
		''' strings, and a key that was never added reads as Nothing from the Hashtable, which the
		''' builders then pass to u.OverrideBlank or u.DBValue.
		''' </summary>
		Private moParams As New Hashtable
		''' <summary>
		''' The report that RunReport renders and exports. The builders assign it, and RunReport
		''' disposes it and sets it to Nothing at the end of the run.
		''' </summary>
		Private moReport As GrapeCity.ActiveReports.SectionReport
		''' <summary>
		''' Assigned from RunReport's oSession before any builder runs. Builders read company,
		''' culture, user and session values from it.
		''' </summary>
		Private s As DBSession

		Private f As New Functions
		Private d As New DAL
		Private u As New Utilities
		''' <summary>
		''' The view bound to the current report. RunReport's empty-data test reads its Count, which
		''' honours any RowFilter a builder set, so a filter that excludes every row ends the run
		''' with "No data to report".
		''' </summary>
		Private rptView As DataView

		Private sImageName As String
		Private sSQL As String
		''' <summary>
		''' Written only by the three profit-and-loss option routines. The other builders declare a
		''' local sConditions that hides this field.
		''' </summary>
		Private sConditions As String
		Private sPicPath As String
		''' <summary>
		''' Built once in RunReport before dispatch, so every builder stamps the same "Date
		''' Printed:" text.
		''' </summary>
		Private msDatePrinted As String
		''' <summary>
		''' The UserKey, an underscore and the current time to the second (MMddyyyyHHmmss, invariant
		''' culture). It separates the output of different users; two runs by the same user within
		''' the same second share one folder.
		''' </summary>
		Private msFolderName As String
		''' <summary>
		''' First the session culture, used to format the print date and while the report renders.
		''' RunReport then replaces it with a fixed culture for the export step.
		''' </summary>
		Private ci As System.Globalization.CultureInfo

		''' <summary>
		''' The per-class page-break paths clear this flag. In that mode rptView holds only the last
		''' class's view, and the merged container does its own empty test on its page count.
		''' </summary>
		Private mbCheckViewCount As Boolean = True
#End Region

		Public Sub New()
			'*****************************************************************************************
			'Procedure:		New
			'
			'Description:	Constructor
			'
			'Change History
			'Date		Init	Description
			'10/11/05			Converted from classic ASP
			'
			'*****************************************************************************************
			msReportName = ""
			msRootPath = ""
			msFileName = ""
			msFilePrefix = ""
			' PDF is the format when the caller sets nothing, and RunReport's Case Else also falls
			' back to PDF for any value it does not recognise.
			miExportType = SFReportsExport.PDF
		End Sub

		Public Sub AddParam(ByVal sKey As String, ByVal oValue As Object)
			'*****************************************************************************************
			'Procedure:		AddParam
			'
			'Description:	Add a parameter to the hashtable
			'
			'Change History
			'Date		Init	Description
			'10/11/05			Converted from classic ASP
			'
			'*****************************************************************************************
			If Me.moParams.ContainsKey(sKey) Then
				' A repeated key overwrites the earlier value. Calling Add again would raise the
				' Hashtable duplicate-key exception, which is why ContainsKey is checked first.
				Me.moParams.Item(sKey) = oValue
			Else
				Me.moParams.Add(sKey, oValue)
			End If
		End Sub

		''' <summary>
		''' Holds every message added through u.ErrorAdd during RunReport and the builders of this
		''' instance.
		''' </summary>
		Public ReadOnly Property Errors() As String
			Get
				Errors = u.ErrorGetHTML(False)
			End Get

		End Property

		''' <summary>
		''' Zero after a clean run. RunReport tests the same count to decide whether to render and
		''' export at all.
		''' </summary>
		Public ReadOnly Property ErrorCount() As Long
			Get
				ErrorCount = u.ErrorCount
			End Get

		End Property

		''' <summary>
		''' The order is fixed: set the folder, session and culture; validate the inputs; stamp the
		''' print date in the session's time zone; dispatch to one builder; then, only if no error
		''' was recorded and there is data, render and export. The two early Exit Sub returns leave
		''' before the dispose steps at the end, so moReport and d are disposed only on runs that
		''' reach dispatch.
		''' </summary>
		Public Sub RunReport(ByVal oSession As Framework.DBSession, ByVal sReport As String, ByVal sOutputPath As String, ByVal sFilePrefix As String)
			'*****************************************************************************************
			'Procedure:		RunReport
			'
			'Description:	Dynamically generate the report
			'
			'Change History
			'Date		Init	Description
			'10/11/05			Converted from classic ASP
			'12/06/06           added function _
			'Instantiation call moved out of switch statement
			'*****************************************************************************************
			msReportName = sReport
			msRootPath = sOutputPath
			'Add a top level folder for this session to avoid multiple people creating the exact same file name at the same time
			msFolderName = oSession.UserKey & "_" & Now.ToString("MMddyyyyHHmmss", System.Globalization.CultureInfo.InvariantCulture)
			s = oSession
			' ci must be set before the print date is formatted below and before rendering,
			' because the render step switches the thread to this culture.
			ci = u.ci(s.Culture)

			' Runs only after msFolderName, s and ci are set. An empty report name or output path
			' records an error and returns before anything is fetched.
			If Len(msReportName) = 0 Then
				u.ErrorAdd("No Report was specified")
				Exit Sub
			End If

			If Len(msRootPath) = 0 Then
				u.ErrorAdd("No output path was specified")
				Exit Sub
			End If
			Dim dtmCurrentTime As DateTime
			' The current UTC time goes through ToLocalTime with the session's TimeZoneIndex,
			' falling back to the TimeZoneIndex application setting through u.OverrideBlank. An
			' index missing from the cached table leaves the UTC time unchanged.
			dtmCurrentTime = ToLocalTime(Now.ToUniversalTime, CType(u.OverrideBlank(s.TimeZoneIndex, u.GetAppSetting("TimeZoneIndex")), Integer))
			' Uses the short date ("d") and short time ("t") patterns of the session culture, so
			' the stamp follows the user's locale.
			msDatePrinted = "Date Printed: " & dtmCurrentTime.ToString("d", ci) & " " & dtmCurrentTime.ToString("t", ci)
			' Each recognised name sets a base file name and calls its builder. Any other name
			' records "An Invalid Report was specified" with the name and skips rendering.
			Select Case msReportName
				Case "rptTest"
					msFileName = "Test"
					rptTest()
				Case "rptForm"
					msFileName = "Form"
					rptForm()
				Case "rptSpecSheet_Lead"
					msFileName = "Spec_Sheet"
					rptSpecSheet_Lead()
				Case "rptChangeOrder"
					msFileName = "Change_Order"
					rptChangeOrder()
				Case "rptQuote"
					msFileName = "Vendor_Quote"
					rptQuote()
				Case "rptQuoteReply"
					msFileName = "Vendor_Quote_Reply"
					rptQuoteReply()
				Case "rptTasks_MyTasks"
					msFileName = "MyTasks"
					rptTasks_MyTasks()
				Case "rptGLPL"
					msFileName = "Profit_and_Loss_YTD"
					rptGLPL()
				Case "rptGLPL2Range"
					msFileName = "Profit_and_Loss_Compare"
					rptGLPL2Range()
				Case "rptGLPLBudget"
					msFileName = "Profit_and_Loss_Budget"
					rptGLPLBudget()
				' From here down the builder runs before msFileName is set. The order does not
				' matter, because no builder reads msFileName.
				Case "rptBOTraffic"
					rptBOTraffic()
					msFileName = "Broadcast_Order_Traffic"
				Case "rptChargebackCode"
					rptChargebackCode()
					msFileName = "ChargebackCode"
				Case "rptChargebacks"
					rptChargebacks()
					msFileName = "Chargebacks"
				Case "rptSyteriaVALLELORAcctMgr"
					rptSyteriaVALLELORAcctMgr()
					msFileName = "VALLELORAcctMgr"
				Case "rptSyteriaVALLELORSalesMgr"
					rptSyteriaVALLELORSalesMgr()
					msFileName = "VALLELORSalesMgr"
				Case "rptSyteriaVALLELORAcctMgrClient"
					rptSyteriaVALLELORAcctMgrClient()
					msFileName = "VALLELORAcctMgrClient"
				Case "rptPNMonthlyHours"
					rptPNMonthlyHours()
					msFileName = "PNMonthlyHours"
				Case "rptPNMonthlyHoursBudget"
					rptPNMonthlyHoursBudget()
					msFileName = "PNMonthlyHoursBudget"
				Case "rptPNSalesJournal"
					rptPNSalesJournal()
					msFileName = "PNSalesJournal"
				Case Else
					u.ErrorAdd("An Invalid Report was specified - " & msReportName)
			End Select

			' Builders report failure only through u.ErrorAdd, so this count is the only thing
			' that stops rendering and export. Whatever report the builder left in moReport is
			' still disposed below.
			If u.ErrorCount = 0 Then
				' And is not short-circuiting, so rptView.Count is evaluated even when
				' mbCheckViewCount is False. Every builder path that records no error therefore
				' has to leave rptView assigned.
				If Me.rptView.Count = 0 And mbCheckViewCount Then
					u.ErrorAdd("No data to report")
				Else
					' Rendered pages are cached on disk under a "cache" folder next to the session
					' folders. Any exception in this block is caught and ignored, so a cache
					' problem never stops the run.
					Try
						Dim sCache As String = u.EndsWith(msRootPath, "\") & "cache"
						moReport.Document.CacheToDisk = True
						' Check to make sure cache folder exists before attempting to write to it
						u.FolderExists(sCache)
						moReport.Document.CacheToDiskLocation = sCache
					Catch ex As Exception
					End Try
					' Set the printer to what you want. The default on the developer machine may not be set to anything.
					' You may also want/need to remove the printer name completely. On my test system removing it would break the report.
					If moReport.Document.Pages.Count = 0 Then
						' Builders that already ran their report skip this block: rptBOTraffic on
						' success, and the page-break paths, whose container already holds pages.
						' The other builders render here with the thread culture set to the
						' session culture, so formats in the report follow the user's locale.
						System.Threading.Thread.CurrentThread.CurrentCulture = ci
						System.Threading.Thread.CurrentThread.CurrentUICulture = ci
						moReport.Document.Printer.PrinterName = ""
						moReport.Run(False)
					End If
					' After rendering, the thread switches to a fixed culture for export and stays
					' that way when RunReport returns. ci is overwritten, so nothing later in this
					' instance sees the session culture.
					ci = New System.Globalization.CultureInfo(1033)
					System.Threading.Thread.CurrentThread.CurrentCulture = ci
					System.Threading.Thread.CurrentThread.CurrentUICulture = ci

					' The extension is appended before the exporter is called because ExportPDF
					' and ExportExcel build their target path from msFileName. Any unlisted type
					' is exported as PDF.
					Select Case miExportType
						Case SFReportsExport.PDF
							msFileName &= ".pdf"
							ExportPDF()
						Case SFReportsExport.HTML
							msFileName &= ".html"
							ExportHTML()
						Case SFReportsExport.EXCEL
							msFileName &= ".xls"
							ExportExcel()
						Case SFReportsExport.RTF
							msFileName &= ".rtf"
							ExportRTF()
						Case Else
							msFileName &= ".pdf"
							ExportPDF()
					End Select
					' Add folder to be returned
					msFileName = msFolderName & "/" & msFileName
				End If
			End If

			' Runs whether or not export happened. Builders that leave moReport as Nothing on
			' missing data, such as rptQuote, skip this step.
			If Not IsNothing(moReport) Then
				moReport.Dispose()
				moReport = Nothing
			End If

			' The same d instance serves every query of the run and is disposed here.
			If Not IsNothing(d) Then
				d.Dispose()
			End If
		End Sub

		''' <summary>
		''' Writes the rendered document to root\folder\file, for example
		''' root\&lt;UserKey&gt;_&lt;timestamp&gt;\Form.pdf. Nothing is written, and no error is
		''' recorded, when the root is empty or the folder check returns False.
		''' </summary>
		Private Sub ExportPDF()
			'*****************************************************************************************
			'Procedure:		ExportPDF
			'
			'Description:	Export the report as a PDF file
			'
			'Change History
			'Date		Init	Description
			'11/11/05			Converted from classic ASP
			'*****************************************************************************************
			Dim rs As GrapeCity.ActiveReports.Export.Pdf.Section.PdfExport
			rs = New GrapeCity.ActiveReports.Export.Pdf.Section.PdfExport

			If Len(msRootPath) > 0 Then
				If u.FolderExists(u.EndsWith(msRootPath, "\") & msFolderName, True) Then
					' The PDF version and image quality are set by casting raw numbers to the
					' exporter's enum types.
					rs.Version = CType(6, GrapeCity.ActiveReports.Export.Pdf.Section.PdfVersion)
					rs.ImageQuality = CType(2, GrapeCity.ActiveReports.Export.Pdf.Section.ImageQuality)
					rs.Export(moReport.Document, u.EndsWith(msRootPath, "\") & msFolderName & "\" & msFileName)
				End If
			End If
			rs = Nothing
		End Sub

		Private Sub ExportHTML()
			'*****************************************************************************************
			'Procedure:		ExportHTML
			'
			'Description:	Export the report as an HTML file
			'
			'Change History
			'Date		Init	Description
			'11/11/05			Converted from classic ASP
			'*****************************************************************************************

		End Sub

		''' <summary>
		''' Uses the same target path and folder check as ExportPDF. The workbook format is set by
		''' casting a raw number to the exporter's FileFormat enum.
		''' </summary>
		Private Sub ExportExcel()
			'*****************************************************************************************
			'Procedure:		ExportExcel
			'
			'Description:	Export the report as an Excel file
			'
			'Change History
			'Date		Init	Description
			'11/11/05			Converted from classic ASP
			'*****************************************************************************************
			Dim xls As GrapeCity.ActiveReports.Export.Excel.Section.XlsExport
			xls = New GrapeCity.ActiveReports.Export.Excel.Section.XlsExport
			If Len(msRootPath) > 0 Then
				If u.FolderExists(u.EndsWith(msRootPath, "\") & msFolderName, True) Then
					xls.FileFormat = CType(0, GrapeCity.ActiveReports.Export.Excel.Section.FileFormat)
					xls.Export(moReport.Document, u.EndsWith(msRootPath, "\") & msFolderName & "\" & msFileName)
				End If
			End If
			xls = Nothing
		End Sub

		Private Sub ExportRTF()

		End Sub

		''' <summary>
		''' Binds the result of a plain text query and never tests d.Populated, so an empty result
		''' shows up only as RunReport's "No data to report".
		''' </summary>
		Private Sub rptTest()
			'*****************************************************************************************
			'Procedure:		rptTest
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'11/11/05			Converted from classic ASP
			'*****************************************************************************************
			Dim rpt As New rptTest

			'Set Parameters
			d.RemoveParameters(False)
			rptView = d.ExecuteDataView(CommandType.Text, "Select CompanyKey from tPreference")

			'Bind the report
			rpt.DataSource = rptView

			moReport = rpt
		End Sub

		''' <summary>
		''' Runs two lookups. One row by LeadKey fills the header text boxes; the detail view then
		''' comes from a single spec sheet when SpecSheetKey is given, or otherwise from the list of
		''' spec sheets for entity "Lead" and the same LeadKey.
		''' </summary>
		Private Sub rptSpecSheet_Lead()
			'*****************************************************************************************
			'Procedure:		rptSpecSheet_Lead
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'11/09/05			Converted from classic ASP
			'*****************************************************************************************
			Dim rpt As New rptSpecSheet_Lead
			Dim dr As DataRow

			d.AddParameter("@LeadKey", SqlDbType.Int, moParams.Item("LeadKey"))

			dr = d.ExecuteDataRow("sptLeadGet")

			' Everything below depends on the header row. When no row comes back, "No Data Found"
			' is recorded and rptView is not assigned here, and RunReport then stops at its
			' ErrorCount test before reading rptView.
			If d.Populated Then
				With rpt
					.txtCompanyName.Text = u.OverrideNull(dr("CompanyName"))
					.txtSubject.Text = u.OverrideNull(dr("Subject"))
				End With
				' RemoveParameters is called before the detail parameters are added, as in the
				' other builders that issue more than one query.
				d.RemoveParameters(False)
				' When SpecSheetKey is missing or blank, the length test fails and the list branch
				' runs.
				If u.OverrideBlank(moParams.Item("SpecSheetKey")).Length > 0 Then
					d.AddParameter("@SpecSheetKey", moParams.Item("SpecSheetKey"), 0, 0)
					rptView = d.ExecuteDataView("sptSpecSheetGet")
				Else
					d.AddParameter("@Entity", "Lead", 0, 0)
					d.AddParameter("@EntityKey", moParams.Item("LeadKey"), 0, 0)
					rptView = d.ExecuteDataView("sptSpecSheetGetList")
				End If

				' When a logo is placed, the form title moves to 0.25 below the image's bottom
				' edge; for example, Image1.Top 0.5 and Height 1 put it at 1.75. Without a logo
				' the title moves to the top.
				If Common.SetImage(rpt.Image1, s.CompanyKey, True) Then
					rpt.txtFormName.Top = CSng(rpt.Image1.Top + rpt.Image1.Height + 0.25)
				Else
					rpt.txtFormName.Top = 0
				End If
				rpt.txtDatePrinted.Text = msDatePrinted
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			' moReport is assigned even when no data was found, so RunReport still disposes this
			' report.
			moReport = rpt
		End Sub

		Private Sub rptForm()
			'*****************************************************************************************
			'Procedure:		rptForm
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'11/11/05			Converted from classic ASP, added form type and header expression (version 1.0 validated)
			'*****************************************************************************************
			Dim rpt As New rptFormDetail

			'Set Parameters
			d.AddParameter("@FormKey", SqlDbType.Int, moParams.Item("FormKey"))

			rptView = d.ExecuteDataView("sptFormGet")

			'Bind the report
			If d.Populated Then
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If
			' The logo and print date are set whether or not data came back; the recorded error
			' alone prevents export.
			Common.SetImage(rpt.Image1, s.CompanyKey, False)
			rpt.txtDatePrinted.Text = msDatePrinted

			moReport = rpt
		End Sub

		Private Sub rptChangeOrder()
			'*****************************************************************************************
			'Procedure:		rptChangeOrder
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptChangeOrder

			'Set Parameters
			d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(moParams.Item("ProjectKey")))
			d.AddParameter("@UserKey", SqlDbType.Int, u.DBValue(moParams.Item("UserKey")))
			d.AddParameter("@ChangeOrderKey", SqlDbType.Int, u.DBValue(moParams.Item("ChangeOrderKey")))

			' The three keys are added after passing through u.DBValue, and no RemoveParameters
			' call comes first in this builder.
			rptView = d.ExecuteDataView("sptChangeOrderPrintReport")

			'Bind the report
			If d.Populated Then
				' The logo is placed only when rows came back.
				Common.SetImage(rpt.Image1, s.CompanyKey, False)
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		Private Sub rptTasks_MyTasks()
			'*****************************************************************************************
			'Procedure:		rptTasks_MyTasks
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptTasks_MyTasks
			' A local that hides the shared sConditions field. It collects the lines shown in the
			' report's conditions box.
			Dim sConditions As String = ""

			' The conditions text is one line each for the user name looked up from the UserKey
			' parameter, the caller's DateConditions text and, optionally, the predecessor note.
			sConditions = sConditions & f.GetUserName(CType(moParams.Item("UserKey"), Long)) & vbCrLf

			sConditions = sConditions & u.OverrideBlank(moParams.Item("DateConditions"), "") & vbCrLf

			' Only a value equal to 1 adds "With Completed Predecessors Only".
			If u.OverrideBlank(moParams.Item("PredecessorsComplete"), 0, "") = 1 Then
				sConditions = sConditions & "With Completed Predecessors Only" & vbCrLf
			End If

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, u.OverrideBlank(moParams("ProjectStatusKey"), -1, ""))
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, u.OverrideBlank(moParams("EndDate"), ""))
			d.AddParameter("@DateOption", u.OverrideBlank(moParams.Item("DateOption"), 1, ""), 0, 0)

			rptView = d.ExecuteDataView("spvTaskAssignmentGetList")


			'Bind the report
			If d.Populated Then
				' The sort is applied to rptView itself, which the report then reads in
				' PlanComplete order.
				rptView.Sort = "PlanComplete"
				rpt.txtDatePrinted.Text = msDatePrinted
				rpt.txtConditions.Text = sConditions
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		''' <summary>
		''' Unlike most builders, this one renders the report itself. moReport starts as an empty
		''' SectionReport, so it is never Nothing, and on success it is replaced by the rendered
		''' traffic report, which makes RunReport skip its own render.
		''' </summary>
		Private Sub rptBOTraffic()
			'*****************************************************************************************
			'Procedure:		rptBOTraffic
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'*****************************************************************************************

			'Attempt for faster report printing
			moReport = New GrapeCity.ActiveReports.SectionReport

			' A header view is read first with a text query keyed by PurchaseOrderKey; its first
			' row is handed to the report as mrPO.
			Dim vPO As DataView
			Dim sSQL As String = "SELECT * FROM vPurchaseOrderDetail (NOLOCK) Where PurchaseOrderKey = " & u.SQLKey(moParams("PurchaseOrderKey"))
			d.RemoveParameters(False)
			vPO = d.ExecuteDataView(CommandType.Text, sSQL)

			Dim rpt As rptBOTraffic
			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", moParams.Item("PurchaseOrderKey"), 0, 0)

			rptView = d.ExecuteDataView("sptPurchaseOrderTrafficGetList")

			If d.Populated Then
				rpt = New rptBOTraffic

				' The client label keeps its designed text unless the session returns a non-empty
				' term for "Client".
				If Len(s.LangS("Client")) > 0 Then
					rpt.lblClientName.Text = s.LangS("Client")
				End If

				rpt.DataSource = rptView
				' Requires at least one header row, because vPO(0) is read without a count check.
				rpt.mrPO = vPO(0)    ' assign the datarowview
				rpt.txtDatePrinted.Text = msDatePrinted

				'Set Logo Image
				Common.SetImage(rpt.Image1, s.CompanyKey, False)
				' Attempt for faster report printing
				moReport = rpt
				' Renders before RunReport switches the thread culture, so this report uses
				' whatever culture the thread already has.
				moReport.Run()
			Else
				' On failure moReport remains the empty SectionReport created above and is
				' disposed by RunReport.
				u.ErrorAdd("No Data Found")
			End If
		End Sub

		''' <summary>
		''' Reads the quote detail once and chooses the layout from the first row. A MultipleQty of
		''' 0, or a null treated as 0, selects the single-quantity report; any other value selects
		''' the multiple-quantity one.
		''' </summary>
		Private Sub rptQuote()
			'*****************************************************************************************
			'Procedure:		rptQuote
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'08/15/06           Added Multiple Quantity Part of Report
			'*****************************************************************************************

			Dim rpt As Object
			' Declared as Object so either layout class can be assigned; Image1 and DataSource
			' below are therefore resolved by late binding at run time.
			rpt = Nothing

			' Update to call stored procedure
			d.AddParameter("@CompanyKey", SqlDbType.Int, u.DBValue(moParams("CompanyKey")))
			d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(moParams("ProjectKey")))
			d.AddParameter("@QuoteKey", SqlDbType.Int, u.DBValue(moParams("QuoteKey")))
			d.AddParameter("@QuoteReplyKey", SqlDbType.Int, u.DBValue(moParams("QuoteReplyKey")))
			d.AddParameter("@Status", SqlDbType.SmallInt, u.DBValue(moParams("Status")))
			d.AddParameter("@ReplyVendorKey", SqlDbType.Int, u.DBValue(moParams("VendorKey")))
			rptView = d.ExecuteDataView("spvQuoteDetailGetReport")

			If d.Populated Then
				If u.OverrideNull(rptView.Item(0).Item("MultipleQty"), 0) = 0 Then
					rpt = New rptQuote
				Else
					rpt = New rptQuoteMultiple
				End If

				Common.SetImage(rpt.Image1, s.CompanyKey, False)
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			' When no data came back, rpt is still Nothing, so moReport becomes Nothing and
			' RunReport's dispose step is skipped.
			moReport = rpt
		End Sub

		Private Sub rptQuoteReply()
			'*****************************************************************************************
			'Procedure:		rptQuoteReply
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'12/13/05	        used constructor variables
			'*****************************************************************************************
			Dim rpt As Object
			rpt = Nothing
			' The unit cost decimal places come from the company preference, falling back to 2
			' through u.OverrideNull. Only the single-quantity layout receives this value.
			Dim iDecimals As Integer = u.OverrideNull(f.GetPreference(s.CompanyKey, "POUnitCostDecimalPlaces"), 2)

			' Update to call stored procedure
			d.AddParameter("@CompanyKey", SqlDbType.Int, u.DBValue(moParams("CompanyKey")))
			d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(moParams("ProjectKey")))
			d.AddParameter("@QuoteKey", SqlDbType.Int, u.DBValue(moParams("QuoteKey")))
			d.AddParameter("@QuoteReplyKey", SqlDbType.Int, u.DBValue(moParams("QuoteReplyKey")))
			d.AddParameter("@Status", SqlDbType.SmallInt, u.DBValue(moParams("Status")))
			' Unlike rptQuote, @ReplyVendorKey is given u.DBValue of an empty string rather than a
			' key from the parameters.
			d.AddParameter("@ReplyVendorKey", SqlDbType.Int, u.DBValue(""))
			rptView = d.ExecuteDataView("spvQuoteDetailGetReport")

			If d.Populated Then
				If u.OverrideNull(rptView.Item(0).Item("MultipleQty"), 0) = 0 Then
					rpt = New rptQuoteReply
					rpt.UnitCostDecimalPlaces = iDecimals
				Else
					rpt = New rptQuoteReplyMultiple
				End If

				Common.SetImage(rpt.Image1, s.CompanyKey, False)
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		''' <summary>
		''' Has two modes. When PageBreakGLClass equals 1 and there is more than one class key, each
		''' class is built and run as its own rptGLPL and its pages are appended to an empty
		''' container report. Otherwise a single report receives the whole key list.
		''' </summary>
		Private Sub rptGLPL()
			'*****************************************************************************************
			'Procedure:		rptGLPL
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'12/06/06           Ability to break out by multiple classes on separate pages
			'*****************************************************************************************
			Dim rpt As rptGLPL
			Dim sClassKeys As String = u.OverrideBlank(moParams.Item("ClassKeys"), "")
			' The key and ID lists are split on commas and indexed together. For example,
			' ClassKeys "3,7" with ClassIDs "A,B" gives two passes: key 3 labelled A, then key 7
			' labelled B. The ID list needs at least as many entries as the key list, and an empty
			' key list splits into one element, so it takes the single-report path.
			Dim sClassKeyArray() As String = sClassKeys.Split(",")
			Dim sClassIDs As String = u.OverrideBlank(moParams.Item("ClassIDs"), "")
			Dim sClassIDArray() As String = sClassIDs.Split(",")
			If u.OverrideBlank(moParams("PageBreakGLClass"), 0, "") = 1 And sClassKeyArray.Length > 1 Then
				moReport = New GrapeCity.ActiveReports.SectionReport
				For i As Integer = 0 To sClassKeyArray.Length - 1
					rpt = New rptGLPL

					' Mode 2 tells the option routine not to record "No Data Found" for a class
					' with no rows, so one empty class does not stop the others.
					rptGLPLSetOptions(rpt, 2, sClassKeyArray(i), sClassIDArray(i))
					rpt.Run()
					' Pages are appended in class order, and the container's page count is the
					' only emptiness test in this mode.
					moReport.Document.Pages.AddRange(rpt.Document.Pages)
				Next
				If moReport.Document.Pages.Count = 0 Then
					u.ErrorAdd("No Data Found")
				End If
				' The ordinary rptView check would see only the last class's view, so it is turned
				' off for the merged report.
				mbCheckViewCount = False
			Else
				rpt = New rptGLPL

				' In single mode the full comma list goes to @ClassKeys, and the trimmed ID list
				' is used as the "Classes:" label.
				rptGLPLSetOptions(rpt, 1, u.OverrideBlank(moParams.Item("ClassKeys"), ""), u.OverrideBlank(moParams.Item("ClassIDs"), "").Trim)

				moReport = rpt
			End If
		End Sub

		''' <summary>
		''' Fetches the P&amp;L balance for one key list, totals sales, rolls amounts up to parent
		''' accounts, builds the conditions text and row filter, and binds the view to oReport. Mode
		''' 1 records "No Data Found" for an empty result; mode 2 stays silent. It is called once
		''' per class in page-break mode, always on the same d.
		''' </summary>
		Private Sub rptGLPLSetOptions(ByRef oReport As rptGLPL, ByVal mode As Integer, ByVal classKeys As String, ByVal classIDs As String)
			Dim d1 As Date
			Dim d2 As Date
			Dim d3 As Date
			Dim sFilter As String = ""

			'*****************************************************************************************
			'Procedure:		rptGLPLSetOptions
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			d2 = CDate(moParams.Item("StartDate"))
			d3 = CDate(moParams.Item("BalanceDate"))

			d1 = CDate(s.GLFirstMonth & "/" & "1/" & d2.Year)
			If d2.Month < s.GLFirstMonth Then
				d1 = d1.AddYears(-1)
			End If

			' Each call starts from a fresh parameter set, which matters in the per-class loop
			' because every pass reuses d.
			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(moParams.Item("StartDate")))
			d.AddParameter("@BalanceDate", SqlDbType.DateTime, u.DBValue(moParams.Item("BalanceDate")))
			d.AddParameter("@NullClassKeyOnly", SqlDbType.Int, u.OverrideBlank(moParams.Item("NullClassKeyOnly"), 0, ""))
			d.AddParameter("@ClassKeys", SqlDbType.VarChar, 8000, classKeys, 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("OfficeKey"), 0, ""))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("DepartmentKey"), 0, ""))
			d.AddParameter("@ClientKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("ClientKey"), 0, ""))
			d.AddParameter("@ProjectKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("ProjectKey"), 0, ""))
			' An AccountingType above 0 selects the cash variant, which receives no
			' @AllocateOverhead. The accrual variant adds that parameter before its call.
			If u.OverrideBlank(moParams.Item("AccountingType"), 0, "") > 0 Then
				rptView = d.ExecuteDataView("spRptPLGetBalanceCash")
			Else
				d.AddParameter("@AllocateOverhead", SqlDbType.TinyInt, u.OverrideBlank(moParams.Item("AllocateOverhead"), 0, ""))
				rptView = d.ExecuteDataView("spRptPLGetBalance")
			End If


			' Assigns the shared sConditions field rather than appending to it, so each class pass
			' starts its own text with the date range in the session culture.
			sConditions = "Date Range: " & u.FormatDate(moParams.Item("StartDate"), s.Culture, 0) & " to " & u.FormatDate(moParams.Item("BalanceDate"), s.Culture, 0) & vbCrLf

			'Bind the report
			If d.Populated Then
				Dim salesRange1 As Double
				Dim salesRange2 As Double
				' The sales totals over AccountType 40 rows are taken before the rollups and the
				' row filter are applied, so they cover every row the query returned.
				salesRange1 = u.TotalField("AccountType=40", rptView, "PeriodAmount")
				salesRange2 = u.TotalField("AccountType=40", rptView, "YTDAmount")
				oReport.SalesRange1 = salesRange1
				oReport.SalesRange2 = salesRange2

				' The HideZero filter below references PeriodAmountRollup and YTDAmountRollup, so
				' these rollups must run before RowFilter is set.
				u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "PeriodAmount", "PeriodAmountRollup")
				u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "YTDAmount", "YTDAmountRollup")

				If u.OverrideBlank(moParams.Item("NullClassKeyOnly"), 0, "") > 0 Then sConditions = sConditions & "Transactions Without Classes Only" & vbCrLf

				' classIDs is used exactly as passed: one ID in page-break mode, the trimmed full
				' list otherwise. An empty value adds no line.
				If classIDs.Length > 0 Then
					sConditions = sConditions & "Classes: " & classIDs & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("DepartmentKey"), 0, "") > 0 Then
					sConditions = sConditions & "Department: " & f.GetDepartmentName(CType(moParams.Item("DepartmentKey"), Long)) & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("OfficeKey"), 0, "") > 0 Then
					sConditions = sConditions & "Office: " & f.GetOfficeName(CType(moParams.Item("OfficeKey"), Long)) & vbCrLf
				End If

				' A project takes precedence over a client: a "Client:" line appears only when no
				' project key is given.
				If u.OverrideBlank(moParams.Item("ProjectKey"), 0, "") > 0 Then
					sConditions = sConditions & "Project: " & f.GetProjectNumber(CType(moParams.Item("ProjectKey"), Long)) & vbCrLf
				Else
					If u.OverrideBlank(moParams.Item("ClientKey"), 0, "") > 0 Then
						sConditions = sConditions & "Client: " & f.GetCompanyName(CType(moParams.Item("ClientKey"), Long)) & vbCrLf
					End If
				End If

				' A row is hidden only when its own amounts and its rolled-up amounts are all
				' zero, so a parent account whose children carry amounts stays visible.
				If u.OverrideBlank(moParams.Item("HideZero"), 0, "") = 1 Then
					sFilter = "YTDAmount <> 0 or PeriodAmount <> 0 or " & _
							"YTDAmountRollup <> 0 or PeriodAmountRollup <> 0"
					sConditions = sConditions & "Hide Zero Amounts" & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("AllocateOverhead"), 0, "") = 1 Then
					sConditions = sConditions & "Allocate Overhead" & vbCrLf
				End If


				If u.DBBool(moParams.Item("SummarySubtotal")) Then
					sConditions &= "Show Subtotals at summary accounts" & vbCrLf
					oReport.SummarySubTotal = True
				Else
					oReport.SummarySubTotal = False
				End If

				If u.OverrideBlank(moParams.Item("AccountingType"), 0, "") > 0 Then
					sConditions &= "Cash Basis" & vbCrLf
				Else
					sConditions &= "Accrual Basis" & vbCrLf
				End If

				' Hiding subaccounts also forces SummarySubTotal on and keeps only rows with
				' ParentAccountKey = 0. With HideZero set as well, the filter becomes "(YTDAmount
				' <> 0 or ... ) and ParentAccountKey = 0".
				If u.DBBool(moParams.Item("HideSubaccounts")) Then
					sConditions &= "Hide Subaccounts" & vbCrLf
					oReport.HideSubaccounts = True
					oReport.SummarySubTotal = True
					If sFilter.Length > 0 Then
						sFilter = "(" & sFilter & ") and ParentAccountKey = 0"
					Else
						sFilter = "ParentAccountKey = 0"
					End If
				Else
					oReport.HideSubaccounts = False
				End If


				' An empty filter string shows every row.
				rptView.RowFilter = sFilter


				oReport.txtCompanyName.Text = s.Session("LoggedCompanyName")
				' The sort is applied after filtering, ordering rows by major group, minor group
				' and display order for the report's grouping.
				rptView.Sort = "MajorGroup, MinorGroup, DisplayOrder"
				oReport.txtConditions.Text = sConditions
				oReport.txtDatePrinted.Text = msDatePrinted
				oReport.DataSource = rptView
			Else
				If mode = 1 Then
					u.ErrorAdd("No Data Found")
				End If
			End If
		End Sub

		''' <summary>
		''' Follows the same two-mode pattern as rptGLPL, using rptGLPLCompare and its option
		''' routine.
		''' </summary>
		Private Sub rptGLPL2Range()
			'*****************************************************************************************
			'Procedure:		rptGLPL2Range
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As rptGLPLCompare
			Dim sClassKeys As String = u.OverrideBlank(moParams.Item("ClassKeys"), "")
			Dim sClassKeyArray() As String = sClassKeys.Split(",")
			Dim sClassIDs As String = u.OverrideBlank(moParams.Item("ClassIDs"), "")
			Dim sClassIDArray() As String = sClassIDs.Split(",")
			' Both sides of And are evaluated; page-break mode needs the flag equal to 1 and at
			' least two class keys.
			If u.OverrideBlank(moParams("PageBreakGLClass"), 0, "") = 1 And sClassKeyArray.Length > 1 Then
				moReport = New GrapeCity.ActiveReports.SectionReport
				For i As Integer = 0 To sClassKeyArray.Length - 1
					rpt = New rptGLPLCompare
					rptGLPLCompareSetOptions(rpt, 2, sClassKeyArray(i), sClassIDArray(i))
					rpt.Run()
					moReport.Document.Pages.AddRange(rpt.Document.Pages)
				Next
				If moReport.Document.Pages.Count = 0 Then
					u.ErrorAdd("No Data Found")
				End If
				mbCheckViewCount = False
			Else
				rpt = New rptGLPLCompare
				rptGLPLCompareSetOptions(rpt, 1, u.OverrideBlank(moParams.Item("ClassKeys"), ""), u.OverrideBlank(moParams.Item("ClassIDs"), "").Trim)
				moReport = rpt
			End If
		End Sub

		''' <summary>
		''' Has the same structure as the balance option routine, but for two date ranges read from
		''' StartDate1/EndDate1 and StartDate2/EndDate2. Mode 1 records "No Data Found" for an empty
		''' result; mode 2 does not.
		''' </summary>
		Private Sub rptGLPLCompareSetOptions(ByRef oReport As rptGLPLCompare, ByVal mode As Integer, ByVal classKeys As String, ByVal classIDs As String)
			Dim sFilter As String = ""

			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@StartDate1", SqlDbType.DateTime, u.DBValue(moParams.Item("StartDate1")))
			d.AddParameter("@EndDate1", SqlDbType.DateTime, u.DBValue(moParams.Item("EndDate1")))
			d.AddParameter("@StartDate2", SqlDbType.DateTime, u.DBValue(moParams.Item("StartDate2")))
			d.AddParameter("@EndDate2", SqlDbType.DateTime, u.DBValue(moParams.Item("EndDate2")))
			d.AddParameter("@NullClassKeyOnly", SqlDbType.Int, u.OverrideBlank(moParams.Item("NullClassKeyOnly"), 0, ""))
			d.AddParameter("@ClassKeys", SqlDbType.VarChar, 8000, classKeys, 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("OfficeKey"), 0, ""))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("DepartmentKey"), 0, ""))
			d.AddParameter("@ClientKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("ClientKey"), 0, ""))
			d.AddParameter("@ProjectKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("ProjectKey"), 0, ""))
			If u.OverrideBlank(moParams.Item("AccountingType"), 0, "") > 0 Then
				rptView = d.ExecuteDataView("spRptPLGetComparativeCash")
			Else
				d.AddParameter("@AllocateOverhead", SqlDbType.TinyInt, u.OverrideBlank(moParams.Item("AllocateOverhead"), 0, ""))
				rptView = d.ExecuteDataView("spRptPLGetComparative")
			End If


			sConditions = "Date Range: " & u.FormatDate(moParams.Item("StartDate1"), s.Culture, 0) & " to " & u.FormatDate(moParams.Item("EndDate1"), s.Culture, 0) & vbCrLf
			sConditions &= "and " & u.FormatDate(moParams.Item("StartDate2"), s.Culture, 0) & " to " & u.FormatDate(moParams.Item("EndDate2"), s.Culture, 0) & vbCrLf
			' The range labels are set before the data check, from the raw parameter values joined
			' with " - ", and are not culture-formatted like the conditions text.
			oReport.Range1 = moParams("StartDate1") & " - " & moParams("EndDate1")
			oReport.Range2 = moParams("StartDate2") & " - " & moParams("EndDate2")

			'Bind the report
			If d.Populated Then
				' The sales totals for both ranges come from the AccountType = 40 rows of the
				' still unfiltered view.
				oReport.SalesRange1 = u.TotalField("AccountType = 40", rptView, "Amount1")
				oReport.SalesRange2 = u.TotalField("AccountType = 40", rptView, "Amount2")

				If u.OverrideBlank(moParams.Item("NullClassKeyOnly"), 0, "") > 0 Then sConditions = sConditions & "Transactions Without Classes Only" & vbCrLf

				' Whether the "Classes:" line appears depends on the ClassIDs parameter being
				' non-blank, but the line prints the classIDs argument, which in page-break mode
				' is a single entry.
				If u.OverrideBlank(moParams.Item("ClassIDs"), "") <> "" Then
					sConditions = sConditions & "Classes: " & classIDs & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("DepartmentKey"), 0, "") > 0 Then
					sConditions = sConditions & "Department: " & f.GetDepartmentName(CType(moParams.Item("DepartmentKey"), Long)) & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("OfficeKey"), 0, "") > 0 Then
					sConditions = sConditions & "Office: " & f.GetOfficeName(CType(moParams.Item("OfficeKey"), Long)) & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("ProjectKey"), 0, "") > 0 Then
					sConditions = sConditions & "Project: " & f.GetProjectNumber(CType(moParams.Item("ProjectKey"), Long)) & vbCrLf
				Else
					If u.OverrideBlank(moParams.Item("ClientKey"), 0, "") > 0 Then
						sConditions = sConditions & "Client: " & f.GetCompanyName(CType(moParams.Item("ClientKey"), Long)) & vbCrLf
					End If
				End If

				If u.OverrideBlank(moParams.Item("AccountingType"), 0, "") > 0 Then
					sConditions &= "Cash Basis" & vbCrLf
				Else
					sConditions &= "Accrual Basis" & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("AllocateOverhead"), 0, "") = 1 Then
					sConditions &= "Allocate Overhead" & vbCrLf
				End If

				' Runs after the conditions text is built but still before the HideZero filter,
				' which references Amount1Rollup and Amount2Rollup.
				u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "Amount1", "Amount1Rollup")
				u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "Amount2", "Amount2Rollup")

				If u.OverrideBlank(moParams.Item("HideZero"), 0, "") = 1 Then
					sFilter = "Amount1 <> 0 or Amount2 <> 0 or " & _
							"Amount1Rollup <> 0 or Amount2Rollup <> 0"
					sConditions &= "Hide Zero Amounts" & vbCrLf
				End If

				If u.DBBool(moParams.Item("SummarySubtotal")) Then
					sConditions &= "Show Subtotals at summary accounts" & vbCrLf
					oReport.SummarySubTotal = True
				Else
					oReport.SummarySubTotal = False
				End If

				If u.DBBool(moParams.Item("HideSubaccounts")) Then
					sConditions &= "Hide Subaccounts" & vbCrLf
					oReport.HideSubaccounts = True
					oReport.SummarySubTotal = True
					If sFilter.Length > 0 Then
						sFilter = "(" & sFilter & ") and ParentAccountKey = 0"
					Else
						sFilter = "ParentAccountKey = 0"
					End If
				Else
					oReport.HideSubaccounts = False
				End If

				rptView.RowFilter = sFilter
				rptView.Sort = "MajorGroup, MinorGroup, DisplayOrder"
				oReport.txtCompanyName.Text = s.Session("LoggedCompanyName")
				oReport.txtConditions.Text = sConditions
				oReport.txtDatePrinted.Text = msDatePrinted
				oReport.DataSource = rptView
			Else
				If mode = 1 Then
					u.ErrorAdd("No Data Found")
				End If
			End If
		End Sub

		Private Sub rptGLPLBudget()
			'*****************************************************************************************
			'Procedure:		rptGLPLBudget
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'*****************************************************************************************
			Dim rpt As rptGLPLBudget
			Dim sClassKeys As String = u.OverrideBlank(moParams.Item("ClassKeys"), "")
			Dim sClassKeyArray() As String = sClassKeys.Split(",")
			Dim sClassIDs As String = u.OverrideBlank(moParams.Item("ClassIDs"), "")
			Dim sClassIDArray() As String = sClassIDs.Split(",")
			' Follows the same two-mode pattern as rptGLPL, using rptGLPLBudget and its option
			' routine.
			If u.OverrideBlank(moParams("PageBreakGLClass"), 0, "") = 1 And sClassKeyArray.Length > 1 Then
				moReport = New GrapeCity.ActiveReports.SectionReport
				For i As Integer = 0 To sClassKeyArray.Length - 1
					rpt = New rptGLPLBudget
					rptGLPLBudgetSetOptions(rpt, 2, sClassKeyArray(i), sClassIDArray(i))
					rpt.Run()
					moReport.Document.Pages.AddRange(rpt.Document.Pages)
				Next
				If moReport.Document.Pages.Count = 0 Then
					u.ErrorAdd("No Data Found")
				End If
				mbCheckViewCount = False
			Else
				rpt = New rptGLPLBudget
				rptGLPLBudgetSetOptions(rpt, 1, u.OverrideBlank(moParams.Item("ClassKeys"), ""), u.OverrideBlank(moParams.Item("ClassIDs"), "").Trim)
				moReport = rpt
			End If
		End Sub

		''' <summary>
		''' Resolves the budget name, turns the fiscal budget month into a calendar month and a
		''' fiscal year-to-date range, fetches actual and budget figures for both periods, adds
		''' summary columns, rolls them up on request, filters, and binds the view to oReport. Mode
		''' 1 records "No Data Found" for an empty result; mode 2 does not.
		''' </summary>
		Private Sub rptGLPLBudgetSetOptions(ByRef oReport As rptGLPLBudget, ByVal mode As Integer, ByVal classKeys As String, ByVal classIDs As String)

			Dim sFilter As String = ""
			Dim d1 As Date
			Dim d2 As Date
			Dim d3 As Date
			Dim d4 As Date
			Dim rMonthTotal As Double = 0
			Dim rYearTotal As Double = 0
			Dim mrBudgetInfo As DataRow
			Dim iCurrentMonth As Short

			'get name of budget
			d.RemoveParameters(False)
			' The budget name lookup uses its own parameter set. When a row comes back, the name
			' starts sConditions.
			d.AddParameter("@GLBudgetKey", moParams.Item("GLBudgetKey"), 0, 0)
			mrBudgetInfo = d.ExecuteDataRow("sptGLBudgetGet")

			If d.Populated Then
				sConditions = "Budget: " & mrBudgetInfo("BudgetName") & vbCrLf
			End If

			' BudgetMonth is an offset from the fiscal first month and wraps past December. For
			' example, GL_FirstMonth 7 and BudgetMonth 8 give 7 + 8 - 1 = 14, which becomes 2.
			iCurrentMonth = s.Session("GL_FirstMonth", 1) + moParams.Item("BudgetMonth") - 1
			If iCurrentMonth > 12 Then
				iCurrentMonth = iCurrentMonth - 12
			End If
			' d1 through d2 is that whole calendar month: the first day through the day before the
			' next month's first. CDate parses month/1/year text in the thread's current culture.
			d1 = CDate(iCurrentMonth & "/" & "1/" & moParams.Item("BudgetYear"))
			d2 = d1.AddMonths(1).AddDays(-1)
			d4 = d2
			' d3 is the fiscal year start in BudgetYear; if it falls after the month end d4, it
			' moves back one year. For example, first month 7 with calendar month 2 of year Y:
			' 7/1/Y is later than the end of month 2, so d3 becomes 7/1/(Y-1).
			d3 = CDate(s.Session("GL_FirstMonth", 1) & "/" & "1/" & CLng(moParams.Item("BudgetYear")))
			If d3 > d4 Then
				' The subtraction happens before concatenation, because arithmetic binds tighter
				' than & in VB, so the year text is BudgetYear - 1.
				d3 = CDate(s.Session("GL_FirstMonth", 1) & "/" & "1/" & CLng(moParams.Item("BudgetYear")) - 1)
			End If

			sConditions &= "Period: " & MonthName(iCurrentMonth) & " " & d1.Year & vbCrLf

			'assign subtitle
			oReport.BudgetMonth = MonthName(iCurrentMonth)
			' MonthNumber receives the fiscal offset from the parameter, not the calendar month
			' given to BudgetMonth.
			oReport.MonthNumber = CType(moParams.Item("BudgetMonth"), Short)

			'Set Parameters
			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@StartDate1", SqlDbType.DateTime, d1)
			d.AddParameter("@EndDate1", SqlDbType.DateTime, d2)
			d.AddParameter("@StartDate2", SqlDbType.DateTime, d3)
			d.AddParameter("@EndDate2", SqlDbType.DateTime, d4)
			d.AddParameter("@GLBudgetKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("GLBudgetKey"), 0, ""))
			d.AddParameter("@BudgetMonth", SqlDbType.Int, u.OverrideBlank(moParams.Item("BudgetMonth"), 1, ""))
			d.AddParameter("@NullClassKeyOnly", SqlDbType.Int, u.OverrideBlank(moParams.Item("NullClassKeyOnly"), 0, ""))
			d.AddParameter("@ClassKeys", SqlDbType.VarChar, 8000, classKeys, 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("OfficeKey"), 0, ""))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("DepartmentKey"), 0, ""))
			d.AddParameter("@ClientKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("ClientKey"), 0, ""))
			d.AddParameter("@ProjectKey", SqlDbType.Int, u.OverrideBlank(moParams.Item("ProjectKey"), 0, ""))

			If u.OverrideBlank(moParams.Item("AccountingType"), 0, "") > 0 Then
				rptView = d.ExecuteDataView("spRptPLGetBudgetCash")
			Else
				d.AddParameter("@AllocateOverhead", SqlDbType.TinyInt, u.OverrideBlank(moParams.Item("AllocateOverhead"), 0, ""))
				rptView = d.ExecuteDataView("spRptPLGetBudget")
			End If

			'Bind the report
			If d.Populated Then

				oReport.MTDActualSales = u.TotalField("AccountType = 40", rptView, "MonthAmount")
				oReport.YTDActualSales = u.TotalField("AccountType = 40", rptView, "YearAmount")

				' Budget columns are chosen by name. For example, BudgetMonth 3 reads Month3 for
				' the month, and Month0 is used as the year-to-date budget.
				oReport.MTDBudgetSales = u.TotalField("AccountType = 40", rptView, "Month" & moParams.Item("BudgetMonth"))
				oReport.YTDBudgetSales = u.TotalField("AccountType = 40", rptView, "Month0")

				If u.OverrideBlank(moParams.Item("NullClassKeyOnly"), 0, "") > 0 Then sConditions = sConditions & "Transactions Without Classes Only" & vbCrLf

				If u.OverrideBlank(moParams.Item("ClassIDs"), "") <> "" Then
					sConditions = sConditions & "Classes: " & classIDs & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("DepartmentKey"), 0, "") > 0 Then
					sConditions = sConditions & "Department: " & f.GetDepartmentName(CType(moParams.Item("DepartmentKey"), Long)) & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("OfficeKey"), 0, "") > 0 Then
					sConditions = sConditions & "Office: " & f.GetOfficeName(CType(moParams.Item("OfficeKey"), Long)) & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("ProjectKey"), 0, "") > 0 Then
					sConditions = sConditions & "Project: " & f.GetProjectNumber(CType(moParams.Item("ProjectKey"), Long)) & vbCrLf
				Else
					If u.OverrideBlank(moParams.Item("ClientKey"), 0, "") > 0 Then
						sConditions = sConditions & "Client: " & f.GetCompanyName(CType(moParams.Item("ClientKey"), Long)) & vbCrLf
					End If
				End If

				If u.OverrideBlank(moParams.Item("AccountingType"), 0, "") > 0 Then
					sConditions &= "Cash Basis" & vbCrLf
				Else
					sConditions &= "Accrual Basis" & vbCrLf
				End If

				If u.OverrideBlank(moParams.Item("AllocateOverhead"), 0, "") = 1 Then
					sConditions &= "Allocate Overhead" & vbCrLf
				End If

				' Four summary columns are added to the view's table on every call. They stay
				' empty unless rollups are requested, but the HideZero filter references them, so
				' they must exist in either case.
				rptView.Table.Columns.Add("SummaryMTDActual", Type.GetType("System.Decimal"))
				rptView.Table.Columns.Add("SummaryYTDActual", Type.GetType("System.Decimal"))
				rptView.Table.Columns.Add("SummaryMTDBud", Type.GetType("System.Decimal"))
				rptView.Table.Columns.Add("SummaryYTDBud", Type.GetType("System.Decimal"))

				' Or is not short-circuiting; either flag set triggers all four rollups.
				If u.DBBool(moParams.Item("SummarySubtotal")) Or u.DBBool(moParams.Item("HideSubaccounts")) Then
					u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "MonthAmount", "SummaryMTDActual")
					u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "YearAmount", "SummaryYTDActual")

					u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "Month" & moParams.Item("BudgetMonth"), "SummaryMTDBud")
					u.RollupValues(rptView, "GLAccountKey", "ParentAccountKey", "Month0", "SummaryYTDBud")
				End If

				' The budget month's column name is built into the filter text; for example,
				' BudgetMonth 3 adds "Month3 <> 0".
				If u.OverrideBlank(moParams.Item("HideZero"), 0, "") = 1 Then
					sFilter = "MonthAmount <> 0 or " & _
											"SummaryMTDActual <> 0 or " & _
											"SummaryYTDActual <> 0 or " & _
											"SummaryMTDBud <> 0 or " & _
											"SummaryYTDBud <> 0 or " & _
											"YearAmount <> 0 or " & _
											"Month" & moParams.Item("BudgetMonth") & " <> 0"
					sConditions &= "Hide Zero Amounts" & vbCrLf
				End If

				If u.DBBool(moParams.Item("SummarySubtotal")) Then
					sConditions &= "Show Subtotals at summary accounts" & vbCrLf
					oReport.SummarySubTotal = True
				Else
					oReport.SummarySubTotal = False
				End If

				If u.DBBool(moParams.Item("HideSubaccounts")) Then
					sConditions &= "Hide Subaccounts" & vbCrLf
					oReport.HideSubaccounts = True
					oReport.SummarySubTotal = True
					If sFilter.Length > 0 Then
						sFilter = "(" & sFilter & ") and ParentAccountKey = 0"
					Else
						sFilter = "ParentAccountKey = 0"
					End If
				Else
					oReport.HideSubaccounts = False
				End If

				' Set after all the rollups so the filter sees the filled summary columns; an
				' empty string shows every row.
				rptView.RowFilter = sFilter

				rptView.Sort = "MajorGroup, MinorGroup, DisplayOrder"
				oReport.txtCompanyName.Text = s.Session("LoggedCompanyName")
				oReport.txtConditions.Text = sConditions
				oReport.txtDatePrinted.Text = msDatePrinted
				oReport.DataSource = rptView
			Else
				If mode = 1 Then
					u.ErrorAdd("No Data Found")
				End If
			End If
		End Sub

		Private Sub rptChargebackCode()
			'*****************************************************************************************
			'Procedure:		rptChargebackCode
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'4/20/05            Initial creation
			'
			'*****************************************************************************************
			Dim rpt As New rptCBChargebackCode
			' CBBatchKey is converted through u.OverrideBlank with a fallback of 0 before it is
			' added as @CBBatchKey.
			Dim lBatchKey As Long = u.OverrideBlank(moParams("CBBatchKey"), 0, "")

			'Set Parameters
			d.RemoveParameters(False)

			d.AddParameter("@CBBatchKey", lBatchKey, 0, 0)

			rptView = d.ExecuteDataView("sptCBPostingGetBatchList")
			' Keeps only PostingType 2 rows with Validated = 0. RunReport's count check sees the
			' filtered count, so a batch whose rows are all excluded ends with "No data to
			' report".
			rptView.RowFilter = "PostingType = 2 And Validated = 0 "
			rptView.Sort = "ProjectNumber, PRIVEBEXProjectNumber, PRIVEBEXTaskNumber"

			If Not d.Populated Then
				u.ErrorAdd("No Data Found")
			Else
				rpt.DataSource = rptView
				' moReport is assigned only on success, so after "No Data Found" RunReport has
				' nothing to dispose.
				moReport = rpt
			End If
		End Sub

		Private Sub rptChargebacks()
			'*****************************************************************************************
			'Procedure:		rptChargebacks
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptCBChargebacks
			Dim sStartdate As String
			Dim sThroughdate As String
			Dim sConditions As String = ""

			sStartdate = u.OverrideBlank(moParams("StartDate"), "")
			sThroughdate = u.OverrideBlank(moParams("ThroughDate"), "")

			' Only the dates actually supplied appear in the conditions text, formatted in the
			' session culture.
			If u.ValueExists(moParams("StartDate")) Then sConditions = sConditions & "Start Date " & u.FormatDate(sStartdate, s.Culture, 0) & vbCrLf
			If u.ValueExists(moParams("ThroughDate")) Then sConditions = sConditions & "Through Date " & u.FormatDate(sThroughdate, s.Culture, 0) & vbCrLf

			''Set Parameters
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, sStartdate)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, sThroughdate)

			rptView = d.ExecuteDataView("spCBRpt")
			' Rows with zero debit and zero credit are filtered out. If no rows remain,
			' RunReport's count check records "No data to report".
			rptView.RowFilter = " Debit <> 0 Or Credit <> 0 "
			rptView.Sort = "PostingType, AccountNumber"

			If Not d.Populated Then
				u.ErrorAdd("No Data Found")
			Else
				rpt.txtDatePrinted.Text = msDatePrinted
				rpt.txtConditions.Text = sConditions
				rpt.DataSource = rptView
				moReport = rpt
			End If
		End Sub

		Private Sub rptSyteriaVALLELORAcctMgr()
			'*****************************************************************************************
			'Procedure:		rptSyteriaVALLELORAcctMgr
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptSyteriaVALLELORAcctMgr
			' VB identifiers are case-insensitive, so sStartDate and sEndDate below are these same
			' variables.
			Dim sStartdate As String
			Dim sEnddate As String
			Dim sConditions As String = ""

			sStartDate = u.OverrideBlank(moParams("StartDate"), "")
			sEndDate = u.OverrideBlank(moParams("EndDate"), "")

			' The conditions text shows the raw StartDate and EndDate text rather than
			' culture-formatted dates, followed by the optional sales manager and paid-only lines
			' and the commission percentage.
			sConditions = "Start Date " & sStartDate & vbCrLf
			sConditions = sConditions & "End Date " & sEndDate & vbCrLf
			If u.OverrideBlank(moParams("SalesManager")).Length > 0 Then sConditions = sConditions & "Sales Manager: " & moParams("SalesManager") & vbCrLf
			If u.OverrideBlank(moParams("PaidOnly"), 0, "") > 0 Then sConditions = sConditions & "Paid Only" & vbCrLf
			sConditions = sConditions & "Commission Percentage: " & moParams("CommPerc") & vbCrLf

			''Set Parameters
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@StartDate", moParams("StartDate"), 0, 0)
			d.AddParameter("@EndDate", moParams("EndDate"), 0, 0)
			d.AddParameter("@SalesManager", u.DBValue(moParams("SalesManager")), 0, 0)
			d.AddParameter("@AccountManagerKey", u.OverrideBlank(moParams("AccountManagerKey"), 0, ""), 0, 0)
			d.AddParameter("@PaidOnly", u.OverrideBlank(moParams("PaidOnly"), 0, ""), 0, 0)
			d.AddParameter("@OmitNoSM", u.OverrideBlank(moParams("OmitNoSM"), 0, ""), 0, 0)

			rptView = d.ExecuteDataView("spRptSyteriaVALLELORAcctMgr")

			If d.Populated Then
				rpt.txtDatePrinted.Text = msDatePrinted
				rpt.txtConditions.Text = sConditions
				rpt.CommPerc = u.OverrideBlank(moParams("CommPerc"), 0, "", 2)
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		''' <summary>
		''' Follows the account manager builder's pattern: the same conditions text and binding, but
		''' the query receives only company, dates, account manager and paid-only parameters.
		''' </summary>
		Private Sub rptSyteriaVALLELORSalesMgr()
			'*****************************************************************************************
			'Procedure:		rptSyteriaVALLELORSalesMgr
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptSyteriaVALLELORSalesMgr
			Dim sStartdate As String
			Dim sEnddate As String
			Dim sConditions As String = ""

			sStartDate = u.OverrideBlank(moParams("StartDate"), "")
			sEndDate = u.OverrideBlank(moParams("EndDate"), "")

			sConditions = "Start Date " & sStartDate & vbCrLf
			sConditions = sConditions & "End Date " & sEndDate & vbCrLf
			If u.OverrideBlank(moParams("SalesManager")).Length > 0 Then sConditions = sConditions & "Sales Manager: " & moParams("SalesManager") & vbCrLf
			If u.OverrideBlank(moParams("PaidOnly"), 0, "") > 0 Then sConditions = sConditions & "Paid Only" & vbCrLf
			sConditions = sConditions & "Commission Percentage: " & moParams("CommPerc") & vbCrLf

			''Set Parameters
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@StartDate", moParams("StartDate"), 0, 0)
			d.AddParameter("@EndDate", moParams("EndDate"), 0, 0)
			d.AddParameter("@AccountManagerKey", u.OverrideBlank(moParams("AccountManagerKey"), 0, ""), 0, 0)
			d.AddParameter("@PaidOnly", u.OverrideBlank(moParams("PaidOnly"), 0, ""), 0, 0)

			rptView = d.ExecuteDataView("spRptSyteriaVALLELORSalesMgr")

			If d.Populated Then
				rpt.txtDatePrinted.Text = msDatePrinted
				rpt.txtConditions.Text = sConditions
				rpt.CommPerc = u.OverrideBlank(moParams("CommPerc"), 0, "", 2)
				rpt.DataSource = rptView
			Else
				u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		''' <summary>
		''' Follows the account manager builder's pattern with more filters (project type,
		''' omit-no-sales-manager, paid-in-range with its own dates) and a second sub-view handed to
		''' the report.
		''' </summary>
		Private Sub rptSyteriaVALLELORAcctMgrClient()
			'*****************************************************************************************
			'Procedure:		rptSyteriaVALLELORAcctMgrClient
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptSyteriaVALLELORAcctMgrClient
			Dim sStartdate As String
			Dim sEnddate As String
			Dim sConditions As String = ""

			sStartDate = u.OverrideBlank(moParams("StartDate"), "")
			sEndDate = u.OverrideBlank(moParams("EndDate"), "")

			sConditions = "Start Date " & sStartDate & vbCrLf
			sConditions = sConditions & "End Date " & sEndDate & vbCrLf
			If u.OverrideBlank(moParams("SalesManager")).Length > 0 Then sConditions = sConditions & "Sales Manager: " & moParams("SalesManager") & vbCrLf
			If u.OverrideBlank(moParams("PaidOnly"), 0, "") > 0 Then sConditions = sConditions & "Paid Only" & vbCrLf
			If u.OverrideBlank(moParams("OmitNoSM"), 0, "") > 0 Then sConditions = sConditions & "Omit Projects with No Sales Manager" & vbCrLf
			sConditions = sConditions & "Commission Percentage: " & moParams("CommPerc") & vbCrLf
			If u.OverrideBlank(moParams("ProjectTypeKey"), 0, "") > 0 Then sConditions = sConditions & "Project Type: " & f.GetProjectTypeName(CType(moParams.Item("ProjectTypeKey"), Long)) & vbCrLf
			If u.OverrideBlank(moParams("PaidInRange"), 0, "") > 0 Then sConditions = sConditions & "Only Project Paid in Date Range" & vbCrLf
			If u.OverrideBlank(moParams("PaidStartDate")).Length > 0 Then sConditions = sConditions & "Starting Date: " & moParams("PaidStartDate") & vbCrLf
			If u.OverrideBlank(moParams("PaidEndDate")).Length > 0 Then sConditions = sConditions & "Ending Date: " & moParams("PaidEndDate") & vbCrLf

			''Set Parameters
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@StartDate", moParams("StartDate"), 0, 0)
			d.AddParameter("@EndDate", moParams("EndDate"), 0, 0)
			d.AddParameter("@SalesManager", u.DBValue(moParams("SalesManager")), 0, 0)
			d.AddParameter("@PaidOnly", u.OverrideBlank(moParams("PaidOnly"), 0, ""), 0, 0)
			d.AddParameter("@ProjectTypeKey", u.OverrideBlank(moParams("ProjectTypeKey"), 0, ""), 0, 0)
			d.AddParameter("@OmitNoSM", u.OverrideBlank(moParams("OmitNoSM"), 0, ""), 0, 0)
			d.AddParameter("@AccountManagerKey", u.OverrideBlank(moParams("AccountManagerKey"), 0, ""), 0, 0)
			' The PaidInRange parameter is sent to the query as @OnlyPaid.
			d.AddParameter("@OnlyPaid", u.OverrideBlank(moParams("PaidInRange"), 0, ""), 0, 0)
			d.AddParameter("@PaidStartDate", u.DBValue(moParams("PaidStartDate")), 0, 0)
			d.AddParameter("@PaidEndDate", u.DBValue(moParams("PaidEndDate")), 0, 0)

			rptView = d.ExecuteDataView("spRptSyteriaVALLELORAcctMgrClient")

			' Grouping by client re-sorts the view and regroups the first group header by
			' ClientName; this happens before the data check. Any other GroupBy value keeps the
			' designed grouping.
			If u.OverrideBlank(moParams("GroupBy")) = "Client" Then
				rptView.Sort = "ClientName, ProjectNumber"
				rpt.GroupHeader1.DataField = "ClientName"
			End If


			If d.Populated Then
				rpt.txtDatePrinted.Text = msDatePrinted
				rpt.txtConditions.Text = sConditions
				rpt.CommPerc = u.OverrideBlank(moParams("CommPerc"), 0, "", 2)
				rpt.GroupBy = u.OverrideBlank(moParams("GroupBy"))
				rpt.DataSource = rptView

				Dim sViewSub As DataView

				' The second query runs with the same parameter set still in place. Its view is
				' handed to the report as dvSub only when it returned rows.
				sViewSub = d.ExecuteDataView("spRptSyteriaVALLELORAcctMgrClientSub")

				If d.Populated Then
					rpt.dvSub = sViewSub
				End If

			Else
				u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		''' <summary>
		''' Builds the monthly hours report from retainer, client and starting month and year. Excel
		''' output sets notToWrap and hides the page footer.
		''' </summary>
		Private Sub rptPNMonthlyHours()
			'*****************************************************************************************
			'Procedure:		rptPNMonthlyHours
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptPNMonthlyHours
			Dim sConditions As String = ""
			Dim bNoWrap As Boolean = False

			If miExportType = SFReportsExport.EXCEL Then
				bNoWrap = True
			End If

			If u.OverrideBlank(moParams("RetainerNumber")).Length > 0 Then sConditions = sConditions & "Retainer Number: " & moParams("RetainerNumber") & vbCrLf
			If u.OverrideBlank(moParams("ClientID")).Length > 0 Then sConditions = sConditions & "Client ID: " & moParams("ClientID") & vbCrLf
			' MonthName accepts only 1 to 12, so StartingMonth must be supplied; the fallback 0
			' would raise an exception here.
			sConditions = sConditions & "Starting Month: " & MonthName(u.OverrideBlank(moParams("StartingMonth"), 0, ""), False) & vbCrLf
			sConditions = sConditions & "Starting Year: " & u.OverrideBlank(moParams("StartingYear"), 0, "") & vbCrLf

			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@CompanyKey", Me.s.CompanyKey, 0, 0)
			Me.d.AddParameter("@RetainerKey", u.DBValue(moParams("RetainerKey")), 0, 0)
			Me.d.AddParameter("@ClientKey", u.DBValue(moParams("ClientKey")), 0, 0)
			Me.d.AddParameter("@StartingYear", moParams("StartingYear"), 0, 0)
			Me.d.AddParameter("@StartingMonth", moParams("StartingMonth"), 0, 0)

			' The report's own start month, year and option fields are set only when rows came
			' back; ReportOption falls back to 1 through u.OverrideBlank.
			Me.rptView = Me.d.ExecuteDataView("spRptPNMonthlyActualHours")
			If Me.d.Populated Then
				With rpt
					.txtConditions.Text = sConditions
					.miStartingMonth = u.OverrideBlank(moParams("StartingMonth"), 0, "")
					.miStartingYear = u.OverrideBlank(moParams("StartingYear"), 0, "")
					.miReportOption = u.OverrideBlank(moParams("ReportOption"), 1, "")
					.notToWrap = bNoWrap
					.DataSource = Me.rptView

				End With
			Else
				Me.u.ErrorAdd("No Data Found")
			End If

			' Prevents the printing of a blank first page
			If miExportType = SFReportsExport.EXCEL Then
				rpt.PageFooter.Visible = False
			End If

			moReport = rpt
		End Sub


		Private Sub rptPNMonthlyHoursBudget()
			'*****************************************************************************************
			'Procedure:		rptPNMonthlyHoursBudget
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptPNMonthlyHoursBudget
			Dim sConditions As String = ""
			Dim bNoWrap As Boolean = False

			' Matches rptPNMonthlyHours except for the budget query name and the added print date
			' stamp.
			If miExportType = SFReportsExport.EXCEL Then
				bNoWrap = True
			End If

			If u.OverrideBlank(moParams("RetainerNumber")).Length > 0 Then sConditions = sConditions & "Retainer Number: " & moParams("RetainerNumber") & vbCrLf
			If u.OverrideBlank(moParams("ClientID")).Length > 0 Then sConditions = sConditions & "Client ID: " & moParams("ClientID") & vbCrLf
			sConditions = sConditions & "Starting Month: " & MonthName(u.OverrideBlank(moParams("StartingMonth"), 0, ""), False) & vbCrLf
			sConditions = sConditions & "Starting Year: " & u.OverrideBlank(moParams("StartingYear"), 0, "") & vbCrLf

			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@CompanyKey", Me.s.CompanyKey, 0, 0)
			Me.d.AddParameter("@RetainerKey", u.DBValue(moParams("RetainerKey")), 0, 0)
			Me.d.AddParameter("@ClientKey", u.DBValue(moParams("ClientKey")), 0, 0)
			Me.d.AddParameter("@StartingYear", moParams("StartingYear"), 0, 0)
			Me.d.AddParameter("@StartingMonth", moParams("StartingMonth"), 0, 0)

			Me.rptView = Me.d.ExecuteDataView("spRptPNMonthlyActualHoursBudget")
			If Me.d.Populated Then
				With rpt
					.txtConditions.Text = sConditions
					.txtDatePrinted.Text = msDatePrinted
					.notToWrap = bNoWrap
					.miStartingMonth = u.OverrideBlank(moParams("StartingMonth"), 0, "")
					.miStartingYear = u.OverrideBlank(moParams("StartingYear"), 0, "")
					.miReportOption = u.OverrideBlank(moParams("ReportOption"), 1, "")
					.DataSource = Me.rptView

				End With
			Else
				Me.u.ErrorAdd("No Data Found")
			End If

			' Prevents the printing of a blank first page
			If miExportType = SFReportsExport.EXCEL Then
				rpt.PageFooter.Visible = False
			End If

			moReport = rpt
		End Sub

		Private Sub rptPNSalesJournal()
			'*****************************************************************************************
			'Procedure:		rptPNSalesJournal
			'
			'Description:	Create the report
			'
			'Change History
			'Date		Init	Description
			'
			'*****************************************************************************************
			Dim rpt As New rptPNSalesJournal
			Dim sConditions As String = ""
			Dim lGroupBy As Integer
			Dim lExportType As Integer

			lGroupBy = u.OverrideBlank(moParams("GroupBy"), 0, "")
			' Reads the ExportType parameter, with a fallback of 2, independently of the
			' ExportType property. A value of 2 hides the parent client box and label and widens
			' the print area to 13.25.
			lExportType = u.OverrideBlank(moParams("ExportType"), 2, "")
			' The parameter value is cast to another enum type, exportType, before being passed to
			' the report.
			rpt.reportExportType = CType(lExportType, GALTEVIO.Reports.Framework.ReportRunManager.exportType)
			If lExportType = 2 Then 'Add params for export excel
				rpt.txtParentClient.Visible = False
				rpt.lblParentClient.Visible = False
				rpt.PrintWidth = 13.25
			End If

			' Without grouping, the group header and footer are hidden; the sort below then orders
			' rows by invoice number only.
			If lGroupBy > 0 Then
			Else
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
			End If

			' The client label uses the session's term for "Client". The date range is printed
			' from the raw parameter text.
			If u.OverrideBlank(moParams("ClientID"), "").Length > 0 Then sConditions = sConditions & s.LangS("Client") & " ID: " & moParams("ClientID") & vbCrLf
			If u.OverrideBlank(moParams("ClassKey"), 0, "") > 0 Then sConditions = sConditions & "Class: " & f.GetClassName(CType(moParams.Item("ClassKey"), Long)) & vbCrLf
			sConditions = sConditions & moParams("StartDate") & " to " & moParams("EndDate") & vbCrLf

			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@CompanyKey", Me.s.CompanyKey, 0, 0)
			Me.d.AddParameter("@StartDate", moParams("StartDate"), 0, 0)
			Me.d.AddParameter("@EndDate", moParams("EndDate"), 0, 0)
			Me.d.AddParameter("@ClientKey", u.DBValue(moParams("ClientKey"), 0), 0, 0)
			Me.d.AddParameter("@ClassKey", u.DBValue(moParams("ClassKey"), 0), 0, 0)

			Me.rptView = Me.d.ExecuteDataView("spRptPNInvoiceSummary")
			If Me.d.Populated Then
				' Grouped output sorts by client name first so each client's invoices stay
				' together under the group header.
				If lGroupBy > 0 Then
					rptView.Sort = "ClientFullName, InvoiceNumber"
				Else
					rptView.Sort = "InvoiceNumber"
				End If
				With rpt
					.txtConditions.Text = sConditions
					.txtDatePrinted.Text = msDatePrinted
					.DataSource = Me.rptView

				End With
			Else
				Me.u.ErrorAdd("No Data Found")
			End If

			moReport = rpt
		End Sub

		''' <summary>
		''' Flattens an XML tree into rows of rptView, tagging each row with Tab, Section and its
		''' depth. A "children" node yields one row per child element; any other node yields one row
		''' for itself; each nested "children" element recurses at Level + 1. Because rows come from
		''' rptView.AddNew, the view must already be bound to a table with these columns.
		''' </summary>
		Private Sub AddDataTableRows(ByVal Tab As String, ByVal Section As String, ByVal Node As XmlNode, ByVal Level As Integer)
			'*****************************************************************************************
			'Procedure:		AddDataTableRows
			'
			'Description:	
			'
			'Change History
			'Date		Init	Description
			'11/09/05           Converted from classic ASP
			'*****************************************************************************************
			Dim rowNode As XmlNode
			Dim colNode As XmlNode
			Dim dvRow As DataRowView

			' For example, children > row(label A, children > row(label B)) at Level 0 adds A at
			' Level 0 and then B at Level 1. The child row is added while the parent's elements
			' are still being read.
			If Node.Name = "children" Then
				For Each rowNode In Node.ChildNodes
					dvRow = rptView.AddNew
					dvRow("Tab") = Tab
					dvRow("Section") = Section
					dvRow("Level") = Level
					For Each colNode In rowNode.ChildNodes
						SetRowValue(dvRow, colNode)
						If colNode.Name = "children" Then
							AddDataTableRows(Tab, Section, colNode, Level + 1)
						End If
					Next
				Next
			Else
				' A non-"children" node is itself one row, with its child elements as columns.
				dvRow = rptView.AddNew
				dvRow("Tab") = Tab
				dvRow("Section") = Section
				dvRow("Level") = Level
				For Each colNode In Node.ChildNodes
					SetRowValue(dvRow, colNode)
					If colNode.Name = "children" Then
						AddDataTableRows(Tab, Section, colNode, Level + 1)
					End If
				Next
			End If
		End Sub

		Private Sub SetRowValue(ByRef row As DataRowView, ByVal Node As XmlNode)
			'*****************************************************************************************
			'Procedure:		SetRowValue
			'
			'Description:	
			'
			'Change History
			'Date		Init	Description
			'11/09/05           Converted from classic ASP
			'*****************************************************************************************
			If u.OverrideBlank(Node.InnerText).Length = 0 Then
				' Blank text leaves the column untouched, so it keeps whatever value the new row
				' started with.
				Exit Sub
			End If

			' Element names map case-sensitively to columns. Unknown names are ignored, including
			' "children", which AddDataTableRows handles. Numeric columns go through
			' u.OverrideBlank with a fallback of 0 and a trailing 2; Bold and Border are passed
			' without the trailing 2.
			Select Case Node.Name
				Case "label"
					row("Label") = u.OverrideBlank(Node.InnerText)
				Case "amount1"
					row("Amount1") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount2"
					row("Amount2") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount3"
					row("Amount3") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount4"
					row("Amount4") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount5"
					row("Amount5") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount6"
					row("Amount6") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount7"
					row("Amount7") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount8"
					row("Amount8") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount9"
					row("Amount9") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount10"
					row("Amount10") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount11"
					row("Amount11") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "amount12"
					row("Amount12") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct1"
					row("Pct1") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct2"
					row("Pct2") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct3"
					row("Pct3") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct4"
					row("Pct4") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct5"
					row("Pct5") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct6"
					row("Pct6") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct7"
					row("Pct7") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct8"
					row("Pct8") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct9"
					row("Pct9") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct10"
					row("Pct10") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct11"
					row("Pct11") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "pct12"
					row("Pct12") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "diff"
					row("Diff") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "diffPct"
					row("DiffPct") = u.OverrideBlank(Node.InnerText, 0, "", 2)
				Case "bold"
					row("Bold") = u.OverrideBlank(Node.InnerText, 0, "")
				Case "border"
					row("Border") = u.OverrideBlank(Node.InnerText, 0, "")
			End Select
		End Sub

		''' <summary>
		''' Returns the comma-joined CompanyKey values of the direct children of one company;
		''' grandchildren are not included.
		''' </summary>
		Public Function GetChildCompanyKeys(ByVal lParentCompanyKey As Long) As String
			'*****************************************************************************************
			'Procedure:		GetChildCompanyKeys
			'
			'Description:	
			'
			'Change History
			'Date		Init	Description
			'11/09/05           Converted from classic ASP
			'*****************************************************************************************
			Dim sSQL As String
			Dim dvChildren As DataView
			Dim dvRow As DataRowView

			' The function name doubles as the result variable; starting from an empty string
			' means a company with no children returns "".
			GetChildCompanyKeys = ""

			'Get the child companies
			sSQL = "SELECT CompanyKey FROM tCompany (NOLOCK) WHERE ParentCompanyKey = " & lParentCompanyKey
			d.RemoveParameters(False)
			dvChildren = d.ExecuteDataView(CommandType.Text, sSQL)
			For Each dvRow In dvChildren
				If GetChildCompanyKeys.Length = 0 Then
					' The first key is assigned without a comma; later keys are prefixed with one,
					' so children 5 and 9 give "5,9".
					GetChildCompanyKeys = dvRow("CompanyKey")
				Else
					GetChildCompanyKeys = GetChildCompanyKeys & "," & dvRow("CompanyKey")
				End If
			Next
		End Function

		'Start Copy-Pasted section from Framework.Functions.vb
		Public Function ToLocalTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
			' Looks up a time zone by index and converts a time to it. Requires a current HTTP
			' context, because the lookup table is kept in application state.
			Dim oTimeZone As Framework.Win32TimeZone
			Dim htTimeZones As New Hashtable
			' The first call builds a Hashtable keyed by zone index from the full zone list and
			' stores it in application state; later calls reuse it. When two zones share an index,
			' the first one seen is kept.
			If System.Web.HttpContext.Current.Application("TimeZones") Is Nothing Then
				' Load the timezones
				Dim aTimeZones() As Framework.Win32TimeZone = Framework.TimeZones.GetTimeZones
				For Each oTimeZone In aTimeZones
					If Not htTimeZones.ContainsKey(oTimeZone.Index) Then
						htTimeZones.Add(oTimeZone.Index, oTimeZone)
					End If
				Next
				System.Web.HttpContext.Current.Application("TimeZones") = htTimeZones
			Else
				htTimeZones = CType(System.Web.HttpContext.Current.Application("TimeZones"), Hashtable)
			End If

			' An index not in the table returns the input unchanged, so RunReport's print date
			' then stays in UTC.
			If htTimeZones.ContainsKey(TimeZoneIndex) Then
				oTimeZone = CType(htTimeZones(TimeZoneIndex), Framework.Win32TimeZone)
			Else
				Return dteTime
			End If

			Dim dteReturn As Date
			dteReturn = oTimeZone.ToLocalTime(dteTime)
			oTimeZone = Nothing
			Return dteReturn

		End Function

		''' <summary>
		''' Uses the same cached lookup as ToLocalTime; an unknown index likewise returns the input
		''' unchanged.
		''' </summary>
		Public Function ToUTCTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
			Dim oTimeZone As Framework.Win32TimeZone
			Dim htTimeZones As New Hashtable
			If System.Web.HttpContext.Current.Application("TimeZones") Is Nothing Then
				' Load the timezones
				Dim aTimeZones() As Framework.Win32TimeZone = Framework.TimeZones.GetTimeZones
				For Each oTimeZone In aTimeZones
					If Not htTimeZones.ContainsKey(oTimeZone.Index) Then
						htTimeZones.Add(oTimeZone.Index, oTimeZone)
					End If
				Next
				System.Web.HttpContext.Current.Application("TimeZones") = htTimeZones
			Else
				htTimeZones = CType(System.Web.HttpContext.Current.Application("TimeZones"), Hashtable)
			End If

			If htTimeZones.ContainsKey(TimeZoneIndex) Then
				oTimeZone = CType(htTimeZones(TimeZoneIndex), Framework.Win32TimeZone)
			Else
				Return dteTime
			End If

			Dim dteReturn As Date
			' The daylight saving flag passed to the conversion is computed for dteTime itself.
			dteReturn = oTimeZone.ToUniversalTime(dteTime, oTimeZone.IsDaylightSavingTime(dteTime))
			oTimeZone = Nothing
			Return dteReturn

		End Function

		''' <summary>
		''' Uses the same cached lookup as ToLocalTime and returns the name the zone object gives
		''' for the current time.
		''' </summary>
		Public Function TimeZoneName(ByVal TimeZoneIndex As Integer) As String
			Dim oTimeZone As Framework.Win32TimeZone
			Dim htTimeZones As New Hashtable
			If System.Web.HttpContext.Current.Application("TimeZones") Is Nothing Then
				' Load the timezones
				Dim aTimeZones() As Framework.Win32TimeZone = Framework.TimeZones.GetTimeZones
				For Each oTimeZone In aTimeZones
					If Not htTimeZones.ContainsKey(oTimeZone.Index) Then
						htTimeZones.Add(oTimeZone.Index, oTimeZone)
					End If
				Next
				System.Web.HttpContext.Current.Application("TimeZones") = htTimeZones
			Else
				htTimeZones = CType(System.Web.HttpContext.Current.Application("TimeZones"), Hashtable)
			End If

			If htTimeZones.ContainsKey(TimeZoneIndex) Then
				oTimeZone = CType(htTimeZones(TimeZoneIndex), Framework.Win32TimeZone)
			Else
				' "???" is the only result when the index is not in the cached table.
				Return "???"
			End If

			Return oTimeZone.GetNameLocalTime(Now)

		End Function
		'End copied section from Framework.Functions.vb
	End Class
End Namespace
