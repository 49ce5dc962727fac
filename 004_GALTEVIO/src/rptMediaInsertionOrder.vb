' Builds an ActiveReports section report of media insertion orders in which each order's content
' sits in the POHeader group header and its totals sit in POFooter, while the Detail section has
' zero height. ReportStart creates prevFields. Watermark_Format, which formats ahead of POHeader
' in every group, saves the current row into prevFields and decides whether DRAFT shows.
' POHeader_Format reads that saved row to choose the version caption, fill the order number and
' address, attach the premium subreport and restack the buy-detail rows from top to bottom.
' POFooter_Format recomputes the grand total from the same saved row. The layout helpers share the
' running tops detailTop and infoTop, which carry over from one call to the next.
#Region "Imports"
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
#End Region

''' <summary>
''' This prints one insertion order per PurchaseOrderKey group. Layout fields hold positions in
''' inches.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class rptMediaInsertionOrder
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' This must be assigned before the report runs if any row carries a PremiumsLabel.
    ''' </summary>
    Public dvPremiums As DataView
    Public dvPremiumChanges As DataView

    Private d As New DAL
    Private row As DataRow
    ''' <summary>
    ''' Holds the row saved at the start of the current group. It is read as prevFields("Name") by
    ''' the header and footer handlers instead of Me.Fields.
    ''' </summary>
    Private prevFields As Reports.Framework.PrevReportFields
    ''' <summary>
    ''' This is the starting Top, in inches, for rows stacked by the format helpers.
    ''' </summary>
    Private Const initTop As Double = 2.3
    ''' <summary>
    ''' This is the default row step, in inches. It matches the 0.2 height of the single-line detail
    ''' controls.
    ''' </summary>
    Private Const topOffset As Double = 0.2
    ''' <summary>
    ''' Running Top for the detail stack. It starts at initTop, 2.3, and only formatDetailControls
    ''' and formatDetailControlsNEW change it, each adding the height of the row it placed.
    ''' </summary>
    Private detailTop As Double = initTop
    ''' <summary>
    ''' Running Top for the info stack. It is kept apart from detailTop so the two stacks advance
    ''' independently, although both start at 2.3.
    ''' </summary>
    Private infoTop As Double = initTop

    ''' <summary>
    ''' InitializeComponent must run here, before any event handler reads or moves the designer
    ''' controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Required by the report designer
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' Has height 0 and no controls, so nothing prints per data row. All visible order content is
    ''' placed in POHeader.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' Holds only ReportInfo1, which prints "Page {PageNumber} of {PageCount} on {RunDateTime}"
    ''' centred across the 7.5 inch print width.
    ''' </summary>
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    ''' <summary>
    ''' Groups on PurchaseOrderKey and holds nearly every order control in a 6.46 inch section.
    ''' POHeader_Format moves the buy-detail controls inside it at run time.
    ''' </summary>
    Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' Holds the net total, tax and grand total. txtGrandTotal is bound to PurchaseOrderTotal, but
    ''' POFooter_Format replaces its value.
    ''' </summary>
    Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private WithEvents lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblVersion As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents shpOrderInfo As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtStationName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblClientName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label30 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents StationFax1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtIssueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpace As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPosition As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAd As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMaterials As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserDate1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserDate2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserDate3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserDate4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserDate5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUserDate6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblSpace As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblPosition As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblPremiums As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblAd As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblMaterials As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTax As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Holds only lblDraft, a 72pt silver "DRAFT" label set 1.0 inch down a 1.8 inch section. It is
    ''' added to Sections between PageHeader and POHeader.
    ''' </summary>
    Private WithEvents Watermark As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents lblDraft As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents ReportInfo1 As GrapeCity.ActiveReports.SectionReportModel.ReportInfo
    ''' <summary>
    ''' This and the other …Prev boxes are italic and bound to the Old… columns. Each sits on the
    ''' row under its current-value box.
    ''' </summary>
    Private WithEvents txtAdPrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPositionPrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpacePrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblUserDate6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to CancelledGrossAmount. POHeader_Format puts it level with txtSpacePrev, under the
    ''' current gross amount.
    ''' </summary>
    Private WithEvents txtCancelledGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCancelledNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblPurchaseUnits As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPurchaseUnits As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPurchaseUnitsPrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRatePrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtIssueDatePrev As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblIssueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Report is Nothing in the designer. A rptMediaInsertionOrderPremium instance is assigned only
    ''' when the row's PremiumsLabel is non-empty.
    ''' </summary>
    Private WithEvents srptPremium As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents txtPremiumChanges As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to Description at Top 2.006, just above the "Buy Details" bar at 2.22. POHeader_Format
    ''' does not move it.
    ''' </summary>
    Private WithEvents txtDecription As GrapeCity.ActiveReports.SectionReportModel.TextBox

    'Required by Designer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        ' The disposing branch is empty, so the base class does all the cleanup.
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaInsertionOrder))
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportInfo1 = New GrapeCity.ActiveReports.SectionReportModel.ReportInfo()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblVersion = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.shpOrderInfo = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStationName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClientName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClientName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.StationFax1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtIssueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpace = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPosition = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAd = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMaterials = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserDate6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblSpace = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPosition = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPremiums = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAd = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblMaterials = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAdPrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPositionPrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpacePrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUserDate6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCancelledGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCancelledNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPurchaseUnits = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPurchaseUnits = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPurchaseUnitsPrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRatePrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtIssueDatePrev = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblIssueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srptPremium = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtPremiumChanges = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtTotalNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Watermark = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblDraft = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtDecription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStationName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StationFax1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserDate6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPremiums, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterials, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAdPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPositionPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpacePrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUserDate6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCancelledGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCancelledNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPurchaseUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPurchaseUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPurchaseUnitsPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRatePrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDatePrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIssueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiumChanges, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDraft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDecription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Height = 0!
        Me.Detail.Name = "Detail"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.ReportInfo1})
        Me.PageFooter.Height = 0.2!
        Me.PageFooter.Name = "PageFooter"
        '
        'ReportInfo1
        '
        Me.ReportInfo1.FormatString = "Page {PageNumber} of {PageCount} on {RunDateTime}"
        Me.ReportInfo1.Height = 0.2!
        Me.ReportInfo1.Left = 0!
        Me.ReportInfo1.Name = "ReportInfo1"
        Me.ReportInfo1.Style = "text-align: center"
        Me.ReportInfo1.Top = 0!
        Me.ReportInfo1.Width = 7.5!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'POHeader
        '
        Me.POHeader.CanShrink = True
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.lblTopLabel, Me.lblVersion, Me.shpOrderInfo, Me.Label1, Me.txtOrderNumber, Me.txtStationName, Me.Label2, Me.TextBox1, Me.txtPOAddress, Me.lblClientName, Me.txtClientName, Me.Label30, Me.StationFax1, Me.Label3, Me.TextBox2, Me.Label4, Me.TextBox3, Me.Label5, Me.TextBox4, Me.Label7, Me.txtIssueDate, Me.txtSpace, Me.txtRate, Me.txtPosition, Me.txtAd, Me.txtMaterials, Me.txtUserDate1, Me.txtUserDate2, Me.txtUserDate3, Me.txtUserDate4, Me.txtUserDate5, Me.txtUserDate6, Me.lblSpace, Me.lblRate, Me.lblPosition, Me.lblPremiums, Me.lblAd, Me.lblMaterials, Me.Label9, Me.Label10, Me.txtGrossAmount, Me.txtNetAmount, Me.txtAdPrev, Me.txtPositionPrev, Me.txtSpacePrev, Me.lblUserDate1, Me.lblUserDate2, Me.lblUserDate3, Me.lblUserDate4, Me.lblUserDate5, Me.lblUserDate6, Me.txtCancelledGrossAmount, Me.txtCancelledNetAmount, Me.lblPurchaseUnits, Me.txtPurchaseUnits, Me.txtPurchaseUnitsPrev, Me.txtRatePrev, Me.txtIssueDatePrev, Me.lblIssueDate, Me.srptPremium, Me.txtPremiumChanges, Me.txtDecription})
        Me.POHeader.DataField = "PurchaseOrderKey"
        Me.POHeader.Height = 6.461677!
        Me.POHeader.Name = "POHeader"
        '
        'Image1
        '
        Me.Image1.Height = 1.0!
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0!
        Me.Image1.Name = "Image1"
        Me.Image1.Top = 0!
        Me.Image1.Width = 4.5!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.43875!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-alig" &
    "n: center; text-justify: auto; ddo-char-set: 1"
        Me.lblTopLabel.Text = "Insertion Order"
        Me.lblTopLabel.Top = 0!
        Me.lblTopLabel.Width = 2.0!
        '
        'lblVersion
        '
        Me.lblVersion.Height = 0.2!
        Me.lblVersion.HyperLink = Nothing
        Me.lblVersion.Left = 5.43875!
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Style = "font-weight: bold; text-align: center; text-justify: auto"
        Me.lblVersion.Text = "(ORIGINAL)"
        Me.lblVersion.Top = 0.312!
        Me.lblVersion.Width = 2.0!
        '
        'shpOrderInfo
        '
        Me.shpOrderInfo.Height = 0.457!
        Me.shpOrderInfo.Left = 4.939!
        Me.shpOrderInfo.Name = "shpOrderInfo"
        Me.shpOrderInfo.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, Single?))
        Me.shpOrderInfo.Top = 0.5330001!
        Me.shpOrderInfo.Width = 2.5!
        '
        'Label1
        '
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 4.969!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.Label1.Text = "Order Number:"
        Me.Label1.Top = 0.575!
        Me.Label1.Width = 0.9375!
        '
        'txtOrderNumber
        '
        Me.txtOrderNumber.DataField = "PurchaseOrderNumber"
        Me.txtOrderNumber.Height = 0.1875!
        Me.txtOrderNumber.Left = 5.93775!
        Me.txtOrderNumber.Name = "txtOrderNumber"
        Me.txtOrderNumber.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.txtOrderNumber.Text = Nothing
        Me.txtOrderNumber.Top = 0.575!
        Me.txtOrderNumber.Width = 1.46875!
        '
        'txtStationName
        '
        Me.txtStationName.DataField = "StationName"
        Me.txtStationName.Height = 0.19!
        Me.txtStationName.Left = 0!
        Me.txtStationName.Name = "txtStationName"
        Me.txtStationName.Style = "font-size: 10pt; font-weight: bold; ddo-char-set: 1"
        Me.txtStationName.Text = Nothing
        Me.txtStationName.Top = 1.0!
        Me.txtStationName.Width = 3.312!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.969!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.Label2.Text = "Rev #:"
        Me.Label2.Top = 0.765!
        Me.Label2.Width = 0.9375!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "MediaOrderRevision"
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 5.938!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.765!
        Me.TextBox1.Width = 1.46875!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.CanShrink = True
        Me.txtPOAddress.Height = 0.75!
        Me.txtPOAddress.Left = 0!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.191!
        Me.txtPOAddress.Width = 3.31!
        '
        'lblClientName
        '
        Me.lblClientName.Height = 0.1875!
        Me.lblClientName.HyperLink = Nothing
        Me.lblClientName.Left = 3.313!
        Me.lblClientName.Name = "lblClientName"
        Me.lblClientName.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.lblClientName.Text = "Client:"
        Me.lblClientName.Top = 1.003!
        Me.lblClientName.Width = 0.9375!
        '
        'txtClientName
        '
        Me.txtClientName.DataField = "ClientName"
        Me.txtClientName.Height = 0.188!
        Me.txtClientName.Left = 4.281!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtClientName.Text = Nothing
        Me.txtClientName.Top = 1.003!
        Me.txtClientName.Width = 3.157!
        '
        'Label30
        '
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 3.313!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label30.Text = "Project:"
        Me.Label30.Top = 1.561!
        Me.Label30.Width = 0.9375!
        '
        'StationFax1
        '
        Me.StationFax1.DataField = "ProjectNumber"
        Me.StationFax1.Height = 0.1875!
        Me.StationFax1.Left = 4.282!
        Me.StationFax1.Name = "StationFax1"
        Me.StationFax1.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.StationFax1.Text = Nothing
        Me.StationFax1.Top = 1.561!
        Me.StationFax1.Width = 3.15675!
        '
        'Label3
        '
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 3.312!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label3.Text = "Product:"
        Me.Label3.Top = 1.191!
        Me.Label3.Width = 0.9375!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "ProductName"
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 4.281!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 1.191!
        Me.TextBox2.Width = 3.15675!
        '
        'Label4
        '
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 3.312!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label4.Text = "Campaign:"
        Me.Label4.Top = 1.371!
        Me.Label4.Width = 0.9375!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "CampaignName"
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 4.281!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 1.371!
        Me.TextBox3.Width = 3.15675!
        '
        'Label5
        '
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 3.312!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Label5.Text = "Worksheet:"
        Me.Label5.Top = 1.751!
        Me.Label5.Width = 0.9375!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "WorksheetName"
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 4.281!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 1.751!
        Me.TextBox4.Width = 3.15675!
        '
        'Label7
        '
        Me.Label7.Height = 0.2!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 0.00999999!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label7.Text = "Buy Details"
        Me.Label7.Top = 2.220002!
        Me.Label7.Width = 5.658!
        '
        'txtIssueDate
        '
        Me.txtIssueDate.CanShrink = True
        Me.txtIssueDate.DataField = "DetailOrderDateString"
        Me.txtIssueDate.Height = 0.2!
        Me.txtIssueDate.Left = 1.373!
        Me.txtIssueDate.Name = "txtIssueDate"
        Me.txtIssueDate.OutputFormat = resources.GetString("txtIssueDate.OutputFormat")
        Me.txtIssueDate.Style = "font-size: 9.75pt; font-weight: bold"
        Me.txtIssueDate.Text = Nothing
        Me.txtIssueDate.Top = 2.420002!
        Me.txtIssueDate.Width = 4.149!
        '
        'txtSpace
        '
        Me.txtSpace.CanShrink = True
        Me.txtSpace.DataField = "MediaPrintSpaceID"
        Me.txtSpace.Height = 0.2!
        Me.txtSpace.Left = 1.373!
        Me.txtSpace.Name = "txtSpace"
        Me.txtSpace.Text = Nothing
        Me.txtSpace.Top = 2.810502!
        Me.txtSpace.Width = 4.149001!
        '
        'txtRate
        '
        Me.txtRate.CanShrink = True
        Me.txtRate.DataField = "RateString"
        Me.txtRate.Height = 0.2!
        Me.txtRate.Left = 1.376!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 3.597002!
        Me.txtRate.Width = 4.146!
        '
        'txtPosition
        '
        Me.txtPosition.CanShrink = True
        Me.txtPosition.DataField = "MediaPrintPositionID"
        Me.txtPosition.Height = 0.2!
        Me.txtPosition.Left = 1.376!
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Text = Nothing
        Me.txtPosition.Top = 3.996995!
        Me.txtPosition.Width = 4.146!
        '
        'txtAd
        '
        Me.txtAd.CanShrink = True
        Me.txtAd.DataField = "ShortDescription"
        Me.txtAd.Height = 0.2!
        Me.txtAd.Left = 1.373!
        Me.txtAd.Name = "txtAd"
        Me.txtAd.Text = Nothing
        Me.txtAd.Top = 4.603003!
        Me.txtAd.Width = 4.149!
        '
        'txtMaterials
        '
        Me.txtMaterials.CanShrink = True
        Me.txtMaterials.DataField = "DeliveryInstructions"
        Me.txtMaterials.Height = 0.2!
        Me.txtMaterials.Left = 1.373!
        Me.txtMaterials.Name = "txtMaterials"
        Me.txtMaterials.Text = Nothing
        Me.txtMaterials.Top = 5.002992!
        Me.txtMaterials.Width = 4.149!
        '
        'txtUserDate1
        '
        Me.txtUserDate1.CanShrink = True
        Me.txtUserDate1.DataField = "UserDate1"
        Me.txtUserDate1.Height = 0.2!
        Me.txtUserDate1.Left = 3.215!
        Me.txtUserDate1.Name = "txtUserDate1"
        Me.txtUserDate1.OutputFormat = resources.GetString("txtUserDate1.OutputFormat")
        Me.txtUserDate1.Text = Nothing
        Me.txtUserDate1.Top = 5.213002!
        Me.txtUserDate1.Width = 0.8!
        '
        'txtUserDate2
        '
        Me.txtUserDate2.CanShrink = True
        Me.txtUserDate2.DataField = "UserDate2"
        Me.txtUserDate2.Height = 0.2!
        Me.txtUserDate2.Left = 3.221!
        Me.txtUserDate2.Name = "txtUserDate2"
        Me.txtUserDate2.OutputFormat = resources.GetString("txtUserDate2.OutputFormat")
        Me.txtUserDate2.Text = Nothing
        Me.txtUserDate2.Top = 5.413002!
        Me.txtUserDate2.Width = 0.8!
        '
        'txtUserDate3
        '
        Me.txtUserDate3.CanShrink = True
        Me.txtUserDate3.DataField = "UserDate3"
        Me.txtUserDate3.Height = 0.2!
        Me.txtUserDate3.Left = 3.22!
        Me.txtUserDate3.Name = "txtUserDate3"
        Me.txtUserDate3.OutputFormat = resources.GetString("txtUserDate3.OutputFormat")
        Me.txtUserDate3.Text = Nothing
        Me.txtUserDate3.Top = 5.613003!
        Me.txtUserDate3.Width = 0.8!
        '
        'txtUserDate4
        '
        Me.txtUserDate4.CanShrink = True
        Me.txtUserDate4.DataField = "UserDate4"
        Me.txtUserDate4.Height = 0.2!
        Me.txtUserDate4.Left = 3.233!
        Me.txtUserDate4.Name = "txtUserDate4"
        Me.txtUserDate4.OutputFormat = resources.GetString("txtUserDate4.OutputFormat")
        Me.txtUserDate4.Text = Nothing
        Me.txtUserDate4.Top = 5.813003!
        Me.txtUserDate4.Width = 0.8!
        '
        'txtUserDate5
        '
        Me.txtUserDate5.CanShrink = True
        Me.txtUserDate5.DataField = "UserDate5"
        Me.txtUserDate5.Height = 0.2!
        Me.txtUserDate5.Left = 3.22!
        Me.txtUserDate5.Name = "txtUserDate5"
        Me.txtUserDate5.OutputFormat = resources.GetString("txtUserDate5.OutputFormat")
        Me.txtUserDate5.Text = Nothing
        Me.txtUserDate5.Top = 6.003002!
        Me.txtUserDate5.Visible = False
        Me.txtUserDate5.Width = 0.8!
        '
        'txtUserDate6
        '
        Me.txtUserDate6.CanShrink = True
        Me.txtUserDate6.DataField = "UserDate6"
        Me.txtUserDate6.Height = 0.2!
        Me.txtUserDate6.Left = 3.233!
        Me.txtUserDate6.Name = "txtUserDate6"
        Me.txtUserDate6.OutputFormat = resources.GetString("txtUserDate6.OutputFormat")
        Me.txtUserDate6.Text = Nothing
        Me.txtUserDate6.Top = 6.193003!
        Me.txtUserDate6.Width = 0.8!
        '
        'lblSpace
        '
        Me.lblSpace.Height = 0.2!
        Me.lblSpace.Left = 0.002!
        Me.lblSpace.Name = "lblSpace"
        Me.lblSpace.Style = "font-weight: bold; text-align: left"
        Me.lblSpace.Text = "Space:"
        Me.lblSpace.Top = 2.808002!
        Me.lblSpace.Width = 0.7600001!
        '
        'lblRate
        '
        Me.lblRate.CanShrink = True
        Me.lblRate.DataField = "RateLabel"
        Me.lblRate.Height = 0.2!
        Me.lblRate.Left = 0.001!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "font-weight: bold; text-align: left"
        Me.lblRate.Text = Nothing
        Me.lblRate.Top = 3.597002!
        Me.lblRate.Width = 0.76!
        '
        'lblPosition
        '
        Me.lblPosition.CanShrink = True
        Me.lblPosition.DataField = "PositionLabel"
        Me.lblPosition.Height = 0.2!
        Me.lblPosition.Left = 0.002!
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Style = "font-weight: bold; text-align: left"
        Me.lblPosition.Text = Nothing
        Me.lblPosition.Top = 3.997002!
        Me.lblPosition.Width = 0.7600001!
        '
        'lblPremiums
        '
        Me.lblPremiums.CanShrink = True
        Me.lblPremiums.DataField = "PremiumsLabel"
        Me.lblPremiums.Height = 0.2!
        Me.lblPremiums.Left = 0!
        Me.lblPremiums.Name = "lblPremiums"
        Me.lblPremiums.Style = "font-weight: bold; text-align: left"
        Me.lblPremiums.Text = Nothing
        Me.lblPremiums.Top = 4.413002!
        Me.lblPremiums.Width = 0.7600001!
        '
        'lblAd
        '
        Me.lblAd.CanShrink = True
        Me.lblAd.DataField = "AdLabel"
        Me.lblAd.Height = 0.2!
        Me.lblAd.Left = 0!
        Me.lblAd.Name = "lblAd"
        Me.lblAd.Style = "font-weight: bold; text-align: left"
        Me.lblAd.Text = Nothing
        Me.lblAd.Top = 4.613003!
        Me.lblAd.Width = 0.7600001!
        '
        'lblMaterials
        '
        Me.lblMaterials.CanShrink = True
        Me.lblMaterials.DataField = "MaterialsLabel"
        Me.lblMaterials.Height = 0.2!
        Me.lblMaterials.Left = 1.024455E-07!
        Me.lblMaterials.Name = "lblMaterials"
        Me.lblMaterials.Style = "font-weight: bold; text-align: left"
        Me.lblMaterials.Text = Nothing
        Me.lblMaterials.Top = 5.002992!
        Me.lblMaterials.Width = 0.7600001!
        '
        'Label9
        '
        Me.Label9.Height = 0.2!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 5.668!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label9.Text = "Gross Amount"
        Me.Label9.Top = 2.220002!
        Me.Label9.Width = 1.000005!
        '
        'Label10
        '
        Me.Label10.Height = 0.2!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 6.677001!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "background-color: LightGrey; font-weight: bold"
        Me.Label10.Text = "Net Amount"
        Me.Label10.Top = 2.220002!
        Me.Label10.Width = 0.82!
        '
        'txtGrossAmount
        '
        Me.txtGrossAmount.CanShrink = True
        Me.txtGrossAmount.DataField = "GrossAmount"
        Me.txtGrossAmount.Height = 0.2!
        Me.txtGrossAmount.Left = 5.619!
        Me.txtGrossAmount.Name = "txtGrossAmount"
        Me.txtGrossAmount.OutputFormat = resources.GetString("txtGrossAmount.OutputFormat")
        Me.txtGrossAmount.Style = "text-align: right"
        Me.txtGrossAmount.Tag = ""
        Me.txtGrossAmount.Text = Nothing
        Me.txtGrossAmount.Top = 2.811502!
        Me.txtGrossAmount.Width = 1.0!
        '
        'txtNetAmount
        '
        Me.txtNetAmount.CanShrink = True
        Me.txtNetAmount.DataField = "TotalCost"
        Me.txtNetAmount.Height = 0.2!
        Me.txtNetAmount.Left = 6.619001!
        Me.txtNetAmount.Name = "txtNetAmount"
        Me.txtNetAmount.OutputFormat = resources.GetString("txtNetAmount.OutputFormat")
        Me.txtNetAmount.Style = "text-align: right"
        Me.txtNetAmount.Text = Nothing
        Me.txtNetAmount.Top = 2.813502!
        Me.txtNetAmount.Width = 0.8209994!
        '
        'txtAdPrev
        '
        Me.txtAdPrev.CanShrink = True
        Me.txtAdPrev.DataField = "OldShortDescription"
        Me.txtAdPrev.Height = 0.2!
        Me.txtAdPrev.Left = 1.379!
        Me.txtAdPrev.Name = "txtAdPrev"
        Me.txtAdPrev.Style = "font-style: italic"
        Me.txtAdPrev.Text = Nothing
        Me.txtAdPrev.Top = 4.802992!
        Me.txtAdPrev.Width = 4.143!
        '
        'txtPositionPrev
        '
        Me.txtPositionPrev.CanShrink = True
        Me.txtPositionPrev.DataField = "OldMediaPrintPositionID"
        Me.txtPositionPrev.Height = 0.2!
        Me.txtPositionPrev.Left = 1.376!
        Me.txtPositionPrev.Name = "txtPositionPrev"
        Me.txtPositionPrev.Style = "font-style: italic"
        Me.txtPositionPrev.Text = Nothing
        Me.txtPositionPrev.Top = 4.196991!
        Me.txtPositionPrev.Width = 4.146!
        '
        'txtSpacePrev
        '
        Me.txtSpacePrev.CanShrink = True
        Me.txtSpacePrev.DataField = "OldMediaPrintSpaceID"
        Me.txtSpacePrev.Height = 0.2!
        Me.txtSpacePrev.Left = 1.373!
        Me.txtSpacePrev.Name = "txtSpacePrev"
        Me.txtSpacePrev.Style = "font-style: italic"
        Me.txtSpacePrev.Text = Nothing
        Me.txtSpacePrev.Top = 3.012002!
        Me.txtSpacePrev.Width = 4.149!
        '
        'lblUserDate1
        '
        Me.lblUserDate1.CanShrink = True
        Me.lblUserDate1.DataField = "UserDate1Label"
        Me.lblUserDate1.Height = 0.2!
        Me.lblUserDate1.Left = 0!
        Me.lblUserDate1.Name = "lblUserDate1"
        Me.lblUserDate1.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate1.Text = Nothing
        Me.lblUserDate1.Top = 5.213002!
        Me.lblUserDate1.Width = 3.215!
        '
        'lblUserDate2
        '
        Me.lblUserDate2.CanShrink = True
        Me.lblUserDate2.DataField = "UserDate2Label"
        Me.lblUserDate2.Height = 0.2!
        Me.lblUserDate2.Left = 0!
        Me.lblUserDate2.Name = "lblUserDate2"
        Me.lblUserDate2.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate2.Text = Nothing
        Me.lblUserDate2.Top = 5.413002!
        Me.lblUserDate2.Width = 3.215!
        '
        'lblUserDate3
        '
        Me.lblUserDate3.CanShrink = True
        Me.lblUserDate3.DataField = "UserDate3Label"
        Me.lblUserDate3.Height = 0.2!
        Me.lblUserDate3.Left = 0!
        Me.lblUserDate3.Name = "lblUserDate3"
        Me.lblUserDate3.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate3.Text = Nothing
        Me.lblUserDate3.Top = 5.613003!
        Me.lblUserDate3.Width = 3.215!
        '
        'lblUserDate4
        '
        Me.lblUserDate4.CanShrink = True
        Me.lblUserDate4.DataField = "UserDate4Label"
        Me.lblUserDate4.Height = 0.2!
        Me.lblUserDate4.Left = 0!
        Me.lblUserDate4.Name = "lblUserDate4"
        Me.lblUserDate4.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate4.Text = Nothing
        Me.lblUserDate4.Top = 5.813003!
        Me.lblUserDate4.Width = 3.215!
        '
        'lblUserDate5
        '
        Me.lblUserDate5.CanShrink = True
        Me.lblUserDate5.DataField = "UserDate5Label"
        Me.lblUserDate5.Height = 0.2!
        Me.lblUserDate5.Left = 0!
        Me.lblUserDate5.Name = "lblUserDate5"
        Me.lblUserDate5.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate5.Text = Nothing
        Me.lblUserDate5.Top = 6.003002!
        Me.lblUserDate5.Width = 3.215!
        '
        'lblUserDate6
        '
        Me.lblUserDate6.CanShrink = True
        Me.lblUserDate6.DataField = "UserDate6Label"
        Me.lblUserDate6.Height = 0.2!
        Me.lblUserDate6.Left = 0!
        Me.lblUserDate6.Name = "lblUserDate6"
        Me.lblUserDate6.Style = "font-weight: bold; text-align: left"
        Me.lblUserDate6.Text = Nothing
        Me.lblUserDate6.Top = 6.203002!
        Me.lblUserDate6.Width = 3.215!
        '
        'txtCancelledGrossAmount
        '
        Me.txtCancelledGrossAmount.CanShrink = True
        Me.txtCancelledGrossAmount.DataField = "CancelledGrossAmount"
        Me.txtCancelledGrossAmount.Height = 0.2!
        Me.txtCancelledGrossAmount.Left = 5.619!
        Me.txtCancelledGrossAmount.Name = "txtCancelledGrossAmount"
        Me.txtCancelledGrossAmount.OutputFormat = resources.GetString("txtCancelledGrossAmount.OutputFormat")
        Me.txtCancelledGrossAmount.Style = "text-align: right"
        Me.txtCancelledGrossAmount.Tag = ""
        Me.txtCancelledGrossAmount.Text = Nothing
        Me.txtCancelledGrossAmount.Top = 3.013502!
        Me.txtCancelledGrossAmount.Width = 1.0!
        '
        'txtCancelledNetAmount
        '
        Me.txtCancelledNetAmount.CanShrink = True
        Me.txtCancelledNetAmount.DataField = "CancelledTotalCost"
        Me.txtCancelledNetAmount.Height = 0.2!
        Me.txtCancelledNetAmount.Left = 6.62!
        Me.txtCancelledNetAmount.Name = "txtCancelledNetAmount"
        Me.txtCancelledNetAmount.OutputFormat = resources.GetString("txtCancelledNetAmount.OutputFormat")
        Me.txtCancelledNetAmount.Style = "text-align: right"
        Me.txtCancelledNetAmount.Text = Nothing
        Me.txtCancelledNetAmount.Top = 3.013502!
        Me.txtCancelledNetAmount.Width = 0.8200006!
        '
        'lblPurchaseUnits
        '
        Me.lblPurchaseUnits.DataField = "PurchaseUnitsLabel"
        Me.lblPurchaseUnits.Height = 0.2!
        Me.lblPurchaseUnits.Left = 0.001!
        Me.lblPurchaseUnits.Name = "lblPurchaseUnits"
        Me.lblPurchaseUnits.Style = "font-weight: bold; text-align: left"
        Me.lblPurchaseUnits.Text = Nothing
        Me.lblPurchaseUnits.Top = 3.217002!
        Me.lblPurchaseUnits.Width = 1.327!
        '
        'txtPurchaseUnits
        '
        Me.txtPurchaseUnits.CanShrink = True
        Me.txtPurchaseUnits.DataField = "MediaUnitTypeID"
        Me.txtPurchaseUnits.Height = 0.2!
        Me.txtPurchaseUnits.Left = 1.373!
        Me.txtPurchaseUnits.Name = "txtPurchaseUnits"
        Me.txtPurchaseUnits.Text = Nothing
        Me.txtPurchaseUnits.Top = 3.207002!
        Me.txtPurchaseUnits.Width = 4.149!
        '
        'txtPurchaseUnitsPrev
        '
        Me.txtPurchaseUnitsPrev.CanShrink = True
        Me.txtPurchaseUnitsPrev.DataField = "OldMediaUnitTypeID"
        Me.txtPurchaseUnitsPrev.Height = 0.2!
        Me.txtPurchaseUnitsPrev.Left = 1.376!
        Me.txtPurchaseUnitsPrev.Name = "txtPurchaseUnitsPrev"
        Me.txtPurchaseUnitsPrev.Style = "font-style: italic"
        Me.txtPurchaseUnitsPrev.Text = Nothing
        Me.txtPurchaseUnitsPrev.Top = 3.397002!
        Me.txtPurchaseUnitsPrev.Width = 4.146!
        '
        'txtRatePrev
        '
        Me.txtRatePrev.CanShrink = True
        Me.txtRatePrev.DataField = "OldRateString"
        Me.txtRatePrev.Height = 0.2!
        Me.txtRatePrev.Left = 1.376!
        Me.txtRatePrev.Name = "txtRatePrev"
        Me.txtRatePrev.Style = "font-style: italic"
        Me.txtRatePrev.Text = Nothing
        Me.txtRatePrev.Top = 3.797!
        Me.txtRatePrev.Width = 4.146!
        '
        'txtIssueDatePrev
        '
        Me.txtIssueDatePrev.CanShrink = True
        Me.txtIssueDatePrev.DataField = "OldDetailOrderDateString"
        Me.txtIssueDatePrev.Height = 0.2!
        Me.txtIssueDatePrev.Left = 1.373!
        Me.txtIssueDatePrev.Name = "txtIssueDatePrev"
        Me.txtIssueDatePrev.Style = "font-style: italic"
        Me.txtIssueDatePrev.Text = Nothing
        Me.txtIssueDatePrev.Top = 2.620002!
        Me.txtIssueDatePrev.Width = 4.149!
        '
        'lblIssueDate
        '
        Me.lblIssueDate.Height = 0.2!
        Me.lblIssueDate.Left = 0!
        Me.lblIssueDate.Name = "lblIssueDate"
        Me.lblIssueDate.Style = "font-weight: bold; text-align: left"
        Me.lblIssueDate.Text = "Issue Date:"
        Me.lblIssueDate.Top = 2.420002!
        Me.lblIssueDate.Width = 1.239!
        '
        'srptPremium
        '
        Me.srptPremium.CloseBorder = False
        Me.srptPremium.Height = 0.05400057!
        Me.srptPremium.Left = 1.379!
        Me.srptPremium.Name = "srptPremium"
        Me.srptPremium.Report = Nothing
        Me.srptPremium.ReportName = ""
        Me.srptPremium.Top = 4.413002!
        Me.srptPremium.Width = 6.061!
        '
        'txtPremiumChanges
        '
        Me.txtPremiumChanges.CanShrink = True
        Me.txtPremiumChanges.DataField = "PremiumChanges"
        Me.txtPremiumChanges.Height = 0.1360004!
        Me.txtPremiumChanges.Left = 1.373!
        Me.txtPremiumChanges.Name = "txtPremiumChanges"
        Me.txtPremiumChanges.Style = "font-style: italic"
        Me.txtPremiumChanges.Text = Nothing
        Me.txtPremiumChanges.Top = 4.477002!
        Me.txtPremiumChanges.Width = 4.146!
        '
        'POFooter
        '
        Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalNetAmount, Me.txtTax, Me.txtGrandTotal, Me.Line1, Me.Label11, Me.Label12, Me.Label13})
        Me.POFooter.Height = 0.7083333!
        Me.POFooter.Name = "POFooter"
        '
        'txtTotalNetAmount
        '
        Me.txtTotalNetAmount.DataField = "TotalNonTaxAmount"
        Me.txtTotalNetAmount.Height = 0.2!
        Me.txtTotalNetAmount.Left = 6.677001!
        Me.txtTotalNetAmount.Name = "txtTotalNetAmount"
        Me.txtTotalNetAmount.OutputFormat = resources.GetString("txtTotalNetAmount.OutputFormat")
        Me.txtTotalNetAmount.Style = "text-align: right"
        Me.txtTotalNetAmount.Text = Nothing
        Me.txtTotalNetAmount.Top = 0!
        Me.txtTotalNetAmount.Width = 0.8200001!
        '
        'txtTax
        '
        Me.txtTax.DataField = "SalesTaxAmount"
        Me.txtTax.Height = 0.2!
        Me.txtTax.Left = 6.68!
        Me.txtTax.Name = "txtTax"
        Me.txtTax.OutputFormat = resources.GetString("txtTax.OutputFormat")
        Me.txtTax.Style = "text-align: right"
        Me.txtTax.Text = Nothing
        Me.txtTax.Top = 0.2!
        Me.txtTax.Width = 0.8200001!
        '
        'txtGrandTotal
        '
        Me.txtGrandTotal.DataField = "PurchaseOrderTotal"
        Me.txtGrandTotal.Height = 0.2!
        Me.txtGrandTotal.Left = 6.68!
        Me.txtGrandTotal.Name = "txtGrandTotal"
        Me.txtGrandTotal.OutputFormat = resources.GetString("txtGrandTotal.OutputFormat")
        Me.txtGrandTotal.Style = "text-align: right"
        Me.txtGrandTotal.Text = Nothing
        Me.txtGrandTotal.Top = 0.44!
        Me.txtGrandTotal.Width = 0.8200001!
        '
        'Line1
        '
        Me.Line1.Height = 0!
        Me.Line1.Left = 6.657001!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.42!
        Me.Line1.Width = 0.8599992!
        Me.Line1.X1 = 6.657001!
        Me.Line1.X2 = 7.517!
        Me.Line1.Y1 = 0.42!
        Me.Line1.Y2 = 0.42!
        '
        'Label11
        '
        Me.Label11.Height = 0.2!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 5.388!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "font-weight: bold; text-align: left"
        Me.Label11.Text = "Total Net Amount:"
        Me.Label11.Top = 0!
        Me.Label11.Width = 1.292!
        '
        'Label12
        '
        Me.Label12.Height = 0.2!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 5.388!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-weight: bold; text-align: left"
        Me.Label12.Text = "Tax:"
        Me.Label12.Top = 0.202!
        Me.Label12.Width = 1.292!
        '
        'Label13
        '
        Me.Label13.Height = 0.2!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 5.388!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "font-weight: bold; text-align: left"
        Me.Label13.Text = "Grand Total:"
        Me.Label13.Top = 0.44!
        Me.Label13.Width = 1.292!
        '
        'Watermark
        '
        Me.Watermark.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblDraft})
        Me.Watermark.Height = 1.8!
        Me.Watermark.Name = "Watermark"
        Me.Watermark.UnderlayNext = True
        '
        'lblDraft
        '
        Me.lblDraft.Height = 0.8!
        Me.lblDraft.HyperLink = Nothing
        Me.lblDraft.Left = 0!
        Me.lblDraft.Name = "lblDraft"
        Me.lblDraft.Style = "color: Silver; font-size: 72pt; font-weight: bold; text-align: center; vertical-a" &
    "lign: middle"
        Me.lblDraft.Text = "DRAFT"
        Me.lblDraft.Top = 1.0!
        Me.lblDraft.Width = 7.5!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtDecription
        '
        Me.txtDecription.CanShrink = True
        Me.txtDecription.DataField = "Description"
        Me.txtDecription.Height = 0.15625!
        Me.txtDecription.Left = 0.01!
        Me.txtDecription.Name = "txtDecription"
        Me.txtDecription.Style = "font-size: 9pt; ddo-char-set: 1"
        Me.txtDecription.Text = Nothing
        Me.txtDecription.Top = 2.006!
        Me.txtDecription.Width = 6.78125!
        '
        'rptMediaInsertionOrder
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Watermark)
        Me.Sections.Add(Me.POHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.POFooter)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
            "l; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVersion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStationName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StationFax1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIssueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserDate6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPremiums, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterials, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAdPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPositionPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpacePrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUserDate6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCancelledGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCancelledNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPurchaseUnits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPurchaseUnits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPurchaseUnitsPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRatePrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIssueDatePrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblIssueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPremiumChanges, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDraft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDecription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Runs once before any section formats. A single prevFields instance is then shared by every
    ''' order group.
    ''' </summary>
    Private Sub rptInsertionOrder_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart
        setLogo(Image1, "")

        ' This must exist before Watermark_Format runs, because that handler calls SaveRow on it.
        prevFields = New PrevReportFields
    End Sub

    ''' <summary>
    ''' The row is saved here rather than in POHeader_Format because this section formats first in
    ''' each group, and Status is read from it at once.
    ''' </summary>
    Private Sub Watermark_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Watermark.Format

        ' Watermark is added to Sections ahead of POHeader, so this runs first for each order
        ' group. The row saved here is what POHeader_Format and POFooter_Format read through
        ' prevFields.
        prevFields.SaveRow(Me.Fields)

        ' A blank Status falls back to 0, so an order with no status gets the DRAFT stamp. Only
        ' status 4 and above prints without it. UnderlayNext draws this section beneath POHeader,
        ' not above it.
        If OverrideBlank(prevFields("Status"), 0) < 4 Then
            Watermark.Visible = True
        Else
            Watermark.Visible = False
        End If

    End Sub

    Private Sub POHeader_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles POHeader.BeforePrint
    End Sub

    ''' <summary>
    ''' Reads order-level values from prevFields. Only the PremiumsLabel test reads Me.Fields
    ''' directly.
    ''' </summary>
    Private Sub POHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles POHeader.Format
        Dim info1 As String = ""
        Dim info2 As String = ""
        Dim info3 As String = ""
        Dim info4 As String = ""
        Dim info5 As String = ""
        Dim info6 As String = ""
        Dim info7 As String = ""
        Dim info8 As String = ""
        Dim info9 As String = ""
        Dim info10 As String = ""
        Dim info11 As String = ""
        ' initTop gives the same 2.3 start that the class fields use.
        Dim detailTops As Double = initTop
        Dim detail1 As Double = 0
        Dim detail2 As Double = 0
        Dim detail3 As Double = 0
        Dim detail4 As Double = 0
        Dim detail5 As Double = 0
        Dim detail6 As Double = 0
        Dim startDate As String = ""
        Dim endDate As String = ""
        Dim leftUnitData As Double = 0.0
        Dim rightUnitData As Double = 0.0

        ' Cancelled takes precedence over revised. When neither applies, the designer text
        ' "(ORIGINAL)" is left in place.
        If OverrideBlank(prevFields("Cancelled"), 0) > 0 Then
            ' The caption is set only when a flag is positive. A blank flag counts as 0 through
            ' OverrideBlank.
            lblVersion.Text = Localize("|35973|(CANCELLED)|")
        ElseIf OverrideBlank(prevFields("Revision"), 0) > 0 Then
            lblVersion.Text = Localize("|35974|(REVISED)|")
        End If

        ' The subreport is attached only when this row has a premiums label. dvPremiums must be
        ' set before the run whenever that can happen. The count and the data both come from the
        ' same view.
        If OverrideNull(Fields("PremiumsLabel").Value, "").Length > 0 Then
            ' A new subreport instance is built for each qualifying group and bound to dvPremiums
            ' as the view stands at that moment.
            Dim rpt As New Reports.StandardReports.rptMediaInsertionOrderPremium
            ' premiumCount is read from the view before binding, so it equals the number of rows
            ' the subreport receives.
            rpt.premiumCount = dvPremiums.Count
            rpt.DataSource = dvPremiums
            srptPremium.Report = rpt
        End If

        ' An order with no number yet shows the not-approved text in its place.
        If OverrideBlank(prevFields("PurchaseOrderNumber")).Length = 0 Then txtOrderNumber.Text = Localize("|35975|(NOT APPROVED)|")

        ' The media contact name is used first, and Contact only when that is blank.
        info1 = OverrideBlank(prevFields("MediaContactName"), OverrideBlank(prevFields("Contact")))
        ' OverrideNull turns each null column into a string for formatAddress. The result is
        ' tested with Trim below, so an address made only of spaces also falls through to the
        ' client address.
        info2 = formatAddress(OverrideNull(prevFields("CMAddress1")), OverrideNull(prevFields("CMAddress2")), OverrideNull(prevFields("CMAddress3")), OverrideNull(prevFields("CMCity")), OverrideNull(prevFields("CMState")), OverrideNull(prevFields("CMPostalCode")), OverrideNull(prevFields("CMCountry")))

        'if there's no media contact address, use the client address
        If info2.Trim.Length = 0 Then
            info2 = formatAddress(OverrideNull(prevFields("Address1")), OverrideNull(prevFields("Address2")), OverrideNull(prevFields("Address3")), OverrideNull(prevFields("City")), OverrideNull(prevFields("State")), OverrideNull(prevFields("PostalCode")), OverrideNull(prevFields("Country")))
        End If

        ' The name line is added only when present, so the address never starts with an empty
        ' line.
        If info1.Length > 0 Then
            ' vbCrLf puts the contact name on its own line above the address.
            txtPOAddress.Value = info1 & vbCrLf & info2
        Else
            txtPOAddress.Value = info2
        End If

        ' Each Top is built from the Top and Height of the control set just before it, so these
        ' lines must stay in this order. For example, txtIssueDate at 2.42 with height 0.2 puts
        ' txtIssueDatePrev at 2.62 and txtSpace at 2.82.
        txtIssueDatePrev.Top = txtIssueDate.Top + txtIssueDate.Height
        ' Worked chain with every height at 0.2: IssueDatePrev 2.62, Space 2.82, SpacePrev 3.02,
        ' PurchaseUnits 3.22, PurchaseUnitsPrev 3.42, Rate 3.62, RatePrev 3.82, Position 4.02,
        ' PositionPrev 4.22, Premiums 4.42.
        txtSpace.Top = txtIssueDatePrev.Top + txtIssueDatePrev.Height
        txtSpacePrev.Top = txtSpace.Top + txtSpace.Height
        ' Labels copy the Top of their data box and do not add height to the chain. lblIssueDate
        ' is not moved and stays level with txtIssueDate at 2.42.
        lblSpace.Top = txtSpace.Top
        ' The gross and net amounts line up with the current space row. The cancelled amounts line
        ' up with the previous-space row below it.
        txtGrossAmount.Top = txtSpace.Top
        txtNetAmount.Top = txtSpace.Top
        txtCancelledGrossAmount.Top = txtSpacePrev.Top
        txtCancelledNetAmount.Top = txtSpacePrev.Top

        ' Purchase units follow the previous-space row, so the cancelled amounts, placed level
        ' with SpacePrev, never overlap them.
        txtPurchaseUnits.Top = txtSpacePrev.Top + txtSpacePrev.Height
        txtPurchaseUnitsPrev.Top = txtPurchaseUnits.Top + txtPurchaseUnits.Height
        lblPurchaseUnits.Top = txtPurchaseUnits.Top

        txtRate.Top = txtPurchaseUnitsPrev.Top + txtPurchaseUnitsPrev.Height
        txtRatePrev.Top = txtRate.Top + txtRate.Height
        lblRate.Top = txtRate.Top

        txtPosition.Top = txtRatePrev.Top + txtRatePrev.Height
        txtPositionPrev.Top = txtPosition.Top + txtPosition.Height
        lblPosition.Top = txtPosition.Top

        ' With the 0.2 heights, this puts the premiums label and the subreport row at 4.42.
        lblPremiums.Top = txtPositionPrev.Top + txtPositionPrev.Height
        ' The premium subreport shares the label's row. The changes text is placed under the
        ' label's height, not under the subreport's rendered height.
        srptPremium.Top = lblPremiums.Top

        ' lblPremiums has height 0.2, so txtPremiumChanges lands at 4.62. Its own 0.136 height
        ' then puts txtAd at 4.756.
        txtPremiumChanges.Top = lblPremiums.Top + lblPremiums.Height

        ' Continuing the example gives txtAd 4.756, txtAdPrev 4.956 and txtMaterials 5.156.
        txtAd.Top = txtPremiumChanges.Top + txtPremiumChanges.Height
        txtAdPrev.Top = txtAd.Top + txtAd.Height
        lblAd.Top = txtAd.Top

        ' Materials has no previous-value row, so the user dates follow it directly.
        txtMaterials.Top = txtAdPrev.Top + txtAdPrev.Height
        lblMaterials.Top = txtMaterials.Top

        ' Each label shares its date box's Top, and the next pair is placed from the date box's
        ' height, not the label's. With 0.2 heights the six pairs land at 5.356, 5.556, 5.756,
        ' 5.956, 6.156 and 6.356.
        lblUserDate1.Top = txtMaterials.Top + txtMaterials.Height
        txtUserDate1.Top = txtMaterials.Top + txtMaterials.Height
        lblUserDate2.Top = txtUserDate1.Top + txtUserDate1.Height
        txtUserDate2.Top = txtUserDate1.Top + txtUserDate1.Height
        lblUserDate3.Top = txtUserDate2.Top + txtUserDate2.Height
        txtUserDate3.Top = txtUserDate2.Top + txtUserDate2.Height
        lblUserDate4.Top = txtUserDate3.Top + txtUserDate3.Height
        txtUserDate4.Top = txtUserDate3.Top + txtUserDate3.Height
        lblUserDate5.Top = txtUserDate4.Top + txtUserDate4.Height
        ' txtUserDate5 is invisible in the designer, but it is still placed and its height still
        ' spaces the sixth pair.
        txtUserDate5.Top = txtUserDate4.Top + txtUserDate4.Height
        lblUserDate6.Top = txtUserDate5.Top + txtUserDate5.Height
        txtUserDate6.Top = txtUserDate5.Top + txtUserDate5.Height

    End Sub

    ''' <summary>
    ''' Sets visibility and value only. It moves nothing and does not touch detailTop.
    ''' </summary>
    Private Sub setDetailControlsData(ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal data As String, Optional ByVal premGross As Object = Nothing, Optional ByVal premNet As Object = Nothing)

        ' The data string must be non-null. When it is empty, both controls are hidden but keep
        ' their earlier Value.
        If data.Length > 0 Then
            labelItem.Visible = True
            dataItem.Visible = True
            dataItem.Value = data
        Else
            labelItem.Visible = False
            dataItem.Visible = False
        End If

    End Sub


    ''' <summary>
    ''' Label is declared as a Label control and data as a TextBox, matching the Label-type captions
    ''' used in the info area.
    ''' </summary>
    Private Sub setInfoControlsData(ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.Label, ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal label As String, ByVal data As String)

        ' A pair is shown only when both label and data are non-empty. Both strings must be
        ' non-null, because And evaluates both sides.
        If label.Length > 0 And data.Length > 0 Then
            labelItem.Visible = True
            dataItem.Visible = True
            ' The colon is appended here, so callers pass the bare caption text.
            labelItem.Value = label & ":"
            ' Data is passed as text to FormatDate with the report culture, so callers supply a
            ' date string, not a DateTime.
            dataItem.Value = FormatDate(data, culture)
        Else
            labelItem.Visible = False
            dataItem.Visible = False
        End If

    End Sub

    'this manages the top location of labels and fields - tops in the horizontal layout
    Private Sub formatDetailControlsNEW(ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, Optional ByVal premGross As Object = Nothing, Optional ByVal premNet As Object = Nothing)

        ' The row advances by the tallest of topOffset, the label height and the data height. For
        ' example, a 0.2 label beside 0.45 data moves detailTop down by 0.45.
        Dim thisRowHeight As Double = topOffset

        ' An empty value leaves both controls where they are and does not advance detailTop.
        If OverrideBlank(dataItem.Value).Length > 0 Then

            If labelItem.Height > thisRowHeight Then

                thisRowHeight = labelItem.Height

            End If

            ' Label and data share one Top. When their heights differ, the shorter one leaves
            ' blank space beneath it within the row.
            labelItem.Top = detailTop


            If dataItem.Height > thisRowHeight Then

                thisRowHeight = dataItem.Height

            End If

            dataItem.Top = detailTop

            ' detailTop is a class field, so successive calls stack rows one under another.
            detailTop += thisRowHeight

        End If

    End Sub

    'this manages the top location of labels and fields - tops in the vertical layout
    Private Sub formatDetailControls(ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal data As String, Optional ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing, Optional ByVal premGross As Object = Nothing, Optional ByVal premNet As Object = Nothing)

        ' Unlike the NEW variant, each shown row steps a fixed topOffset of 0.2 whatever the
        ' control heights.
        If data.Length > 0 Then
            ' The label is optional, so a data box can be stacked on its own and still advance
            ' detailTop.
            If labelItem IsNot Nothing Then
                labelItem.Visible = True
            End If

            dataItem.Visible = True
            dataItem.Value = data

            If labelItem IsNot Nothing Then labelItem.Top = detailTop
            dataItem.Top = detailTop

            ' The fixed step ignores control height, so a taller control overlaps the row placed
            ' after it. For example, a 0.45 data box at 2.3 runs past the next row at 2.5.
            detailTop += topOffset

        Else
            ' A hidden pair keeps its old Value and Top. Only its visibility changes.
            If labelItem IsNot Nothing Then labelItem.Visible = False

            dataItem.Visible = False

        End If

    End Sub

    'this manages the top location of labels and fields - tops in the horizontal layout
    Private Sub formatInfoControlsNEW(ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.Label, ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox)

        ' Starts from the 0.2 minimum so a row never advances by less than one standard line.
        Dim thisRowHeight As Double = topOffset

        ' Whether a row is placed depends on the label's value here, not the data's.
        If OverrideBlank(labelItem.Value).Length > 0 Then

            If labelItem.Height > thisRowHeight Then

                thisRowHeight = labelItem.Height

            End If

            ' The label's Value must already be set, for example by setInfoControlsData, because
            ' this method only reads it.
            labelItem.Top = infoTop


            If dataItem.Height > thisRowHeight Then

                thisRowHeight = dataItem.Height

            End If

            dataItem.Top = infoTop

            ' infoTop is a class field and grows across calls in the same way as detailTop.
            infoTop += thisRowHeight

        End If

    End Sub


    'this manages the top location of labels and fields - tops in the vertical layout
    Private Sub formatInfoControls(ByRef labelItem As GrapeCity.ActiveReports.SectionReportModel.Label, ByRef dataItem As GrapeCity.ActiveReports.SectionReportModel.TextBox, ByVal label As String, ByVal data As String)

        ' Both strings must be non-null, because And evaluates both sides. If either is empty, the
        ' controls keep their current visibility and position.
        If label.Length > 0 And data.Length > 0 Then

            ' Unlike setInfoControlsData, this variant sets the values and the position in one
            ' call and advances infoTop by 0.2 per shown pair.
            labelItem.Visible = True
            dataItem.Visible = True
            labelItem.Value = label & ":"
            ' The data text is passed through FormatDate with the report culture. The label gets a
            ' trailing colon.
            dataItem.Value = FormatDate(data, culture)

            labelItem.Top = infoTop
            dataItem.Top = infoTop

            infoTop += topOffset

        End If

    End Sub

    ''' <summary>
    ''' Formats once at the end of each order group, after that group's POHeader. It reads the
    ''' values saved at the group's start rather than Me.Fields.
    ''' </summary>
    Private Sub POFooter_Format(ByVal sender As Object, ByVal e As EventArgs) Handles POFooter.Format

        ' The grand total is recomputed from the saved row as order total plus tax, replacing the
        ' bound PurchaseOrderTotal value. For example, 1000 and 80 give 1080 shown to 2 decimals.
        txtGrandTotal.Value = FormatCurrency(prevFields("PurchaseOrderTotal") + prevFields("SalesTaxAmount"), culture, 2)

    End Sub

#End Region

End Class
