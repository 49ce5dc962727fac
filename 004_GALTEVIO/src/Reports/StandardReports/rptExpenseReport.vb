' Prints an expense report grouped by envelope. Each envelope gets a header with the employee and
' approver names, one detail row per expense line, and a footer with subtotals, an expense-type
' summary subreport and an optional attachments subreport. ReportStart runs once and fixes the
' shared state the later handlers read: the sales tax switch from the company preference row, the
' quantity and unit cost formats, and the currency ID. Detail_Format reads the tax switch for
' every row. EnvelopeFooter_Format runs two stored procedures keyed by the current envelope and
' checks the user's rights. The logo, decimal places, removal flag and userKey must all be
' assigned before the report runs.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Html
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptExpenseReport
    Inherits ActiveReportBase

    ''' <summary>
    ''' Passed to setLogo together with Image1 in ReportStart, so only a value assigned before the
    ''' run is printed.
    ''' </summary>
    Public msGLCompanyLogo As String = String.Empty
    ''' <summary>
    ''' Used to build the rights check in each envelope footer, so it must be set before the report
    ''' runs.
    ''' </summary>
    Public userKey As Long = 0
    ''' <summary>
    ''' Assigned only in the constructor. It is read by the preference lookup in ReportStart and by
    ''' the Rights object built in every envelope footer.
    ''' </summary>
    Dim mlCompanyKey As Long
    ''' <summary>
    ''' Stays false unless ReportStart finds the preference equal to 1.
    ''' </summary>
    Dim useSalesTax As Boolean = False
    ''' <summary>
    ''' With the default of 2 and no setter call, unit cost prints as "#,##0.00", and quantity on
    ''' the next line does the same.
    ''' </summary>
    Dim miUnitCostDecimalPlaces As Integer = 2
    Dim miQtyDecimalPlaces As Integer = 2

    Dim WithEvents lblTotalTax As GrapeCity.ActiveReports.SectionReportModel.Label
    Dim WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Dim WithEvents lblTotalWithTax As GrapeCity.ActiveReports.SectionReportModel.Label
    Dim WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Overwritten in ReportStart from the CurrencyID field, so a value assigned before the run
    ''' does not survive. EnvelopeFooter_Format appends it to the total label only when it is not
    ''' empty.
    ''' </summary>
    Public msForeignCurrencyID As String = ""
    ''' <summary>
    ''' Attachments subreport at the foot of each envelope. Its report and visibility are set anew
    ''' in every EnvelopeFooter_Format call.
    ''' </summary>
    Dim WithEvents srDetail As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Dim WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Dim WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Dim WithEvents lblTotalWithoutTax As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' When true, ReportStart hands the whole report to removeCurrencyFormats after the numeric
    ''' formats are built.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean

    ''' <summary>
    ''' Read only in ReportStart, so it must be set before the report runs.
    ''' </summary>
    Public WriteOnly Property UnitCostDecimalPlaces() As Integer
        Set(ByVal Value As Integer)
            miUnitCostDecimalPlaces = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only in ReportStart, so it must be set before the report runs.
    ''' </summary>
    Public WriteOnly Property QtyDecimalPlaces() As Integer
        Set(ByVal Value As Integer)
            miQtyDecimalPlaces = Value
        End Set
    End Property

    ''' <summary>
    ''' The company key selects the preference row and the rights used later.
    ''' </summary>
    Public Sub New(ByVal CompanyKey As Long)

        ' InitializeComponent then creates every section and control. The company key is only
        ' stored here and is not read until ReportStart.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mlCompanyKey = CompanyKey
    End Sub

