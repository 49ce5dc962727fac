' An ActiveReports section report that lists labour rows bound to Description, TotalHrs and
' TotalAmt. It can add per-BillingItemID subtotals and adds grand totals at the end. The caller
' sets the public flags and then runs the report. ReportStart copies fonts from the parent report,
' shows or hides the hours and rate columns, moves hours into the rate slot when rate is hidden,
' copies one header border to every header label, and sizes the Labor label to the remaining
' space. Detail_Format then fills the rate for each row from that row's amount and hours. Sections
' print in this order: report header, GroupHeader1, GroupHeader2, detail, GroupFooter2,
' GroupFooter1, report footer.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Namespace Reports.StandardReports
''' <summary>
''' Labour-line subreport. Rate is derived per row, subtotals follow BillingItemID, and header
''' borders and detail fonts are set in ReportStart.
''' </summary>
Public Class rptEstimateService
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public mlTaskLevel As Short = 0
    ''' <summary>
    ''' Read in ReportStart's Select Case. The default 3 gives every header label a solid black
    ''' border on all four sides, 1 clears all borders, and 2 keeps only a solid bottom line.
    ''' </summary>
    Public miHeaderBorderStyle As Short = 3
    ''' <summary>
    ''' Read only in ReportStart, so these flags must be set before the report runs.
    ''' </summary>
    Public mbShowQuantity As Boolean = False
    Public mbShowRate As Boolean = False
    Public mbGroupByBillingItem As Boolean = False
    ''' <summary>
    ''' When True, ReportStart passes the whole report to removeCurrencyFormats as its final step.
    ''' Left unset, it is False.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean

    ''' <summary>
    ''' The report header and footer both have zero height and no controls, so they take up no space
    ''' on the page.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' Has zero height and no controls. Its only job is to break groups on BillingItemID so the
    ''' SubTotal boxes in GroupFooter2 can reset.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' Starts hidden. Its subtotals reset on each BillingItemID change in GroupHeader2, so rows
    ''' must arrive sorted by BillingItemID or one item splits into several subtotals.
    ''' </summary>
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' Holds the grand totals. txtHoursTotal and TextBox1 are GrandTotal summaries with
    ''' SummaryRunning set to All, so they sum every row in the report and not just one group.
    ''' </summary>
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Public lblLabor As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblRate As GrapeCity.ActiveReports.SectionReportModel.Label
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtTaskTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to TotalAmt, so it shows each row's line amount in the Total column under lblTotal.
    ''' </summary>
    Private txtEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private BillingItemName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Subtotal of TotalAmt for the current BillingItemID in GroupFooter2. txtHoursST is the
    ''' matching hours subtotal.
    ''' </summary>
    Private TotalAmt1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHoursST As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Grand total of TotalAmt in GroupFooter1. Unlike txtHoursTotal, no flag ever hides it.
    ''' </summary>
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Runs after InitializeComponent, so every control named in the string table already
        ' exists when the table is applied.
        loadLanguage("{'txtHoursST':{'FR':'TotalHrs1','stringKey':34110,'text':'TotalHrs1','ES':'TotalHrs1','DE':'TotalHrs1'},'txtHours':{},'txtHoursTotal':{},'TextBox1':{},'BillingItemName':{},'TotalAmt1':{'FR':'TotalAmt1','stringKey':34109,'text':'TotalAmt1','ES':'TotalAmt1','DE':'TotalAmt1'},'txtEstExpenses':{},'txtTaskTitle':{},'txtRate':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptEstimateService))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblLabor = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.BillingItemName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalAmt1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursST = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BillingItemName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAmt1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursST, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskTitle, Me.txtEstExpenses, Me.txtRate, Me.txtHours})
        Me.Detail.Height = 0.21875!
        Me.Detail.Name = "Detail"
        '
        'txtTaskTitle
        '
        Me.txtTaskTitle.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTaskTitle.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskTitle.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTaskTitle.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskTitle.Border.RightColor = System.Drawing.Color.Black
        Me.txtTaskTitle.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskTitle.Border.TopColor = System.Drawing.Color.Black
        Me.txtTaskTitle.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTaskTitle.CanShrink = True
        Me.txtTaskTitle.ClassName = "DetailBody"
        Me.txtTaskTitle.DataField = "Description"
        Me.txtTaskTitle.Height = 0.203125!
        Me.txtTaskTitle.Left = 0.2604167!
        Me.txtTaskTitle.Name = "txtTaskTitle"
        Me.txtTaskTitle.Style = ""
        Me.txtTaskTitle.Text = Nothing
        Me.txtTaskTitle.Top = 0.0!
        Me.txtTaskTitle.Width = 4.317708!
        '
        'txtEstExpenses
        '
        Me.txtEstExpenses.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExpenses.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExpenses.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExpenses.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstExpenses.CanShrink = True
        Me.txtEstExpenses.ClassName = "DetailBody"
        Me.txtEstExpenses.DataField = "TotalAmt"
        Me.txtEstExpenses.Height = 0.203125!
        Me.txtEstExpenses.Left = 6.375!
        Me.txtEstExpenses.Name = "txtEstExpenses"
        Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
        Me.txtEstExpenses.Style = "text-align: right; "
        Me.txtEstExpenses.Text = Nothing
        Me.txtEstExpenses.Top = 0.0!
        Me.txtEstExpenses.Width = 0.984375!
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
        Me.txtRate.CanShrink = True
        Me.txtRate.ClassName = "DetailBody"
        Me.txtRate.Height = 0.203125!
        Me.txtRate.Left = 5.484375!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
        Me.txtRate.Style = "text-align: right; "
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 0.0!
        Me.txtRate.Width = 0.8489583!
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
        Me.txtHours.CanShrink = True
        Me.txtHours.ClassName = "DetailBody"
        Me.txtHours.DataField = "TotalHrs"
        Me.txtHours.Height = 0.203125!
        Me.txtHours.Left = 4.609375!
        Me.txtHours.Name = "txtHours"
        Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
        Me.txtHours.Style = "text-align: right; "
        Me.txtHours.Text = Nothing
        Me.txtHours.Top = 0.0!
        Me.txtHours.Width = 0.8489583!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.PrintAtBottom = True
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblLabor, Me.lblHours, Me.lblRate, Me.lblTotal})
        Me.GroupHeader1.Height = 0.2076389!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblLabor
        '
        Me.lblLabor.Border.BottomColor = System.Drawing.Color.Black
        Me.lblLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLabor.Border.LeftColor = System.Drawing.Color.Black
        Me.lblLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLabor.Border.RightColor = System.Drawing.Color.Black
        Me.lblLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLabor.Border.TopColor = System.Drawing.Color.Black
        Me.lblLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblLabor.ClassName = "DetailHeader"
        Me.lblLabor.Height = 0.1875!
        Me.lblLabor.HyperLink = Nothing
        Me.lblLabor.Left = 0.0!
        Me.lblLabor.Name = "lblLabor"
        Me.lblLabor.Style = "text-align: left; "
        Me.lblLabor.Text = "Labor"
        Me.lblLabor.Top = 0.0!
        Me.lblLabor.Width = 4.572917!
        '
        'lblHours
        '
        Me.lblHours.Border.BottomColor = System.Drawing.Color.Black
        Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.Border.LeftColor = System.Drawing.Color.Black
        Me.lblHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHours.Border.RightColor = System.Drawing.Color.Black
        Me.lblHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHours.Border.TopColor = System.Drawing.Color.Black
        Me.lblHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblHours.ClassName = "DetailHeader"
        Me.lblHours.Height = 0.1875!
        Me.lblHours.HyperLink = Nothing
        Me.lblHours.Left = 4.609375!
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Style = "text-align: center; "
        Me.lblHours.Text = "Hours"
        Me.lblHours.Top = 0.0!
        Me.lblHours.Width = 0.84375!
        '
        'lblRate
        '
        Me.lblRate.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblRate.Border.RightColor = System.Drawing.Color.Black
        Me.lblRate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblRate.Border.TopColor = System.Drawing.Color.Black
        Me.lblRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblRate.ClassName = "DetailHeader"
        Me.lblRate.Height = 0.1875!
        Me.lblRate.HyperLink = Nothing
        Me.lblRate.Left = 5.494792!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "text-align: center; "
        Me.lblRate.Text = "Rate"
        Me.lblRate.Top = 0.0!
        Me.lblRate.Width = 0.84375!
        '
        'lblTotal
        '
        Me.lblTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotal.Border.RightColor = System.Drawing.Color.Black
        Me.lblTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotal.Border.TopColor = System.Drawing.Color.Black
        Me.lblTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotal.ClassName = "DetailHeader"
        Me.lblTotal.Height = 0.1875!
        Me.lblTotal.HyperLink = Nothing
        Me.lblTotal.Left = 6.375!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: center; "
        Me.lblTotal.Text = "Total"
        Me.lblTotal.Top = 0.0!
        Me.lblTotal.Width = 0.984375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHoursTotal, Me.TextBox1})
        Me.GroupFooter1.Height = 0.25!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtHoursTotal
        '
        Me.txtHoursTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHoursTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHoursTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHoursTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHoursTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtHoursTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHoursTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtHoursTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursTotal.ClassName = "DetailBody"
        Me.txtHoursTotal.DataField = "TotalHrs"
        Me.txtHoursTotal.Height = 0.203125!
        Me.txtHoursTotal.Left = 4.609375!
        Me.txtHoursTotal.Name = "txtHoursTotal"
        Me.txtHoursTotal.OutputFormat = resources.GetString("txtHoursTotal.OutputFormat")
        Me.txtHoursTotal.Style = "text-align: right; "
        Me.txtHoursTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtHoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtHoursTotal.Text = Nothing
        Me.txtHoursTotal.Top = 0.015625!
        Me.txtHoursTotal.Width = 0.8489583!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.ClassName = "DetailBody"
        Me.TextBox1.DataField = "TotalAmt"
        Me.TextBox1.Height = 0.203125!
        Me.TextBox1.Left = 6.390625!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "text-align: right; "
        Me.TextBox1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.015625!
        Me.TextBox1.Width = 0.984375!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.DataField = "BillingItemID"
        Me.GroupHeader2.Height = 0.0!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.BillingItemName, Me.TotalAmt1, Me.txtHoursST})
        Me.GroupFooter2.Height = 0.2291667!
        Me.GroupFooter2.Name = "GroupFooter2"
        Me.GroupFooter2.Visible = False
        '
        'BillingItemName
        '
        Me.BillingItemName.Border.BottomColor = System.Drawing.Color.Black
        Me.BillingItemName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.BillingItemName.Border.LeftColor = System.Drawing.Color.Black
        Me.BillingItemName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.BillingItemName.Border.RightColor = System.Drawing.Color.Black
        Me.BillingItemName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.BillingItemName.Border.TopColor = System.Drawing.Color.Black
        Me.BillingItemName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.BillingItemName.CanShrink = True
        Me.BillingItemName.ClassName = "DetailBody"
        Me.BillingItemName.DataField = "BillingItemName"
        Me.BillingItemName.Height = 0.1875!
        Me.BillingItemName.Left = 0.25!
        Me.BillingItemName.Name = "BillingItemName"
        Me.BillingItemName.Style = "ddo-char-set: 1; font-weight: bold; vertical-align: middle; "
        Me.BillingItemName.Text = Nothing
        Me.BillingItemName.Top = 0.0!
        Me.BillingItemName.Width = 4.317708!
        '
        'TotalAmt1
        '
        Me.TotalAmt1.Border.BottomColor = System.Drawing.Color.Black
        Me.TotalAmt1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmt1.Border.LeftColor = System.Drawing.Color.Black
        Me.TotalAmt1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmt1.Border.RightColor = System.Drawing.Color.Black
        Me.TotalAmt1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmt1.Border.TopColor = System.Drawing.Color.Black
        Me.TotalAmt1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalAmt1.CanShrink = True
        Me.TotalAmt1.ClassName = "DetailBody"
        Me.TotalAmt1.DataField = "TotalAmt"
        Me.TotalAmt1.Height = 0.1875!
        Me.TotalAmt1.Left = 6.364583!
        Me.TotalAmt1.Name = "TotalAmt1"
        Me.TotalAmt1.OutputFormat = resources.GetString("TotalAmt1.OutputFormat")
        Me.TotalAmt1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; vertical-align: middle; "
        Me.TotalAmt1.SummaryGroup = "GroupHeader2"
        Me.TotalAmt1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TotalAmt1.Text = "TotalAmt1"
        Me.TotalAmt1.Top = 0.0!
        Me.TotalAmt1.Width = 0.984375!
        '
        'txtHoursST
        '
        Me.txtHoursST.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHoursST.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHoursST.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHoursST.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHoursST.Border.RightColor = System.Drawing.Color.Black
        Me.txtHoursST.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHoursST.Border.TopColor = System.Drawing.Color.Black
        Me.txtHoursST.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtHoursST.CanShrink = True
        Me.txtHoursST.ClassName = "DetailBody"
        Me.txtHoursST.DataField = "TotalHrs"
        Me.txtHoursST.Height = 0.1875!
        Me.txtHoursST.Left = 4.625!
        Me.txtHoursST.Name = "txtHoursST"
        Me.txtHoursST.OutputFormat = resources.GetString("txtHoursST.OutputFormat")
        Me.txtHoursST.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; vertical-align: middle; "
        Me.txtHoursST.SummaryGroup = "GroupHeader2"
        Me.txtHoursST.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtHoursST.Text = "TotalHrs1"
        Me.txtHoursST.Top = 0.0!
        Me.txtHoursST.Width = 0.8489583!
        '
        'rptEstimateService
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.510417!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" &
            ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummarySubject", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDescription", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingSubject", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingDescription", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailBody", "Normal"))
        CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BillingItemName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalAmt1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursST, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptEstimateService_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Dim rs As GrapeCity.ActiveReports.SectionReportModel.Style
        Dim rs2 As GrapeCity.ActiveReports.SectionReportModel.Style

        ' Needs ParentReport with DetailHeader and DetailBody rules in its stylesheet, so this
        ' report only runs as a subreport.
        rs = Me.StyleSheet("DetailHeader")
        rs2 = Me.ParentReport.StyleSheet("DetailHeader")
        ' Only font size, name, bold and italic are taken from the parent. Every other property of
        ' the local DetailHeader and DetailBody rules stays as it was designed.
        rs.FontSize = rs2.FontSize
        rs.FontName = rs2.FontName
        rs.FontSize = rs2.FontSize
        rs.FontBold = rs2.FontBold
        rs.FontItalic = rs2.FontItalic

        rs = Me.StyleSheet("DetailBody")
        rs2 = Me.ParentReport.StyleSheet("DetailBody")
        rs.FontSize = rs2.FontSize
        rs.FontName = rs2.FontName
        rs.FontSize = rs2.FontSize
        rs.FontBold = rs2.FontBold
        rs.FontItalic = rs2.FontItalic

        ' Hiding hours also hides the per-item subtotal and the grand total, not just the detail
        ' column.
        Me.lblHours.Visible = mbShowQuantity
        Me.txtHours.Visible = mbShowQuantity
        Me.txtHoursST.Visible = mbShowQuantity
        Me.txtHoursTotal.Visible = mbShowQuantity

        ' Hiding rate affects only the header label and the detail column, because no subtotal or
        ' total box exists for rate.
        Me.lblRate.Visible = mbShowRate
        Me.txtRate.Visible = mbShowRate

        ' With rate hidden, hours takes the rate slot (5.494792) so it sits beside Total. The
        ' label moves first because the text boxes copy its new Left.
        If mbShowRate = False Then
            Me.lblHours.Left = Me.lblRate.Left
            Me.txtHours.Left = Me.lblHours.Left
            Me.txtHoursST.Left = Me.lblHours.Left
            Me.txtHoursTotal.Left = Me.lblHours.Left
        End If

        ' lblRate's border is the template copied below to the other headers, so this must run
        ' first. Values outside 1 to 3 keep its designer border, a solid bottom line.
        Select Case Me.miHeaderBorderStyle
            ' Each case writes all eight colour and style settings of lblRate's border. The
            ' template is therefore fully defined before it is copied below.
            Case 1
                With Me.lblRate.Border
                    .TopColor = System.Drawing.Color.Transparent
                    .TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    .LeftColor = System.Drawing.Color.Transparent
                    .LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    .RightColor = System.Drawing.Color.Transparent
                    .RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    .BottomColor = System.Drawing.Color.Transparent
                    .BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                End With
            Case 2
                With Me.lblRate.Border
                    .TopColor = System.Drawing.Color.Transparent
                    .TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    .LeftColor = System.Drawing.Color.Transparent
                    .LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    .RightColor = System.Drawing.Color.Transparent
                    .RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                    .BottomColor = System.Drawing.Color.Black
                    .BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                End With
            Case 3
                With Me.lblRate.Border
                    .TopColor = System.Drawing.Color.Black
                    .TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .LeftColor = System.Drawing.Color.Black
                    .LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .RightColor = System.Drawing.Color.Black
                    .RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .BottomColor = System.Drawing.Color.Black
                    .BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                End With
        End Select

        ' lblHours, lblTotal and lblLabor each copy lblRate's border. All four header labels end
        ' up with the same border, and the copy still works when lblRate itself is hidden.
        With Me.lblHours.Border
            .TopColor = Me.lblRate.Border.TopColor
            .TopStyle = Me.lblRate.Border.TopStyle
            .LeftColor = Me.lblRate.Border.LeftColor
            .LeftStyle = Me.lblRate.Border.LeftStyle
            .RightColor = Me.lblRate.Border.RightColor
            .RightStyle = Me.lblRate.Border.RightStyle
            .BottomColor = Me.lblRate.Border.BottomColor
            .BottomStyle = Me.lblRate.Border.BottomStyle
        End With

        With Me.lblTotal.Border
            .TopColor = Me.lblRate.Border.TopColor
            .TopStyle = Me.lblRate.Border.TopStyle
            .LeftColor = Me.lblRate.Border.LeftColor
            .LeftStyle = Me.lblRate.Border.LeftStyle
            .RightColor = Me.lblRate.Border.RightColor
            .RightStyle = Me.lblRate.Border.RightStyle
            .BottomColor = Me.lblRate.Border.BottomColor
            .BottomStyle = Me.lblRate.Border.BottomStyle
        End With

        With Me.lblLabor.Border
            .TopColor = Me.lblRate.Border.TopColor
            .TopStyle = Me.lblRate.Border.TopStyle
            .LeftColor = Me.lblRate.Border.LeftColor
            .LeftStyle = Me.lblRate.Border.LeftStyle
            .RightColor = Me.lblRate.Border.RightColor
            .RightStyle = Me.lblRate.Border.RightStyle
            .BottomColor = Me.lblRate.Border.BottomColor
            .BottomStyle = Me.lblRate.Border.BottomStyle
        End With

        ' Labor fills the space left of the visible columns, with a 0.04 gap each. Total at 6.375
        ' gives 6.335. Minus rate (0.84375 + 0.04) gives 5.45125. Minus hours gives 4.5675.
        Me.lblLabor.Width = Me.lblTotal.Left - 0.04
        If mbShowRate Then Me.lblLabor.Width = Me.lblLabor.Width - Me.lblRate.Width - 0.04
        ' Only the designer widths of the labels (0.84375) are subtracted, not those of the text
        ' boxes. Moving lblHours into the rate slot therefore has no effect on this result. With
        ' both columns hidden, Labor is 6.335 wide.
        If mbShowQuantity Then Me.lblLabor.Width = Me.lblLabor.Width - Me.lblHours.Width - 0.04

        ' Runs last, after visibility and layout are set.
        If mbRemoveCurrencyFormats Then removeCurrencyFormats(Me)
    End Sub

    ''' <summary>
    ''' Raised once for each data row before that row is rendered, so Fields holds the current row's
    ''' TotalAmt and TotalHrs.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' txtRate has no DataField, so its value comes from this row's TotalAmt and TotalHrs. It
        ' is skipped when the column is hidden.
        If Me.txtRate.Visible Then
            ' The computed rate is shown only on the detail row. No footer summarises txtRate, so
            ' group and grand totals come from TotalAmt and TotalHrs directly.
            Me.txtRate.Value = m.SafeDiv(Me.Fields("TotalAmt").Value, Me.Fields("TotalHrs").Value, 0.0)
        End If
    End Sub

End Class
End Namespace
