' Renders billed time entries as a task-grouped detail report, with hours and amount subtotals in
' each task footer. The caller sets the public settings fields before the run. ReportStart then
' hides or moves columns, resizes the task column and places the subtotal label. It also copies
' fonts from ParentReport, so the report has to run as a subreport. For each record, FetchData
' derives a rate into sRate, and Detail_Format then writes it into txtRate.
Option Explicit On
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class rptTimeDetailAssignment
    Inherits GrapeCity.ActiveReports.SectionReport

    ''' <summary>
    ''' Used only by FetchData, through OverrideNull, when reading BilledHours.
    ''' </summary>
    Private u As New GALTEVIO.Framework.Utilities
    Public miDetailsHeaderBorder As Integer
    ''' <summary>
    ''' A value of zero hides the hours column, its header and its group subtotal. Any other value
    ''' shows them.
    ''' </summary>
    Public miShowLaborHrs As Int32
    ''' <summary>
    ''' A value of zero hides the rate column and moves the hours column into the rate's slot.
    ''' </summary>
    Public miShowLaborRate As Int32
    ''' <summary>
    ''' Right edge of the task column, worked out in ReportStart. Whatever the caller sets here is
    ''' overwritten.
    ''' </summary>
    Public mdLeftHourRateAmount As Double
    ''' <summary>
    ''' Holds the formatted rate of the current record, passing it from FetchData to Detail_Format.
    ''' </summary>
    Dim sRate As String
    ''' <summary>
    ''' Only the value 6 changes the layout.
    ''' </summary>
    Public miTimeSummaryLevel As Integer
    ''' <summary>
    ''' When True, ReportStart switches "c" output formats on text boxes to "n".
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' Groups on TaskID. Both footer subtotals refer to this section by its name "GroupHeader1", so
    ''' renaming it breaks them.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblAssignment As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblGroupHeader As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAssignment As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Has no DataField and is filled by Detail_Format.
    ''' </summary>
    Private txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Its Left of 6.0625 sets the task column's right edge when hours and rate are both hidden,
    ''' giving 6.0275.
    ''' </summary>
    Private txtAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblLaborSubtotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBilledHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTimeDetailAssignment))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssignment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAssignment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLaborSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilledHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAssignment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGroupHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDate, Me.txtAssignment, Me.txtRate, Me.txtTotal, Me.txtHours})
        Me.Detail.Height = 0.1979167!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtDate
        '
        Me.txtDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDate.ClassName = "Details"
        Me.txtDate.DataField = "WorkDate"
        Me.txtDate.Height = 0.15625!
        Me.txtDate.Left = 0!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.OutputFormat = resources.GetString("txtDate.OutputFormat")
        Me.txtDate.Style = "text-align: center; "
        Me.txtDate.Text = Nothing
        Me.txtDate.Top = 0!
        Me.txtDate.Width = 0.625!
        '
        'txtAssignment
        '
        Me.txtAssignment.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAssignment.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignment.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAssignment.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignment.Border.RightColor = System.Drawing.Color.Black
        Me.txtAssignment.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignment.Border.TopColor = System.Drawing.Color.Black
        Me.txtAssignment.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAssignment.ClassName = "Details"
        Me.txtAssignment.DataField = "TaskName"
        Me.txtAssignment.Height = 0.15625!
        Me.txtAssignment.Left = 0.65625!
        Me.txtAssignment.Name = "txtAssignment"
        Me.txtAssignment.Style = ""
        Me.txtAssignment.Text = "X"
        Me.txtAssignment.Top = 0!
        Me.txtAssignment.Width = 3.895833!
        '
        'txtRate
        '
        Me.txtRate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRate.Border.RightColor = System.Drawing.Color.Black
        Me.txtRate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRate.Border.TopColor = System.Drawing.Color.Black
        Me.txtRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRate.ClassName = "Details"
        Me.txtRate.Height = 0.15625!
        Me.txtRate.Left = 5.3125!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
        Me.txtRate.Style = "text-align: right; "
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 0!
        Me.txtRate.Width = 0.719!
        '
        'txtTotal
        '
        Me.txtTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotal.ClassName = "Details"
        Me.txtTotal.DataField = "BilledTotal"
        Me.txtTotal.Height = 0.15625!
        Me.txtTotal.Left = 6.0625!
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.OutputFormat = resources.GetString("txtTotal.OutputFormat")
        Me.txtTotal.Style = "text-align: right; "
        Me.txtTotal.Text = Nothing
        Me.txtTotal.Top = 0!
        Me.txtTotal.Width = 0.9375!
        '
        'txtHours
        '
        Me.txtHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHours.ClassName = "Details"
        Me.txtHours.DataField = "BilledHours"
        Me.txtHours.Height = 0.15625!
        Me.txtHours.Left = 4.5625!
        Me.txtHours.Name = "txtHours"
        Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
        Me.txtHours.Style = "text-align: right; "
        Me.txtHours.Text = Nothing
        Me.txtHours.Top = 0!
        Me.txtHours.Width = 0.71875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label8, Me.lblDate, Me.lblAssignment, Me.lblHours, Me.lblRate, Me.lblTotal})
        Me.ReportHeader.Height = 0.4270833!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'Label8
        '
        Me.Label8.Border.BottomColor = System.Drawing.Color.Black
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.LeftColor = System.Drawing.Color.Black
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.RightColor = System.Drawing.Color.Black
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.Border.TopColor = System.Drawing.Color.Black
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label8.ClassName = "DetailsHeader"
        Me.Label8.Height = 0.21!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = ""
        Me.Label8.Text = "Time Detail"
        Me.Label8.Top = 0.01!
        Me.Label8.Width = 7.03125!
        '
        'lblDate
        '
        Me.lblDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.LeftColor = System.Drawing.Color.Black
        Me.lblDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.Border.RightColor = System.Drawing.Color.Black
        Me.lblDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.Border.TopColor = System.Drawing.Color.Black
        Me.lblDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDate.ClassName = "DetailsHeader"
        Me.lblDate.Height = 0.15625!
        Me.lblDate.Left = 0!
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Style = "text-align: center; "
        Me.lblDate.Text = "Date"
        Me.lblDate.Top = 0.25!
        Me.lblDate.Width = 0.625!
        '
        'lblAssignment
        '
        Me.lblAssignment.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAssignment.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAssignment.Border.LeftColor = System.Drawing.Color.Black
        Me.lblAssignment.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblAssignment.Border.RightColor = System.Drawing.Color.Black
        Me.lblAssignment.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblAssignment.Border.TopColor = System.Drawing.Color.Black
        Me.lblAssignment.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblAssignment.ClassName = "DetailsHeader"
        Me.lblAssignment.Height = 0.15625!
        Me.lblAssignment.Left = 0.625!
        Me.lblAssignment.Name = "lblAssignment"
        Me.lblAssignment.Style = ""
        Me.lblAssignment.Text = "Task"
        Me.lblAssignment.Top = 0.25!
        Me.lblAssignment.Width = 3.875!
        '
        'lblHours
        '
        Me.lblHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.Border.LeftColor = System.Drawing.Color.Black
        Me.lblHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHours.Border.RightColor = System.Drawing.Color.Black
        Me.lblHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHours.Border.TopColor = System.Drawing.Color.Black
        Me.lblHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHours.ClassName = "DetailsHeader"
        Me.lblHours.Height = 0.15625!
        Me.lblHours.Left = 4.5625!
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Style = "text-align: center; "
        Me.lblHours.Text = "Hours"
        Me.lblHours.Top = 0.25!
        Me.lblHours.Width = 0.71875!
        '
        'lblRate
        '
        Me.lblRate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblRate.Border.RightColor = System.Drawing.Color.Black
        Me.lblRate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblRate.Border.TopColor = System.Drawing.Color.Black
        Me.lblRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblRate.ClassName = "DetailsHeader"
        Me.lblRate.Height = 0.15625!
        Me.lblRate.Left = 5.3125!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "text-align: center; "
        Me.lblRate.Text = "Rate"
        Me.lblRate.Top = 0.25!
        Me.lblRate.Width = 0.719!
        '
        'lblTotal
        '
        Me.lblTotal.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotal.Border.RightColor = System.Drawing.Color.Black
        Me.lblTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotal.Border.TopColor = System.Drawing.Color.Black
        Me.lblTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotal.ClassName = "DetailsHeader"
        Me.lblTotal.Height = 0.15625!
        Me.lblTotal.Left = 6.0625!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: center; "
        Me.lblTotal.Text = "Amount"
        Me.lblTotal.Top = 0.25!
        Me.lblTotal.Width = 0.9375!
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
        Me.Field6.Border.BottomColor = System.Drawing.Color.Black
        Me.Field6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.LeftColor = System.Drawing.Color.Black
        Me.Field6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.RightColor = System.Drawing.Color.Black
        Me.Field6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.Border.TopColor = System.Drawing.Color.Black
        Me.Field6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field6.DataField = "ExpenseDate"
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 6.0625!
        Me.Field6.Name = "Field6"
        Me.Field6.OutputFormat = resources.GetString("Field6.OutputFormat")
        Me.Field6.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field6.Text = Nothing
        Me.Field6.Top = 0.0625!
        Me.Field6.Width = 0.9375!
        '
        'Line1
        '
        Me.Line1.Border.BottomColor = System.Drawing.Color.Black
        Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.LeftColor = System.Drawing.Color.Black
        Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.RightColor = System.Drawing.Color.Black
        Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.TopColor = System.Drawing.Color.Black
        Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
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
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblGroupHeader})
        Me.GroupHeader1.DataField = "TaskID"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.1666667!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblGroupHeader
        '
        Me.lblGroupHeader.Border.BottomColor = System.Drawing.Color.Black
        Me.lblGroupHeader.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblGroupHeader.Border.LeftColor = System.Drawing.Color.Black
        Me.lblGroupHeader.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblGroupHeader.Border.RightColor = System.Drawing.Color.Black
        Me.lblGroupHeader.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblGroupHeader.Border.TopColor = System.Drawing.Color.Black
        Me.lblGroupHeader.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblGroupHeader.ClassName = "Details"
        Me.lblGroupHeader.DataField = "TaskFullName"
        Me.lblGroupHeader.Height = 0.15625!
        Me.lblGroupHeader.HyperLink = Nothing
        Me.lblGroupHeader.Left = 0.0625!
        Me.lblGroupHeader.Name = "lblGroupHeader"
        Me.lblGroupHeader.Style = ""
        Me.lblGroupHeader.Text = ""
        Me.lblGroupHeader.Top = 0.0!
        Me.lblGroupHeader.Width = 7.03125!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAmount, Me.lblLaborSubtotal, Me.txtBilledHours})
        Me.GroupFooter1.Height = 0.2909722!
        Me.GroupFooter1.KeepTogether = True
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtAmount
        '
        Me.txtAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmount.ClassName = "Details"
        Me.txtAmount.DataField = "BilledTotal"
        Me.txtAmount.Height = 0.1875!
        Me.txtAmount.Left = 6.0625!
        Me.txtAmount.Name = "txtAmount"
        Me.txtAmount.OutputFormat = resources.GetString("txtAmount.OutputFormat")
        Me.txtAmount.Style = "text-align: right; "
        Me.txtAmount.SummaryGroup = "GroupHeader1"
        Me.txtAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtAmount.Text = Nothing
        Me.txtAmount.Top = 0.03125!
        Me.txtAmount.Width = 0.9375!
        '
        'lblLaborSubtotal
        '
        Me.lblLaborSubtotal.Border.BottomColor = System.Drawing.Color.Black
        Me.lblLaborSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLaborSubtotal.Border.LeftColor = System.Drawing.Color.Black
        Me.lblLaborSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLaborSubtotal.Border.RightColor = System.Drawing.Color.Black
        Me.lblLaborSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLaborSubtotal.Border.TopColor = System.Drawing.Color.Black
        Me.lblLaborSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLaborSubtotal.ClassName = "Details"
        Me.lblLaborSubtotal.Height = 0.1875!
        Me.lblLaborSubtotal.Left = 2.59375!
        Me.lblLaborSubtotal.Name = "lblLaborSubtotal"
        Me.lblLaborSubtotal.Style = "text-align: right; "
        Me.lblLaborSubtotal.Text = "Labor Subtotal:"
        Me.lblLaborSubtotal.Top = 0.03125!
        Me.lblLaborSubtotal.Width = 1.78125!
        '
        'txtBilledHours
        '
        Me.txtBilledHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBilledHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilledHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBilledHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilledHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtBilledHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBilledHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtBilledHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledHours.ClassName = "Details"
        Me.txtBilledHours.DataField = "BilledHours"
        Me.txtBilledHours.Height = 0.1875!
        Me.txtBilledHours.Left = 4.5625!
        Me.txtBilledHours.Name = "txtBilledHours"
        Me.txtBilledHours.OutputFormat = resources.GetString("txtBilledHours.OutputFormat")
        Me.txtBilledHours.Style = "text-align: right; "
        Me.txtBilledHours.SummaryGroup = "GroupHeader1"
        Me.txtBilledHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtBilledHours.Text = Nothing
        Me.txtBilledHours.Top = 0.031!
        Me.txtBilledHours.Width = 0.71875!
        '
        'rptTimeDetailAssignment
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold; ", "Label", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAssignment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGroupHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptTimeDetailAssignment_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' Level 6 drops the task grouping and the date column, and the task column takes the
        ' date's place.
        If miTimeSummaryLevel = 6 Then
            ' Hiding the footer also hides both subtotals.
            Me.GroupHeader1.Visible = False
            Me.GroupFooter1.Visible = False
            Me.lblDate.Visible = False
            Me.txtDate.Visible = False
            ' The task header and its text box both move to Left 0.
            lblAssignment.Left = lblDate.Left
            txtAssignment.Left = txtDate.Left
        End If

        'handle case where we only want to see labor rate and not hours (i.e. Flat fee type time entries)
        If miShowLaborHrs = 0 Then
            If miShowLaborRate = 0 Then
                ' The task column ends 0.035 left of the leftmost visible numeric column. With
                ' hours and rate both hidden, that column is the amount.
                mdLeftHourRateAmount = txtAmount.Left - 0.035
            Else
                ' Only the rate is shown, so the edge is 5.3125 - 0.035 = 5.2775.
                mdLeftHourRateAmount = txtRate.Left - 0.035
            End If
        Else
            If miShowLaborRate = 0 Then
                ' txtRate.Left is read before the move further down, where the hours column takes
                ' the rate's place. The edge therefore lands where the hours column ends up.
                mdLeftHourRateAmount = txtRate.Left - 0.035
            Else
                ' With every column shown, the task column ends at 4.5625 - 0.035 = 4.5275. From
                ' Left 0.65625 that gives a width of 3.87125.
                mdLeftHourRateAmount = txtHours.Left - 0.035
            End If
        End If

        ' This runs after the level-6 shift above, so the width is measured from the new Left.
        txtAssignment.Width = mdLeftHourRateAmount - txtAssignment.Left
        ' Keeps the header as wide as the data under it.
        lblAssignment.Width = txtAssignment.Width
        If miShowLaborHrs = 0 Then
            txtHours.Visible = False
            lblHours.Visible = False
            txtBilledHours.Visible = False
        End If
        If miShowLaborRate = 0 Then
            ' Hours move into the rate slot so no gap is left before the amount column.
            txtHours.Left = txtRate.Left
            ' The hours header and the hours subtotal move with the hours column to 5.3125.
            lblHours.Left = txtHours.Left
            txtBilledHours.Left = txtHours.Left
            txtRate.Visible = False
            lblRate.Visible = False
        End If
        ' The subtotal label ends 0.05 left of the first numeric column. With every column shown,
        ' its Left is 4.5275 - 1.78125 - 0.05 = 2.69625.
        lblLaborSubtotal.Left = mdLeftHourRateAmount - lblLaborSubtotal.Width - 0.05

        Dim iCount As Int16  'iteration counter for loop
        ' Passes every style name in this report's sheet, fourteen in all, to SetStyle before any
        ' section is formatted. Each control therefore renders with the parent's fonts.
        For iCount = 0 To Me.StyleSheet.Count - 1
            SetStyle(Me.StyleSheet.Item(iCount).Name)
        Next iCount

        'remove currency formats
        If mbRemoveCurrencyFormats = True Then
            ' Passes Me, so the Nothing fallback in removeCurrencyFormats is not reached from
            ' here.
            removeCurrencyFormats(Me)
        End If

    End Sub
    ''' <summary>
    ''' Overwrites this report's style in place with font values read from the parent's style of the
    ''' same name.
    ''' </summary>
    Private Sub SetStyle(ByVal StyleName As String)
        Dim FromStyle As GrapeCity.ActiveReports.SectionReportModel.Style
        Dim ToStyle As GrapeCity.ActiveReports.SectionReportModel.Style
        'reference to the styles
        FromStyle = Me.StyleSheet(StyleName)
        ' The parent report must hold a style with each name used here. Only the font name, size,
        ' bold and italic are copied.
        ToStyle = Me.ParentReport.StyleSheet(StyleName)
        'set the child report's font attributes based on the parent report's font attributes
        FromStyle.FontName = ToStyle.FontName
        FromStyle.FontSize = ToStyle.FontSize
        FromStyle.FontBold = ToStyle.FontBold
        FromStyle.FontItalic = ToStyle.FontItalic
    End Sub
    ''' <summary>
    ''' Walks every control of every section in the given report. With Nothing, it uses this report.
    ''' </summary>
    Private Sub removeCurrencyFormats(ByVal rpt As GrapeCity.ActiveReports.SectionReport)
        If rpt Is Nothing Then rpt = Me

        For Each sect As GrapeCity.ActiveReports.SectionReportModel.Section In rpt.Sections
            'remove currency formatting
            For Each ctl In sect.Controls
                ' Only text boxes are changed. Labels and lines are skipped.
                If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                    ' Only a format of exactly "c" is switched to "n". Other currency patterns
                    ' stay as they are.
                    If ctl.OutputFormat = "c" Then ctl.OutputFormat = "n"
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Runs for each detail record after FetchData, so sRate already belongs to that record.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' txtRate has no DataField, so its text comes only from sRate, which FetchData sets for
        ' the current row.
        txtRate.Text = sRate

    End Sub

    ''' <summary>
    ''' Fires once for each record, computing the rate text that the detail row will show.
    ''' </summary>
    Private Sub rptTimeDetailAssignment_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        ' Entries with zero hours show a rate of "0" and skip the division.
        If u.OverrideNull(Me.Fields.Item("BilledHours").Value, 0.0, 2) = 0 Then
            sRate = "0"
        Else
            ' Rate is derived as amount over hours and rounded to two places. For example, 150 /
            ' 2.5 gives 60.00.
            sRate = FormatNumber(Me.Fields.Item("BilledTotal").Value / Me.Fields.Item("BilledHours").Value, 2)
        End If

    End Sub
End Class
End Namespace
