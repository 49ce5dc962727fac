' Lays out and fills a landscape billing worksheet, one per BillingID group of the bound data. For
' each group, GroupHeader1_Format reads the group's keys, billing method and fixed-fee values into
' private fields. It also toggles the project, retainer, comment and footer controls, and for
' method 1 it queries the grand totals. Detail_Format then uses those same fields to run the
' summary queries and attach the fixed-fee, to-bill, expense and other-actions subreports. All
' database work goes through one shared DAL instance, and both events read the public option
' fields, so those must be set before the report runs.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
    
''' <summary>
''' Prints one billing worksheet per BillingID group. GroupHeader1_Format loads the group's keys and
''' billing method into fields, and Detail_Format then builds the to-bill, expense and other-action
''' subreports from them.
''' </summary>
Public Class rptBillingWorksheets
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' 1 selects the task view and 2 the service view. Any other value in Detail_Format falls
    ''' through to the title view.
    ''' </summary>
    Public iDisplayMode As Integer      'standard or extended from options screen
    ''' <summary>
    ''' When 1, both the other-actions list and the grand totals keep only transactions with a
    ''' non-null EditorKey.
    ''' </summary>
    Public iChangesOnly As Integer = 0  'include changes only flag from options screen
    ''' <summary>
    ''' Adds billing action 1 to the grand totals and is passed on to every to-bill subreport.
    ''' BuildSQL never adds action 1 to the other-actions list.
    ''' </summary>
    Public iBill As Integer = 0
    ''' <summary>
    ''' Each flag below adds one billing action code when set to exactly 1: 2, 0, 3, 4, 5 and 7 in
    ''' this order.
    ''' </summary>
    Public iMarkAsBilled As Integer = 0
    Public iWriteOff As Integer = 0
    Public iMarkOnHold As Integer = 0
    Public iMarkAsBillable As Integer = 0
    Public iTransfers As Integer = 0
    Public iDoNotBill As Integer = 0
    ''' <summary>
    ''' One data object is shared by every query in this report. Each query clears its parameters
    ''' first so that parameters from the previous call are not sent again.
    ''' </summary>
    Private d As New DAL
    Private mlBillingKey As Long
    Private mlProjectKey As Long
    ''' <summary>
    ''' Values 1, 2 and 3 each have a branch in GroupHeader1_Format. Detail_Format exits early for 3
    ''' and adds the fixed-fee subreport only for 2.
    ''' </summary>
    Private miBillingMethod As Int32
    ''' <summary>
    ''' Read only when the method is 2, and passed only to the fixed-fee subreport. For other
    ''' methods it keeps whatever the last method-2 group left in it.
    ''' </summary>
    Private mlEstimateKey As Long
    ''' <summary>
    ''' Holds the looked-up estimate name, an empty string when the lookup finds no row, or "All"
    ''' when mlEstimateKey is 0 or less.
    ''' </summary>
    Private msEstimate As String
    ''' <summary>
    ''' Copied into the fixed-fee subreport. GroupHeader1_Format defaults it to 1 when the field is
    ''' null, unlike the other numeric fields, which default to 0.
    ''' </summary>
    Private miFixedFeeDisplay As Int32
    Private miFixedFeeCalcMethod As Int32
    ''' <summary>
    ''' The fixed-fee total from the FFTotal field. A null field gives 0.0.
    ''' </summary>
    Private mdFFTotal As Double
    ''' <summary>
    ''' Reset to 0 at the start of every CalculateGrandTotals call and then copied into
    ''' txtGdTotalNet and txtGdTotalGross.
    ''' </summary>
    Private mdGdTotalNet, mdGdTotalGross As Double
    ''' <summary>
    ''' Holds the WorksheetComment field. It is used only to decide whether the comment label and
    ''' text box are shown.
    ''' </summary>
    Private msWorksheetComments As String

    ''' <summary>
    ''' The sections are declared WithEvents so that the Handles clauses on the Format methods below
    ''' can attach to them.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private lblHeader As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Public, so text can be assigned from outside the report. No code in this class assigns it.
    ''' </summary>
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCustomerName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtApprover As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblID As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblCustomerName As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblProjectName As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblApprover As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblRetainer As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtRetainer As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblRetainerAmount As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtRetainerAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblWorkSheetComment As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtWorkSheetComment As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' One slot shared by the task, service and title subreports. Detail_Format puts exactly one of
    ''' them here, chosen by iDisplayMode, or hides the slot.
    ''' </summary>
    Private srToBillTaskService As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private lblToBill As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblOtherActions As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Receives the rptBillingWorksheetDetail subreport fed by the query from BuildSQL.
    ''' </summary>
    Private srOtherActions As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' Receives the expense subreport. That subreport is built in every display mode, independent
    ''' of iDisplayMode.
    ''' </summary>
    Private srToBillItem As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' Shown only for billing method 2. It is hidden for every other method.
    ''' </summary>
    Private srFF As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Public like txtConditions. Its text is left as Nothing in the layout, and no code here sets
    ''' it.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to TotalCost in the layout, but CalculateGrandTotals assigns its Value directly for
    ''' each method-1 group.
    ''' </summary>
    Private txtGdTotalNet As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGdTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

    ''' <summary>
    ''' Builds the layout first and then applies language text to controls named in the string. Of
    ''' these, only txtPageCount and txtPageNumber carry text entries.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent, because that method creates the controls this string
        ' refers to by name.
        loadLanguage("{'txtPageCount':{'FR':'M','stringKey':33910,'text':'m','ES':'M','DE':'M'},'txtDatePrinted':{},'txtID':{},'txtPageNumber':{'FR':'#','stringKey':33911,'text':'#','ES':'#','DE':'#'},'txtApprover':{},'txtCustomerName':{},'txtWorkSheetComment':{},'txtGdTotalNet':{},'txtProjectName':{},'txtGdTotalGross':{},'txtConditions':{},'txtRetainerAmount':{},'txtRetainer':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillingWorksheets))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.srToBillTaskService = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblToBill = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOtherActions = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.srOtherActions = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.srToBillItem = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.srFF = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblHeader = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRetainer = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustomerName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtApprover = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblID = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblCustomerName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblProjectName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblApprover = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtRetainer = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRetainerAmount = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtRetainerAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblWorkSheetComment = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtWorkSheetComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtGdTotalNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGdTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOtherActions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRetainer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustomerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprover, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustomerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblApprover, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRetainer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRetainerAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRetainerAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblWorkSheetComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWorkSheetComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGdTotalNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGdTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srToBillTaskService, Me.lblToBill, Me.lblOtherActions, Me.srOtherActions, Me.srToBillItem, Me.srFF})
        Me.Detail.Height = 0.8319445!
        Me.Detail.Name = "Detail"
        '
        'srToBillTaskService
        '
        Me.srToBillTaskService.CloseBorder = False
        Me.srToBillTaskService.Height = 0.05208333!
        Me.srToBillTaskService.Left = 0!
        Me.srToBillTaskService.Name = "srToBillTaskService"
        Me.srToBillTaskService.Report = Nothing
        Me.srToBillTaskService.Top = 0.2916667!
        Me.srToBillTaskService.Width = 9.96875!
        '
        'lblToBill
        '
        Me.lblToBill.Height = 0.1479167!
        Me.lblToBill.HyperLink = Nothing
        Me.lblToBill.Left = 0!
        Me.lblToBill.Name = "lblToBill"
        Me.lblToBill.Style = "background-color: LightGrey; font-size: 8.25pt; font-weight: bold"
        Me.lblToBill.Text = "To Bill"
        Me.lblToBill.Top = 0!
        Me.lblToBill.Width = 9.9375!
        '
        'lblOtherActions
        '
        Me.lblOtherActions.Height = 0.148!
        Me.lblOtherActions.HyperLink = Nothing
        Me.lblOtherActions.Left = 0!
        Me.lblOtherActions.Name = "lblOtherActions"
        Me.lblOtherActions.Style = "background-color: LightGrey; font-size: 8.25pt; font-weight: bold"
        Me.lblOtherActions.Text = "Other Actions"
        Me.lblOtherActions.Top = 0.4895834!
        Me.lblOtherActions.Width = 9.958333!
        '
        'srOtherActions
        '
        Me.srOtherActions.CloseBorder = False
        Me.srOtherActions.Height = 0.05208333!
        Me.srOtherActions.Left = 0.01041667!
        Me.srOtherActions.Name = "srOtherActions"
        Me.srOtherActions.Report = Nothing
        Me.srOtherActions.Top = 0.7083333!
        Me.srOtherActions.Width = 10.1875!
        '
        'srToBillItem
        '
        Me.srToBillItem.CloseBorder = False
        Me.srToBillItem.Height = 0.05208333!
        Me.srToBillItem.Left = 0.01041667!
        Me.srToBillItem.Name = "srToBillItem"
        Me.srToBillItem.Report = Nothing
        Me.srToBillItem.Top = 0.3854167!
        Me.srToBillItem.Width = 9.947917!
        '
        'srFF
        '
        Me.srFF.CloseBorder = False
        Me.srFF.Height = 0.04166669!
        Me.srFF.Left = 0!
        Me.srFF.Name = "srFF"
        Me.srFF.Report = Nothing
        Me.srFF.Top = 0.21875!
        Me.srFF.Width = 9.958333!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeader, Me.txtConditions})
        Me.PageHeader.Height = 0.3125!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblHeader
        '
        Me.lblHeader.Height = 0.25!
        Me.lblHeader.HyperLink = Nothing
        Me.lblHeader.Left = 0!
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Style = "font-size: 12pt; font-weight: bold"
        Me.lblHeader.Text = "Billing Worksheet"
        Me.lblHeader.Top = 0.03125!
        Me.lblHeader.Width = 2.25!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.25!
        Me.txtConditions.Left = 2.40625!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.03125!
        Me.txtConditions.Width = 7.46875!
        '
        'lblRetainer
        '
        Me.lblRetainer.Height = 0.156!
        Me.lblRetainer.HyperLink = Nothing
        Me.lblRetainer.Left = 0!
        Me.lblRetainer.Name = "lblRetainer"
        Me.lblRetainer.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblRetainer.Text = "Retainer"
        Me.lblRetainer.Top = 0.7916667!
        Me.lblRetainer.Width = 1.041667!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 4.1875!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 4.90625!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 3.78125!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 4.65625!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 7.65625!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtID, Me.txtCustomerName, Me.txtProjectName, Me.txtApprover, Me.lblID, Me.lblCustomerName, Me.lblProjectName, Me.lblApprover, Me.txtRetainer, Me.lblRetainerAmount, Me.txtRetainerAmount, Me.lblWorkSheetComment, Me.txtWorkSheetComment, Me.lblRetainer})
        Me.GroupHeader1.DataField = "BillingID"
        Me.GroupHeader1.Height = 1.280555!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtID
        '
        Me.txtID.DataField = "BillingID"
        Me.txtID.Height = 0.15625!
        Me.txtID.Left = 1.125!
        Me.txtID.Name = "txtID"
        Me.txtID.OutputFormat = resources.GetString("txtID.OutputFormat")
        Me.txtID.Style = "font-size: 8.25pt; font-weight: bold; text-align: left; ddo-char-set: 0"
        Me.txtID.Text = Nothing
        Me.txtID.Top = 0!
        Me.txtID.Width = 8.385417!
        '
        'txtCustomerName
        '
        Me.txtCustomerName.DataField = "ClientFullName"
        Me.txtCustomerName.Height = 0.15625!
        Me.txtCustomerName.Left = 1.125!
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.OutputFormat = resources.GetString("txtCustomerName.OutputFormat")
        Me.txtCustomerName.Style = "font-size: 8.25pt; font-weight: bold; text-align: left; ddo-char-set: 0"
        Me.txtCustomerName.Text = Nothing
        Me.txtCustomerName.Top = 0.15625!
        Me.txtCustomerName.Width = 8.385417!
        '
        'txtProjectName
        '
        Me.txtProjectName.CanGrow = False
        Me.txtProjectName.DataField = "ProjectFullName"
        Me.txtProjectName.Height = 0.15625!
        Me.txtProjectName.Left = 1.125!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.OutputFormat = resources.GetString("txtProjectName.OutputFormat")
        Me.txtProjectName.Style = "font-size: 8.25pt; font-weight: bold; text-align: left; ddo-char-set: 0"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.3125!
        Me.txtProjectName.Width = 8.385417!
        '
        'txtApprover
        '
        Me.txtApprover.DataField = "ApproverFullName"
        Me.txtApprover.Height = 0.15625!
        Me.txtApprover.Left = 1.125!
        Me.txtApprover.Name = "txtApprover"
        Me.txtApprover.Style = "font-size: 8.25pt; font-weight: bold; text-align: left; ddo-char-set: 0"
        Me.txtApprover.Text = Nothing
        Me.txtApprover.Top = 0.46875!
        Me.txtApprover.Width = 8.385417!
        '
        'lblID
        '
        Me.lblID.Height = 0.15625!
        Me.lblID.HyperLink = Nothing
        Me.lblID.Left = 0!
        Me.lblID.Name = "lblID"
        Me.lblID.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblID.Text = "ID"
        Me.lblID.Top = 0!
        Me.lblID.Width = 1.03125!
        '
        'lblCustomerName
        '
        Me.lblCustomerName.Height = 0.15625!
        Me.lblCustomerName.HyperLink = Nothing
        Me.lblCustomerName.Left = 0!
        Me.lblCustomerName.Name = "lblCustomerName"
        Me.lblCustomerName.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblCustomerName.Text = "Client"
        Me.lblCustomerName.Top = 0.15625!
        Me.lblCustomerName.Width = 1.03125!
        '
        'lblProjectName
        '
        Me.lblProjectName.Height = 0.15625!
        Me.lblProjectName.HyperLink = Nothing
        Me.lblProjectName.Left = 0!
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblProjectName.Text = "Project"
        Me.lblProjectName.Top = 0.3125!
        Me.lblProjectName.Width = 1.03125!
        '
        'lblApprover
        '
        Me.lblApprover.Height = 0.15625!
        Me.lblApprover.HyperLink = Nothing
        Me.lblApprover.Left = 0!
        Me.lblApprover.Name = "lblApprover"
        Me.lblApprover.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblApprover.Text = "Approver"
        Me.lblApprover.Top = 0.46875!
        Me.lblApprover.Width = 1.03125!
        '
        'txtRetainer
        '
        Me.txtRetainer.Height = 0.156!
        Me.txtRetainer.Left = 1.135417!
        Me.txtRetainer.Name = "txtRetainer"
        Me.txtRetainer.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtRetainer.Text = Nothing
        Me.txtRetainer.Top = 0.7916667!
        Me.txtRetainer.Width = 8.375!
        '
        'lblRetainerAmount
        '
        Me.lblRetainerAmount.Height = 0.156!
        Me.lblRetainerAmount.HyperLink = Nothing
        Me.lblRetainerAmount.Left = 0!
        Me.lblRetainerAmount.Name = "lblRetainerAmount"
        Me.lblRetainerAmount.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblRetainerAmount.Text = "Retainer Amount"
        Me.lblRetainerAmount.Top = 0.625!
        Me.lblRetainerAmount.Width = 1.0!
        '
        'txtRetainerAmount
        '
        Me.txtRetainerAmount.Height = 0.156!
        Me.txtRetainerAmount.Left = 1.125!
        Me.txtRetainerAmount.Name = "txtRetainerAmount"
        Me.txtRetainerAmount.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtRetainerAmount.Text = Nothing
        Me.txtRetainerAmount.Top = 0.625!
        Me.txtRetainerAmount.Width = 8.40625!
        '
        'lblWorkSheetComment
        '
        Me.lblWorkSheetComment.Height = 0.156!
        Me.lblWorkSheetComment.HyperLink = Nothing
        Me.lblWorkSheetComment.Left = 0.01!
        Me.lblWorkSheetComment.Name = "lblWorkSheetComment"
        Me.lblWorkSheetComment.Style = "font-size: 8.25pt; font-weight: bold"
        Me.lblWorkSheetComment.Text = "Worksheet Comments: "
        Me.lblWorkSheetComment.Top = 1.093!
        Me.lblWorkSheetComment.Width = 1.302!
        '
        'txtWorkSheetComment
        '
        Me.txtWorkSheetComment.DataField = "WorkSheetComment"
        Me.txtWorkSheetComment.Height = 0.156!
        Me.txtWorkSheetComment.Left = 1.312!
        Me.txtWorkSheetComment.Name = "txtWorkSheetComment"
        Me.txtWorkSheetComment.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtWorkSheetComment.Text = Nothing
        Me.txtWorkSheetComment.Top = 1.093!
        Me.txtWorkSheetComment.Width = 8.375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label20, Me.txtGdTotalNet, Me.txtGdTotalGross})
        Me.GroupFooter1.Height = 0.2597222!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'Label20
        '
        Me.Label20.Height = 0.125!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 1.875!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label20.Text = "Grand Total"
        Me.Label20.Top = 0.0625!
        Me.Label20.Width = 1.1875!
        '
        'txtGdTotalNet
        '
        Me.txtGdTotalNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGdTotalNet.DataField = "TotalCost"
        Me.txtGdTotalNet.Height = 0.2!
        Me.txtGdTotalNet.Left = 3.489583!
        Me.txtGdTotalNet.Name = "txtGdTotalNet"
        Me.txtGdTotalNet.OutputFormat = resources.GetString("txtGdTotalNet.OutputFormat")
        Me.txtGdTotalNet.Style = "font-size: 7pt; text-align: right"
        Me.txtGdTotalNet.Text = Nothing
        Me.txtGdTotalNet.Top = 0!
        Me.txtGdTotalNet.Width = 0.6979167!
        '
        'txtGdTotalGross
        '
        Me.txtGdTotalGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
        Me.txtGdTotalGross.DataField = "BillableCost"
        Me.txtGdTotalGross.Height = 0.2!
        Me.txtGdTotalGross.Left = 4.1875!
        Me.txtGdTotalGross.Name = "txtGdTotalGross"
        Me.txtGdTotalGross.OutputFormat = resources.GetString("txtGdTotalGross.OutputFormat")
        Me.txtGdTotalGross.Style = "font-size: 7pt; text-align: right"
        Me.txtGdTotalGross.Text = Nothing
        Me.txtGdTotalGross.Top = 0!
        Me.txtGdTotalGross.Width = 0.7708333!
        '
        'rptBillingWorksheets
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight" & 
            ": bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "" & 
            "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & 
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" & 
            "2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight" & 
            ": bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "" & 
            "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOtherActions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRetainer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustomerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprover, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustomerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblApprover, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRetainer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRetainerAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRetainerAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblWorkSheetComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWorkSheetComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGdTotalNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGdTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Handles ReportStart but does no work. All per-group setup happens in the GroupHeader1 and
    ''' Detail Format events.
    ''' </summary>
    Private Sub rptBillingWorksheets_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

    End Sub
    ''' <summary>
    ''' Attaches the subreports for the current group in a fixed order: fixed-fee, then the to-bill
    ''' view for iDisplayMode, then expenses, then other actions. Each summary query gets the same
    ''' project and billing keys. When its query is not populated or its filter leaves no rows, a
    ''' slot is hidden instead of filled.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sList As String
        Dim dvDetail As DataView
        Dim dvTitleSummary As DataView
        Dim rowTitleSummary As DataRowView
        Dim dvServiceSummary As DataView
        Dim rowServiceSummary As DataRowView
        Dim dvExpenseSummary As DataView
        Dim rowExpenseSummary As DataRowView
        Dim dvTaskSummary As DataView
        Dim rowTaskSummary As DataRowView
        Dim srDetailTitle As rptBillingWorksheetTitle
        Dim srDetailTask As rptBillingWorksheetTask
        Dim srDetailService As rptBillingWorksheetService
        Dim srDetailItem As rptBillingWorksheetItem
        Dim srDetailFF As rptBillingWorksheetFF
        Dim srDetailActions As rptBillingWorksheetDetail

        ' Method 3 is a retainer, and GroupHeader1_Format already hides the Detail section for it.
        ' Leaving here avoids running the summary queries for a section that never prints.
        If miBillingMethod = 3 Then Exit Sub

        ' The fixed-fee subreport takes its values from the fields set in GroupHeader1_Format.
        ' That method must therefore have run for this group before this point.
        If miBillingMethod = 2 Then
            ' A fresh subreport object is built on each call and given this group's fixed-fee
            ' values through its public fields, before it is assigned to the slot.
            srDetailFF = New rptBillingWorksheetFF
            ' The culture is passed on so that the subreport formats numbers the same way as this
            ' report. The other subreports below receive it too.
            srDetailFF.culture = Me.culture
            srDetailFF.mlBillingKey = mlBillingKey
            srDetailFF.mlProjectKey = mlProjectKey
            srDetailFF.mlEstimateKey = mlEstimateKey
            srDetailFF.miFixedFeeCalcMethod = miFixedFeeCalcMethod
            srDetailFF.miFixedFeeDisplay = miFixedFeeDisplay
            srDetailFF.msEstimate = msEstimate
            srDetailFF.mdFFTotal = mdFFTotal
            srFF.Visible = True
            srFF.Report = srDetailFF
        Else
            srFF.Visible = False
        End If

        ' Only one of the three to-bill views runs. Each of them ends by either filling or hiding
        ' srToBillTaskService.
        If iDisplayMode = 1 Then
            'to bill task 
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            ' The task summary comes back as a DataView over a table whose columns the loop below
            ' extends and fills.
            dvTaskSummary = d.ExecuteDataView("sptBillingGetTaskSummary")
            If d.Populated Then
                ' These columns are added to the table that comes back from the query. They are
                ' filled row by row below and then rolled up.
                dvTaskSummary.Table.Columns.Add("AmountBilled", Type.GetType("System.Double"))
                dvTaskSummary.Table.Columns.Add("AmountToBeBilled", Type.GetType("System.Double"))
                dvTaskSummary.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                dvTaskSummary.Table.Columns.Add("AmountOnBW", Type.GetType("System.Double"))
                'For each row we create a column called 'Amount Billed', 'Amount To Be Billed', and 'Total' that does not exist in the SPROC.
                For Each rowTaskSummary In dvTaskSummary
                    'calculate Amount  Billed
                    rowTaskSummary.Item("AmountBilled") = OverrideNull(rowTaskSummary.Item("ActualLaborBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("ExpReceiptAmtBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("MiscCostAmtBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("OpenPOAmtBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("VoucherAmtBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("AmountBilledNoDetail"), 0.0, 2)

                    'calculate Amount To Be Billed
                    rowTaskSummary.Item("AmountToBeBilled") = OverrideNull(rowTaskSummary.Item("LaborToBeBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("ExpReceiptToBeBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("MiscCostToBeBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("OpenPOToBeBilled"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("VoucherToBeBilled"), 0.0, 2)

                    'calculate Variance
                    rowTaskSummary.Item("AmountVariance") = OverrideNull(rowTaskSummary.Item("EstLabor"), 0.0, 2) + _
                                    OverrideNull(rowTaskSummary.Item("ApprovedCOLabor"), 0.0, 2) + _
                                    OverrideNull(rowTaskSummary.Item("EstExpenses"), 0.0, 2) + _
                                    OverrideNull(rowTaskSummary.Item("ApprovedCOExpense"), 0.0, 2) - _
                                    OverrideNull(rowTaskSummary.Item("AmountBilled"), 0.0, 2) - _
                                    OverrideNull(rowTaskSummary.Item("AmountToBeBilled"), 0.0, 2)

                    'calculate Amount On BW 
                    rowTaskSummary.Item("AmountOnBW") = OverrideNull(rowTaskSummary.Item("LaborOnBW"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("ExpReceiptOnBW"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("MiscCostOnBW"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("OpenPOOnBW"), 0.0, 2) + _
                    OverrideNull(rowTaskSummary.Item("VoucherOnBW"), 0.0, 2)

                Next rowTaskSummary

                'roll up summary tasks and amounts
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "EstHours")
                ' These roll-ups run after the per-row loop, because AmountBilled,
                ' AmountToBeBilled, AmountVariance and AmountOnBW are computed columns that are
                ' rolled up here. A new numeric column only reaches summary tasks if it is also
                ' listed here.
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "ApprovedCOHours")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "EstLabor")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "EstExpenses")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "ApprovedCOLabor")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "ApprovedCOExpense")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "ActHours")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "ActualLabor")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "OpenPOAmt")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "MiscCostAmt")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "ExpReceiptAmt")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "VoucherAmt")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "AmountBilled")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "AmountToBeBilled")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "AmountVariance")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "AmountNotSelected")
                Call RollupValues(dvTaskSummary, "TaskKey", "SummaryTaskKey", "AmountOnBW")
                ' Sorting by ProjectOrder happens after the rollup, so summary tasks and their
                ' children print in project order with their rolled-up totals.
                dvTaskSummary.Sort = "ProjectOrder"

                ' Rows with TaskKey = -1 are kept only when some budget, actual or billed amount is
                ' present. Every row with TaskKey > -1 is kept. isnull turns DBNull into 0.0 so that
                ' the comparisons stay valid.
                dvTaskSummary.RowFilter = " ( TaskKey = -1 And (" & _
                                    "isnull(AmountBilled, 0.0) <> 0.0 " & _
                                    "Or isnull(EstLabor, 0.0) > 0.0 " & _
                                    "OR isnull(EstExpenses, 0.0) > 0.0 " & _
                                    "Or isnull(ApprovedCOLabor, 0.0) > 0.0 " & _
                                    "Or isnull(ApprovedCOExpense, 0.0) > 0.0 " & _
                                    "Or isnull(ActualLabor, 0.0) <> 0.0 " & _
                                    "OR isnull(ExpReceiptAmt, 0.0) <> 0.0 " & _
                                    "Or isnull(MiscCostAmt, 0.0) <> 0.0 " & _
                                    "Or isnull(OpenPOAmt, 0.0) <> 0.0 " & _
                                    "Or isnull(VoucherAmt, 0.0) <> 0.0 " & _
                                    "))  Or (TaskKey > -1) "


                ' The task subreport is hidden when no row passes the filter, so an empty grid is
                ' never printed.
                If dvTaskSummary.Count > 0 Then
                    ' The task subreport receives the billing key, the changes-only flag and the
                    ' Bill flag along with the filtered view.
                    srDetailTask = New rptBillingWorksheetTask
                    srDetailTask.culture = culture
                    srDetailTask.mlBillingKey = mlBillingKey
                    srDetailTask.iChangesOnly = iChangesOnly
                    srDetailTask.iBill = iBill

                    ' The view passed here already has the RowFilter and Sort applied, so the
                    ' subreport sees only the rows that passed the filter, in ProjectOrder.
                    srDetailTask.DataSource = dvTaskSummary
                    srToBillTaskService.Visible = True
                    srToBillTaskService.Report = srDetailTask
                Else
                    srToBillTaskService.Visible = False
                End If
            Else
                srToBillTaskService.Visible = False
            End If

        ElseIf iDisplayMode = 2 Then
            'to bill service 
            d.RemoveParameters(False)
            ' The service view uses the same two parameters as the task view. Only the procedure
            ' and the computed columns differ.
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            dvServiceSummary = d.ExecuteDataView("sptBillingGetServiceSummary")

            If d.Populated Then
                ' These three columns are filled in the loop below. AmountBilled and
                ' AmountToBeBilled are read from the procedure's own result.
                dvServiceSummary.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
                dvServiceSummary.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
                dvServiceSummary.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                'For each row we create a column called 'Estmated Hours' that does not exist in the SPROC.
                For Each rowServiceSummary In dvServiceSummary
                    ' The estimate includes approved changes. For example, BudgetHrs 40 + COHrs 8
                    ' gives EstimatedHours 48.
                    rowServiceSummary.Item("EstimatedHours") = OverrideNull(rowServiceSummary.Item("BudgetHrs"), 0.0, 2) + OverrideNull(rowServiceSummary.Item("COHrs"), 0.0, 2)
                    ' With BudgetAmt 1000 and COAmt 200, EstimatedLabor is 1200, which is the
                    ' figure the variance example below starts from.
                    rowServiceSummary.Item("EstimatedLabor") = OverrideNull(rowServiceSummary.Item("BudgetAmt"), 0.0, 2) + OverrideNull(rowServiceSummary.Item("COAmt"), 0.0, 2)

                    ' This reads the EstimatedLabor value set on the line above, so that
                    ' assignment must come first. For example, 1200 - 700 billed - 300 to be
                    ' billed gives a variance of 200.
                    rowServiceSummary.Item("AmountVariance") = OverrideNull(rowServiceSummary.Item("EstimatedLabor"), 0.0, 2) - _
                                    OverrideNull(rowServiceSummary.Item("AmountBilled"), 0.0, 2) - _
                                    OverrideNull(rowServiceSummary.Item("AmountToBeBilled"), 0.0, 2)
                Next rowServiceSummary
                ' The filter refers to the columns computed in the loop, so it is applied only
                ' after the loop has filled them. Rows with no estimate, actuals, billing or
                ' pending amounts are dropped.
                dvServiceSummary.RowFilter = "EstimatedHours > 0.0 OR EstimatedLabor > 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0"
                ' Services are listed alphabetically by Description once the filter has been
                ' applied.
                dvServiceSummary.Sort = "Description"

                If dvServiceSummary.Count > 0 Then
                    ' Set up like the task subreport, except that the data is the filtered service
                    ' view.
                    srDetailService = New rptBillingWorksheetService
                    srDetailService.culture = culture
                    srDetailService.mlBillingKey = mlBillingKey
                    srDetailService.iChangesOnly = iChangesOnly
                    srDetailService.iBill = iBill
                    srDetailService.DataSource = dvServiceSummary
                    srToBillTaskService.Visible = True
                    srToBillTaskService.Report = srDetailService
                Else
                    srToBillTaskService.Visible = False
                End If
            Else
                ' The service subreport is also hidden when the stored procedure returns no rows.
                srToBillTaskService.Visible = False
            End If
        Else

            'to bill title
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            ' The title view is the fallback. It runs when iDisplayMode is neither 1 nor 2, which
            ' includes the default value 0.
            dvTitleSummary = d.ExecuteDataView("sptBillingGetTitleSummary")

            If d.Populated Then
                dvTitleSummary.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
                dvTitleSummary.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
                dvTitleSummary.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                'For each row we create a column called 'Estmated Hours' that does not exist in the SPROC.
                For Each rowTitleSummary In dvTitleSummary
                    ' This is computed the same way as in the service view. For example, BudgetAmt
                    ' 500 + COAmt 100 gives EstimatedLabor 600.
                    rowTitleSummary.Item("EstimatedHours") = OverrideNull(rowTitleSummary.Item("BudgetHrs"), 0.0, 2) + OverrideNull(rowTitleSummary.Item("COHrs"), 0.0, 2)
                    rowTitleSummary.Item("EstimatedLabor") = OverrideNull(rowTitleSummary.Item("BudgetAmt"), 0.0, 2) + OverrideNull(rowTitleSummary.Item("COAmt"), 0.0, 2)

                    ' For example, EstimatedLabor 600 minus AmountBilled 450 minus
                    ' AmountToBeBilled 100 gives an AmountVariance of 50.
                    rowTitleSummary.Item("AmountVariance") = OverrideNull(rowTitleSummary.Item("EstimatedLabor"), 0.0, 2) - _
                                    OverrideNull(rowTitleSummary.Item("AmountBilled"), 0.0, 2) - _
                                    OverrideNull(rowTitleSummary.Item("AmountToBeBilled"), 0.0, 2)
                Next rowTitleSummary
                ' ActAmt, AmountBilled, AmountOnBW and AmountNotSelected are not added in this
                ' method, so the procedure's result has to supply them for this filter to
                ' evaluate.
                dvTitleSummary.RowFilter = "EstimatedHours > 0.0 OR EstimatedLabor > 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0"
                dvTitleSummary.Sort = "Description"

                If dvTitleSummary.Count > 0 Then
                    ' This follows the same pattern as the task and service branches, so
                    ' srToBillTaskService holds the title subreport when any rows remain.
                    srDetailTitle = New rptBillingWorksheetTitle
                    srDetailTitle.culture = culture
                    srDetailTitle.mlBillingKey = mlBillingKey
                    srDetailTitle.iChangesOnly = iChangesOnly
                    srDetailTitle.iBill = iBill
                    srDetailTitle.DataSource = dvTitleSummary
                    srToBillTaskService.Visible = True
                    srToBillTaskService.Report = srDetailTitle
                Else
                    srToBillTaskService.Visible = False
                End If
            Else
                srToBillTaskService.Visible = False
            End If
        End If

        'expense 
        d.RemoveParameters(False)
        ' The expense summary runs in all three display modes and fills its own slot,
        ' srToBillItem, independently of the to-bill view chosen above.
        d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        dvExpenseSummary = d.ExecuteDataView("sptBillingGetExpenseSummary")

        If d.Populated Then
            ' Only two columns are added here. Expenses have no hours, so there is no
            ' estimated-hours column.
            dvExpenseSummary.Table.Columns.Add("EstimatedExpenses", Type.GetType("System.Double"))
            dvExpenseSummary.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
            'For each row we create a column that does not exist in the SPROC.
            For Each rowExpenseSummary In dvExpenseSummary
                ' Expenses use BudgetAmt + COAmt only. For example, 250 + 50 gives
                ' EstimatedExpenses 300, and the variance below subtracts the billed and
                ' to-be-billed amounts from that.
                rowExpenseSummary.Item("EstimatedExpenses") = OverrideNull(rowExpenseSummary.Item("BudgetAmt"), 0.0, 2) + OverrideNull(rowExpenseSummary.Item("COAmt"), 0.0, 2)

                'calculate variance
                rowExpenseSummary.Item("AmountVariance") = OverrideNull(rowExpenseSummary.Item("EstimatedExpenses"), 0.0, 2) - _
                                OverrideNull(rowExpenseSummary.Item("AmountBilled"), 0.0, 2) - _
                                OverrideNull(rowExpenseSummary.Item("AmountToBeBilled"), 0.0, 2)
            Next rowExpenseSummary
            ' This must follow the loop, because EstimatedExpenses exists only after it has run.
            dvExpenseSummary.RowFilter = "EstimatedExpenses > 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0"
            ' Expense rows are listed by ItemName once the filter has been applied.
            dvExpenseSummary.Sort = "ItemName"

            If dvExpenseSummary.Count > 0 Then
                ' The expense subreport receives the same key and flags as the to-bill subreports.
                srDetailItem = New rptBillingWorksheetItem
                srDetailItem.culture = culture
                srDetailItem.mlBillingKey = mlBillingKey
                srDetailItem.iChangesOnly = iChangesOnly
                srDetailItem.iBill = iBill
                srDetailItem.DataSource = dvExpenseSummary
                srToBillItem.Visible = True
                srToBillItem.Report = srDetailItem
            Else
                srToBillItem.Visible = False
            End If
        Else
            srToBillItem.Visible = False
        End If

        d.RemoveParameters(False)
        ' The other-actions list is plain text SQL rather than a stored procedure, so the
        ' parameters are cleared and none are added.
        sList = BuildSQL()
        ' The text overload of ExecuteDataView runs the statement from BuildSQL as is, with the
        ' billing key and action codes already written into it.
        dvDetail = d.ExecuteDataView(CommandType.Text, sList)
        If d.Populated Then
            ' Transactions are grouped by action description and listed by date within each
            ' action.
            dvDetail.Sort = "BillingActionDesc, TransactionDate"
            ' Unlike the to-bill subreports, this one gets no billing key or option flags. Its
            ' rows are decided entirely by the query, and mbToBillOnly is set to False.
            srDetailActions = New rptBillingWorksheetDetail
            srDetailActions.culture = culture
            srDetailActions.mbToBillOnly = False
            srDetailActions.DataSource = dvDetail
            srOtherActions.Visible = True
            srOtherActions.Report = srDetailActions
        Else
            srOtherActions.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Builds the query for the other-actions list. It uses the same action codes as
    ''' CalculateGrandTotals, except for Bill (1).
    ''' </summary>
    Private Function BuildSQL() As String
        ' The statement is assembled as plain text. Every value in it is either a number or a
        ' fixed fragment chosen by the flags.
        Dim sb As New Text.StringBuilder()
        Dim sBillingActions As String

        ' All columns are selected, so the view must include BillingActionDesc and TransactionDate
        ' for the sort that Detail_Format applies to this result.
        sb.Append("select * from vBillingGetTransactions")
        ' The Long key is concatenated as a bare number. For example, key 1234 gives "where
        ' BillingKey = 1234".
        sb.Append(" where BillingKey = " & mlBillingKey)

        ' The -1 seed keeps the IN list from being empty when no flag is set, and lets every flag
        ' append with a leading comma. For example, with iMarkAsBilled and iTransfers set the list
        ' is "IN (-1,2,5)".
        sBillingActions = "-1"
        If iMarkAsBilled = 1 Then sBillingActions = sBillingActions & ",2"
        ' Write-off uses action code 0. The codes are appended in flag order rather than numeric
        ' order, which does not matter inside IN.
        If iWriteOff = 1 Then sBillingActions = sBillingActions & ",0"
        If iMarkOnHold = 1 Then sBillingActions = sBillingActions & ",3"
        If iMarkAsBillable = 1 Then sBillingActions = sBillingActions & ",4"
        If iTransfers = 1 Then sBillingActions = sBillingActions & ",5"
        If iDoNotBill = 1 Then sBillingActions = sBillingActions & ",7"
        ' When no flag is set the clause is "IN (-1)", so only transactions with action -1 can
        ' match.
        sb.Append(" AND BillingAction IN (" & sBillingActions & ") ")

        ' This applies the same changes-only condition that CalculateGrandTotals uses, so the
        ' listed transactions and the footer totals share it.
        If iChangesOnly = 1 Then
            sb.Append(" AND EditorKey IS NOT NULL ")
        End If

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Sums TotalCost and BillableCost for this billing key over the selected actions, and includes
    ''' Bill (1) when iBill is 1. The result fills the footer text boxes.
    ''' </summary>
    Private Sub CalculateGrandTotals()
        ' Called from GroupHeader1_Format only for method 1, after mlBillingKey has been set for
        ' the group. Its results go straight into the footer text boxes.
        Dim sb As New Text.StringBuilder()
        Dim sBillingActions As String
        Dim dv As DataView

        ' Both totals are reset first so that a query returning no rows prints 0 rather than the
        ' previous group's totals.
        mdGdTotalNet = 0
        mdGdTotalGross = 0

        ' An aggregate with no GROUP BY returns exactly one row, so the code below reads row 0
        ' without checking the row count.
        sb.Append("select SUM(TotalCost) as TotalCost, SUM(BillableCost) as BillableCost from vBillingGetTransactions")
        sb.Append(" where BillingKey = " & mlBillingKey)

        ' This filter matches BuildSQL plus code 1. For example, with iBill and iWriteOff set the
        ' clause becomes "IN (-1,1,0)".
        sBillingActions = "-1"
        If iBill = 1 Then sBillingActions = sBillingActions & ",1"
        If iMarkAsBilled = 1 Then sBillingActions = sBillingActions & ",2"
        If iWriteOff = 1 Then sBillingActions = sBillingActions & ",0"
        If iMarkOnHold = 1 Then sBillingActions = sBillingActions & ",3"
        If iMarkAsBillable = 1 Then sBillingActions = sBillingActions & ",4"
        If iTransfers = 1 Then sBillingActions = sBillingActions & ",5"
        If iDoNotBill = 1 Then sBillingActions = sBillingActions & ",7"
        sb.Append(" AND BillingAction IN (" & sBillingActions & ") ")

        If iChangesOnly = 1 Then
            sb.Append(" AND EditorKey IS NOT NULL ")
        End If

        ' Parameters left from the previous stored-procedure call are cleared. This statement
        ' carries its values inline and adds none.
        d.RemoveParameters(False)

        dv = d.ExecuteDataView(CommandType.Text, sb.ToString())
        If d.Populated Then
            ' SUM returns NULL when no rows match, and OverrideNull maps that to 0.
            mdGdTotalNet = OverrideNull(dv.Item(0).Item("TotalCost"), 0.0, 2)
            mdGdTotalGross = OverrideNull(dv.Item(0).Item("BillableCost"), 0.0, 2)
        End If

        ' The values are assigned during the group header's Format, so they are in place before
        ' this group's footer prints.
        txtGdTotalNet.Value = mdGdTotalNet
        txtGdTotalGross.Value = mdGdTotalGross

    End Sub

    ''' <summary>
    ''' Runs for each new BillingID. The keys, billing method and fixed-fee values set here are read
    ''' later by Detail_Format and CalculateGrandTotals.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

        Dim dRetainerAmount As Double
        Dim sRetainer As String = ""
        Dim lEntityKey As Long
        Dim row As DataRow

        ' Null fields become 0 through OverrideNull. A group with a null key therefore runs its
        ' queries with key 0.
        txtID.Value = OverrideNull(Me.Fields.Item("BillingID").Value, 0)
        mlBillingKey = OverrideNull(Me.Fields.Item("BillingKey").Value, 0)
        mlProjectKey = OverrideNull(Me.Fields.Item("ProjectKey").Value, 0)
        ' A null method becomes 0. That matches no Case branch below and does not show the footer.
        miBillingMethod = OverrideNull(Me.Fields.Item("BillingMethod").Value, 0)
        dRetainerAmount = OverrideNull(Me.Fields.Item("RetainerAmount").Value, 0.0, 2)
        ' EntityKey is used only in the method-3 branch, where it is sent as the retainer key.
        lEntityKey = OverrideNull(Me.Fields.Item("EntityKey").Value, 0)
        ' FixedFeeDisplay defaults to 1, not 0, when the field is null.
        miFixedFeeDisplay = OverrideNull(Me.Fields.Item("FixedFeeDisplay").Value, 1)
        miFixedFeeCalcMethod = OverrideNull(Me.Fields.Item("FixedFeeCalcMethod").Value, 0)
        mdFFTotal = OverrideNull(Me.Fields.Item("FFTotal").Value, 0.0, 2)
        ' Control visibility stays as set from one group to the next. This is why methods 1 and 2
        ' explicitly hide the retainer controls and show Detail again after a method-3 group.
        Select Case miBillingMethod
            ' Method 1 shows the project line and Detail, hides every retainer control, and is the
            ' only method that shows the grand-total footer further down.
            Case 1
                lblProjectName.Visible = True
                txtProjectName.Visible = True
                Detail.Visible = True
                lblRetainer.Visible = False
                txtRetainer.Visible = False
                lblRetainerAmount.Visible = False
                txtRetainerAmount.Visible = False
            ' Method 2 sets the same visibility as method 1, and additionally resolves the
            ' estimate name for the fixed-fee subreport.
            Case 2
                lblProjectName.Visible = True
                txtProjectName.Visible = True
                Detail.Visible = True
                lblRetainer.Visible = False
                txtRetainer.Visible = False
                lblRetainerAmount.Visible = False
                txtRetainerAmount.Visible = False
                ' EstimateKey is read only for method 2. Other methods leave mlEstimateKey and
                ' msEstimate unchanged, and only the fixed-fee subreport uses them.
                mlEstimateKey = OverrideNull(Me.Fields.Item("EstimateKey").Value, 0)
                ' A key of 0 or less means no single estimate, so "All" is shown instead of a
                ' looked-up name.
                If mlEstimateKey > 0 Then
                    ' The estimate lookup reuses the shared DAL, so its parameters are cleared
                    ' first, like every other query in this class.
                    d.RemoveParameters(False)
                    d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
                    ' The name is cleared before the lookup so that a missing row leaves it empty
                    ' rather than holding the previous group's name.
                    msEstimate = ""
                    row = d.ExecuteDataRow("sptEstimateGet")
                    If Not row Is Nothing Then
                        msEstimate = OverrideNull(row.Item("EstimateName"), "")
                    End If
                Else
                    msEstimate = "All"
                End If
            Case 3
                ' The retainer lookup also runs on the shared DAL and clears leftover parameters
                ' first.
                d.RemoveParameters(False)
                ' For a retainer, EntityKey holds the retainer key.
                d.AddParameter("@RetainerKey", lEntityKey, 0, 0)

                ' When sptRetainerGet returns no row, sRetainer keeps its initial empty string and
                ' the retainer line prints blank.
                row = d.ExecuteDataRow("sptRetainerGet")
                If Not row Is Nothing Then
                    sRetainer = OverrideNull(row.Item("Title"), "")
                End If

                lblProjectName.Visible = False
                txtProjectName.Visible = False
                ' Hiding Detail here is what pairs with the early exit at the top of Detail_Format
                ' for method 3.
                Detail.Visible = False
                ' The project row is hidden for retainers, so the retainer line moves up into its
                ' place.
                lblRetainer.Top = lblProjectName.Top
                ' These Top changes remain for later groups. That has no effect there, because
                ' methods 1 and 2 hide both retainer controls.
                txtRetainer.Top = txtProjectName.Top
                lblRetainer.Visible = True
                txtRetainer.Visible = True
                txtRetainer.Text = sRetainer
                lblRetainerAmount.Visible = True
                txtRetainerAmount.Visible = True
                ' The amount is always shown with 2 decimals in the report's culture.
                txtRetainerAmount.Text = FormatNumber(dRetainerAmount, culture, 2)

        End Select

        ' Only method 1 shows the grand-total footer, so the totals query runs only for that
        ' method.
        If miBillingMethod = 1 Then
            ' The footer is shown and filled only for method 1. Every other method, including an
            ' unmatched one, hides it.
            GroupFooter1.Visible = True
            Call CalculateGrandTotals()
        Else
            GroupFooter1.Visible = False
        End If
        ' The label and text are hidden when the comment is null or empty, so that no empty
        ' caption prints.
        msWorksheetComments = OverrideNull(Me.Fields.Item("WorksheetComment").Value, "")
        ' A null comment becomes an empty string through OverrideNull, so both the null case and
        ' the empty case take the hiding branch.
        If msWorksheetComments <> "" Then
            lblWorkSheetComment.Visible = True
            txtWorkSheetComment.Visible = True
        Else
            lblWorkSheetComment.Visible = False
            txtWorkSheetComment.Visible = False
        End If

    End Sub

End Class
End Namespace
