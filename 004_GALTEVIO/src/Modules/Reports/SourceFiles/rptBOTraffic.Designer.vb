Namespace Modules.Reports.SourceFiles
Partial Public Class rptBOTraffic
    Inherits GrapeCity.ActiveReports.SectionReport

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private shpOrderInfo As GrapeCity.ActiveReports.SectionReportModel.Shape
    Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtVendorName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPurchaseOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPODate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOrderedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label25 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtStationName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtRevision As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtHeaderProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label32 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public lblClientName As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtClientName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDays As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label As GrapeCity.ActiveReports.SectionReportModel.Label

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBOTraffic))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDays = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.shpOrderInfo = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVendorName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPurchaseOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPODate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOrderedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtStationName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtRevision = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHeaderProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label32 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClientName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClientName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPurchaseOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPODate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderedBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStationName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRevision, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeaderProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDays, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4})
        Me.Detail.Height = 0.1763889!
        Me.Detail.Name = "Detail"
        '
        'txtDays
        '
        Me.txtDays.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDays.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDays.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDays.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDays.Border.RightColor = System.Drawing.Color.Black
        Me.txtDays.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDays.Border.TopColor = System.Drawing.Color.Black
        Me.txtDays.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDays.DataField = "ISCICode"
        Me.txtDays.Height = 0.15625!
        Me.txtDays.Left = 0.0!
        Me.txtDays.Name = "txtDays"
        Me.txtDays.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtDays.Text = Nothing
        Me.txtDays.Top = 0.0!
        Me.txtDays.Width = 1.75!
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
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox1.DataField = "ShowPercent"
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 1.75!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 0.75!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox2.DataField = "StartDate"
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 2.5!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 0.875!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox3.DataField = "EndDate"
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 3.375!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 0.875!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox4.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox4.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox4.DataField = "Comments"
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 4.25!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.0!
        Me.TextBox4.Width = 3.1875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.shpOrderInfo, Me.txtCompanyName, Me.txtAddress, Me.Label20, Me.txtPOAddress, Me.txtVendorName, Me.txtPurchaseOrderNumber, Me.txtPODate, Me.txtOrderedBy, Me.Label1, Me.Label2, Me.Label9, Me.Image1, Me.lblTopLabel, Me.Label25, Me.txtStationName, Me.Label26, Me.Label30, Me.txtRevision, Me.txtHeaderProjectNumber, Me.Label32, Me.lblClientName, Me.txtClientName, Me.Label5, Me.Label6, Me.Label7, Me.Label8, Me.Label})
        Me.PageHeader.Height = 3.197917!
        Me.PageHeader.Name = "PageHeader"
        '
        'shpOrderInfo
        '
        Me.shpOrderInfo.Border.BottomColor = System.Drawing.Color.Black
        Me.shpOrderInfo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.shpOrderInfo.Border.LeftColor = System.Drawing.Color.Black
        Me.shpOrderInfo.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.shpOrderInfo.Border.RightColor = System.Drawing.Color.Black
        Me.shpOrderInfo.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.shpOrderInfo.Border.TopColor = System.Drawing.Color.Black
        Me.shpOrderInfo.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.shpOrderInfo.Height = 1.416667!
        Me.shpOrderInfo.Left = 4.885417!
        Me.shpOrderInfo.Name = "shpOrderInfo"
        Me.shpOrderInfo.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, Single?))
        Me.shpOrderInfo.Top = 1.166667!
        Me.shpOrderInfo.Width = 2.541667!
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
        Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 4.9375!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.34375!
        Me.txtCompanyName.Width = 2.5!
        '
        'txtAddress
        '
        Me.txtAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAddress.CanShrink = True
        Me.txtAddress.Height = 0.59375!
        Me.txtAddress.Left = 4.9375!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.53125!
        Me.txtAddress.Width = 2.5!
        '
        'Label20
        '
        Me.Label20.Border.BottomColor = System.Drawing.Color.Black
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.LeftColor = System.Drawing.Color.Black
        Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.RightColor = System.Drawing.Color.Black
        Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.TopColor = System.Drawing.Color.Black
        Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 4.53125!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Label20.Text = "From"
        Me.Label20.Top = 0.34375!
        Me.Label20.Width = 0.375!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtPOAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPOAddress.CanShrink = True
        Me.txtPOAddress.Height = 0.802!
        Me.txtPOAddress.Left = 0.0625!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.53125!
        Me.txtPOAddress.Width = 3.3125!
        '
        'txtVendorName
        '
        Me.txtVendorName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtVendorName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVendorName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtVendorName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVendorName.Border.RightColor = System.Drawing.Color.Black
        Me.txtVendorName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVendorName.Border.TopColor = System.Drawing.Color.Black
        Me.txtVendorName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtVendorName.CanShrink = True
        Me.txtVendorName.Height = 0.1875!
        Me.txtVendorName.Left = 0.0625!
        Me.txtVendorName.Name = "txtVendorName"
        Me.txtVendorName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtVendorName.Text = Nothing
        Me.txtVendorName.Top = 1.34375!
        Me.txtVendorName.Width = 3.3125!
        '
        'txtPurchaseOrderNumber
        '
        Me.txtPurchaseOrderNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPurchaseOrderNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPurchaseOrderNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPurchaseOrderNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPurchaseOrderNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtPurchaseOrderNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPurchaseOrderNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtPurchaseOrderNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPurchaseOrderNumber.Height = 0.1875!
        Me.txtPurchaseOrderNumber.Left = 5.90625!
        Me.txtPurchaseOrderNumber.Name = "txtPurchaseOrderNumber"
        Me.txtPurchaseOrderNumber.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.txtPurchaseOrderNumber.Text = Nothing
        Me.txtPurchaseOrderNumber.Top = 1.21875!
        Me.txtPurchaseOrderNumber.Width = 1.46875!
        '
        'txtPODate
        '
        Me.txtPODate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPODate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPODate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPODate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPODate.Border.RightColor = System.Drawing.Color.Black
        Me.txtPODate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPODate.Border.TopColor = System.Drawing.Color.Black
        Me.txtPODate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPODate.Height = 0.1875!
        Me.txtPODate.Left = 5.90625!
        Me.txtPODate.Name = "txtPODate"
        Me.txtPODate.OutputFormat = resources.GetString("txtPODate.OutputFormat")
        Me.txtPODate.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtPODate.Text = Nothing
        Me.txtPODate.Top = 1.59375!
        Me.txtPODate.Width = 1.46875!
        '
        'txtOrderedBy
        '
        Me.txtOrderedBy.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOrderedBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrderedBy.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOrderedBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrderedBy.Border.RightColor = System.Drawing.Color.Black
        Me.txtOrderedBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrderedBy.Border.TopColor = System.Drawing.Color.Black
        Me.txtOrderedBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOrderedBy.Height = 0.1875!
        Me.txtOrderedBy.Left = 5.90625!
        Me.txtOrderedBy.Name = "txtOrderedBy"
        Me.txtOrderedBy.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtOrderedBy.Text = Nothing
        Me.txtOrderedBy.Top = 1.78125!
        Me.txtOrderedBy.Width = 1.46875!
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 4.9375!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label1.Text = "Order Number"
        Me.Label1.Top = 1.21875!
        Me.Label1.Width = 0.9375!
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.9375!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label2.Text = "Date Ordered"
        Me.Label2.Top = 1.59375!
        Me.Label2.Width = 0.9375!
        '
        'Label9
        '
        Me.Label9.Border.BottomColor = System.Drawing.Color.Black
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.LeftColor = System.Drawing.Color.Black
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.RightColor = System.Drawing.Color.Black
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.TopColor = System.Drawing.Color.Black
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 4.9375!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label9.Text = "Ordered By"
        Me.Label9.Top = 1.78125!
        Me.Label9.Width = 0.9375!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Border.BottomColor = System.Drawing.Color.Black
        Me.Image1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.LeftColor = System.Drawing.Color.Black
        Me.Image1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.RightColor = System.Drawing.Color.Black
        Me.Image1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Border.TopColor = System.Drawing.Color.Black
        Me.Image1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.Image = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 5.21875!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; background-color: rgb(255," &
    "255,255); font-size: 18pt; "
        Me.lblTopLabel.Text = "Traffic Order"
        Me.lblTopLabel.Top = 0.0!
        Me.lblTopLabel.Width = 2.21875!
        '
        'Label25
        '
        Me.Label25.Border.BottomColor = System.Drawing.Color.Black
        Me.Label25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label25.Border.LeftColor = System.Drawing.Color.Black
        Me.Label25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label25.Border.RightColor = System.Drawing.Color.Black
        Me.Label25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label25.Border.TopColor = System.Drawing.Color.Black
        Me.Label25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label25.Height = 0.1875!
        Me.Label25.HyperLink = Nothing
        Me.Label25.Left = 4.9375!
        Me.Label25.Name = "Label25"
        Me.Label25.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label25.Text = "Station"
        Me.Label25.Top = 1.96875!
        Me.Label25.Width = 0.9375!
        '
        'txtStationName
        '
        Me.txtStationName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtStationName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStationName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtStationName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStationName.Border.RightColor = System.Drawing.Color.Black
        Me.txtStationName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStationName.Border.TopColor = System.Drawing.Color.Black
        Me.txtStationName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStationName.Height = 0.1875!
        Me.txtStationName.Left = 5.90625!
        Me.txtStationName.Name = "txtStationName"
        Me.txtStationName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtStationName.Text = Nothing
        Me.txtStationName.Top = 1.96875!
        Me.txtStationName.Width = 1.46875!
        '
        'Label26
        '
        Me.Label26.Border.BottomColor = System.Drawing.Color.Black
        Me.Label26.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Border.LeftColor = System.Drawing.Color.Black
        Me.Label26.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Border.RightColor = System.Drawing.Color.Black
        Me.Label26.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Border.TopColor = System.Drawing.Color.Black
        Me.Label26.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0.0625!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Label26.Text = "To:"
        Me.Label26.Top = 1.15625!
        Me.Label26.Width = 0.375!
        '
        'Label30
        '
        Me.Label30.Border.BottomColor = System.Drawing.Color.Black
        Me.Label30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.LeftColor = System.Drawing.Color.Black
        Me.Label30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.RightColor = System.Drawing.Color.Black
        Me.Label30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Border.TopColor = System.Drawing.Color.Black
        Me.Label30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 4.9375!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label30.Text = "Revision"
        Me.Label30.Top = 2.15625!
        Me.Label30.Width = 0.9375!
        '
        'txtRevision
        '
        Me.txtRevision.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRevision.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRevision.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRevision.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRevision.Border.RightColor = System.Drawing.Color.Black
        Me.txtRevision.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRevision.Border.TopColor = System.Drawing.Color.Black
        Me.txtRevision.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtRevision.Height = 0.1875!
        Me.txtRevision.Left = 5.90625!
        Me.txtRevision.Name = "txtRevision"
        Me.txtRevision.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtRevision.Text = Nothing
        Me.txtRevision.Top = 2.15625!
        Me.txtRevision.Width = 1.46875!
        '
        'txtHeaderProjectNumber
        '
        Me.txtHeaderProjectNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeaderProjectNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeaderProjectNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeaderProjectNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeaderProjectNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeaderProjectNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeaderProjectNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeaderProjectNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeaderProjectNumber.DataField = "HeaderProjectNumber"
        Me.txtHeaderProjectNumber.Height = 0.1875!
        Me.txtHeaderProjectNumber.Left = 5.90625!
        Me.txtHeaderProjectNumber.Name = "txtHeaderProjectNumber"
        Me.txtHeaderProjectNumber.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtHeaderProjectNumber.Text = Nothing
        Me.txtHeaderProjectNumber.Top = 1.40625!
        Me.txtHeaderProjectNumber.Width = 1.46875!
        '
        'Label32
        '
        Me.Label32.Border.BottomColor = System.Drawing.Color.Black
        Me.Label32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.LeftColor = System.Drawing.Color.Black
        Me.Label32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.RightColor = System.Drawing.Color.Black
        Me.Label32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.TopColor = System.Drawing.Color.Black
        Me.Label32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Height = 0.1875!
        Me.Label32.HyperLink = Nothing
        Me.Label32.Left = 4.9375!
        Me.Label32.Name = "Label32"
        Me.Label32.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label32.Text = "Project"
        Me.Label32.Top = 1.40625!
        Me.Label32.Width = 0.9375!
        '
        'lblClientName
        '
        Me.lblClientName.Border.BottomColor = System.Drawing.Color.Black
        Me.lblClientName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClientName.Border.LeftColor = System.Drawing.Color.Black
        Me.lblClientName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClientName.Border.RightColor = System.Drawing.Color.Black
        Me.lblClientName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClientName.Border.TopColor = System.Drawing.Color.Black
        Me.lblClientName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblClientName.Height = 0.1875!
        Me.lblClientName.HyperLink = Nothing
        Me.lblClientName.Left = 4.938!
        Me.lblClientName.Name = "lblClientName"
        Me.lblClientName.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.lblClientName.Text = "Client"
        Me.lblClientName.Top = 2.343!
        Me.lblClientName.Width = 0.9375!
        '
        'txtClientName
        '
        Me.txtClientName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClientName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClientName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Border.RightColor = System.Drawing.Color.Black
        Me.txtClientName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Border.TopColor = System.Drawing.Color.Black
        Me.txtClientName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtClientName.Height = 0.188!
        Me.txtClientName.Left = 5.906001!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtClientName.Text = Nothing
        Me.txtClientName.Top = 2.343!
        Me.txtClientName.Width = 1.469!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.0!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" &
    "size: 8pt; vertical-align: middle; "
        Me.Label5.Text = "ISCI Code"
        Me.Label5.Top = 3.0!
        Me.Label5.Width = 1.71875!
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label6.Height = 0.1875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 1.71875!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" &
    "size: 8pt; vertical-align: middle; "
        Me.Label6.Text = "Run %"
        Me.Label6.Top = 3.0!
        Me.Label6.Width = 0.75!
        '
        'Label7
        '
        Me.Label7.Border.BottomColor = System.Drawing.Color.Black
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.LeftColor = System.Drawing.Color.Black
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.RightColor = System.Drawing.Color.Black
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.TopColor = System.Drawing.Color.Black
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.1875!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 2.46875!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" &
    "size: 8pt; vertical-align: middle; "
        Me.Label7.Text = "Start"
        Me.Label7.Top = 3.0!
        Me.Label7.Width = 0.875!
        '
        'Label8
        '
        Me.Label8.Border.BottomColor = System.Drawing.Color.Black
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.LeftColor = System.Drawing.Color.Black
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.RightColor = System.Drawing.Color.Black
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.TopColor = System.Drawing.Color.Black
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 3.34375!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" &
    "size: 8pt; vertical-align: middle; "
        Me.Label8.Text = "End"
        Me.Label8.Top = 3.0!
        Me.Label8.Width = 0.875!
        '
        'Label
        '
        Me.Label.Border.BottomColor = System.Drawing.Color.Black
        Me.Label.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label.Border.LeftColor = System.Drawing.Color.Black
        Me.Label.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label.Border.RightColor = System.Drawing.Color.Black
        Me.Label.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label.Border.TopColor = System.Drawing.Color.Black
        Me.Label.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label.Height = 0.1875!
        Me.Label.HyperLink = Nothing
        Me.Label.Left = 4.21875!
        Me.Label.Name = "Label"
        Me.Label.Style = "color: Black; ddo-char-set: 1; text-align: center; background-color: White; font-" &
    "size: 8pt; vertical-align: middle; "
        Me.Label.Text = "Comments"
        Me.Label.Top = 3.0!
        Me.Label.Width = 3.21875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2388889!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 3.3125!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.03125!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 4.03125!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.03125!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.90625!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.03125!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Border.BottomColor = System.Drawing.Color.Black
        Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.LeftColor = System.Drawing.Color.Black
        Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.RightColor = System.Drawing.Color.Black
        Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.TopColor = System.Drawing.Color.Black
        Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.78125!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.03125!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 5.28125!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.03125!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'rptBOTraffic
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.510417!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                    "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
                    "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.txtDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPurchaseOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPODate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrderedBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStationName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRevision, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeaderProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