#Region "ActiveReports Designer generated code (User code not affected by code generator)"
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Breaks on ExpenseEnvelopeKey and repeats on each page. The footer subtotals name this
    ''' section in their SummaryGroup, so renaming it breaks those totals.
    ''' </summary>
    Private WithEvents Envelope As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents EnvelopeFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    'End of Designer generated Declarations

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' Its ImageData is Nothing at design time, and the picture is filled by setLogo in
    ''' ReportStart.
    ''' </summary>
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing

    Private lblExpenseReport As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblEnvelopeNumber As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private ProjectLabel As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private TaskIDLabel As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label11 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label12 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtUserName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no DataField. Detail_Format writes its text from the project number and name on every
    ''' row.
    ''' </summary>
    Private Project As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to the envelope key but hidden, so the key is present on each row without printing.
    ''' </summary>
    Private ExpenseEnvelopeKey As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private CheckBox1 As GrapeCity.ActiveReports.SectionReportModel.CheckBox = Nothing
    ''' <summary>
    ''' Subtotals ActualCost over the Envelope group as the total without tax. TextBox2 and TextBox3
    ''' subtotal the tax and the total with tax in the same way.
    ''' </summary>
    Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtApproverName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' The report is Nothing at design time. Each envelope footer either assigns a new summary
    ''' report or hides this control.
    ''' </summary>
    Private ExpenseTypeSummary As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private Line5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line6 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtUserSignature As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' PageCount with SummaryRunning set to All yields the running page number. txtPageCount below
    ''' has no running setting, so it shows the total page count.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Friend WithEvents txtVendorID As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' These four tax controls start hidden, and only Detail_Format can show them.
    ''' </summary>
    Private WithEvents txtSalesTax1Amount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSalesTax2Amount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSalesTax1ID As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSalesTax2ID As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
#End Region

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptExpenseReport))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ExpenseEnvelopeKey = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CheckBox1 = New GrapeCity.ActiveReports.SectionReportModel.CheckBox()
        Me.txtSalesTax1Amount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax1ID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2ID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblExpenseReport = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEnvelopeNumber = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Envelope = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TaskIDLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtUserName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVendorID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.EnvelopeFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtApproverName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalWithoutTax = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.ExpenseTypeSummary = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtUserSignature = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalTax = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalWithTax = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srDetail = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExpenseEnvelopeKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax1Amount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax1ID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2ID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblExpenseReport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEnvelopeNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskIDLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApproverName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalWithoutTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserSignature, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalWithTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field4, Me.Field5, Me.Field6, Me.Project, Me.TaskID, Me.Field9, Me.Field10, Me.Field11, Me.Field12, Me.Field17, Me.ExpenseEnvelopeKey, Me.CheckBox1, Me.txtSalesTax1Amount, Me.txtSalesTax2Amount, Me.txtSalesTax1ID, Me.txtSalesTax2ID})
        Me.Detail.Height = 0.4429167!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'Field4
        '
        Me.Field4.DataField = "ExpenseDate"
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 0.0625!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "font-size: 8pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field4.Text = "ExpenseDate"
        Me.Field4.Top = 0!
        Me.Field4.Width = 0.875!
        '
        'Field5
        '
        Me.Field5.DataField = "Description"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 0.9375!
        Me.Field5.Name = "Field5"
        Me.Field5.Style = "font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.Field5.Text = "Description"
        Me.Field5.Top = 0!
        Me.Field5.Width = 2.1045!
        '
        'Field6
        '
        Me.Field6.DataField = "ItemName"
        Me.Field6.Height = 0.1875!
        Me.Field6.Left = 3.042!
        Me.Field6.Name = "Field6"
        Me.Field6.Style = "font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.Field6.Text = "ItemName"
        Me.Field6.Top = 0!
        Me.Field6.Width = 1.25!
        '
        'Project
        '
        Me.Project.Height = 0.1875!
        Me.Project.Left = 4.292!
        Me.Project.Name = "Project"
        Me.Project.Style = "font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.Project.Text = Nothing
        Me.Project.Top = 0!
        Me.Project.Width = 1.583!
        '
        'TaskID
        '
        Me.TaskID.DataField = "TaskID"
        Me.TaskID.Height = 0.1875!
        Me.TaskID.Left = 5.875!
        Me.TaskID.Name = "TaskID"
        Me.TaskID.Style = "font-size: 8pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TaskID.Text = "TaskID"
        Me.TaskID.Top = 2.980232E-08!
        Me.TaskID.Width = 0.75!
        '
        'Field9
        '
        Me.Field9.DataField = "ActualQty"
        Me.Field9.Height = 0.1875!
        Me.Field9.Left = 7!
        Me.Field9.Name = "Field9"
        Me.Field9.OutputFormat = resources.GetString("Field9.OutputFormat")
        Me.Field9.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Field9.Text = "ActualQty"
        Me.Field9.Top = 2.980232E-08!
        Me.Field9.Width = 0.625!
        '
        'Field10
        '
        Me.Field10.DataField = "ActualUnitCost"
        Me.Field10.Height = 0.1875!
        Me.Field10.Left = 7.625!
        Me.Field10.Name = "Field10"
        Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
        Me.Field10.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Field10.Text = "ActualUnitCost"
        Me.Field10.Top = 2.980232E-08!
        Me.Field10.Width = 0.625!
        '
        'Field11
        '
        Me.Field11.DataField = "ActualCost"
        Me.Field11.Height = 0.1875!
        Me.Field11.Left = 8.25!
        Me.Field11.Name = "Field11"
        Me.Field11.OutputFormat = resources.GetString("Field11.OutputFormat")
        Me.Field11.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Field11.Text = "ActualCost"
        Me.Field11.Top = 2.980232E-08!
        Me.Field11.Width = 0.625!
        '
        'Field12
        '
        Me.Field12.CanShrink = True
        Me.Field12.DataField = "Comments"
        Me.Field12.Height = 0.1875!
        Me.Field12.Left = 0.9375!
        Me.Field12.Name = "Field12"
        Me.Field12.Style = "font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.Field12.Text = "Comments"
        Me.Field12.Top = 0.21875!
        Me.Field12.Width = 5.6875!
        '
        'Field17
        '
        Me.Field17.DataField = "TotalAmountWithTax"
        Me.Field17.Height = 0.1875!
        Me.Field17.Left = 8.875!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
        Me.Field17.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Field17.Text = "TotalAmountWithTax"
        Me.Field17.Top = 0!
        Me.Field17.Width = 0.9059992!
        '
        'ExpenseEnvelopeKey
        '
        Me.ExpenseEnvelopeKey.DataField = "ExpenseEnvelopeKey"
        Me.ExpenseEnvelopeKey.Height = 0.15625!
        Me.ExpenseEnvelopeKey.Left = 0.06199998!
        Me.ExpenseEnvelopeKey.Name = "ExpenseEnvelopeKey"
        Me.ExpenseEnvelopeKey.OutputFormat = resources.GetString("ExpenseEnvelopeKey.OutputFormat")
        Me.ExpenseEnvelopeKey.Style = "font-size: 8pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.ExpenseEnvelopeKey.Text = "ExpenseEnvelopeKey"
        Me.ExpenseEnvelopeKey.Top = 0.219!
        Me.ExpenseEnvelopeKey.Visible = False
        Me.ExpenseEnvelopeKey.Width = 0.1140003!
        '
        'CheckBox1
        '
        Me.CheckBox1.DataField = "PaperReceipt"
        Me.CheckBox1.Height = 0.2!
        Me.CheckBox1.Left = 6.75!
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Style = ""
        Me.CheckBox1.Text = ""
        Me.CheckBox1.Top = 0!
        Me.CheckBox1.Width = 0.1875!
        '
        'txtSalesTax1Amount
        '
        Me.txtSalesTax1Amount.DataField = "SalesTax1Amount"
        Me.txtSalesTax1Amount.Height = 0.1875!
        Me.txtSalesTax1Amount.Left = 7.23!
        Me.txtSalesTax1Amount.Name = "txtSalesTax1Amount"
        Me.txtSalesTax1Amount.OutputFormat = resources.GetString("txtSalesTax1Amount.OutputFormat")
        Me.txtSalesTax1Amount.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtSalesTax1Amount.Text = "SalesTax1"
        Me.txtSalesTax1Amount.Top = 0.219!
        Me.txtSalesTax1Amount.Visible = False
        Me.txtSalesTax1Amount.Width = 0.9059992!
        '
        'txtSalesTax2Amount
        '
        Me.txtSalesTax2Amount.DataField = "SalesTax2Amount"
        Me.txtSalesTax2Amount.Height = 0.1875!
        Me.txtSalesTax2Amount.Left = 8.875!
        Me.txtSalesTax2Amount.Name = "txtSalesTax2Amount"
        Me.txtSalesTax2Amount.OutputFormat = resources.GetString("txtSalesTax2Amount.OutputFormat")
        Me.txtSalesTax2Amount.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.txtSalesTax2Amount.Text = "SalesTax2"
        Me.txtSalesTax2Amount.Top = 0.219!
        Me.txtSalesTax2Amount.Visible = False
        Me.txtSalesTax2Amount.Width = 0.9059992!
        '
        'txtSalesTax1ID
        '
        Me.txtSalesTax1ID.DataField = "SalesTax1ID"
        Me.txtSalesTax1ID.Height = 0.19!
        Me.txtSalesTax1ID.Left = 6.344!
        Me.txtSalesTax1ID.Name = "txtSalesTax1ID"
        Me.txtSalesTax1ID.Style = "font-size: 8pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.txtSalesTax1ID.Text = "SalesTax1ID:"
        Me.txtSalesTax1ID.Top = 0.22!
        Me.txtSalesTax1ID.Visible = False
        Me.txtSalesTax1ID.Width = 0.8639998!
        '
        'txtSalesTax2ID
        '
        Me.txtSalesTax2ID.DataField = "SalesTax2ID"
        Me.txtSalesTax2ID.Height = 0.19!
        Me.txtSalesTax2ID.Left = 8.011001!
        Me.txtSalesTax2ID.Name = "txtSalesTax2ID"
        Me.txtSalesTax2ID.Style = "font-size: 8pt; font-weight: bold; text-align: right; vertical-align: middle"
        Me.txtSalesTax2ID.Text = "SalesTax2ID:"
        Me.txtSalesTax2ID.Top = 0.219!
        Me.txtSalesTax2ID.Visible = False
        Me.txtSalesTax2ID.Width = 0.8639998!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.Image1, Me.lblExpenseReport, Me.lblEnvelopeNumber, Me.Label1, Me.Label2, Me.Field1, Me.Field2, Me.Field3})
        Me.PageHeader.Height = 1.35!
        Me.PageHeader.Name = "PageHeader"
        '
        'Shape1
        '
        Me.Shape1.Height = 0.625!
        Me.Shape1.Left = 7.885!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, System.Nullable(Of Single)), Nothing, Nothing, Nothing, Nothing)
        Me.Shape1.Top = 0.031!
        Me.Shape1.Width = 1.989583!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 1.0!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0!
        Me.Image1.Width = 7.8125!
        '
        'lblExpenseReport
        '
        Me.lblExpenseReport.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblExpenseReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblExpenseReport.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblExpenseReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblExpenseReport.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblExpenseReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblExpenseReport.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblExpenseReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblExpenseReport.Height = 0.3125!
        Me.lblExpenseReport.Left = 0!
        Me.lblExpenseReport.Name = "lblExpenseReport"
        Me.lblExpenseReport.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; ddo-char-" &
    "set: 1"
        Me.lblExpenseReport.Text = "Expense Report"
        Me.lblExpenseReport.Top = 1.027!
        Me.lblExpenseReport.Width = 7.8125!
        '
        'lblEnvelopeNumber
        '
        Me.lblEnvelopeNumber.Height = 0.1875!
        Me.lblEnvelopeNumber.HyperLink = Nothing
        Me.lblEnvelopeNumber.Left = 7.905584!
        Me.lblEnvelopeNumber.Name = "lblEnvelopeNumber"
        Me.lblEnvelopeNumber.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.lblEnvelopeNumber.Text = "Envelope Number:"
        Me.lblEnvelopeNumber.Top = 0.06175!
        Me.lblEnvelopeNumber.Width = 1.0!
        '
        'Label1
        '
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 7.905584!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Label1.Text = "Starting Date:"
        Me.Label1.Top = 0.24925!
        Me.Label1.Width = 1.0!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 7.905584!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Label2.Text = "Ending Date:"
        Me.Label2.Top = 0.43675!
        Me.Label2.Width = 1.0!
        '
        'Field1
        '
        Me.Field1.DataField = "EnvelopeNumber"
        Me.Field1.Height = 0.1875!
        Me.Field1.Left = 8.968584!
        Me.Field1.Name = "Field1"
        Me.Field1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field1.Text = "EnvelopeNumber"
        Me.Field1.Top = 0.06175!
        Me.Field1.Width = 0.84375!
        '
        'Field2
        '
        Me.Field2.DataField = "StartDate"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 8.968584!
        Me.Field2.Name = "Field2"
        Me.Field2.OutputFormat = resources.GetString("Field2.OutputFormat")
        Me.Field2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field2.Text = "StartDate"
        Me.Field2.Top = 0.24925!
        Me.Field2.Width = 0.84375!
        '
        'Field3
        '
        Me.Field3.DataField = "EndDate"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 8.968584!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
        Me.Field3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field3.Text = "EndDate"
        Me.Field3.Top = 0.43675!
        Me.Field3.Width = 0.84375!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19})
        Me.PageFooter.Height = 0.3020837!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 0.5!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.6875!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 1.5!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 0.0625!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 1.25!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'Envelope
        '
        Me.Envelope.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label3, Me.Label4, Me.Label5, Me.ProjectLabel, Me.TaskIDLabel, Me.Label8, Me.Label9, Me.Label10, Me.Label11, Me.Label12, Me.txtUserName, Me.TextBox1, Me.txtVendorID, Me.Label6, Me.Label7})
        Me.Envelope.DataField = "ExpenseEnvelopeKey"
        Me.Envelope.Height = 0.5729167!
        Me.Envelope.KeepTogether = True
        Me.Envelope.Name = "Envelope"
        Me.Envelope.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.15625!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.0625!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label3.Text = "Expense Date"
        Me.Label3.Top = 0.40625!
        Me.Label3.Width = 0.875!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.15625!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.9375!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: Black; font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.Label4.Text = " Description"
        Me.Label4.Top = 0.40625!
        Me.Label4.Width = 2.1045!
        '
        'Label5
        '
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Height = 0.15625!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 3.042!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "color: Black; font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.Label5.Text = " Expense Type"
        Me.Label5.Top = 0.40625!
        Me.Label5.Width = 1.25!
        '
        'ProjectLabel
        '
        Me.ProjectLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Height = 0.15625!
        Me.ProjectLabel.HyperLink = Nothing
        Me.ProjectLabel.Left = 4.292!
        Me.ProjectLabel.Name = "ProjectLabel"
        Me.ProjectLabel.Style = "color: Black; font-size: 8pt; vertical-align: middle; ddo-char-set: 1"
        Me.ProjectLabel.Text = " Project"
        Me.ProjectLabel.Top = 0.40625!
        Me.ProjectLabel.Width = 1.583!
        '
        'TaskIDLabel
        '
        Me.TaskIDLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Height = 0.15625!
        Me.TaskIDLabel.HyperLink = Nothing
        Me.TaskIDLabel.Left = 5.875!
        Me.TaskIDLabel.Name = "TaskIDLabel"
        Me.TaskIDLabel.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.TaskIDLabel.Text = "Task ID"
        Me.TaskIDLabel.Top = 0.406!
        Me.TaskIDLabel.Width = 0.75!
        '
        'Label8
        '
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.15625!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 7!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label8.Text = "Qty"
        Me.Label8.Top = 0.406!
        Me.Label8.Width = 0.625!
        '
        'Label9
        '
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Height = 0.15625!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 7.625!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label9.Text = "Unit Cost"
        Me.Label9.Top = 0.406!
        Me.Label9.Width = 0.625!
        '
        'Label10
        '
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Height = 0.15625!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 8.25!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label10.Text = "Total Cost"
        Me.Label10.Top = 0.406!
        Me.Label10.Width = 0.625!
        '
        'Label11
        '
        Me.Label11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label11.Height = 0.15625!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 6.625!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label11.Text = "Rcpt"
        Me.Label11.Top = 0.406!
        Me.Label11.Width = 0.375!
        '
        'Label12
        '
        Me.Label12.Height = 0.25!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 0.0625!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-size: 12pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
        Me.Label12.Text = "Name:"
        Me.Label12.Top = 0!
        Me.Label12.Width = 0.625!
        '
        'txtUserName
        '
        Me.txtUserName.Height = 0.25!
        Me.txtUserName.Left = 0.75!
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Style = "font-size: 12pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
        Me.txtUserName.Text = Nothing
        Me.txtUserName.Top = 0!
        Me.txtUserName.Width = 5.0625!
        '
        'TextBox1
        '
        Me.TextBox1.CanShrink = True
        Me.TextBox1.DataField = "HeaderComments"
        Me.TextBox1.Height = 0.06458333!
        Me.TextBox1.Left = 0.7395833!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.2916667!
        Me.TextBox1.Width = 9.104167!
        '
        'txtVendorID
        '
        Me.txtVendorID.DataField = "VendorID"
        Me.txtVendorID.Height = 0.25!
        Me.txtVendorID.Left = 6.78125!
        Me.txtVendorID.Name = "txtVendorID"
        Me.txtVendorID.Style = "font-size: 12pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
        Me.txtVendorID.Text = Nothing
        Me.txtVendorID.Top = 0!
        Me.txtVendorID.Width = 3.09375!
        '
        'Label6
        '
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 5.84375!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 12pt; font-weight: bold; vertical-align: middle; ddo-char-set: 1"
        Me.Label6.Text = "Vendor ID:"
        Me.Label6.Top = 0!
        Me.Label6.Width = 0.90625!
        '
        'Label7
        '
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.15625!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 8.875!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label7.Text = "Total Cost w/Tax"
        Me.Label7.Top = 0.406!
        Me.Label7.Width = 0.9059992!
        '
        'EnvelopeFooter
        '
        Me.EnvelopeFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field13, Me.Field14, Me.Field15, Me.Line2, Me.Line3, Me.txtApproverName, Me.lblTotalWithoutTax, Me.Line4, Me.ExpenseTypeSummary, Me.Line5, Me.Line6, Me.txtUserSignature, Me.lblTotalTax, Me.TextBox2, Me.lblTotalWithTax, Me.TextBox3, Me.srDetail, Me.TextBox4})
        Me.EnvelopeFooter.Height = 3.124667!
        Me.EnvelopeFooter.KeepTogether = True
        Me.EnvelopeFooter.Name = "EnvelopeFooter"
        Me.EnvelopeFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'Field13
        '
        Me.Field13.DataField = "ActualCost"
        Me.Field13.Height = 0.1875!
        Me.Field13.Left = 8.207999!
        Me.Field13.Name = "Field13"
        Me.Field13.OutputFormat = resources.GetString("Field13.OutputFormat")
        Me.Field13.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Field13.SummaryGroup = "Envelope"
        Me.Field13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field13.Text = "NetCost"
        Me.Field13.Top = 0.062!
        Me.Field13.Width = 0.6670008!
        '
        'Field14
        '
        Me.Field14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Height = 0.1875!
        Me.Field14.Left = 0!
        Me.Field14.Name = "Field14"
        Me.Field14.Style = "font-weight: bold; text-align: center; ddo-char-set: 1"
        Me.Field14.Text = "Expense Type Summary"
        Me.Field14.Top = 0.28125!
        Me.Field14.Width = 2.53125!
        '
        'Field15
        '
        Me.Field15.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Height = 0.1875!
        Me.Field15.Left = 2.594!
        Me.Field15.Name = "Field15"
        Me.Field15.Style = "font-weight: bold; text-align: center; ddo-char-set: 1"
        Me.Field15.Text = "Signatures"
        Me.Field15.Top = 0.28125!
        Me.Field15.Width = 4.6875!
        '
        'Line2
        '
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 2.62525!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 1.65575!
        Me.Line2.Width = 3.0!
        Me.Line2.X1 = 2.62525!
        Me.Line2.X2 = 5.62525!
        Me.Line2.Y1 = 1.65575!
        Me.Line2.Y2 = 1.65575!
        '
        'Line3
        '
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 5.81275!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 1.65575!
        Me.Line3.Width = 1.5!
        Me.Line3.X1 = 5.81275!
        Me.Line3.X2 = 7.31275!
        Me.Line3.Y1 = 1.65575!
        Me.Line3.Y2 = 1.65575!
        '
        'txtApproverName
        '
        Me.txtApproverName.Height = 0.1875!
        Me.txtApproverName.Left = 2.62525!
        Me.txtApproverName.Name = "txtApproverName"
        Me.txtApproverName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtApproverName.Text = "Field16"
        Me.txtApproverName.Top = 1.71825!
        Me.txtApproverName.Width = 3.0!
        '
        'lblTotalWithoutTax
        '
        Me.lblTotalWithoutTax.Height = 0.1875!
        Me.lblTotalWithoutTax.HyperLink = Nothing
        Me.lblTotalWithoutTax.Left = 6.625!
        Me.lblTotalWithoutTax.Name = "lblTotalWithoutTax"
        Me.lblTotalWithoutTax.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblTotalWithoutTax.Text = "Total w/o Tax"
        Me.lblTotalWithoutTax.Top = 0.062!
        Me.lblTotalWithoutTax.Width = 1.510499!
        '
        'Line4
        '
        Me.Line4.Height = 0.0!
        Me.Line4.Left = 7.9375!
        Me.Line4.LineWeight = 1.0!
        Me.Line4.Name = "Line4"
        Me.Line4.Top = 0.03125!
        Me.Line4.Width = 0.9375!
        Me.Line4.X1 = 7.9375!
        Me.Line4.X2 = 8.875!
        Me.Line4.Y1 = 0.03125!
        Me.Line4.Y2 = 0.03125!
        '
        'ExpenseTypeSummary
        '
        Me.ExpenseTypeSummary.CloseBorder = False
        Me.ExpenseTypeSummary.Height = 0.75!
        Me.ExpenseTypeSummary.Left = 0!
        Me.ExpenseTypeSummary.Name = "ExpenseTypeSummary"
        Me.ExpenseTypeSummary.Report = Nothing
        Me.ExpenseTypeSummary.Top = 0.5!
        Me.ExpenseTypeSummary.Width = 2.53125!
        '
        'Line5
        '
        Me.Line5.Height = 0.0!
        Me.Line5.Left = 2.62525!
        Me.Line5.LineWeight = 1.0!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 1.03075!
        Me.Line5.Width = 3.0!
        Me.Line5.X1 = 2.62525!
        Me.Line5.X2 = 5.62525!
        Me.Line5.Y1 = 1.03075!
        Me.Line5.Y2 = 1.03075!
        '
        'Line6
        '
        Me.Line6.Height = 0.0!
        Me.Line6.Left = 5.81275!
        Me.Line6.LineWeight = 1.0!
        Me.Line6.Name = "Line6"
        Me.Line6.Top = 1.03075!
        Me.Line6.Width = 1.5!
        Me.Line6.X1 = 5.81275!
        Me.Line6.X2 = 7.31275!
        Me.Line6.Y1 = 1.03075!
        Me.Line6.Y2 = 1.03075!
        '
        'txtUserSignature
        '
        Me.txtUserSignature.Height = 0.1875!
        Me.txtUserSignature.Left = 2.62525!
        Me.txtUserSignature.Name = "txtUserSignature"
        Me.txtUserSignature.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtUserSignature.Text = Nothing
        Me.txtUserSignature.Top = 1.09325!
        Me.txtUserSignature.Width = 3.0!
        '
        'lblTotalTax
        '
        Me.lblTotalTax.Height = 0.1875!
        Me.lblTotalTax.HyperLink = Nothing
        Me.lblTotalTax.Left = 7.313!
        Me.lblTotalTax.Name = "lblTotalTax"
        Me.lblTotalTax.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblTotalTax.Text = "Total Tax"
        Me.lblTotalTax.Top = 0.28125!
        Me.lblTotalTax.Width = 0.8224988!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "TotalSalesTaxAmount"
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 8.207999!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox2.SummaryGroup = "Envelope"
        Me.TextBox2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox2.Text = "TotalSalesTaxAmount"
        Me.TextBox2.Top = 0.28125!
        Me.TextBox2.Width = 0.6670008!
        '
        'lblTotalWithTax
        '
        Me.lblTotalWithTax.Height = 0.1875!
        Me.lblTotalWithTax.HyperLink = Nothing
        Me.lblTotalWithTax.Left = 7.313!
        Me.lblTotalWithTax.Name = "lblTotalWithTax"
        Me.lblTotalWithTax.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblTotalWithTax.Text = "Total w/ Tax"
        Me.lblTotalWithTax.Top = 0.5!
        Me.lblTotalWithTax.Width = 0.8224998!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "TotalAmountWithTax"
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 8.207999!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox3.SummaryGroup = "Envelope"
        Me.TextBox3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox3.Text = "TotalAmountWithTax"
        Me.TextBox3.Top = 0.5!
        Me.TextBox3.Width = 0.6670008!
        '
        'srDetail
        '
        Me.srDetail.CloseBorder = False
        Me.srDetail.Height = 0.687!
        Me.srDetail.Left = 0!
        Me.srDetail.Name = "srDetail"
        Me.srDetail.Report = Nothing
        Me.srDetail.ReportName = ""
        Me.srDetail.Top = 2.209!
        Me.srDetail.Width = 9.958!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "TotalAmountWithTax"
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 8.875!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox4.SummaryGroup = "Envelope"
        Me.TextBox4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox4.Text = "TotalAmountWithTax"
        Me.TextBox4.Top = 0.499!
        Me.TextBox4.Width = 0.9059992!
        '
        'rptExpenseReport
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.916666!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Envelope)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.EnvelopeFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExpenseEnvelopeKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax1Amount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax1ID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2ID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblExpenseReport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEnvelopeNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskIDLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendorID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApproverName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalWithoutTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserSignature, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalWithTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs once before any section is formatted. The tax switch, the numeric formats and the
    ''' currency ID are all fixed here for the whole run.
    ''' </summary>
    Private Sub rptExpenseReport_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        ' The preference row is chosen by the company key given to the constructor.
        Dim oFunctions As New GALTEVIO.Framework.Functions
        Dim preferencerow As DataRow = oFunctions.GetPreferenceRow(mlCompanyKey)
        ' A null preference counts as 0, and only a value of 1 turns on sales tax lines.
        If OverrideNull(preferencerow("UseSalesTaxOnExpenseReports"), 0) = 1 Then
            useSalesTax = True
        End If

        Me.setLogo(Image1, msGLCompanyLogo)

        addNumericControlEventHandlers(Nothing)

        ' The comma and period are written as format placeholders, so the rendered separators
        ' follow the formatting culture rather than these literal characters.
        Dim sPeriod As String = ","
        Dim sDecimal As String = "."
        Dim i As Integer
        ' With 2 decimal places both formats become "#,##0.00", and with 3 they become
        ' "#,##0.000". A zero or negative count adds no digits, so the format ends at the decimal
        ' point.
        Dim sUnitCostFormat As String = "#" & sPeriod & "##0" & sDecimal
        Dim sQtyFormat As String = "#" & sPeriod & "##0" & sDecimal

        If miUnitCostDecimalPlaces > 0 Then
            ' Each pass appends one zero. For example, 4 places turns "#,##0." into "#,##0.0000".
            For i = 1 To miUnitCostDecimalPlaces
                sUnitCostFormat = sUnitCostFormat & "0"
            Next
        End If

        ' Field10 is the unit cost column, and this replaces the format it was given at design
        ' time.
        Field10.OutputFormat = sUnitCostFormat

        If miQtyDecimalPlaces > 0 Then
            For i = 1 To miQtyDecimalPlaces
                sQtyFormat = sQtyFormat & "0"
            Next
        End If

        ' Field9 is the quantity column.
        Field9.OutputFormat = sQtyFormat

        ' A blank value becomes an empty string, which leaves the footer total label unchanged.
        msForeignCurrencyID = OverrideBlank(Me.Fields("CurrencyID").Value, "")

        ' Runs after the quantity and unit cost formats are set, so those assignments do not
        ' overwrite anything it changes.
        If mbRemoveCurrencyFormats Then
            removeCurrencyFormats(Me)
        End If

    End Sub

    ''' <summary>
    ''' Runs once for each envelope. The designer sets NewPage.After on this footer, so the next
    ''' envelope starts on a new page.
    ''' </summary>
    Private Sub EnvelopeFooter_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnvelopeFooter.Format
        ' A new DAL is created for every envelope, and it serves both stored procedures below.
        Dim oDAL As GALTEVIO.Framework.DAL = New GALTEVIO.Framework.DAL
        Dim oView As DataView
        ' A fresh summary report per footer gives each envelope its own data source.
        Dim oSumReport As rptExpenseReport_TypeSummary = New rptExpenseReport_TypeSummary

        ' The key comes from the current record when the footer formats, so the summary matches
        ' the envelope just printed.
        oDAL.AddParameter("@ExpenseEnvelopeKey", Fields("ExpenseEnvelopeKey").Value, 0, 0)
        oView = oDAL.ExecuteDataView("spvExpenseReportTypeSummary")

        ' When the summary procedure returns no rows, the summary subreport is hidden instead of
        ' left empty.
        If oDAL.Populated Then
            oSumReport.DataSource = oView
            ExpenseTypeSummary.Report = oSumReport
            ExpenseTypeSummary.Visible = True
        Else
            ExpenseTypeSummary.Visible = False
        End If

        ' The label text stays set from one envelope to the next, so the EndsWith check adds the
        ' currency ID only once. For example, "Total w/o Tax" becomes "Total w/o Tax CAD" on the
        ' first footer and stays that way.
        If msForeignCurrencyID.Length > 0 AndAlso Not lblTotalWithoutTax.Text.EndsWith(" " & msForeignCurrencyID) Then
            lblTotalWithoutTax.Text = lblTotalWithoutTax.Text & " " & msForeignCurrencyID
        End If

        ' Built again for every envelope from userKey and the company key. userKey keeps its
        ' default of 0 unless set before the run.
        Dim oRights As GALTEVIO.Framework.Rights = New GALTEVIO.Framework.Rights(userKey, mlCompanyKey, True)

        ' Attachments print only when the user's rights include this customization and the
        ' AttachmentRoot setting is not blank. In every other case srDetail is hidden.
        If oRights.hasCustomization("printExpenseReportAttatchments") Then
            If GetAppSetting("AttachmentRoot").Length = 0 Then
                srDetail.Visible = False
            Else
                ' The DAL object is reused, so its parameters are reset before the envelope key is
                ' added again for the second procedure.
                oDAL.RemoveParameters(False)
                oDAL.AddParameter("@ExpenseEnvelopeKey", Fields("ExpenseEnvelopeKey").Value, 0, 0)
                Dim dv As DataView = oDAL.ExecuteDataView("sptAttachmentExpenseReportAttachments")

                ' Only a null view hides the attachments. An empty view still shows the subreport.
                If dv IsNot Nothing Then
                    ' A new attachments report per envelope, fed the view returned for that
                    ' envelope's key.
                    Dim oReport As rptExpenseReportAttachments = New rptExpenseReportAttachments
                    oReport.DataSource = dv
                    srDetail.Visible = True
                    srDetail.Report = oReport
                Else
                    srDetail.Visible = False
                End If

            End If
        Else
            srDetail.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Fills the header name boxes once for each envelope. If any field read throws, the empty
    ''' Catch ends the block without a message. Texts assigned before the failure keep their new
    ''' values, and the later ones keep what they held before.
    ''' </summary>
    Private Sub Envelope_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Envelope.Format
        Try
            ' The first and last names are joined with a single space between them.
            txtUserName.Text = Me.Fields("FirstName").Value & " " & Me.Fields("LastName").Value
            ' The employee's signature line reuses the name built above.
            txtUserSignature.Text = txtUserName.Text
            ' Printed under the second pair of signature lines in the footer. txtUserSignature
            ' sits under the first pair.
            txtApproverName.Text = Me.Fields("ApprFirstName").Value & " " & Me.Fields("ApprLastName").Value
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each expense line and reads the tax switch fixed in ReportStart.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' When sales tax is off, the tax controls keep the Visible = False they were given at
        ' design time.
        If useSalesTax Then

            ' A tax slot shows only when its Taxable flag is 1 and its tax ID is not blank. Each
            ' slot is checked on its own and switched both on and off, because every detail row
            ' reuses the same controls.
            If OverrideBlank(Me.Fields("Taxable1").Value, 0, "") = 1 And OverrideBlank(Me.Fields("SalesTax1ID").Value, "").Length > 0 Then
                txtSalesTax1Amount.Visible = True
                txtSalesTax1ID.Visible = True
            Else
                txtSalesTax1Amount.Visible = False
                txtSalesTax1ID.Visible = False
            End If

            ' The second tax slot follows the same rule, using Taxable2 and SalesTax2ID.
            If OverrideBlank(Me.Fields("Taxable2").Value, 0, "") = 1 And OverrideBlank(Me.Fields("SalesTax2ID").Value, "").Length > 0 Then
                txtSalesTax2Amount.Visible = True
                txtSalesTax2ID.Visible = True
            Else
                txtSalesTax2Amount.Visible = False
                txtSalesTax2ID.Visible = False
            End If

        End If

        ' The text is cleared when there is no project number, so the previous row's project does
        ' not carry over. For example, number P100 with name "Office move" shows "P100 - Office
        ' move".
        If OverrideNull(Me.Fields("ProjectNumber").Value).Length > 0 Then
            Project.Text = OverrideNull(Me.Fields("ProjectNumber").Value) & " - " & OverrideNull(Me.Fields("ProjectName").Value)
        Else
            Project.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' The handler has no body. The header values come from the bound fields Field1 to Field3 and
    ''' from the logo set in ReportStart.
    ''' </summary>
    Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format

    End Sub


End Class
End Namespace
