' Prints one worksheet line per expense item, with six amount columns under an Expenses band and a
' Billing band, followed by a group footer of subtotals. At ReportStart the column labels are laid
' out again from the two band labels, and each detail text box is then given its label's position
' and width. For each detail row, Detail_Format reads ItemKey and asks BuildSQL for a query.
' BuildSQL builds that query from mlBillingKey, iBill and iChangesOnly. The resulting rows, sorted
' by TransactionDate, feed a rptBillingWorksheetDetail subreport. Those three fields are read on
' every row, so the caller sets them before running.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Public Class rptBillingWorksheetItem
    Inherits ActiveReportBase
    ''' <summary>
    ''' Only the value 1 has an effect: it adds the EditorKey filter in BuildSQL, and any other
    ''' value leaves the rows unfiltered.
    ''' </summary>
    Public iChangesOnly As Integer = 0
    ''' <summary>
    ''' Only the value 1 has an effect: it widens the BillingAction list in BuildSQL.
    ''' </summary>
    Public iBill As Integer = 0
    ''' <summary>
    ''' One data access object is reused by every detail row, and its parameters are cleared before
    ''' each query.
    ''' </summary>
    Private d As New GALTEVIO.Framework.DAL

#Region " ActiveReports Designer generated code "
    Friend WithEvents GroupHeader2 As GroupHeader
    Friend WithEvents GroupFooter2 As GroupFooter
    Private WithEvents txtTotVariance As TextBox
    Private WithEvents txtTotOpenPOAmt As TextBox
    Private WithEvents txtTotActAmt As TextBox
    Private WithEvents txtTotBilled As TextBox
    Private WithEvents txtTotToBill As TextBox
    Private WithEvents txtTotEstExpenses As TextBox
    ''' <summary>
    ''' Written as a number straight into the WHERE clause of every subreport query, and it defaults
    ''' to 0 until set.
    ''' </summary>
    Public mlBillingKey As Long
#End Region
    Private WithEvents ReportHeader As ReportHeader = Nothing
    Public WithEvents GroupHeader1 As GroupHeader = Nothing
    Private WithEvents Detail As Detail = Nothing
    Private WithEvents GroupFooter1 As GroupFooter = Nothing
    Private WithEvents ReportFooter As ReportFooter = Nothing

    Private lblItem As Label = Nothing
    Private lblTopExpenses As Label = Nothing
    Private lblTopBilling As Label = Nothing
    Private lblEstExpenses As Label = Nothing
    Private lblOpenPOAmt As Label = Nothing
    Private lblActAmt As Label = Nothing
    Private lblBilled As Label = Nothing
    Private lblToBill As Label = Nothing
    Private lblVariance As Label = Nothing

    Private txtItem As TextBox = Nothing
    Private txtEstExpenses As TextBox = Nothing
    Private txtOpenPOAmt As TextBox = Nothing
    Private txtActAmt As TextBox = Nothing
    Private txtBilled As TextBox = Nothing
    Private txtToBill As TextBox = Nothing
    Private txtVariance As TextBox = Nothing

    ''' <summary>
    ''' Gets a new report object, or is hidden, on each detail row in Detail_Format.
    ''' </summary>
    Private srToBill As SubReport = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtBilled':{},'txtVariance':{},'txtTotOpenPOAmt':{},'txtTotVariance':{},'txtTotEstExpenses':{},'txtOpenPOAmt':{},'txtToBill':{},'txtEstExpenses':{},'txtActAmt':{},'txtItem':{},'txtTotBilled':{},'txtTotActAmt':{},'txtTotToBill':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheetItem))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtItem = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOpenPOAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srToBill = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblItem = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTopExpenses = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTopBilling = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOpenPOAmt = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblActAmt = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblBilled = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblToBill = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblVariance = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtTotVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotOpenPOAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotActAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotEstExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOpenPOAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopBilling, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOpenPOAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotOpenPOAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotActAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotEstExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtItem, Me.txtEstExpenses, Me.txtOpenPOAmt, Me.txtActAmt, Me.txtBilled, Me.txtToBill, Me.txtVariance, Me.srToBill})
        Me.Detail.Height = 0.34375!
        Me.Detail.Name = "Detail"
        '
        'txtItem
        '
        Me.txtItem.DataField = "ItemName"
        Me.txtItem.Height = 0.2!
        Me.txtItem.Left = 0!
        Me.txtItem.Name = "txtItem"
        Me.txtItem.Style = "font-size: 7pt"
        Me.txtItem.Text = Nothing
        Me.txtItem.Top = 0!
        Me.txtItem.Width = 2.145833!
        '
        'txtEstExpenses
        '
        Me.txtEstExpenses.DataField = "EstimatedExpenses"
        Me.txtEstExpenses.Height = 0.2!
        Me.txtEstExpenses.Left = 3.424!
        Me.txtEstExpenses.Name = "txtEstExpenses"
        Me.txtEstExpenses.OutputFormat = resources.GetString("txtEstExpenses.OutputFormat")
        Me.txtEstExpenses.Style = "font-size: 7pt; text-align: right"
        Me.txtEstExpenses.Text = Nothing
        Me.txtEstExpenses.Top = 0!
        Me.txtEstExpenses.Width = 0.7621667!
        '
        'txtOpenPOAmt
        '
        Me.txtOpenPOAmt.DataField = "OpenPOAmt"
        Me.txtOpenPOAmt.Height = 0.2!
        Me.txtOpenPOAmt.Left = 4.867!
        Me.txtOpenPOAmt.Name = "txtOpenPOAmt"
        Me.txtOpenPOAmt.OutputFormat = resources.GetString("txtOpenPOAmt.OutputFormat")
        Me.txtOpenPOAmt.Style = "font-size: 7pt; text-align: right"
        Me.txtOpenPOAmt.Text = Nothing
        Me.txtOpenPOAmt.Top = 0!
        Me.txtOpenPOAmt.Width = 0.7541666!
        '
        'txtActAmt
        '
        Me.txtActAmt.DataField = "ActAmt"
        Me.txtActAmt.Height = 0.2!
        Me.txtActAmt.Left = 6.317!
        Me.txtActAmt.Name = "txtActAmt"
        Me.txtActAmt.OutputFormat = resources.GetString("txtActAmt.OutputFormat")
        Me.txtActAmt.Style = "font-size: 7pt; text-align: right"
        Me.txtActAmt.Text = Nothing
        Me.txtActAmt.Top = 0!
        Me.txtActAmt.Width = 0.6041666!
        '
        'txtBilled
        '
        Me.txtBilled.DataField = "AmountBilled"
        Me.txtBilled.Height = 0.2!
        Me.txtBilled.Left = 7.292!
        Me.txtBilled.Name = "txtBilled"
        Me.txtBilled.OutputFormat = resources.GetString("txtBilled.OutputFormat")
        Me.txtBilled.Style = "font-size: 7pt; text-align: right"
        Me.txtBilled.Text = Nothing
        Me.txtBilled.Top = 0!
        Me.txtBilled.Width = 0.75!
        '
        'txtToBill
        '
        Me.txtToBill.DataField = "AmountToBeBilled"
        Me.txtToBill.Height = 0.2!
        Me.txtToBill.Left = 8.177!
        Me.txtToBill.Name = "txtToBill"
        Me.txtToBill.OutputFormat = resources.GetString("txtToBill.OutputFormat")
        Me.txtToBill.Style = "font-size: 7pt; text-align: right"
        Me.txtToBill.Text = Nothing
        Me.txtToBill.Top = 0!
        Me.txtToBill.Width = 0.75!
        '
        'txtVariance
        '
        Me.txtVariance.DataField = "AmountVariance"
        Me.txtVariance.Height = 0.2!
        Me.txtVariance.Left = 9.104!
        Me.txtVariance.Name = "txtVariance"
        Me.txtVariance.OutputFormat = resources.GetString("txtVariance.OutputFormat")
        Me.txtVariance.Style = "font-size: 7pt; text-align: right"
        Me.txtVariance.Text = Nothing
        Me.txtVariance.Top = 0!
        Me.txtVariance.Width = 0.75!
        '
        'srToBill
        '
        Me.srToBill.CloseBorder = False
        Me.srToBill.Height = 0.1041667!
        Me.srToBill.Left = 0.0625!
        Me.srToBill.Name = "srToBill"
        Me.srToBill.Report = Nothing
        Me.srToBill.Top = 0.25!
        Me.srToBill.Width = 9.885417!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblItem, Me.lblTopExpenses, Me.lblTopBilling, Me.lblEstExpenses, Me.lblOpenPOAmt, Me.lblActAmt, Me.lblBilled, Me.lblToBill, Me.lblVariance})
        Me.ReportHeader.Height = 0.34!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblItem
        '
        Me.lblItem.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblItem.Height = 0.165!
        Me.lblItem.HyperLink = Nothing
        Me.lblItem.Left = 0!
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblItem.Text = "Expense Item"
        Me.lblItem.Top = 0.165!
        Me.lblItem.Width = 2.958333!
        '
        'lblTopExpenses
        '
        Me.lblTopExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopExpenses.Height = 0.165!
        Me.lblTopExpenses.HyperLink = Nothing
        Me.lblTopExpenses.Left = 2.96875!
        Me.lblTopExpenses.Name = "lblTopExpenses"
        Me.lblTopExpenses.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblTopExpenses.Text = "Expenses"
        Me.lblTopExpenses.Top = 0!
        Me.lblTopExpenses.Width = 4.0!
        '
        'lblTopBilling
        '
        Me.lblTopBilling.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTopBilling.Height = 0.165!
        Me.lblTopBilling.HyperLink = Nothing
        Me.lblTopBilling.Left = 6.96875!
        Me.lblTopBilling.Name = "lblTopBilling"
        Me.lblTopBilling.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblTopBilling.Text = "Billing"
        Me.lblTopBilling.Top = 0!
        Me.lblTopBilling.Width = 2.916667!
        '
        'lblEstExpenses
        '
        Me.lblEstExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstExpenses.Height = 0.165!
        Me.lblEstExpenses.HyperLink = Nothing
        Me.lblEstExpenses.Left = 2.958!
        Me.lblEstExpenses.Name = "lblEstExpenses"
        Me.lblEstExpenses.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblEstExpenses.Text = "Estimate"
        Me.lblEstExpenses.Top = 0.165!
        Me.lblEstExpenses.Width = 1.292!
        '
        'lblOpenPOAmt
        '
        Me.lblOpenPOAmt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPOAmt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPOAmt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPOAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenPOAmt.Height = 0.165!
        Me.lblOpenPOAmt.HyperLink = Nothing
        Me.lblOpenPOAmt.Left = 4.25!
        Me.lblOpenPOAmt.Name = "lblOpenPOAmt"
        Me.lblOpenPOAmt.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblOpenPOAmt.Text = "Open PO"
        Me.lblOpenPOAmt.Top = 0.165!
        Me.lblOpenPOAmt.Width = 1.427083!
        '
        'lblActAmt
        '
        Me.lblActAmt.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActAmt.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActAmt.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblActAmt.Height = 0.165!
        Me.lblActAmt.HyperLink = Nothing
        Me.lblActAmt.Left = 5.677!
        Me.lblActAmt.Name = "lblActAmt"
        Me.lblActAmt.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblActAmt.Text = "Actual"
        Me.lblActAmt.Top = 0.165!
        Me.lblActAmt.Width = 1.270833!
        '
        'lblBilled
        '
        Me.lblBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblBilled.Height = 0.165!
        Me.lblBilled.HyperLink = Nothing
        Me.lblBilled.Left = 6.948!
        Me.lblBilled.Name = "lblBilled"
        Me.lblBilled.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblBilled.Text = "Billed"
        Me.lblBilled.Top = 0.165!
        Me.lblBilled.Width = 1.072917!
        '
        'lblToBill
        '
        Me.lblToBill.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblToBill.Height = 0.165!
        Me.lblToBill.HyperLink = Nothing
        Me.lblToBill.Left = 8.041667!
        Me.lblToBill.Name = "lblToBill"
        Me.lblToBill.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblToBill.Text = "To Bill"
        Me.lblToBill.Top = 0.165!
        Me.lblToBill.Width = 0.8854167!
        '
        'lblVariance
        '
        Me.lblVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVariance.Height = 0.165!
        Me.lblVariance.HyperLink = Nothing
        Me.lblVariance.Left = 8.927083!
        Me.lblVariance.Name = "lblVariance"
        Me.lblVariance.Style = "background-color: Gainsboro; font-size: 7pt; font-weight: bold; text-align: cent" &
    "er"
        Me.lblVariance.Text = "Variance"
        Me.lblVariance.Top = 0.165!
        Me.lblVariance.Width = 0.9270833!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.04166667!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotVariance, Me.txtTotOpenPOAmt, Me.txtTotActAmt, Me.txtTotBilled, Me.txtTotToBill, Me.txtTotEstExpenses})
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtTotVariance
        '
        Me.txtTotVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotVariance.DataField = "AmountVariance"
        Me.txtTotVariance.Height = 0.2!
        Me.txtTotVariance.Left = 9.135!
        Me.txtTotVariance.Name = "txtTotVariance"
        Me.txtTotVariance.OutputFormat = resources.GetString("txtTotVariance.OutputFormat")
        Me.txtTotVariance.Style = "font-size: 7pt; text-align: right"
        Me.txtTotVariance.SummaryGroup = "GroupHeader2"
        Me.txtTotVariance.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotVariance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotVariance.Text = Nothing
        Me.txtTotVariance.Top = 0!
        Me.txtTotVariance.Width = 0.75!
        '
        'txtTotOpenPOAmt
        '
        Me.txtTotOpenPOAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotOpenPOAmt.DataField = "OpenPOAmt"
        Me.txtTotOpenPOAmt.Height = 0.2!
        Me.txtTotOpenPOAmt.Left = 4.923!
        Me.txtTotOpenPOAmt.Name = "txtTotOpenPOAmt"
        Me.txtTotOpenPOAmt.OutputFormat = resources.GetString("txtTotOpenPOAmt.OutputFormat")
        Me.txtTotOpenPOAmt.Style = "font-size: 7pt; text-align: right"
        Me.txtTotOpenPOAmt.SummaryGroup = "GroupHeader2"
        Me.txtTotOpenPOAmt.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotOpenPOAmt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotOpenPOAmt.Text = Nothing
        Me.txtTotOpenPOAmt.Top = 0!
        Me.txtTotOpenPOAmt.Width = 0.7541666!
        '
        'txtTotActAmt
        '
        Me.txtTotActAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotActAmt.DataField = "ActAmt"
        Me.txtTotActAmt.Height = 0.2!
        Me.txtTotActAmt.Left = 6.365!
        Me.txtTotActAmt.Name = "txtTotActAmt"
        Me.txtTotActAmt.OutputFormat = resources.GetString("txtTotActAmt.OutputFormat")
        Me.txtTotActAmt.Style = "font-size: 7pt; text-align: right"
        Me.txtTotActAmt.SummaryGroup = "GroupHeader2"
        Me.txtTotActAmt.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotActAmt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotActAmt.Top = 0!
        Me.txtTotActAmt.Width = 0.6041666!
        '
        'txtTotBilled
        '
        Me.txtTotBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotBilled.DataField = "AmountBilled"
        Me.txtTotBilled.Height = 0.2!
        Me.txtTotBilled.Left = 7.292!
        Me.txtTotBilled.Name = "txtTotBilled"
        Me.txtTotBilled.OutputFormat = resources.GetString("txtTotBilled.OutputFormat")
        Me.txtTotBilled.Style = "font-size: 7pt; text-align: right"
        Me.txtTotBilled.SummaryGroup = "GroupHeader2"
        Me.txtTotBilled.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotBilled.Text = Nothing
        Me.txtTotBilled.Top = 0!
        Me.txtTotBilled.Width = 0.75!
        '
        'txtTotToBill
        '
        Me.txtTotToBill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotToBill.DataField = "AmountToBeBilled"
        Me.txtTotToBill.Height = 0.2!
        Me.txtTotToBill.Left = 8.177!
        Me.txtTotToBill.Name = "txtTotToBill"
        Me.txtTotToBill.OutputFormat = resources.GetString("txtTotToBill.OutputFormat")
        Me.txtTotToBill.Style = "font-size: 7pt; text-align: right"
        Me.txtTotToBill.SummaryGroup = "GroupHeader2"
        Me.txtTotToBill.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotToBill.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotToBill.Text = Nothing
        Me.txtTotToBill.Top = 0!
        Me.txtTotToBill.Width = 0.75!
        '
        'txtTotEstExpenses
        '
        Me.txtTotEstExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotEstExpenses.DataField = "EstimatedExpenses"
        Me.txtTotEstExpenses.Height = 0.2!
        Me.txtTotEstExpenses.Left = 3.488!
        Me.txtTotEstExpenses.Name = "txtTotEstExpenses"
        Me.txtTotEstExpenses.OutputFormat = resources.GetString("txtTotEstExpenses.OutputFormat")
        Me.txtTotEstExpenses.Style = "font-size: 7pt; text-align: right"
        Me.txtTotEstExpenses.SummaryGroup = "GroupHeader2"
        Me.txtTotEstExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtTotEstExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotEstExpenses.Text = Nothing
        Me.txtTotEstExpenses.Top = 0!
        Me.txtTotEstExpenses.Width = 0.7621667!
        '
        'rptBillingWorksheetItem
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.979167!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Norma" &
            "l"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" &
            "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2",
            "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Norma" &
            "l"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOpenPOAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopBilling, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOpenPOAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotOpenPOAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotActAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotEstExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private Sub rptBillingWorksheetItem_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' The second-row labels sit directly under the band labels. With the designer values, that
        ' top is 0 + 0.165 = 0.165.
        lblTopBilling.Top = lblTopExpenses.Top
        lblItem.Top = lblTopExpenses.Top + lblTopExpenses.Height
        lblEstExpenses.Top = lblItem.Top
        lblOpenPOAmt.Top = lblItem.Top
        lblActAmt.Top = lblItem.Top
        lblToBill.Top = lblItem.Top
        lblBilled.Top = lblItem.Top
        lblVariance.Top = lblItem.Top

        ' Horizontal
        lblItem.Width = lblTopExpenses.Left - lblItem.Left
        ' The Expenses sub-columns run end to end from the band's left edge. For example, Open PO
        ' starts at 2.96875 + 1.292 = 4.26075.
        lblEstExpenses.Left = lblTopExpenses.Left
        lblOpenPOAmt.Left = lblEstExpenses.Left + lblEstExpenses.Width
        lblActAmt.Left = lblOpenPOAmt.Left + lblOpenPOAmt.Width
        ' Actual takes whatever width the Expenses band has left. For example, 4.0 - (1.292 +
        ' 1.427083) = 1.280917.
        lblActAmt.Width = lblTopExpenses.Width - (lblEstExpenses.Width + lblOpenPOAmt.Width)
        ' The Billing sub-columns chain the same way, so To Bill starts at 6.96875 + 1.072917 =
        ' 8.041667.
        lblBilled.Left = lblTopBilling.Left
        lblToBill.Left = lblBilled.Left + lblBilled.Width
        lblVariance.Left = lblToBill.Left + lblToBill.Width
        ' Variance fills the rest of the Billing band. For example, 2.916667 - (1.072917 +
        ' 0.8854167) = 0.9583333.
        lblVariance.Width = lblTopBilling.Width - (lblBilled.Width + lblToBill.Width)

        ' Detail boxes copy the label geometry at run time, which overrides their designer
        ' positions.
        txtItem.Left = lblItem.Left
        txtItem.Width = lblItem.Width
        txtEstExpenses.Left = lblEstExpenses.Left
        txtEstExpenses.Width = lblEstExpenses.Width
        txtOpenPOAmt.Left = lblOpenPOAmt.Left
        txtOpenPOAmt.Width = lblOpenPOAmt.Width
        txtActAmt.Left = lblActAmt.Left
        txtActAmt.Width = lblActAmt.Width
        txtBilled.Left = lblBilled.Left
        txtBilled.Width = lblBilled.Width
        txtToBill.Left = lblToBill.Left
        txtToBill.Width = lblToBill.Width
        txtVariance.Left = lblVariance.Left
        txtVariance.Width = lblVariance.Width

    End Sub
    ''' <summary>
    ''' Runs once per item row and binds a separate subreport to that row's transactions.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim mvDV As DataView
        Dim msSQL As String
        Dim lItemKey As Long
        ' Never changed here, so every subreport is created with this flag set to True.
        Dim mbToBillOnly As Boolean = True

        ' A key below zero is forced to 0.
        lItemKey = OverrideNull(Fields("ItemKey").Value, 0L)
        If lItemKey < 0 Then
            lItemKey = 0
        End If

        ' Get the subreport data
        d.RemoveParameters(False)
        ' The query is rebuilt from the current field values each time, so changing the filters
        ' between runs needs no reset.
        msSQL = BuildSQL(lItemKey)
        mvDV = d.ExecuteDataView(CommandType.Text, msSQL)

        ' If the query returns no rows, the sub-report is hidden so the item line stands alone.
        If d.Populated Then
            ' A new detail report is created for each row and given this report's culture.
            Dim srptPurch As New rptBillingWorksheetDetail
            srptPurch.culture = Me.culture
            srptPurch.mbToBillOnly = mbToBillOnly
            ' Sorting happens before binding, so transactions print in date order.
            mvDV.Sort = "TransactionDate"
            srptPurch.DataSource = mvDV
            Me.srToBill.Visible = True
            Me.srToBill.Report = srptPurch
        Else
            Me.srToBill.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Returns the SQL as plain text with the values joined in. Both keys are Long, so only digits
    ''' and a possible minus sign enter the string.
    ''' </summary>
    Private Function BuildSQL(ByVal lItemKey As Long) As String
        Dim sSQL As New System.Text.StringBuilder

        sSQL.Append("select * from vBillingGetTransactions")
        ' Only transactions for this billing key are returned, so mlBillingKey must be set before
        ' the report runs.
        sSQL.Append(" where BillingKey = " & mlBillingKey)
        ' Limits the rows to four transaction types. Rows of any other Type never reach the
        ' subreport.
        sSQL.Append(" and Type IN ('MISCCOST', 'ORDER', 'VOUCHER', 'EXPRPT')  ")
        ' Rows with no item key count as item 0, which is also where negative keys were sent in
        ' Detail_Format.
        sSQL.Append(" and ISNULL(ItemKey, 0) = " & lItemKey)
        Dim ActionList As String
        ' The action list always contains -1, and iBill = 1 adds 1. For example, iBill = 1 gives
        ' "IN (-1,1)" and any other value gives "IN (-1)".
        ActionList = "-1"
        If iBill = 1 Then
            ActionList = ActionList & ",1"
        End If
        sSQL.Append(" AND BillingAction IN (" & ActionList & ") ")

        ' Only iChangesOnly = 1 limits the rows to edited entries, those with a non-null
        ' EditorKey.
        If iChangesOnly = 1 Then
            sSQL.Append(" AND EditorKey IS NOT NULL ")
        End If

        Return sSQL.ToString

    End Function
End Class
End Namespace
