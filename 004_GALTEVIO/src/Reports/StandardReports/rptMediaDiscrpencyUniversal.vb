' Lays out and runs an ActiveReports section report of order lines, each with start and end dates
' and invoiced, actual cost and difference amounts, with subtotals at up to three group levels and
' grand totals. InitializeComponent builds the fixed layout, and the constructor then applies
' translated captions. At run time ReportStart reshapes the layout once from the caller's flags
' and header visibility. Group headers then format in level order as their groups start, and
' Detail formats for each record. The header handlers build a filter on the shared mdvInvoices
' view, one level at a time, and Detail_Format replaces it with a key filter before it scans the
' matching invoices.
Imports GrapeCity.ActiveReports
Imports System.Drawing.Printing
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework.Objects
Imports GALTEVIO.Framework.ToolObjects
Imports GALTEVIO.Framework.Cross_Page_Objects

Imports Fluorine
Imports WJFramework


Namespace Reports.StandardReports
''' <summary>
''' Purchase order discrepancy report with up to three grouping levels. The caller sets the public
''' fields and the Visible state of the group headers before the report runs, because ReportStart
''' reads that state to decide which sections remain.
''' </summary>
Public Class rptMediaDiscrpencyUniversal
    Inherits ActiveReportBase


#Region " Local report objects "

    ''' <summary>
    ''' Sections are declared WithEvents so the handlers below can attach with Handles. The group
    ''' headers and footers are Public so the caller can set their Visible state before the report
    ''' runs.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    ''' <summary>
    ''' Page header captions. Their Text values are defaults that loadLanguage may replace, keyed by
    ''' each control's Name.
    ''' </summary>
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The caller fills this text. CanShrink is set in InitializeComponent, so an empty value takes
    ''' less height in the page header.
    ''' </summary>
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblGrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblGrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblGrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' The group header labels have no DataField, so their text must come from outside this class.
    ''' When details are hidden, Detail_Format copies them into the footer labels.
    ''' </summary>
    Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Detail columns bound by DataField. txtGrossOrdered reads VoucherGross and txtGrossDifference
    ''' reads CFDifference, so the control names do not match the column names.
    ''' </summary>
    Private txtPurchaseOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtShortDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtNameDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' Group subtotals. Each one's SummaryGroup names its own GroupHeader, and SummaryRunning.Group
    ''' restarts the sum whenever that group changes.
    ''' </summary>
    Private txtGF2GrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2GrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2GrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1GrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1GrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1GrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' txtPageNumber combines PageCount with SummaryRunning.All to show the running page number.
    ''' txtPageCount uses plain PageCount and shows the total number of pages.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' ReportStart overwrites this once from datePrinted, so every page footer shows the same
    ''' value.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Grand totals in the report footer use SummaryType.GrandTotal over the same three fields as
    ''' the detail and subtotal boxes.
    ''' </summary>
    Private txtGTGrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGTGrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' The third level has no initializer, unlike the fields above. Like them, it is created in
    ''' InitializeComponent.
    ''' </summary>
    Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtGF3GrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3GrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3GrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Public, and filled by setLogo in ReportStart before the first page header is formatted.
    ''' </summary>
    Public WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private txtGTGrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

