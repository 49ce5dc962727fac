' An ActiveReports section report that lists billed time entries by date, person and service, with
' hours, rate and amount columns. The entries are grouped, and each group's hours and amount are
' subtotalled in the group footer. The caller sets the public mode fields before the run.
' ReportStart then reads those fields once to hide columns, move or widen the ones left, pick the
' grouping field and copy fonts from ParentReport's style sheet. During the run, FetchData builds
' each row's rate into sRate, Detail_Format writes that rate and the person text, and
' GroupHeader1_Format sets each group's heading.
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports

Public Class rptTimeDetail
    Inherits GrapeCity.ActiveReports.SectionReport
    ''' <summary>
    ''' 1 is detail, 2 is person and service summary, 3 is services only, 4 is employees only.
    ''' </summary>
    Public TimeSummaryType As Integer
    ''' <summary>
    ''' Helper used in every formatting handler through OverrideNull, which is called with a field
    ''' value and a fallback value.
    ''' </summary>
    Dim u As New GALTEVIO.Framework.Utilities
    ''' <summary>
    ''' Carries the current row's formatted rate from FetchData to Detail_Format.
    ''' </summary>
    Dim sRate As String
    Public miDetailsHeaderBorder As Integer
    ''' <summary>
    ''' When 0, the hours column, its heading and its footer subtotal are hidden. Any other value
    ''' shows them.
    ''' </summary>
    Public miShowLaborHrs As Integer
    ''' <summary>
    ''' When 0, the rate column is hidden and the hours column moves right into the rate slot.
    ''' </summary>
    Public miShowLaborRate As Integer
    ''' <summary>
    ''' When 1, ", " and UserTitle are appended to the user name in detail rows and in person group
    ''' headings.
    ''' </summary>
    Public miShowTitle As Integer
    ''' <summary>
    ''' 0 is none, 1 is by person, 2 is by service. This applies only when TimeSummaryType is 1.
    ''' </summary>
    Public miGroupLaborDetailBy As Integer
    ''' <summary>
    ''' Recomputed at the start of every ReportStart, so any value the caller assigns is overwritten
    ''' before it is used.
    ''' </summary>
    Public mdLeftHourRateAmount As Double
    ''' <summary>
    ''' When True, every text box whose OutputFormat is exactly "c" is switched to "n" as the last
    ''' step of ReportStart.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' Shows the hours and amount subtotals, summed over each GroupHeader1 group. ReportStart makes
    ''' it visible when grouping by person or by service.
    ''' </summary>
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As Global.GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblGroupHeader As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblPerson As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblService As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPerson As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtService As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Sits on the second row of each detail, under the person column and spanning to the amount
    ''' column. All summary types hide it.
    ''' </summary>
    Public txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblLaborSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBilledHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTimeDetail))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPerson = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtService = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPerson = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblService = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLaborSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilledHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPerson, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtService, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGroupHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPerson, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblService, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDate, Me.txtPerson, Me.txtService, Me.txtRate, Me.txtTotal, Me.txtHours, Me.txtComments})
        Me.Detail.Height = 0.3333333!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtDate
        '
        Me.txtDate.ClassName = "Details"
        Me.txtDate.DataField = "WorkDate"
        Me.txtDate.Height = 0.15625!
        Me.txtDate.Left = 0.0!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.OutputFormat = resources.GetString("txtDate.OutputFormat")
        Me.txtDate.Style = "text-align: center"
        Me.txtDate.Text = Nothing
        Me.txtDate.Top = 0.0!
        Me.txtDate.Width = 0.625!
        '
        'txtPerson
        '
        Me.txtPerson.ClassName = "Details"
        Me.txtPerson.DataField = "UserName"
        Me.txtPerson.Height = 0.15625!
        Me.txtPerson.Left = 0.65625!
        Me.txtPerson.Name = "txtPerson"
        Me.txtPerson.Text = "X"
        Me.txtPerson.Top = 0.0!
        Me.txtPerson.Width = 2.0!
        '
        'txtService
        '
        Me.txtService.ClassName = "Details"
        Me.txtService.DataField = "ServiceDescription"
        Me.txtService.Height = 0.15625!
        Me.txtService.Left = 2.6875!
        Me.txtService.Name = "txtService"
        Me.txtService.Text = Nothing
        Me.txtService.Top = 0.0!
        Me.txtService.Width = 1.83!
        '
        'txtRate
        '
        Me.txtRate.ClassName = "Details"
        Me.txtRate.Height = 0.15625!
        Me.txtRate.Left = 5.3125!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
        Me.txtRate.Style = "text-align: right"
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 0.0!
        Me.txtRate.Width = 0.719!
        '
        'txtTotal
        '
        Me.txtTotal.ClassName = "Details"
        Me.txtTotal.DataField = "BilledTotal"
        Me.txtTotal.Height = 0.15625!
        Me.txtTotal.Left = 6.0625!
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.OutputFormat = resources.GetString("txtTotal.OutputFormat")
        Me.txtTotal.Style = "text-align: right"
        Me.txtTotal.Text = Nothing
        Me.txtTotal.Top = 0.0!
        Me.txtTotal.Width = 0.9375!
        '
        'txtHours
        '
        Me.txtHours.ClassName = "Details"
        Me.txtHours.DataField = "BilledHours"
        Me.txtHours.Height = 0.15625!
        Me.txtHours.Left = 4.5625!
        Me.txtHours.Name = "txtHours"
        Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
        Me.txtHours.Style = "text-align: right"
        Me.txtHours.Text = Nothing
        Me.txtHours.Top = 0.0!
        Me.txtHours.Width = 0.71875!
        '
        'txtComments
        '
        Me.txtComments.CanShrink = True
        Me.txtComments.ClassName = "Details"
        Me.txtComments.DataField = "Comments"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 0.65625!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.15625!
        Me.txtComments.Width = 6.28125!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label8})
        Me.ReportHeader.Height = 0.2604167!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'Label8
        '
        Me.Label8.ClassName = "DetailsHeader"
        Me.Label8.Height = 0.21!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0.0!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = ""
        Me.Label8.Text = "Time Detail"
        Me.Label8.Top = 0.02!
        Me.Label8.Width = 7.0!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field6, Me.Line1})
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'Field6
        '
        Me.Field6.DataField = "ExpenseDate"
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 6.0625!
        Me.Field6.Name = "Field6"
        Me.Field6.OutputFormat = resources.GetString("Field6.OutputFormat")
        Me.Field6.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field6.Text = Nothing
        Me.Field6.Top = 0.0625!
        Me.Field6.Width = 0.9375!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 6.0625!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.03125!
        Me.Line1.Width = 0.9375!
        Me.Line1.X1 = 6.0625!
        Me.Line1.X2 = 7.0!
        Me.Line1.Y1 = 0.03125!
        Me.Line1.Y2 = 0.03125!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblGroupHeader, Me.lblDate, Me.lblPerson, Me.lblService, Me.lblHours, Me.lblRate, Me.lblTotal})
        Me.GroupHeader1.DataField = "InvoiceLineKey"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.3333333!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblGroupHeader
        '
        Me.lblGroupHeader.ClassName = "DetailsHeader"
        Me.lblGroupHeader.Height = 0.15625!
        Me.lblGroupHeader.HyperLink = Nothing
        Me.lblGroupHeader.Left = 0.0625!
        Me.lblGroupHeader.Name = "lblGroupHeader"
        Me.lblGroupHeader.Style = ""
        Me.lblGroupHeader.Text = ""
        Me.lblGroupHeader.Top = 0.0!
        Me.lblGroupHeader.Width = 7.03125!
        '
        'lblDate
        '
        Me.lblDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.ClassName = "DetailsHeader"
        Me.lblDate.Height = 0.15625!
        Me.lblDate.Left = 0.0!
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Style = "text-align: center"
        Me.lblDate.Text = "Date"
        Me.lblDate.Top = 0.15625!
        Me.lblDate.Width = 0.625!
        '
        'lblPerson
        '
        Me.lblPerson.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblPerson.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPerson.ClassName = "DetailsHeader"
        Me.lblPerson.Height = 0.15625!
        Me.lblPerson.Left = 0.65625!
        Me.lblPerson.Name = "lblPerson"
        Me.lblPerson.Text = "Person"
        Me.lblPerson.Top = 0.15625!
        Me.lblPerson.Width = 2.0!
        '
        'lblService
        '
        Me.lblService.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblService.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblService.ClassName = "DetailsHeader"
        Me.lblService.Height = 0.15625!
        Me.lblService.Left = 2.6875!
        Me.lblService.Name = "lblService"
        Me.lblService.Text = "Service"
        Me.lblService.Top = 0.15625!
        Me.lblService.Width = 1.83!
        '
        'lblHours
        '
        Me.lblHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.ClassName = "DetailsHeader"
        Me.lblHours.Height = 0.15625!
        Me.lblHours.Left = 4.5625!
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Style = "text-align: center"
        Me.lblHours.Text = "Hours"
        Me.lblHours.Top = 0.15625!
        Me.lblHours.Width = 0.71875!
        '
        'lblRate
        '
        Me.lblRate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.ClassName = "DetailsHeader"
        Me.lblRate.Height = 0.15625!
        Me.lblRate.Left = 5.3125!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "text-align: center"
        Me.lblRate.Text = "Rate"
        Me.lblRate.Top = 0.156!
        Me.lblRate.Width = 0.719!
        '
        'lblTotal
        '
        Me.lblTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.ClassName = "DetailsHeader"
        Me.lblTotal.Height = 0.15625!
        Me.lblTotal.Left = 6.0625!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: center"
        Me.lblTotal.Text = "Amount"
        Me.lblTotal.Top = 0.15625!
        Me.lblTotal.Width = 0.9375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmount, Me.lblLaborSubtotal, Me.txtBilledHours})
        Me.GroupFooter1.Height = 0.3!
        Me.GroupFooter1.KeepTogether = True
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtAmount
        '
        Me.txtAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount.ClassName = "Details"
        Me.txtAmount.DataField = "BilledTotal"
        Me.txtAmount.Height = 0.1875!
        Me.txtAmount.Left = 6.0625!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "text-align: right"
        Me.txtAmount.SummaryGroup = "GroupHeader1"
        Me.txtAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.03125!
        Me.txtAmount.Width = 0.9375!
        '
        'lblLaborSubtotal
        '
        Me.lblLaborSubtotal.ClassName = "Details"
        Me.lblLaborSubtotal.Height = 0.1875!
        Me.lblLaborSubtotal.Left = 2.59375!
        Me.lblLaborSubtotal.Name = "lblLaborSubtotal"
        Me.lblLaborSubtotal.Style = "text-align: right"
        Me.lblLaborSubtotal.Text = "Labor Subtotal:"
        Me.lblLaborSubtotal.Top = 0.03125!
        Me.lblLaborSubtotal.Width = 1.78125!
        '
        'txtBilledHours
        '
        Me.txtBilledHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledHours.ClassName = "Details"
        Me.txtBilledHours.DataField = "BilledHours"
        Me.txtBilledHours.Height = 0.1875!
        Me.txtBilledHours.Left = 4.5625!
        Me.txtBilledHours.Name = "txtBilledHours"
        Me.txtBilledHours.OutputFormat = resources.GetString("txtBilledHours.OutputFormat")
        Me.txtBilledHours.Style = "text-align: right"
        Me.txtBilledHours.SummaryGroup = "GroupHeader1"
        Me.txtBilledHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBilledHours.Text = Nothing
        Me.txtBilledHours.Top = 0.031!
        Me.txtBilledHours.Width = 0.71875!
        '
        'rptTimeDetail
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.072917!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold", "Label", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPerson, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtService, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGroupHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPerson, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblService, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Finds the left edge of the leftmost visible number column, less a 0.035 gap. Text columns
    ''' are stretched up to this edge. With hours and rate both shown it is 4.5625 - 0.035 = 4.5275.
    ''' With both hidden it is 6.0625 - 0.035 = 6.0275. When only rate is hidden, txtRate.Left is
    ''' still used because hours moves into the rate slot further down.
    ''' </summary>
    Private Sub rptTimeDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        If miShowLaborHrs = 0 Then
            If miShowLaborRate = 0 Then
                mdLeftHourRateAmount = txtAmount.Left - 0.035
            Else
                mdLeftHourRateAmount = txtRate.Left - 0.035
            End If
        Else
            If miShowLaborRate = 0 Then
                mdLeftHourRateAmount = txtRate.Left - 0.035
            Else
                mdLeftHourRateAmount = txtHours.Left - 0.035
            End If
        End If
        'General code for each report type
        Select Case TimeSummaryType
            Case 1
                Select Case miGroupLaborDetailBy
                    Case 0
                        ' With hours and rate shown, the width is 4.5275 - 2.6875 = 1.84, slightly
                        ' wider than the designed 1.83.
                        txtService.Width = mdLeftHourRateAmount - txtService.Left
                        lblService.Width = txtService.Width
                    Case 1
                        ' Each person gets a heading and a subtotal footer. The person column is
                        ' hidden because the heading names the person. Service moves to just after
                        ' the date: 0 + 0.625 + 0.035 = 0.66.
                        GroupHeader1.DataField = "UserName"
                        GroupFooter1.Visible = True
                        txtPerson.Visible = False
                        txtService.Left = txtDate.Left + txtDate.Width + 0.035
                        txtService.Width = mdLeftHourRateAmount - txtService.Left
                        lblPerson.Visible = False
                        lblService.Width = txtService.Width
                        lblService.Left = txtService.Left
                    Case 2
                        ' Each service gets a heading and a subtotal footer. The service column is
                        ' hidden and person widens into its space.
                        GroupHeader1.DataField = "ServiceDescription"
                        GroupFooter1.Visible = True
                        txtService.Visible = False
                        lblService.Visible = False
                        ' With hours and rate shown, the person column becomes 4.5275 - 0.65625 =
                        ' 3.87125 wide.
                        txtPerson.Width = mdLeftHourRateAmount - txtPerson.Left
                        lblPerson.Width = txtPerson.Width
                End Select
            Case 2
                ' Summary types never group by person or service. Setting this to 0 moves the
                ' column headings up and blanks the group heading. Grouping stays on
                ' InvoiceLineKey.
                miGroupLaborDetailBy = 0
                lblDate.Visible = False
                lblPerson.Left = lblDate.Left
                ' Person takes over the date column's space: 2.0 + 0.625 = 2.625 wide from 0.
                ' Service then starts at 2.66.
                lblPerson.Width = lblPerson.Width + lblDate.Width
                lblService.Left = lblPerson.Left + lblPerson.Width + 0.035
                lblService.Width = mdLeftHourRateAmount - lblService.Left
                txtDate.Visible = False
                txtPerson.Left = lblPerson.Left
                ' Comments are hidden in summary types 2, 3 and 4 alike, so only type 1 shows a
                ' second row.
                txtComments.Visible = False
                txtPerson.Width = lblPerson.Width
                txtService.Left = lblService.Left
                txtService.Width = lblService.Width
            Case 3
                'Services Only
                miGroupLaborDetailBy = 0
                lblPerson.Visible = False
                lblDate.Visible = False
                ' lblDate is hidden but still has Left 0, so service starts at the margin.
                lblService.Left = lblDate.Left
                ' With hours and rate shown, service becomes 4.5275 - 0 = 4.5275 wide.
                lblService.Width = mdLeftHourRateAmount - lblService.Left
                txtDate.Visible = False
                txtPerson.Visible = False
                txtComments.Visible = False
                txtService.Left = lblService.Left
                txtService.Width = lblService.Width
            Case 4
                'Employees Only
                miGroupLaborDetailBy = 0
                lblService.Visible = False
                lblDate.Visible = False
                lblPerson.Left = lblDate.Left
                ' Person takes the whole text area from the margin, for example 4.5275 wide when
                ' hours and rate are shown.
                lblPerson.Width = mdLeftHourRateAmount - lblPerson.Left
                txtDate.Visible = False
                txtService.Visible = False
                txtComments.Visible = False
                txtPerson.Left = lblPerson.Left
                txtPerson.Width = lblPerson.Width
        End Select
        If miShowLaborHrs = 0 Then
            txtHours.Visible = False
            lblHours.Visible = False
            ' The footer hours subtotal is hidden as well, so the footer shows only the amount.
            txtBilledHours.Visible = False
        End If
        If miShowLaborRate = 0 Then
            ' When rate is hidden, hours and its subtotal shift right into the rate slot at
            ' 5.3125. This leaves no gap before Amount.
            txtHours.Left = txtRate.Left
            lblHours.Left = txtHours.Left
            txtBilledHours.Left = txtHours.Left
            txtRate.Visible = False
            lblRate.Visible = False
        End If
        ' Ends the subtotal label 0.05 left of the number block. With hours and rate shown it
        ' starts at 4.5275 - 1.78125 - 0.05 = 2.69625.
        lblLaborSubtotal.Left = mdLeftHourRateAmount - lblLaborSubtotal.Width - 0.05
        ' Summary types 2 to 4 always take this branch because they reset miGroupLaborDetailBy to
        ' 0 above.
        If miGroupLaborDetailBy = 0 Then
            ' With no group heading text, the column headings take the top row. The header shrinks
            ' to one row of 0.15625.
            lblDate.Top = lblGroupHeader.Top
            lblPerson.Top = lblGroupHeader.Top
            lblService.Top = lblGroupHeader.Top
            lblHours.Top = lblGroupHeader.Top
            lblRate.Top = lblGroupHeader.Top
            lblTotal.Top = lblGroupHeader.Top
            GroupHeader1.Height = lblDate.Top + lblDate.Height
        End If

        ' GroupHeader1_Format sets this text again for each group.
        Select Case miGroupLaborDetailBy
            Case 0
                lblGroupHeader.Text = ""
            Case 1
                If miShowTitle = 1 Then
                    lblGroupHeader.Text = u.OverrideNull(Me.Fields("UserName").Value, "") & ", " & u.OverrideNull(Me.Fields("UserTitle").Value, "")
                Else
                    lblGroupHeader.Text = u.OverrideNull(Me.Fields("UserName").Value, "")
                End If
            Case 2
                lblGroupHeader.Text = u.OverrideNull(Me.Fields("ServiceDescription").Value, "")
        End Select

        Dim i As Int16
        ' ParentReport must be set and must hold a style of every name used here. Only font name,
        ' size, bold and italic are copied.
        For i = 0 To Me.StyleSheet.Count - 1
            ' SetStyle throws if ParentReport is Nothing, so this report must be run as a child of
            ' another report.
            SetStyle(Me.StyleSheet(i).Name)
        Next

        ' Runs after all layout changes and works on every section's text boxes.
        If mbRemoveCurrencyFormats = True Then
            removeCurrencyFormats(Me)
        End If
    End Sub
    ''' <summary>
    ''' Custom is this report's style and [New] is the parent's style of the same name. Properties
    ''' other than the four copied, such as alignment, keep this report's values.
    ''' </summary>
    Private Sub SetStyle(StyleName As String)
        ''*************************************************************************************
        'Sets Custom Style to current style
        ''*************************************************************************************
        Dim Custom As GrapeCity.ActiveReports.SectionReportModel.Style = Me.StyleSheet(StyleName)
        Dim [New] As GrapeCity.ActiveReports.SectionReportModel.Style = Me.ParentReport.StyleSheet(StyleName)

        Custom.FontName = [New].FontName
        Custom.FontSize = [New].FontSize
        Custom.FontBold = [New].FontBold
        Custom.FontItalic = [New].FontItalic
    End Sub
    ''' <summary>
    ''' Walks every control in every section of rpt, so it also changes subtotal boxes in the group
    ''' footer. Labels and lines are skipped.
    ''' </summary>
    Private Sub removeCurrencyFormats(ByVal rpt As GrapeCity.ActiveReports.SectionReport)
        ''********************************************************************************************************************************
        '   Purpose:   This Procedure sets the Textbox Property "Outputformat" from "c" to "n" for all the Textboxes on the Report
        ''*******************************************************************************************************************************

        Dim objI As Object
        Dim oSection As GrapeCity.ActiveReports.SectionReportModel.Section
        ' Falls back to this report when no report is given.
        If rpt Is Nothing Then rpt = Me
        For Each oSection In rpt.Sections
            For Each objI In oSection.Controls
                ' objI is declared as Object, so OutputFormat is reached late-bound. The TypeOf
                ' test ensures the property exists before it is read.
                If TypeOf objI Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    ' Only the exact format "c" is changed. Other formats are left as they are.
                    If objI.OutputFormat = "c" Then
                        objI.OutputFormat = "n"
                    End If
                End If
            Next objI
        Next
    End Sub

    ''' <summary>
    ''' sRate was set by FetchData for the record this detail is formatting.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        txtRate.Text = sRate
        ' The person column is hidden for services-only summaries, so its text is not built there.
        If TimeSummaryType <> 3 Then
            If miShowTitle = 1 Then
                ' Overwrites the value bound from UserName so that the title can be appended. In
                ' type 3 the column is hidden, so it is left as bound.
                txtPerson.Text = u.OverrideNull(Me.Fields("UserName").Value, "") & ", " & u.OverrideNull(Me.Fields("UserTitle").Value, "")
            Else
                txtPerson.Text = u.OverrideNull(Me.Fields("UserName").Value, "")
            End If

        End If
    End Sub
    ''' <summary>
    ''' txtRate has no DataField, so the rate for each row is kept in sRate. Detail_Format then
    ''' writes it into txtRate.
    ''' </summary>
    Private Sub rptTimeDetail_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        sRate = "0"
        Try
            ' Formats to two decimals, so 75 gives "75.00" and a stored 0 gives "0.00". For that
            ' reason, the "0" test below only catches the failure path.
            sRate = FormatNumber(Me.Fields("BilledRate").Value, 2)
        Catch ex As Exception
            sRate = "0"
        End Try
        ' The rate is derived from BilledTotal and BilledHours only when BilledRate could not be
        ' formatted. For example, 150 / 2 = 75.00. Zero or null hours give "0" instead of
        ' dividing.
        If sRate = "0" Then
            If u.OverrideNull(Me.Fields("BilledHours").Value, 0, 2) = 0 Then
                sRate = "0"
            Else
                ' If BilledTotal is null, this division throws, because it is outside the Try
                ' block.
                sRate = FormatNumber(Me.Fields("BilledTotal").Value / Me.Fields("BilledHours").Value, 2)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Runs for each new group and replaces the heading text that ReportStart set. In mode 0 the
    ''' group still breaks on InvoiceLineKey, but the heading stays blank.
    ''' </summary>
    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        Select Case miGroupLaborDetailBy
            Case 0
                lblGroupHeader.Text = ""
            Case 1
                If miShowTitle = 1 Then
                    lblGroupHeader.Text = u.OverrideNull(Me.Fields("UserName").Value, "") & ", " & u.OverrideNull(Me.Fields("UserTitle").Value, "")
                Else
                    lblGroupHeader.Text = u.OverrideNull(Me.Fields("UserName").Value, "")
                End If
            Case 2
                ' Service grouping shows only the description. miShowTitle affects only person
                ' headings.
                lblGroupHeader.Text = u.OverrideNull(Me.Fields("ServiceDescription").Value, "")
        End Select
    End Sub
End Class
End Namespace
