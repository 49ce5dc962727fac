' Lays out an ActiveReports section report of estimate expense lines, with columns bound to
' BudgetAmount, TotalActualGross and BillableCost and their totals in GroupFooter1. ReportStart
' runs first: it sets the column visibility, optionally strips currency formats and attaches one
' rptEstimateDetailsActualized instance to SubReport1. Detail_Format then fires for each row,
' narrowing the shared dvActualized view to that row's expense key and giving it to the
' sub-report. The caller must set dvActualized and mbRemoveCurrencyFormats before the run.
Imports WJFramework
Imports GrapeCity.ActiveReports.SectionReportModel


Namespace Reports.StandardReports
Public Class rptEstimateExpensesActualized

    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public mbShowExpQuantity As Boolean = False
    Public mbShowExpRate As Boolean = False
    Public mlTaskLevel As Short = 0
    Public miHeaderBorderStyle As Short = 3
    ''' <summary>
    ''' Must be assigned before the report runs, because Detail_Format sets its RowFilter for every
    ''' row.
    ''' </summary>
    Public dvActualized As DataView
    ''' <summary>
    ''' Sits under each detail line. Its Report is Nothing until ReportStart assigns it.
    ''' </summary>
    Private WithEvents SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' TextBox1 and TextBox2 are the footer SubTotals of TotalActualGross and BudgetAmount, in the
    ''' same columns as txtRate and txtHours.
    ''' </summary>
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The JSON keys are the names of controls that InitializeComponent creates above.
        Me.loadLanguage("{'txtTaskTitle':{'FR':'X','stringKey':34099,'text':'x','ES':'X','DE':'X'},'txtEstExpenses':{'stringKey':34099,'text':'x'},'txtRate':{'stringKey':34099,'text':'x'},'txtHours':{'stringKey':34099,'text':'x'},'Field20':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptEstimateExpensesActualized))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubReport1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblExpense = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskTitle, Me.txtEstExpenses, Me.txtRate, Me.txtHours, Me.SubReport1})
        Me.Detail.Height = 0.3953331!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtTaskTitle
        '
        Me.txtTaskTitle.ClassName = "DetailBody"
        Me.txtTaskTitle.DataField = "ShortDescription"
        Me.txtTaskTitle.Height = 0.1875!
        Me.txtTaskTitle.Left = 0!
        Me.txtTaskTitle.Name = "txtTaskTitle"
        Me.txtTaskTitle.Text = "x"
        Me.txtTaskTitle.Top = 0!
        Me.txtTaskTitle.Width = 4.271!
        '
        'txtEstExpenses
        '
        Me.txtEstExpenses.ClassName = "DetailBody"
        Me.txtEstExpenses.DataField = "BillableCost"
        Me.txtEstExpenses.Height = 0.1875!
        Me.txtEstExpenses.Left = 6.365!
        Me.txtEstExpenses.Name = "txtEstExpenses"
        Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
        Me.txtEstExpenses.Style = "text-align: right"
        Me.txtEstExpenses.Text = "x"
        Me.txtEstExpenses.Top = 0!
        Me.txtEstExpenses.Width = 0.984375!
        '
        'txtRate
        '
        Me.txtRate.ClassName = "DetailBody"
        Me.txtRate.DataField = "TotalActualGross"
        Me.txtRate.Height = 0.1875!
        Me.txtRate.Left = 5.297!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
        Me.txtRate.Style = "text-align: right"
        Me.txtRate.Text = "x"
        Me.txtRate.Top = 0!
        Me.txtRate.Width = 1.067583!
        '
        'txtHours
        '
        Me.txtHours.ClassName = "DetailBody"
        Me.txtHours.DataField = "BudgetAmount"
        Me.txtHours.Height = 0.1875!
        Me.txtHours.Left = 4.271!
        Me.txtHours.Name = "txtHours"
        Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
        Me.txtHours.Style = "text-align: right"
        Me.txtHours.Text = "x"
        Me.txtHours.Top = 0!
        Me.txtHours.Width = 1.026!
        '
        'SubReport1
        '
        Me.SubReport1.CloseBorder = False
        Me.SubReport1.Height = 0.198!
        Me.SubReport1.Left = 0.07800001!
        Me.SubReport1.Name = "SubReport1"
        Me.SubReport1.Report = Nothing
        Me.SubReport1.ReportName = "SubReport1"
        Me.SubReport1.Top = 0.197!
        Me.SubReport1.Width = 4.193!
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
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHours, Me.lblRate, Me.lblTotal, Me.lblExpense})
        Me.GroupHeader1.Height = 0.2284722!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblHours
        '
        Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.lblHours.Height = 0.1875!
        Me.lblHours.HyperLink = Nothing
        Me.lblHours.Left = 4.271!
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Style = "text-align: center"
        Me.lblHours.Text = "Orig Budget"
        Me.lblHours.Top = 0!
        Me.lblHours.Width = 1.026!
        '
        'lblRate
        '
        Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.lblRate.Height = 0.1875!
        Me.lblRate.HyperLink = Nothing
        Me.lblRate.Left = 5.297!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "text-align: center"
        Me.lblRate.Text = "Expenses Invoiced"
        Me.lblRate.Top = 0!
        Me.lblRate.Width = 1.068!
        '
        'lblTotal
        '
        Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.lblTotal.Height = 0.1875!
        Me.lblTotal.HyperLink = Nothing
        Me.lblTotal.Left = 6.365!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: center"
        Me.lblTotal.Text = "Gross Remaining"
        Me.lblTotal.Top = 0!
        Me.lblTotal.Width = 0.984375!
        '
        'lblExpense
        '
        Me.lblExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.lblExpense.Height = 0.1875!
        Me.lblExpense.HyperLink = Nothing
        Me.lblExpense.Left = 0!
        Me.lblExpense.Name = "lblExpense"
        Me.lblExpense.Style = "text-align: left"
        Me.lblExpense.Text = "Expenses"
        Me.lblExpense.Top = 0!
        Me.lblExpense.Width = 4.271!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field20, Me.TextBox1, Me.TextBox2, Me.Label1})
        Me.GroupFooter1.Height = 0.3854167!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Field20
        '
        Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.Field20.DataField = "BillableCost"
        Me.Field20.Height = 0.203125!
        Me.Field20.Left = 6.365!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "text-align: right"
        Me.Field20.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.Field20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.07300001!
        Me.Field20.Width = 0.984375!
        '
        'TextBox1
        '
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.TextBox1.DataField = "TotalActualGross"
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 5.297!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "text-align: right"
        Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.07300001!
        Me.TextBox1.Width = 1.068!
        '
        'TextBox2
        '
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
        Me.TextBox2.DataField = "BudgetAmount"
        Me.TextBox2.Height = 0.2!
        Me.TextBox2.Left = 4.271!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "text-align: right"
        Me.TextBox2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox2.Top = 0.07300001!
        Me.TextBox2.Width = 1.026!
        '
        'Label1
        '
        Me.Label1.Height = 0.2!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 3.021!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = ""
        Me.Label1.Text = "Grand Total"
        Me.Label1.Top = 0.07300001!
        Me.Label1.Width = 1.156!
        '
        'rptEstimateExpensesActualized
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
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: b" &
            "old; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Public lblHours As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public lblRate As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public lblExpense As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtTaskTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' This is the footer total of BillableCost. Unlike TextBox1 and TextBox2, its SubTotal also
    ''' has SummaryRunning.All set.
    ''' </summary>
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' When True, ReportStart passes the whole report to removeCurrencyFormats. It is read only at
    ''' start, so it must be set before the run.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean

    Private Sub rptEstimateExpensesActualized_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        lblHours.visible = True
        txtHours.visible = True
        txtRate.visible = True
        lblRate.visible = True
        ' lblTotal follows the other two header labels. With both made visible just above, this
        ' takes the True branch.
        If lblHours.Visible Or lblRate.Visible Then
            lblTotal.visible = True
        Else
            lblTotal.visible = False
        End If
        If mbRemoveCurrencyFormats Then
            removeCurrencyFormats(Me)
        End If
        'add subreports
        Dim r As New rptEstimateDetailsActualized
        ' One sub-report instance is created per run and rebound for each detail row in
        ' Detail_Format, which relies on Report being set here.
        TryCast(SubReport1, GrapeCity.ActiveReports.SectionReportModel.SubReport).Report = r
    End Sub


    ''' <summary>
    ''' Runs once per detail row before it renders. For example, key 42 gives the filter "Entity is
    ''' not null and EstimateTaskExpenseKey = 42".
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' A null expense key becomes 0, so such a line's sub-report is filtered on key 0 rather
        ' than failing.
        Dim lExpKey As Long = OverrideNull(Me.Fields("EstimateTaskExpenseKey").Value, 0L)
        ' The same DataView is shared by every detail row, so its filter is replaced on each
        ' Format before the sub-report binds to it. Rows with a null entity are always excluded.
        dvActualized.RowFilter = "Entity is not null and EstimateTaskExpenseKey = " & lExpKey
        ' The cast depends on ReportStart having set Report. Reassigning the view on every row
        ' rebinds the single sub-report instance to the current filter.
        CType(SubReport1.Report, GrapeCity.ActiveReports.SectionReport).DataSource = dvActualized

    End Sub
End Class
End Namespace