#End Region

    ''' <summary>
    ''' When True, Detail_Format switches the detail and header text boxes to NoWrap.
    ''' </summary>
    Public notToWrap As Boolean
    ''' <summary>
    ''' 1 hides the detail lines and turns the deepest visible group footer into a one-line summary
    ''' row.
    ''' </summary>
    Public miHideDetails As Integer
    ''' <summary>
    ''' 0 hides both the difference and the actual cost columns at every level. Any other value
    ''' shows them.
    ''' </summary>
    Public miHideDifference As Integer
    ''' <summary>
    ''' Shared by the Format handlers. Each one overwrites RowFilter, so the last filter set wins.
    ''' </summary>
    Public mdvInvoices As DataView
    ''' <summary>
    ''' Filtering only happens for the column names listed in the GroupHeader Format handlers. Any
    ''' other value leaves the view unfiltered at that level.
    ''' </summary>
    Public sGroupBy1 As String
    ''' <summary>
    ''' Takes the same column names as sGroupBy1. Its clause only makes sense appended to the level
    ''' 1 filter.
    ''' </summary>
    Public sGroupBy2 As String
    Public sGroupBy3 As String
    ''' <summary>
    ''' Level 2 and level 3 filters begin with " AND ", so they only form a valid expression when
    ''' appended to this level 1 filter.
    ''' </summary>
    Private sGroupRowFilter As String = ""
    ''' <summary>
    ''' Cleared at the start of each level 2 or level 3 header format, so each clause describes only
    ''' the current group.
    ''' </summary>
    Private sGroup2RowFilter As String = ""
    Private sGroup3RowFilter As String = ""


    ''' <summary>
    ''' InitializeComponent runs first, so the controls named in the translation map exist before
    ''' loadLanguage reaches them by name.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Each control name maps to its translations and string key. Controls with empty objects
        ' get no translated text.
        loadLanguage("{'txtGrossInvoiced':{},'txtGrossOrdered':{},'txtGF3GrossDifference':{},'txtPurchaseOrderNumber':{},'txtGTGrossDifference':{},'lblTopLabel':{'FR':'Rapport sur les détails des médias','stringKey':34412,'text':'Media Details Report','ES':'Informe de detalles de los medios de comunicación','DE':'Medienbericht'},'txtGF1GrossInvoiced':{},'txtGTGrossInvoiced':{},'lblGrossOrdered':{'FR':'Coût réel','stringKey':34413,'text':'Actual Cost','ES':'Coste real','DE':'Tatsächliche Kosten'},'txtFooter3':{},'txtGF2GrossOrdered':{},'txtGF3GrossOrdered':{},'txtGF1GrossOrdered':{},'txtGF3GrossInvoiced':{},'txtConditions':{},'txtGF2GrossDifference':{},'lblStartDate':{'FR':'Date de début','stringKey':34414,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'txtEndDate':{},'lblName':{'FR':'Nom','stringKey':34415,'text':'Name','ES':'Nombre','DE':'Namen'},'txtStartDate':{},'lblOrderNumber':{'FR':'commande #','stringKey':34416,'text':'Order #','ES':'Orden #','DE':'Bestellung #'},'txtGF1GrossDifference':{},'txtCompanyName':{},'txtPageNumber':{'FR':'#','stringKey':34417,'text':'#','ES':'#','DE':'#'},'lblGrossInvoiced':{'FR':'Facturés','stringKey':34418,'text':'Invoiced','ES':'Facturado','DE':'Rechnung gestellt'},'txtPageCount':{'FR':'M','stringKey':34419,'text':'m','ES':'M','DE':'M'},'txtGrossDifference':{},'TextBox18':{'FR':'Totaux','stringKey':34411,'text':'Totals','ES':'Totales','DE':'Summen'},'txtFooter2':{},'txtHeader1':{},'lblEndDate':{'FR':'Date de fin','stringKey':34420,'text':'End Date','ES':'Fecha de finalización','DE':'Enddatum'},'txtGTGrossOrdered':{},'txtGF2GrossInvoiced':{},'txtHeader2':{},'lblGrossDifference':{'FR':'Différence','stringKey':34421,'text':'Difference','ES':'Diferencia','DE':'Unterschied'},'txtFooter1':{},'txtDatePrinted':{},'txtHeader3':{},'txtShortDescription':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptMediaDiscrpencyUniversal))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPurchaseOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtShortDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNameDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtGTGrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTGrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTGrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF1GrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1GrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1GrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF2GrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2GrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2GrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF3GrossOrdered = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF3GrossInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF3GrossDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtPurchaseOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtShortDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNameDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTGrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTGrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTGrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1GrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1GrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1GrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2GrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2GrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2GrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF3GrossOrdered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF3GrossInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF3GrossDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPurchaseOrderNumber, Me.txtShortDescription, Me.txtNameDetail, Me.txtGrossInvoiced, Me.txtGrossOrdered, Me.txtGrossDifference, Me.txtStartDate, Me.txtEndDate})
        Me.Detail.Height = 0.35!
        Me.Detail.CanGrow = True
        Me.Detail.Name = "Detail"
        '
        'txtPurchaseOrderNumber
        '
        Me.txtPurchaseOrderNumber.DataField = "PurchaseOrderNumber"
        Me.txtPurchaseOrderNumber.Height = 0.15625!
        Me.txtPurchaseOrderNumber.Left = 0!
        Me.txtPurchaseOrderNumber.Name = "txtPurchaseOrderNumber"
        Me.txtPurchaseOrderNumber.OutputFormat = resources.GetString("txtPurchaseOrderNumber.OutputFormat")
        Me.txtPurchaseOrderNumber.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtPurchaseOrderNumber.Text = Nothing
        Me.txtPurchaseOrderNumber.Top = 0!
        Me.txtPurchaseOrderNumber.Width = 1.45!
        '
        'txtShortDescription
        '
        Me.txtShortDescription.DataField = "ShortDescription"
        Me.txtShortDescription.Height = 0.15625!
        Me.txtShortDescription.Left = 1.45!
        Me.txtShortDescription.Name = "txtShortDescription"
        Me.txtShortDescription.OutputFormat = resources.GetString("txtShortDescription.OutputFormat")
        Me.txtShortDescription.Style = "font-size: 8pt; text-align: left; white-space: nowrap; ddo-char-set: 1"
        Me.txtShortDescription.Text = Nothing
        Me.txtShortDescription.Top = 0!
        Me.txtShortDescription.Width = 1.771!
        Me.txtShortDescription.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        '
        'txtNameDetail
        '
        Me.txtNameDetail.CanGrow = True
        Me.txtNameDetail.DataField = "NameDetail"
        Me.txtNameDetail.Height = 0.15625!
        Me.txtNameDetail.Left = 1.45!
        Me.txtNameDetail.Name = "txtNameDetail"
        Me.txtNameDetail.OutputFormat = ""
        Me.txtNameDetail.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtNameDetail.Text = Nothing
        Me.txtNameDetail.Top = 0.15625!
        Me.txtNameDetail.Width = 1.771!
        Me.txtNameDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
        '
        'txtGrossInvoiced
        '
        Me.txtGrossInvoiced.DataField = "GrossInvoiced"
        Me.txtGrossInvoiced.Height = 0.15625!
        Me.txtGrossInvoiced.Left = 4.861!
        Me.txtGrossInvoiced.Name = "txtGrossInvoiced"
        Me.txtGrossInvoiced.OutputFormat = resources.GetString("txtGrossInvoiced.OutputFormat")
        Me.txtGrossInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGrossInvoiced.Text = Nothing
        Me.txtGrossInvoiced.Top = 0!
        Me.txtGrossInvoiced.Width = 0.82!
        '
        'txtGrossOrdered
        '
        Me.txtGrossOrdered.DataField = "VoucherGross"
        Me.txtGrossOrdered.Height = 0.15625!
        Me.txtGrossOrdered.Left = 5.681!
        Me.txtGrossOrdered.Name = "txtGrossOrdered"
        Me.txtGrossOrdered.OutputFormat = resources.GetString("txtGrossOrdered.OutputFormat")
        Me.txtGrossOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGrossOrdered.Text = Nothing
        Me.txtGrossOrdered.Top = 0!
        Me.txtGrossOrdered.Width = 0.8169997!
        '
        'txtGrossDifference
        '
        Me.txtGrossDifference.DataField = "CFDifference"
        Me.txtGrossDifference.Height = 0.15625!
        Me.txtGrossDifference.Left = 6.498!
        Me.txtGrossDifference.Name = "txtGrossDifference"
        Me.txtGrossDifference.OutputFormat = resources.GetString("txtGrossDifference.OutputFormat")
        Me.txtGrossDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGrossDifference.Text = Nothing
        Me.txtGrossDifference.Top = 0!
        Me.txtGrossDifference.Width = 0.82!
        '
        'txtStartDate
        '
        Me.txtStartDate.DataField = "FlightStartDate"
        Me.txtStartDate.Height = 0.15625!
        Me.txtStartDate.Left = 3.221!
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.OutputFormat = resources.GetString("txtStartDate.OutputFormat")
        Me.txtStartDate.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtStartDate.Text = Nothing
        Me.txtStartDate.Top = 0!
        Me.txtStartDate.Width = 0.82!
        '
        'txtEndDate
        '
        Me.txtEndDate.DataField = "FlightEndDate"
        Me.txtEndDate.Height = 0.15625!
        Me.txtEndDate.Left = 4.041!
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.OutputFormat = resources.GetString("txtEndDate.OutputFormat")
        Me.txtEndDate.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtEndDate.Text = Nothing
        Me.txtEndDate.Top = 0!
        Me.txtEndDate.Width = 0.82!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGTGrossOrdered, Me.TextBox18, Me.txtGTGrossInvoiced, Me.txtGTGrossDifference})
        Me.ReportFooter.Height = 0.3222222!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtGTGrossOrdered
        '
        Me.txtGTGrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTGrossOrdered.DataField = "VoucherGross"
        Me.txtGTGrossOrdered.Height = 0.18725!
        Me.txtGTGrossOrdered.Left = 5.681!
        Me.txtGTGrossOrdered.Name = "txtGTGrossOrdered"
        Me.txtGTGrossOrdered.OutputFormat = resources.GetString("txtGTGrossOrdered.OutputFormat")
        Me.txtGTGrossOrdered.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
    "do-char-set: 1"
        Me.txtGTGrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTGrossOrdered.Text = Nothing
        Me.txtGTGrossOrdered.Top = 0!
        Me.txtGTGrossOrdered.Width = 0.8169997!
        '
        'TextBox18
        '
        Me.TextBox18.Height = 0.15625!
        Me.TextBox18.Left = 4.041!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox18.Text = "Totals"
        Me.TextBox18.Top = 0.031!
        Me.TextBox18.Width = 0.8199997!
        '
        'txtGTGrossInvoiced
        '
        Me.txtGTGrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTGrossInvoiced.DataField = "GrossInvoiced"
        Me.txtGTGrossInvoiced.Height = 0.18725!
        Me.txtGTGrossInvoiced.Left = 4.861!
        Me.txtGTGrossInvoiced.Name = "txtGTGrossInvoiced"
        Me.txtGTGrossInvoiced.OutputFormat = resources.GetString("txtGTGrossInvoiced.OutputFormat")
        Me.txtGTGrossInvoiced.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
    "do-char-set: 1"
        Me.txtGTGrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTGrossInvoiced.Text = Nothing
        Me.txtGTGrossInvoiced.Top = 0!
        Me.txtGTGrossInvoiced.Width = 0.82!
        '
        'txtGTGrossDifference
        '
        Me.txtGTGrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTGrossDifference.DataField = "CFDifference"
        Me.txtGTGrossDifference.Height = 0.18725!
        Me.txtGTGrossDifference.Left = 6.498!
        Me.txtGTGrossDifference.Name = "txtGTGrossDifference"
        Me.txtGTGrossDifference.OutputFormat = resources.GetString("txtGTGrossDifference.OutputFormat")
        Me.txtGTGrossDifference.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; d" &
    "do-char-set: 1"
        Me.txtGTGrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTGrossDifference.Text = Nothing
        Me.txtGTGrossDifference.Top = 0!
        Me.txtGTGrossDifference.Width = 0.82!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.lblOrderNumber, Me.txtCompanyName, Me.lblName, Me.lblGrossOrdered, Me.lblGrossInvoiced, Me.lblGrossDifference, Me.lblStartDate, Me.lblEndDate, Me.Image1})
        Me.PageHeader.Height = 2.66225!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.21875!
        Me.lblTopLabel.Left = 0!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-size: 12pt; font-weight: bold; vertical-align: bottom"
        Me.lblTopLabel.Text = "Media Details Report"
        Me.lblTopLabel.Top = 2.054!
        Me.lblTopLabel.Width = 3.221!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 0!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: normal; text-align: left; vertical-align: bottom; dd" &
    "o-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 2.273!
        Me.txtConditions.Width = 6.498!
        '
        'lblOrderNumber
        '
        Me.lblOrderNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblOrderNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblOrderNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblOrderNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblOrderNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrderNumber.Height = 0.15625!
        Me.lblOrderNumber.Left = 0!
        Me.lblOrderNumber.Name = "lblOrderNumber"
        Me.lblOrderNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblOrderNumber.Text = "Order #"
        Me.lblOrderNumber.Top = 2.506!
        Me.lblOrderNumber.Width = 1.45!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.2!
        Me.txtCompanyName.Left = 0.021!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 1.806!
        Me.txtCompanyName.Width = 6.477!
        '
        'lblName
        '
        Me.lblName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblName.Height = 0.15625!
        Me.lblName.Left = 1.45!
        Me.lblName.Name = "lblName"
        Me.lblName.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblName.Text = "Name"
        Me.lblName.Top = 2.506!
        Me.lblName.Width = 1.771!
        '
        'lblGrossOrdered
        '
        Me.lblGrossOrdered.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossOrdered.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossOrdered.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossOrdered.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossOrdered.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossOrdered.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossOrdered.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossOrdered.Height = 0.15625!
        Me.lblGrossOrdered.Left = 5.681!
        Me.lblGrossOrdered.Name = "lblGrossOrdered"
        Me.lblGrossOrdered.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblGrossOrdered.Text = "Actual Cost"
        Me.lblGrossOrdered.Top = 2.506!
        Me.lblGrossOrdered.Width = 0.8170004!
        '
        'lblGrossInvoiced
        '
        Me.lblGrossInvoiced.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossInvoiced.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossInvoiced.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossInvoiced.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossInvoiced.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossInvoiced.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossInvoiced.Height = 0.15625!
        Me.lblGrossInvoiced.Left = 4.861!
        Me.lblGrossInvoiced.Name = "lblGrossInvoiced"
        Me.lblGrossInvoiced.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblGrossInvoiced.Text = "Invoiced"
        Me.lblGrossInvoiced.Top = 2.506!
        Me.lblGrossInvoiced.Width = 0.82!
        '
        'lblGrossDifference
        '
        Me.lblGrossDifference.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossDifference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossDifference.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossDifference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossDifference.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossDifference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossDifference.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblGrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGrossDifference.Height = 0.15625!
        Me.lblGrossDifference.Left = 6.498!
        Me.lblGrossDifference.Name = "lblGrossDifference"
        Me.lblGrossDifference.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblGrossDifference.Text = "Difference"
        Me.lblGrossDifference.Top = 2.506!
        Me.lblGrossDifference.Width = 0.82!
        '
        'lblStartDate
        '
        Me.lblStartDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStartDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStartDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStartDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStartDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblStartDate.Height = 0.15625!
        Me.lblStartDate.Left = 3.221!
        Me.lblStartDate.Name = "lblStartDate"
        Me.lblStartDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblStartDate.Text = "Start Date"
        Me.lblStartDate.Top = 2.506!
        Me.lblStartDate.Width = 0.82!
        '
        'lblEndDate
        '
        Me.lblEndDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEndDate.Height = 0.15625!
        Me.lblEndDate.Left = 4.041!
        Me.lblEndDate.Name = "lblEndDate"
        Me.lblEndDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.lblEndDate.Text = "End Date"
        Me.lblEndDate.Top = 2.506!
        Me.lblEndDate.Width = 0.82!
        '
        'Image1
        '
        Me.Image1.Height = 1.739!
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.02099991!
        Me.Image1.Name = "Image1"
        Me.Image1.Top = 0!
        Me.Image1.Width = 5.716001!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2291667!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 1.281!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.042!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 2.004!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.042!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 0.85!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.042!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 1.748!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.042!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 3.279!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.042!
        Me.txtDatePrinted.Width = 1.64!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.165!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.156!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.009000001!
        Me.txtHeader1.Width = 3.221!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1GrossOrdered, Me.txtGF1GrossInvoiced, Me.txtGF1GrossDifference, Me.txtFooter1})
        Me.GroupFooter1.Height = 0.2916667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtGF1GrossOrdered
        '
        Me.txtGF1GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1GrossOrdered.DataField = "VoucherGross"
        Me.txtGF1GrossOrdered.Height = 0.1976667!
        Me.txtGF1GrossOrdered.Left = 5.681!
        Me.txtGF1GrossOrdered.Name = "txtGF1GrossOrdered"
        Me.txtGF1GrossOrdered.OutputFormat = resources.GetString("txtGF1GrossOrdered.OutputFormat")
        Me.txtGF1GrossOrdered.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
    " ddo-char-set: 1"
        Me.txtGF1GrossOrdered.SummaryGroup = "GroupHeader1"
        Me.txtGF1GrossOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1GrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1GrossOrdered.Text = Nothing
        Me.txtGF1GrossOrdered.Top = 0!
        Me.txtGF1GrossOrdered.Width = 0.8169997!
        '
        'txtGF1GrossInvoiced
        '
        Me.txtGF1GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1GrossInvoiced.DataField = "GrossInvoiced"
        Me.txtGF1GrossInvoiced.Height = 0.1976667!
        Me.txtGF1GrossInvoiced.Left = 4.861!
        Me.txtGF1GrossInvoiced.Name = "txtGF1GrossInvoiced"
        Me.txtGF1GrossInvoiced.OutputFormat = resources.GetString("txtGF1GrossInvoiced.OutputFormat")
        Me.txtGF1GrossInvoiced.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
    " ddo-char-set: 1"
        Me.txtGF1GrossInvoiced.SummaryGroup = "GroupHeader1"
        Me.txtGF1GrossInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1GrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1GrossInvoiced.Text = Nothing
        Me.txtGF1GrossInvoiced.Top = 0!
        Me.txtGF1GrossInvoiced.Width = 0.82!
        '
        'txtGF1GrossDifference
        '
        Me.txtGF1GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1GrossDifference.DataField = "CFDifference"
        Me.txtGF1GrossDifference.Height = 0.1976667!
        Me.txtGF1GrossDifference.Left = 6.498!
        Me.txtGF1GrossDifference.Name = "txtGF1GrossDifference"
        Me.txtGF1GrossDifference.OutputFormat = resources.GetString("txtGF1GrossDifference.OutputFormat")
        Me.txtGF1GrossDifference.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: inherit;" &
    " ddo-char-set: 1"
        Me.txtGF1GrossDifference.SummaryGroup = "GroupHeader1"
        Me.txtGF1GrossDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1GrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1GrossDifference.Text = Nothing
        Me.txtGF1GrossDifference.Top = 0!
        Me.txtGF1GrossDifference.Width = 0.82!
        '
        'txtFooter1
        '
        Me.txtFooter1.Height = 0.198!
        Me.txtFooter1.Left = 0!
        Me.txtFooter1.Name = "txtFooter1"
        Me.txtFooter1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: inherit; ddo-char-set: 1"
        Me.txtFooter1.Text = Nothing
        Me.txtFooter1.Top = 0!
        Me.txtFooter1.Width = 3.879!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader2.Height = 0.165!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.156!
        Me.txtHeader2.Left = 0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.009000001!
        Me.txtHeader2.Width = 3.879!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2GrossOrdered, Me.txtGF2GrossInvoiced, Me.txtGF2GrossDifference, Me.txtFooter2})
        Me.GroupFooter2.Height = 0.28125!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtGF2GrossOrdered
        '
        Me.txtGF2GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2GrossOrdered.DataField = "VoucherGross"
        Me.txtGF2GrossOrdered.Height = 0.1979167!
        Me.txtGF2GrossOrdered.Left = 5.681!
        Me.txtGF2GrossOrdered.Name = "txtGF2GrossOrdered"
        Me.txtGF2GrossOrdered.OutputFormat = resources.GetString("txtGF2GrossOrdered.OutputFormat")
        Me.txtGF2GrossOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2GrossOrdered.SummaryGroup = "GroupHeader2"
        Me.txtGF2GrossOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2GrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2GrossOrdered.Text = Nothing
        Me.txtGF2GrossOrdered.Top = 0!
        Me.txtGF2GrossOrdered.Width = 0.8169997!
        '
        'txtGF2GrossInvoiced
        '
        Me.txtGF2GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2GrossInvoiced.DataField = "GrossInvoiced"
        Me.txtGF2GrossInvoiced.Height = 0.1979167!
        Me.txtGF2GrossInvoiced.Left = 4.861!
        Me.txtGF2GrossInvoiced.Name = "txtGF2GrossInvoiced"
        Me.txtGF2GrossInvoiced.OutputFormat = resources.GetString("txtGF2GrossInvoiced.OutputFormat")
        Me.txtGF2GrossInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2GrossInvoiced.SummaryGroup = "GroupHeader2"
        Me.txtGF2GrossInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2GrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2GrossInvoiced.Text = Nothing
        Me.txtGF2GrossInvoiced.Top = 0!
        Me.txtGF2GrossInvoiced.Width = 0.82!
        '
        'txtGF2GrossDifference
        '
        Me.txtGF2GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2GrossDifference.DataField = "CFDifference"
        Me.txtGF2GrossDifference.Height = 0.1979167!
        Me.txtGF2GrossDifference.Left = 6.498!
        Me.txtGF2GrossDifference.Name = "txtGF2GrossDifference"
        Me.txtGF2GrossDifference.OutputFormat = resources.GetString("txtGF2GrossDifference.OutputFormat")
        Me.txtGF2GrossDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2GrossDifference.SummaryGroup = "GroupHeader2"
        Me.txtGF2GrossDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2GrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2GrossDifference.Text = Nothing
        Me.txtGF2GrossDifference.Top = 0!
        Me.txtGF2GrossDifference.Width = 0.82!
        '
        'txtFooter2
        '
        Me.txtFooter2.Height = 0.198!
        Me.txtFooter2.Left = 0!
        Me.txtFooter2.Name = "txtFooter2"
        Me.txtFooter2.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtFooter2.Text = Nothing
        Me.txtFooter2.Top = 0!
        Me.txtFooter2.Width = 3.879!
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.GroupHeader3.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader3.Height = 0.165!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtHeader3
        '
        Me.txtHeader3.Height = 0.156!
        Me.txtHeader3.Left = 0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0!
        Me.txtHeader3.Width = 3.879!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF3GrossOrdered, Me.txtGF3GrossInvoiced, Me.txtGF3GrossDifference, Me.txtFooter3})
        Me.GroupFooter3.Height = 0.4805!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'txtGF3GrossOrdered
        '
        Me.txtGF3GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF3GrossOrdered.DataField = "VoucherGross"
        Me.txtGF3GrossOrdered.Height = 0.1979167!
        Me.txtGF3GrossOrdered.Left = 5.681!
        Me.txtGF3GrossOrdered.Name = "txtGF3GrossOrdered"
        Me.txtGF3GrossOrdered.OutputFormat = resources.GetString("txtGF3GrossOrdered.OutputFormat")
        Me.txtGF3GrossOrdered.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF3GrossOrdered.SummaryGroup = "GroupHeader3"
        Me.txtGF3GrossOrdered.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF3GrossOrdered.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF3GrossOrdered.Text = Nothing
        Me.txtGF3GrossOrdered.Top = 0!
        Me.txtGF3GrossOrdered.Width = 0.8169997!
        '
        'txtGF3GrossInvoiced
        '
        Me.txtGF3GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF3GrossInvoiced.DataField = "GrossInvoiced"
        Me.txtGF3GrossInvoiced.Height = 0.1979167!
        Me.txtGF3GrossInvoiced.Left = 4.861!
        Me.txtGF3GrossInvoiced.Name = "txtGF3GrossInvoiced"
        Me.txtGF3GrossInvoiced.OutputFormat = resources.GetString("txtGF3GrossInvoiced.OutputFormat")
        Me.txtGF3GrossInvoiced.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF3GrossInvoiced.SummaryGroup = "GroupHeader3"
        Me.txtGF3GrossInvoiced.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF3GrossInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF3GrossInvoiced.Text = Nothing
        Me.txtGF3GrossInvoiced.Top = 0!
        Me.txtGF3GrossInvoiced.Width = 0.82!
        '
        'txtGF3GrossDifference
        '
        Me.txtGF3GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF3GrossDifference.DataField = "CFDifference"
        Me.txtGF3GrossDifference.Height = 0.1979167!
        Me.txtGF3GrossDifference.Left = 6.498!
        Me.txtGF3GrossDifference.Name = "txtGF3GrossDifference"
        Me.txtGF3GrossDifference.OutputFormat = resources.GetString("txtGF3GrossDifference.OutputFormat")
        Me.txtGF3GrossDifference.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF3GrossDifference.SummaryGroup = "GroupHeader3"
        Me.txtGF3GrossDifference.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF3GrossDifference.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF3GrossDifference.Text = Nothing
        Me.txtGF3GrossDifference.Top = 0!
        Me.txtGF3GrossDifference.Width = 0.82!
        '
        'txtFooter3
        '
        Me.txtFooter3.Height = 0.198!
        Me.txtFooter3.Left = 0!
        Me.txtFooter3.Name = "txtFooter3"
        Me.txtFooter3.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtFooter3.Text = Nothing
        Me.txtFooter3.Top = 0!
        Me.txtFooter3.Width = 3.221!
        '
        'rptMediaDiscrpencyUniversal
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.495337!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPurchaseOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtShortDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNameDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTGrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTGrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTGrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1GrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1GrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1GrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2GrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2GrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2GrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF3GrossOrdered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF3GrossInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF3GrossDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Runs once before any section is formatted. The section visibility set here holds for the
    ''' whole report.
    ''' </summary>
    Private Sub rptMediaDiscrpencyUniversal_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        ' Called in ReportStart so the picture is loaded once, before any page header is rendered.
        setLogo(Image1, "")


        ' Set once here rather than per page, so a long report shows a single print time.
        txtDatePrinted.Text = datePrinted
        ' With details hidden there is nothing to keep with the group headers, so FirstDetail is
        ' turned off.
        If miHideDetails = 1 Then
            ' The Detail section's Format handler is still used in this mode to set the footer
            ' label and the order-level filter.
            Detail.Visible = False
            Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.None
            Me.GroupHeader2.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.None
            Me.GroupHeader3.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.None

            ' The footer label moves into the header label's slot so the summary row reads like
            ' the header. For example, txtFooter1 shrinks from 3.879 to 3.221 wide.
            Me.txtFooter1.Left = Me.txtHeader1.Left
            ' txtHeader1 is 3.221 wide and txtFooter1 is 3.879, so the level 1 summary label
            ' narrows to match its header.
            Me.txtFooter1.Width = Me.txtHeader1.Width

            Me.txtFooter2.Left = Me.txtHeader2.Left
            Me.txtFooter2.Width = Me.txtHeader2.Width

            ' txtFooter3 goes the other way, widening from 3.221 to txtHeader3's 3.879. txtFooter2
            ' and txtHeader2 are both 3.879, so that pair does not change.
            Me.txtFooter3.Left = Me.txtHeader3.Left
            Me.txtFooter3.Width = Me.txtHeader3.Width

            ' The deepest visible header decides the levels in use. Its header is hidden and its
            ' footer takes its place as a single summary row, while the shallower headers and
            ' footers stay.
            If Me.GroupHeader3.Visible Then
                ' Headers 1 and 2 are forced on even if the caller left them off, so the levels
                ' above the summary row always print their labels.
                Me.GroupHeader1.Visible = True
                Me.GroupHeader2.Visible = True

                Me.GroupFooter3.Visible = True
                Me.GroupFooter2.Visible = True
                Me.GroupFooter1.Visible = True

                ' These footers are now the only rows in their group, so the rule line above the
                ' totals is dropped.
                Me.txtGF3GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                Me.txtGF3GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                Me.txtGF3GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None


                ' Hidden only after the shallower sections are set. For example, if the caller
                ' shows all three headers, the result is headers 1 and 2 shown, header 3 hidden,
                ' and footers 3, 2 and 1 shown.
                Me.GroupHeader3.Visible = False
            ElseIf Me.GroupHeader2.Visible Then
                ' Two-level case: header 2 was visible but header 3 was not. Only header 1 remains
                ' as a visible header above the level 2 summary rows.
                Me.GroupHeader1.Visible = True

                Me.GroupFooter2.Visible = True
                Me.GroupFooter1.Visible = True

                Me.txtGF2GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                Me.txtGF2GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                Me.txtGF2GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                Me.GroupHeader2.Visible = False
                Me.GroupHeader3.Visible = False
                ' Footer 3 is hidden as well, so no empty third-level total row appears under each
                ' summary row.
                Me.GroupFooter3.Visible = False
            Else
                ' Reached whenever neither header 2 nor header 3 is visible, even if the caller
                ' had also hidden header 1. Footer 1 then becomes the only group row.
                Me.GroupFooter1.Visible = True

                Me.txtGF1GrossOrdered.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                Me.txtGF1GrossInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                Me.txtGF1GrossDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                ' All headers are hidden, so each level 1 group prints as a single footer line
                ' between the page header and the grand total.
                Me.GroupHeader1.Visible = False
                Me.GroupHeader2.Visible = False
                Me.GroupHeader3.Visible = False
                Me.GroupFooter2.Visible = False
                Me.GroupFooter3.Visible = False
            End If
        End If

        ' Cost and difference go together. Labels, detail values, all three subtotal levels and
        ' the grand total are hidden so no orphan column is left.
        If miHideDifference = 0 Then
            ' For example, with miHideDifference = 0 the page keeps order number, name, both dates
            ' and the invoiced column, from the detail rows through the grand total row.
            Me.lblGrossDifference.Visible = False
            Me.txtGrossDifference.Visible = False
            Me.txtGF3GrossDifference.Visible = False
            Me.txtGF2GrossDifference.Visible = False
            Me.txtGF1GrossDifference.Visible = False
            Me.txtGTGrossDifference.Visible = False
            Me.lblGrossOrdered.Visible = False
            Me.txtGrossOrdered.Visible = False
            Me.txtGF3GrossOrdered.Visible = False
            Me.txtGF2GrossOrdered.Visible = False
            Me.txtGF1GrossOrdered.Visible = False
            Me.txtGTGrossOrdered.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Runs for each detail record. It points mdvInvoices at the invoices for the current order or
    ''' order line, scans them for a paid flag, and then applies the optional NoWrap settings.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Without an invoice view this handler also skips the footer label copy and the NoWrap
        ' settings below.
        If mdvInvoices Is Nothing Then Exit Sub

        ' Holds whichever key the branch below selects: the whole order's key or the single line's
        ' key.
        Dim lnPOKey As Long
        ' Starts as "pd.", and keeps that value when no invoice matches, because the loop below
        ' only runs when the filtered view has rows.
        Dim sPaidFilter As String = "pd."
        ' Hidden details filter by the whole order, and shown details filter by the single order
        ' line. A null key becomes 0, for example "PurchaseOrderKey = 0". This replaces any group
        ' filter set by a header Format handler.
        If miHideDetails = 1 Then

            lnPOKey = Helper.OverrideNull(Me.Fields("PurchaseOrderKey").Value, 0L)
            ' The key is concatenated as a number, so no quoting is needed. For example, key 1234
            ' gives "PurchaseOrderKey = 1234".
            mdvInvoices.RowFilter = "PurchaseOrderKey = " & lnPOKey

            ' Copies the label into the footer of the deepest level, matching the footer chosen in
            ' ReportStart. The header text is read here because that header itself is not
            ' displayed.
            If GroupFooter3.Visible Then
                ' Deepest first, the same order of checks as ReportStart, so the label goes to
                ' whichever footer became the summary row.
                txtFooter3.Text = txtHeader3.Text
            ElseIf GroupFooter2.Visible Then
                txtFooter2.Text = txtHeader2.Text
            Else
                txtFooter1.Text = txtHeader1.Text
            End If
        Else
            lnPOKey = Helper.OverrideNull(Me.Fields("PurchaseOrderDetailKey").Value, 0L)
            ' Shown details narrow the view to a single order line, so several detail rows of one
            ' order each get their own invoice set.
            mdvInvoices.RowFilter = "PurchaseOrderDetailKey = " & lnPOKey
        End If

        ' Count reflects the filter set just above, so it counts only the invoices for the current
        ' key.
        If mdvInvoices.Count > 0 Then
            Dim drvInvoice As DataRowView
            For Each drvInvoice In mdvInvoices
                ' sPaidFilter is reset for every row, so after the loop it reflects only the last
                ' matching row.
                sPaidFilter = String.Empty
                ' A null Paid value becomes 0 and counts as unpaid. If the last matching row has
                ' Paid = 1 the result is "pd.", and if it has 0 or null the result is empty.
                If Helper.OverrideNull(drvInvoice("Paid"), 0L) = 1 Then sPaidFilter = "pd."
            Next

        End If

        ' Applied on every detail row. The header boxes are included so that all rows truncate the
        ' same way.
        If notToWrap Then
            ' The flag is only read here, never changed, so once it is set every later detail row
            ' applies the same NoWrap state.
            txtPurchaseOrderNumber.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtShortDescription.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtNameDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtHeader1.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtHeader2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtStartDate.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtEndDate.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        End If

    End Sub
    ''' <summary>
    ''' Fires as each level 1 group starts. In hidden-detail mode it narrows mdvInvoices to that
    ''' group and stores the clause for levels 2 and 3 to extend.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

        ' sGroupRowFilter is rebuilt from scratch for each new level 1 value, and level 2 and 3
        ' append to it.
        sGroupRowFilter = ""    'Need to remove this when moving from group to group!!

        ' A filter is only built when details are hidden, a level 1 column is named and an invoice
        ' view exists.
        If Not IsNothing(mdvInvoices) And sGroupBy1.Length > 0 And miHideDetails = 1 Then
            ' The value is taken from the current record's field of the same name as the grouping
            ' column, so that column must exist both in the report data and in the invoice view.
            Dim lsFilterValue As String

            Select Case sGroupBy1
                Case "CompanyName"
                    ' A null field becomes an empty string, giving "CompanyName = ''". That
                    ' matches only rows whose value is an empty string, not rows holding null.
                    lsFilterValue = Helper.OverrideNull(Me.Fields("CompanyName").Value, "")
                    ' Single quotes are doubled for the RowFilter literal. For example, Kids'
                    ' Radio becomes 'Kids'' Radio'.
                    sGroupRowFilter = "CompanyName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    ' Applied immediately, so mdvInvoices already reflects the level 1 group
                    ' before any deeper header formats.
                    mdvInvoices.RowFilter = sGroupRowFilter
                Case "StationName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("StationName").Value, "")
                    sGroupRowFilter = "StationName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter
                Case "ProjectName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("ProjectName").Value, "")
                    sGroupRowFilter = "ProjectName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter
                Case "EstimateName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("EstimateName").Value, "")
                    sGroupRowFilter = "EstimateName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter
                Case "TransactionType"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("TransactionType").Value, "")
                    sGroupRowFilter = "TransactionType = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter
                ' The month is compared as a quoted text literal like the name columns, so the
                ' value in the invoice view must compare equal to the text read from the report
                ' field.
                Case "TransactionMonth"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("TransactionMonth").Value, "")
                    sGroupRowFilter = "TransactionMonth = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter
                Case "MarketName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("MarketName").Value, "")
                    sGroupRowFilter = "MarketName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter
                Case "ItemName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("ItemName").Value, "")
                    sGroupRowFilter = "ItemName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    ' ItemName is the last recognised column. Any other sGroupBy1 value leaves
                    ' sGroupRowFilter empty and the view's filter unchanged at this level.
                    mdvInvoices.RowFilter = sGroupRowFilter
            End Select

        End If
    End Sub
    ''' <summary>
    ''' Fires as each level 2 group starts, narrowing mdvInvoices to the current level 1 and level 2
    ''' values together.
    ''' </summary>
    Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format

        ' This reset is needed because every case below uses &=. Without it, a second station
        ' group would produce " AND StationName = 'A' AND StationName = 'B'", which matches
        ' nothing.
        sGroup2RowFilter = ""    'Need to remove this when moving from group to group!!

        ' Level 2 appends to the current level 1 filter. This relies on GroupHeader1 having
        ' formatted first for the same row.
        If Not IsNothing(mdvInvoices) And sGroupBy2.Length > 0 And miHideDetails = 1 Then
            ' Filled from the current record the same way as at level 1, with single quotes
            ' doubled before quoting.
            Dim lsFilterValue As String

            Select Case sGroupBy2
                Case "CompanyName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("CompanyName").Value, "")
                    ' For example: "CompanyName = 'A' AND StationName = 'B'".
                    sGroup2RowFilter &= " AND CompanyName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    ' The combined filter is rebuilt from both stored strings each time, so a new
                    ' level 2 group under the same level 1 value keeps the level 1 clause
                    ' unchanged.
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "StationName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("StationName").Value, "")
                    sGroup2RowFilter &= " AND StationName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "ProjectName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("ProjectName").Value, "")
                    sGroup2RowFilter &= " AND ProjectName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "EstimateName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("EstimateName").Value, "")
                    sGroup2RowFilter &= " AND EstimateName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "TransactionType"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("TransactionType").Value, "")
                    sGroup2RowFilter &= " AND TransactionType = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "TransactionMonth"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("TransactionMonth").Value, "")
                    sGroup2RowFilter &= " AND TransactionMonth = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "MarketName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("MarketName").Value, "")
                    sGroup2RowFilter &= " AND MarketName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                Case "ItemName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("ItemName").Value, "")
                    sGroup2RowFilter &= " AND ItemName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    ' An unrecognised sGroupBy2 leaves sGroup2RowFilter empty, so the view keeps
                    ' whatever filter the level 1 header set.
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
            End Select

        End If
    End Sub
    ''' <summary>
    ''' Fires as each level 3 group starts. It is the deepest group filter, and Detail_Format
    ''' replaces it again for each detail record.
    ''' </summary>
    Private Sub GroupHeader3_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader3.Format

        ' Reset for the same reason as at level 2: the cases append with &=, so a stale clause
        ' would pile up across level 3 groups.
        sGroup3RowFilter = ""    'Need to remove this when moving from group to group!!

        ' Level 3 combines all three filters. This relies on GroupHeader1 and GroupHeader2 having
        ' already set theirs for this row.
        If Not IsNothing(mdvInvoices) And sGroupBy3.Length > 0 And miHideDetails = 1 Then
            ' Filled from the current record's field named by sGroupBy3, with single quotes
            ' doubled as at the other levels.
            Dim lsFilterValue As String

            Select Case sGroupBy3
                Case "CompanyName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("CompanyName").Value, "")
                    sGroup3RowFilter &= " AND CompanyName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    ' For example: "CompanyName = 'A' AND StationName = 'B' AND ItemName = 'C'".
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "StationName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("StationName").Value, "")
                    sGroup3RowFilter &= " AND StationName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "ProjectName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("ProjectName").Value, "")
                    sGroup3RowFilter &= " AND ProjectName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "EstimateName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("EstimateName").Value, "")
                    sGroup3RowFilter &= " AND EstimateName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "TransactionType"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("TransactionType").Value, "")
                    sGroup3RowFilter &= " AND TransactionType = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "TransactionMonth"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("TransactionMonth").Value, "")
                    sGroup3RowFilter &= " AND TransactionMonth = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "MarketName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("MarketName").Value, "")
                    sGroup3RowFilter &= " AND MarketName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
                Case "ItemName"
                    lsFilterValue = Helper.OverrideNull(Me.Fields("ItemName").Value, "")
                    sGroup3RowFilter &= " AND ItemName = '" & Replace(lsFilterValue, "'", "''") & "'"
                    ' As the last case, ItemName completes the list. Unmatched names leave the
                    ' view filtered by levels 1 and 2 only.
                    mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter & sGroup3RowFilter
            End Select

        End If

    End Sub

End Class
End Namespace
